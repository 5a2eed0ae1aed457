' Stand-in for the installer that an update downloads (installer.exe) and starts with the program's
' path: it records that it ran and with which arguments, one line in STUBS_DATA/installer.txt.
Module Installer
    Sub Main(ByVal args() As String)
        Dim strFolder As String = If(Environment.GetEnvironmentVariable("STUBS_DATA"), AppDomain.CurrentDomain.BaseDirectory)
        IO.File.AppendAllText(IO.Path.Combine(strFolder, "installer.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & String.Join(" ", args) & vbLf)
    End Sub
End Module
