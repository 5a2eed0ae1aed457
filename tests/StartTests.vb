''' <summary>
''' The program's start and the items of Form1's menus that need no settings of their own.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_ShowsStationProfileAndWebStatus_AndLogsTheStart()
        OnUi(Sub()
                 Dim myForm As Form1 = MainForm()
                 ' StartOverview was captured once right after the first show, so these checks see
                 ' the start's output even if later tests change the box.
                 Assert.Contains("stationname 'TST01'", StartOverview)
                 Assert.Contains("ProfileName=Station Version 1.0", StartOverview)
                 Assert.Contains("5 monitors", StartOverview)
                 ' The expected status must match the program's own text exactly, spelling
                 ' included.
                 Assert.Equal("websend succesfull", myForm.ToolStripStatusLabel2.Text)
                 Assert.Equal(cThisApp.strTitle, myForm.Text)
                 ' MainForm deleted the day's log before the first show, so the start and OS lines
                 ' found here were written by this run's start.
                 Dim strLog As String = LogText()
                 Assert.Contains("App " & cThisApp.strTitle & " started, using https://", strLog)
                 Assert.Contains(" OS : OS Fullname: ", strLog)
             End Sub)
    End Sub

    <Fact>
    Public Sub StartAtLogon_AddsThenRemovesTheRunValue_AndTheCheckMarkFollows()
        OnUi(Sub()
                 Dim myItem As ToolStripMenuItem = MainForm().StartAtLogonToolStripMenuItem
                 Dim blnWasOn As Boolean = myItem.Checked
                 Try
                     RemoveRunAtStartup()
                     myItem.Checked = False
                     myItem.PerformClick()
                     Assert.True(myItem.Checked)
                     ' The Run value is the executable path followed by the argument "Boot".
                     Assert.Equal(Application.ExecutablePath & " Boot", RunAtStartup())
                     myItem.PerformClick()
                     Assert.False(myItem.Checked)
                     Assert.Null(RunAtStartup())
                 Finally
                     ' If the item was on before the test, one more click turns it back on,
                     ' leaving the setting as it was found.
                     If blnWasOn Then myItem.PerformClick()
                 End Try
             End Sub)
    End Sub

    <Fact>
    Public Sub InformationItems_ShowProblemSolvingTimeZoneAndWebInfo()
        Dim myForm As Form1 = Nothing
        ' MainForm is fetched on the UI thread first. Answering then runs the three clicks there
        ' and collects one box per click, in click order.
        OnUi(Sub() myForm = MainForm())
        Dim strTexts As List(Of String) = Answering(Sub()
                                                        myForm.ProbleemoplosingsinformatieToolStripMenuItem.PerformClick()
                                                        myForm.UTCToolStripMenuItem.PerformClick()
                                                        myForm.WebInfoToolStripMenuItem.PerformClick()
                                                    End Sub)
        Assert.Equal(3, strTexts.Count)
        Assert.StartsWith(cThisApp.strTitle & " Probleemoplossingsinformatie: Operating System = ", strTexts(0))
        Assert.Contains("App Data Path = " & cThisApp.strAppDataPath & vbCrLf & "Configuration file = " & cThisApp.strIniFilePath, strTexts(0))
        ' The expected text is built from the same helpers the program uses, so it follows the
        ' machine's zone and DST state.
        Assert.Equal("Timezone information: Name " & Name_Timezone() & vbCrLf & "DST " & Is_DST() & vbCrLf &
                     "UTC offset(seconds): " & UTC_Offset_seconds(), strTexts(1))
        Assert.StartsWith(cThisApp.strTitle & ": Status text= websend succesfull" & vbCrLf & "Register : OK : station info stored", strTexts(2))
        ' The expected send and failure counts are read after the clicks, from the same
        ' InternetStatus fields the box reports.
        Assert.Contains("HTTPS Send : " & InternetStatus.intHTTPSend & ", Failed : " & InternetStatus.intHTTPFailed, strTexts(2))
    End Sub

    <Fact>
    Public Sub OpenFolderItems_StartExplorerWithTheFolder()
        Dim strRecord As String = Path.Combine(StubsData, "explorer.txt")
        ' The record is deleted first, so the two lines waited for come from these two clicks.
        File.Delete(strRecord)
        OnUi(Sub()
                 MainForm().OpenLogfileFolderToolStripMenuItem.PerformClick()
                 MainForm().OpenSettingsFolderToolStripMenuItem.PerformClick()
             End Sub)
        Assert.True(WaitFor(Function() File.Exists(strRecord) AndAlso File.ReadAllLines(strRecord).Length = 2))
        ' Both lines end with the log file folder, so the settings item opens that same folder.
        Assert.All(File.ReadAllLines(strRecord), Sub(strLine) Assert.EndsWith(" " & cThisApp.strLogfileFolder, strLine))
    End Sub

End Class
