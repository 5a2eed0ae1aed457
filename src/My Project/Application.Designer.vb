Namespace My

    ' The program starts with Form1 as its main form.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Monitor.Form1
        End Sub

    End Class

End Namespace
