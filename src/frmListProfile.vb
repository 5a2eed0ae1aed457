' Shows the active monitor profile as a command script and lets the user edit and reload it.
' list_parameters writes the script into TextBox1: STOP and CLEAR, a SET line with the profile
' name and version, one line per monitor from myPerformance.get_monitor_CLI, then START. This is
' the same MONITOR syntax that mod_cli parses. Reload calls read_params, refreshes Form1's general
' and monitor views, and then rebuilds this list.
Imports Monitor.mod_MonitorParams
Public Class frmListProfile


    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub frmListProfile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = cThisApp.strTitle + ", Monitor parameters"
        list_parameters()

    End Sub
    Public Sub list_parameters()

        Dim intIndex As Integer = 0
        ' Monitors are read 1-based, from 1 to monitor_count. With a count of zero the text box is
        ' left as it was, not cleared.
        Dim intMax As Integer = myPerformance.monitor_count
        If intMax > 0 Then

            TextBox1.Text = "MONITOR STOP" + vbNewLine + "MONITOR CLEAR"
            TextBox1.Text += ControlChars.NewLine & "MONITOR SET NAME=" & myPerformance.ProfileName & " VERSION=" & myPerformance.ProfileVersion


            For intIndex = 1 To intMax

                TextBox1.Text += ControlChars.NewLine & myPerformance.get_monitor_CLI(intIndex)

            Next
            TextBox1.Text += ControlChars.NewLine & "MONITOR START"
        End If
    End Sub
    Private Sub btnReloadProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReloadProfile.Click
        ' The button stays disabled while the reload and the three refreshes run, so it cannot be
        ' clicked again part way through.
        btnReloadProfile.Enabled = False
        read_params()

        Form1.display_general()
        Form1.display_monitors()
        list_parameters()
        btnReloadProfile.Enabled = True
    End Sub

    Private Sub btnEditProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditProfile.Click
        System.Diagnostics.Process.Start("notepad.exe", cThisApp.strSettingsFolder + "\monitor_parameters.txt")
    End Sub

    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub
End Class
