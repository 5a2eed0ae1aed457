Public Class Form2
    ''' <summary>
    ''' Number of monitor rows built when the form loads; each of the arrays below is filled at
    ''' indexes 1 to this count, and index 0 stays Nothing.
    ''' </summary>
    Dim intCount As Integer
    Dim lblMonitors() As Label
    Dim txtMonitors() As TextBox
    Dim cmbMonitors() As ComboBox
    Dim nud_interval() As NumericUpDown
    Dim nud_repeatcount() As NumericUpDown
    Dim nud_warning() As NumericUpDown
    Dim nud_error() As NumericUpDown

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The message box is modal, so the monitor controls are only built after the user closes
        ' it.
        MsgBox("CPU ID = " & Crypt.CpuId() & vbCrLf & "   System serial number = " & Crypt.SystemSerialNumber() & vbCrLf & Crypt.unique_string(), MsgBoxStyle.Information, "Serial Info")

        intCount = Module1.myPerformance.monitor_count
        ' With a count of zero or less, no rows are built and the control arrays stay Nothing.
        If intCount > 0 Then
            For i As Integer = 1 To intCount
                add_controls(i)
            Next
        End If

    End Sub

    Sub add_controls(ByVal intMonitor As Integer)
        ' Each call grows every array to intMonitor + 1 slots and keeps the earlier controls, so
        ' calls must come in rising order; monitor 3 gives arrays of length 4.
        ReDim Preserve lblMonitors(intMonitor)
        ReDim Preserve txtMonitors(intMonitor)
        ReDim Preserve cmbMonitors(intMonitor)
        ReDim Preserve nud_interval(intMonitor)
        ReDim Preserve nud_repeatcount(intMonitor)
        ReDim Preserve nud_warning(intMonitor)
        ReDim Preserve nud_error(intMonitor)

        'De labels
        lblMonitors(intMonitor) = New Label
        With lblMonitors(intMonitor)
            .Name = "lblMonitor_" & intMonitor
            .Text = Module1.myPerformance.get_monitor_type(intMonitor)
            .AutoSize = True
            ' Rows start 15 pixels apart, beginning at y = 48 for monitor 1; monitor 3 sits at y =
            ' 78.
            .Location = New Point(10, 33 + (intMonitor * 15))
            .TextAlign = ContentAlignment.MiddleLeft
            ' Setting Parent adds the control to the form's Controls collection, which makes it
            ' show.
            .Parent = Me
        End With

        'De Textboxes
        txtMonitors(intMonitor) = New TextBox
        With txtMonitors(intMonitor)
            .Name = "txtMonitor_" & intMonitor
            .Text = Module1.myPerformance.get_monitor_name(intMonitor)
            .Size = New Size(170, 20)
            .Location = New Point(130, 33 + (intMonitor * 15))
            .Parent = Me
        End With

        'De combobox
        cmbMonitors(intMonitor) = New ComboBox
        With cmbMonitors(intMonitor)
            .Name = "cmbMonitor_" & intMonitor
            ' This only sets the shown text; none of the four items below is selected.
            .Text = "combo text " & intMonitor
            .Items.Add("een")
            .Items.Add("twee")
            .Items.Add("drie")
            .Items.Add("vier")
            .Size = New Size(170, 20)
            .Location = New Point(330, 33 + (intMonitor * 15))
            .Parent = Me
        End With

        'De numeric updates
        ' Interval
        nud_interval(intMonitor) = New NumericUpDown
        With nud_interval(intMonitor)
            ' The range takes any reading, such as free memory in MB or -1 for none.
            .Minimum = Long.MinValue
            .Maximum = Long.MaxValue
            ' Value is set after Minimum and Maximum are widened, because the default range of 0
            ' to 100 would reject a reading such as -1.
            .Value = New Decimal(Module1.myPerformance.get_monitor_currentvalue(intMonitor))
            .Location = New Point(500, 33 + (intMonitor * 15))
            .Parent = Me
        End With

    End Sub

End Class
