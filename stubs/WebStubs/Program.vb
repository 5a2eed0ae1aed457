' Stand-ins for two servers that are not on this machine, run as one program:
' - the web logger (HTTPS): logdata.php, sendinfo.php, remote_command.php and monitor_profile.php
'   under any path, and a page at the site's root. What it receives and holds lies under DATA/weblogger:
'   logdata.txt (one log record a line), stations/CODE.txt (the station info last sent),
'   commands/CODE.txt (a command queued for the station, handed out once) and
'   profiles/CODE.txt (the profile name and version, one a line, that the station should run);
' - the update site and the internet check, reached as an http_proxy: a request for http://host/path,
'   or for https://host/path through CONNECT and TLS with the same certificate as the web logger, is
'   answered with the file DATA/site/host/path (index.html for a folder).
' Usage: WebStubs DATA HTTPS_PORT CERT.pem KEY.pem PROXY_PORT
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Module Program
    Private strData As String
    Private ReadOnly objLock As New Object

    Sub Main(ByVal args() As String)
        strData = args(0)
        Dim myCertificate As X509Certificate2 = X509Certificate2.CreateFromPemFile(args(2), args(3))
        Dim myLogger As New TcpListener(IPAddress.Loopback, CInt(args(1)))
        Dim myProxy As New TcpListener(IPAddress.Loopback, CInt(args(4)))
        myLogger.Start()
        myProxy.Start()
        Console.WriteLine("web logger on https port " & args(1) & ", update site proxy on port " & args(4))
        Threading.Tasks.Task.Run(Sub() Serve(myLogger, myCertificate, True))
        Serve(myProxy, myCertificate, False)
    End Sub

    Private Sub Serve(ByVal myListener As TcpListener, ByVal myCertificate As X509Certificate2, ByVal blnLogger As Boolean)
        Do
            Dim myClient As TcpClient = myListener.AcceptTcpClient()
            Threading.Tasks.Task.Run(Sub() Answer(myClient, myCertificate, blnLogger))
        Loop
    End Sub

    ' Reads one GET request and answers it: over TLS as the web logger, else as the update site,
    ' over TLS after a CONNECT.
    Private Sub Answer(ByVal myClient As TcpClient, ByVal myCertificate As X509Certificate2, ByVal blnLogger As Boolean)
        Using myClient
            Try
                Dim myStream As Stream = myClient.GetStream()
                Dim strRequest As String = If(blnLogger, "", ReadHeader(myStream))
                Dim strHost As String = ""
                If strRequest.StartsWith("CONNECT ") Then
                    strHost = strRequest.Split(" "c)(1).Split(":"c)(0)
                    Dim bytReady() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                    myStream.Write(bytReady, 0, bytReady.Length)
                End If
                If blnLogger OrElse strHost <> "" Then
                    Dim mySsl As New SslStream(myStream)
                    mySsl.AuthenticateAsServer(myCertificate)
                    myStream = mySsl
                    strRequest = ReadHeader(myStream)
                End If
                If strRequest = "" Then Return ' a probe that sent nothing
                Dim strTarget As String = strRequest.Split(" "c)(1)
                If strHost <> "" Then strTarget = "https://" & strHost & strTarget
                Dim intStatus As Integer = 200
                Dim bytBody() As Byte
                If blnLogger Then
                    bytBody = Encoding.UTF8.GetBytes(WebLogger(New Uri("https://localhost" & strTarget), intStatus))
                Else
                    bytBody = SiteFile(New Uri(strTarget), intStatus)
                End If
                Console.WriteLine(intStatus & " " & strTarget)
                Dim bytHead() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & intStatus & " " & If(intStatus = 200, "OK", "Not Found") & vbCrLf &
                    "Content-Type: " & If(strTarget.EndsWith(".exe"), "application/octet-stream", "text/html; charset=utf-8") & vbCrLf &
                    "Content-Length: " & bytBody.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                myStream.Write(bytHead, 0, bytHead.Length)
                myStream.Write(bytBody, 0, bytBody.Length)
                myStream.Flush()
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
            End Try
        End Using
    End Sub

    ' The request line; the header lines after it are read and left.
    Private Function ReadHeader(ByVal myStream As Stream) As String
        Dim myHeader As New StringBuilder
        Do Until myHeader.ToString().EndsWith(vbCrLf & vbCrLf)
            Dim intByte As Integer = myStream.ReadByte()
            If intByte < 0 Then Exit Do
            myHeader.Append(ChrW(intByte))
        Loop
        Return myHeader.ToString().Split({vbCrLf}, StringSplitOptions.None)(0)
    End Function

    Private Function WebLogger(ByVal myUrl As Uri, ByRef intStatus As Integer) As String
        Dim strPage As String = myUrl.AbsolutePath.Substring(myUrl.AbsolutePath.LastIndexOf("/") + 1)
        Dim myQuery As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(myUrl.Query)
        Dim strStation As String = myQuery("stationcode")
        Dim strFolder As String = Path.Combine(strData, "weblogger")
        ' The site's own page: its root, with or without the closing "/".
        If Not strPage.EndsWith(".php") Then
            Return "<html><head><title>Web logger</title></head><body><h1>Web logger</h1><p>Stations: " &
                   String.Join(", ", Directory.GetFiles(Path.Combine(strFolder, "stations")).Select(Function(f) Path.GetFileNameWithoutExtension(f))) &
                   "</p></body></html>"
        End If
        Select Case strPage
            Case "logdata.php", "sendinfo.php", "remote_command.php", "monitor_profile.php"
                If String.IsNullOrEmpty(strStation) Then Return "ERROR : stationcode missing"
            Case Else
                intStatus = 404
                Return "ERROR : no such page " & strPage
        End Select

        Dim strStationFile As String = Path.GetFileName(strStation) & ".txt"
        SyncLock objLock
            Select Case strPage
                Case "logdata.php"
                    File.AppendAllText(Path.Combine(strFolder, "logdata.txt"), String.Join(vbTab, strStation, myQuery("datetime"),
                                       myQuery("severity"), myQuery("status")) & vbLf)
                    Return "OK : logged"
                Case "sendinfo.php"
                    File.WriteAllLines(Path.Combine(strFolder, "stations", strStationFile), myQuery.AllKeys.Select(Function(k) k & "=" & myQuery(k)))
                    Return "OK : station info stored"
                Case "remote_command.php"
                    Dim strCommandFile As String = Path.Combine(strFolder, "commands", strStationFile)
                    If Not File.Exists(strCommandFile) Then Return "OK : No command"
                    Dim strCommand As String = File.ReadAllText(strCommandFile).Trim()
                    File.Delete(strCommandFile)
                    Return "OK : Command: SET " & strCommand & ";" & vbCrLf
                Case Else ' monitor_profile.php
                    Dim strProfileFile As String = Path.Combine(strFolder, "profiles", strStationFile)
                    If Not File.Exists(strProfileFile) Then Return "OK : No profile held for " & strStation
                    Dim strHeld() As String = File.ReadAllLines(strProfileFile)
                    If strHeld(0).Trim() = myQuery("profilename") And strHeld(1).Trim() = myQuery("profileversion") Then Return "OK : Profile up to date"
                    Return "OK : Profile needs update to " & strHeld(0).Trim() & " version " & strHeld(1).Trim() & ";"
            End Select
        End SyncLock
    End Function

    Private Function SiteFile(ByVal myUrl As Uri, ByRef intStatus As Integer) As Byte()
        Dim strFile As String = Path.Combine(strData, "site", myUrl.Host, myUrl.AbsolutePath.TrimStart("/"c))
        If Directory.Exists(strFile) Then strFile = Path.Combine(strFile, "index.html")
        If File.Exists(strFile) Then Return File.ReadAllBytes(strFile)
        intStatus = 404
        Return Encoding.UTF8.GetBytes("Not found: " & myUrl.ToString())
    End Function

End Module
