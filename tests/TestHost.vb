Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the tests' work on one UI thread, starts the program once as its own start does, and
''' answers the message boxes that the program shows.
''' </summary>
Friend Module TestHost
    Private ReadOnly queue As New BlockingCollection(Of Action)
    Private uiThread As Thread

    ''' <summary>The stand-ins' data folder (stubs/run.sh).</summary>
    Public ReadOnly StubsData As String = If(Environment.GetEnvironmentVariable("STUBS_DATA"), "/tmp/monitor-stubs")
    ''' <summary>The shipped ini and profile, copied beside the program.</summary>
    Public ReadOnly ShippedSettings As String = Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "Settings")
    ''' <summary>The overview box right after the start.</summary>
    Public StartOverview As String

    Public Sub OnUi(ByVal work As Action)
        If Thread.CurrentThread Is uiThread Then
            work()
            Return
        End If
        SyncLock queue
            If uiThread Is Nothing Then
                uiThread = New Thread(Sub()
                                          ' An exception in the work fails its test instead of waiting in a dialog.
                                          Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
                                          For Each queued As Action In queue.GetConsumingEnumerable()
                                              queued()
                                          Next
                                      End Sub)
                uiThread.IsBackground = True
                uiThread.SetApartmentState(ApartmentState.STA)
                uiThread.Start()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            queue.Add(Sub()
                          Try
                              work()
                          Catch ex As Exception
                              failure = ex
                          End Try
                          done.Set()
                      End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Form1 of My.Forms, shown once as My.MyApplication shows it, which runs init_app with the
    ''' shipped ini and profile in the settings folder. Call it on the UI thread.
    ''' </summary>
    Public Function MainForm() As Form1
        Dim myForm As Form1 = Global.Monitor.My.MyProject.Forms.Form1
        If StartOverview Is Nothing Then
            Dim strFolder As String = getAppDataPath()
            Directory.CreateDirectory(strFolder)
            File.Copy(Path.Combine(ShippedSettings, "Monitor.ini"), Path.Combine(strFolder, Application.ProductName & ".ini"), True)
            ShipProfile()
            ' What the start writes is looked for in a new day's log and station record.
            File.Delete(Path.Combine(strFolder, "Monitor_logfile_" & Now.ToString("yyyyMMdd") & ".txt"))
            File.Delete(Path.Combine(StubsData, "weblogger", "stations", "TST01.txt"))
            myForm.Show()
            Application.DoEvents()
            StartOverview = myForm.rtbOverallStatus.Text
            ' The tests run the minute and second ticks themselves, so no tick comes in between.
            myForm.tmrEveryMinute.Enabled = False
            myForm.tmrEverySecond.Enabled = False
        End If
        Return myForm
    End Function

    ''' <summary>Puts the shipped profile into the settings folder.</summary>
    Public Sub ShipProfile()
        File.Copy(Path.Combine(ShippedSettings, "monitor_parameters.txt"), ProfilePath(), True)
    End Sub

    Public Function ProfilePath() As String
        Return Path.Combine(getAppDataPath(), "monitor_parameters.txt")
    End Function

    ''' <summary>
    ''' Runs work on the UI thread and closes each message box it shows; returns their captions and
    ''' texts as "caption: text".
    ''' </summary>
    Public Function Answering(ByVal work As Action) As List(Of String)
        Dim strTexts As New List(Of String)
        OnUi(Sub()
                 Dim closer As New Windows.Forms.Timer With {.Interval = 100}
                 AddHandler closer.Tick, Sub()
                                             For Each myBox As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                                 If myBox.GetType().Name = "MessageBoxForm" Then
                                                     strTexts.Add(myBox.Text & ": " & myBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(myBox))
                                                     myBox.Close()
                                                 End If
                                             Next
                                         End Sub
                 closer.Start()
                 Try
                     work()
                 Finally
                     closer.Dispose()
                 End Try
             End Sub)
        Return strTexts
    End Function

    ''' <summary>Waits up to 20 seconds for a condition that another process makes true.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim myWatch As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If myWatch.Elapsed.TotalSeconds > 20 Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>The web logger stand-in's log records, one a line: station, time, severity, text.</summary>
    Public Function WebRecords() As String()
        Dim strFile As String = Path.Combine(StubsData, "weblogger", "logdata.txt")
        If Not File.Exists(strFile) Then Return {}
        Return File.ReadAllLines(strFile)
    End Function

    Public Function LogText() As String
        Return File.ReadAllText(cThisApp.strLogfileName)
    End Function

    ''' <summary>Runs work on the UI thread and returns what it added to the day's log file.</summary>
    Public Function NewLog(ByVal work As Action) As String
        OnUi(Sub() MainForm())
        Dim intBefore As Integer = LogText().Length
        OnUi(work)
        Return LogText().Substring(intBefore)
    End Function

    ''' <summary>Runs a private event handler of a form, as its control's event would.</summary>
    Public Sub Raise(ByVal myForm As Form, ByVal strHandler As String)
        myForm.GetType().GetMethod(strHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(myForm, {myForm, EventArgs.Empty})
    End Sub
End Module
