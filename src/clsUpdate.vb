Option Explicit On

Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem

''' <summary>
''' Checks a published version against the installed executable, downloads an installer and restarts
''' the application. It runs in two roles: from inside the application (Process, InstallerSetupApp)
''' and from the separate updater (InstallerSetupUpdater), which share one INI file in the temp
''' directory. Errors are not thrown to the caller; a failing step clears SanityCheck and sets
''' ErrorMessage, and many later steps return early while SanityCheck is False, so callers should
''' test SanityCheck after each call.
''' </summary>
Public Class clsUpdate

    Public Enum UpdateStates
        Initialize
        SetAppPath
        DetermineVersion
        SetURL
        TestNetwork
        DownloadInfo
        DetermineInstaller
        UpgradeAvailable
        UserNotified
        UserAproved
        UpdateDownloaded
        InstallerStarted
    End Enum

    ''' <summary>
    ''' Installed parts come from the executable's product version, Released parts are parsed from
    ''' the Available_Version entry, and the str fields are copied as text from the application's
    ''' section of the info INI.
    ''' </summary>
    Private Structure AppInfo_Struct
        Dim InstalledMajor As Int32
        Dim InstalledMinor As Int32
        Dim InstalledBuild As Int32
        Dim InstalledRevision As Int32
        Dim InstallPath As String
        Dim AppFolder As String
        Dim ReleasedMajor As Int32
        Dim ReleasedMinor As Int32
        Dim ReleasedBuild As Int32
        Dim ReleasedRevision As Int32
        Dim strOnlineInfo As String
        Dim strVersionStoredIn As String
        Dim strRegKey As String
        Dim strRegSubKey As String
        Dim strVersionKey As String
        Dim strUninstall As String
        Dim AppName As String 'Extracted from AppPath
        Dim strInstallFile As String
        Dim strDownloadPath As String
        Dim strDescription As String
        Dim strCopyright As String
        Dim strDownloadSize As String
        Dim strReleased As String
        Dim blnUpdating As Boolean
    End Structure

    ''' <summary>
    ''' Interval lengths in seconds used by checkInterval: 604800 is 7 × 86400, and the month,
    ''' three-month, six-month and year values count 31, 93, 186 and 372 days of 86400 seconds.
    ''' </summary>
    Public Const SECONDS_1WEEK = 604800
    Public Const SECONDS_2WEEKS = 1209600
    Public Const SECONDS_1MONTH = 2678400
    Public Const SECONDS_3MONTHS = 8035200
    Public Const SECONDS_6MONTHS = 16070400
    Public Const SECONDS_1YEAR = 32140800

    Private CompletedState As Int32

    ''' <summary>
    ''' Holds a SETUP section with CheckInterval and LastChecked, read by getIntervalSettings and
    ''' written by setLastChecked.
    ''' </summary>
    Private c_strUpdaterINIfile As String 'Name of INI file with app data for updater
    ''' <summary>
    ''' One path serves as the download target for the online info file and as the local store
    ''' written by UpdateINI and UpdaterUpdateINI and read by both read_apps_ini methods; it is set
    ''' only in the constructor.
    ''' </summary>
    Private c_strAppInfoFile As String 'Name of INI file with app data for updater
    Private c_strUpdateInfo As String 'Filename for update info from downloadsite
    Private c_intWebRetries As Int32 'Number of times an attempt was made to download file
    Private c_strConnectionError As String 'Last error message from download routine
    Private c_strDepotPath As String 'What ever comes into mind
    Private c_strURL As String 'URL of software download site
    Private c_blnNetworkAvailable As Boolean 'Network available?
    Private c_blnUpdateAvailable As Boolean 'Update available?
    Private c_FullAppPath As String 'Full path to application
    Private c_Interactive As Boolean 'Updater is interactive, el OK to start install or not
    Private c_AppInfo As AppInfo_Struct 'Record holding app and version info
    Private c_FullInstallerPath As String 'Full path to downloaded installer download dir
    ''' <summary>
    ''' Latched error flag: only the field initializer and the constructor set it to True, so once a
    ''' step fails it stays False for the life of the object.
    ''' </summary>
    Private c_blnSanityCheck As Boolean = True 'False if something goes wrong
    Private c_ErrorMessage As String = "" 'Error message if SanityCheck -> False
    Private c_blnNeedToCheck As Boolean 'Is it time to check for updates?
    ''' <summary>
    ''' Seconds since 1 January 1970, computed by DateDiff against local Now.
    ''' </summary>
    Private c_lngLastChecked As Long 'Time since last completed successful update check
    ''' <summary>
    ''' One of the interval names matched in checkInterval, such as "1 week".
    ''' </summary>
    Private c_DefaultCheckInterval As String 'Shortest interval for version checking
    Private c_ProcessName As String 'Process name of calling application
    Private c_LocalSetupPath As String 'full path to setup exec file for calling apptication
    Private c_LocalSetupOptions As String 'Options to be given during install
    Private c_TempDir As String 'Temporary directory
    Private c_AppDownloadURL As String 'ProductDownloadURL, Path to download new version installer
    Private c_AppInstallPath As String 'Install path for app requiring update
    Private c_AppVersionReleased As String 'Release number of most recent release
    Private c_LastCheckedUsed As Boolean = False 'Should the datum last checked be used?
    Private c_strUpdaterMode As String = "UPDATER" 'States what mode the class is running in
    Private c_blnUpdating As Boolean 'true if only find version, false if should find install path and version

    Public Sub Update()

    End Sub

    'Check if network is present
    Private Sub NetworkAvailable()
        ' Starts pessimistic so the flag stays False when no adapter reports availability.
        c_blnNetworkAvailable = False  'Signal that network is NOT available
        'test if a network connection card is available
        If My.Computer.Network.IsAvailable Then
            'check if it operational, if not, check if wifi is in use
            If InternetAvailable() Then
                'OK, continue
                c_blnNetworkAvailable = True
            Else 'Lan not available, so now try wifi
                c_blnNetworkAvailable = False
            End If
        End If
    End Sub

    'Return true if internet is available, hopefully ;-)
    Private Function InternetAvailable() As Boolean
        ' Internet access is judged by whether a download of a fixed web page into the temp
        ' directory completes; any exception counts as no access.
        Dim blnOK As Boolean = True

        'test if internet works, by downlading a webpage:
        Dim sourceUrl As String = "http://www.google.com"
        Try
            Dim wc = New System.Net.WebClient()
            wc.DownloadFile(sourceUrl, c_TempDir + "\" + "TestInternet.txt")
        Catch ex As Net.HttpListenerException
            ' A failed test also clears SanityCheck, so it blocks later guarded steps even when
            ' the caller only wanted the boolean.
            c_blnSanityCheck = False
            c_ErrorMessage = "Error accessing the Internet - " + ex.Message
            blnOK = False
        Catch ex As Exception
            c_blnSanityCheck = False
            c_ErrorMessage = "Error accessing the Internet - " + ex.Message
            blnOK = False
        End Try
        Return blnOK

    End Function

    ''' <summary>
    ''' Reads the product version parts, not the file version parts, of the executable at AppPath; a
    ''' missing or unreadable file clears SanityCheck and leaves the Installed values as they were.
    ''' </summary>
    Private Sub GetVersionFromExe()
        Try
            Dim myVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(c_FullAppPath)
            c_AppInfo.InstalledMajor = myVersionInfo.ProductMajorPart
            c_AppInfo.InstalledMinor = myVersionInfo.ProductMinorPart
            c_AppInfo.InstalledBuild = myVersionInfo.ProductBuildPart
            c_AppInfo.InstalledRevision = myVersionInfo.ProductPrivatePart
        Catch Exp As Exception
            c_blnSanityCheck = False
            c_ErrorMessage = "Error getting version from file. " + Exp.Message
        End Try
    End Sub

    Public ReadOnly Property VersionString() As String
        Get
            Return c_AppInfo.InstalledMajor & "." & c_AppInfo.InstalledMinor & "." & c_AppInfo.InstalledBuild & "." & c_AppInfo.InstalledRevision
        End Get
    End Property

    Public ReadOnly Property ReleasedVersionString() As String
        Get
            Return c_AppInfo.ReleasedMajor & "." & c_AppInfo.ReleasedMinor & "." & c_AppInfo.ReleasedBuild & "." & c_AppInfo.ReleasedRevision
        End Get
    End Property

    Public ReadOnly Property Updating() As Boolean
        Get
            Return c_blnUpdating
        End Get
    End Property

    ''' <summary>
    ''' Updater-side setup, which needs AppName set beforehand, because both INI readers look up the
    ''' section "Application_" plus that name in the locally stored info file.
    ''' </summary>
    Public Sub InstallerSetupUpdater()
        read_apps_ini() 'Extract values from apps.ini
        ' Runs second so the InstallPath, UpdateURL and ProcessName written by UpdateINI on the
        ' application side are in place for the checks below.
        read_apps_ini_extra() 'Get application specific data

        ' The constructor sets the name to "Undefined", so this check only trips when the caller
        ' has set it to an empty string.
        If c_AppInfo.AppName = "" Then
            c_blnSanityCheck = False
            c_ErrorMessage = "Appname undefined"
            Return
        End If


        ' An empty InstallPath is taken as a fresh install, so no version is read from an existing
        ' executable.
        If c_AppInfo.InstallPath = "" Then
            c_blnUpdating = False 'Start without updating
        Else
            c_blnUpdating = True 'Start with updating
        End If

        If c_strURL = "" Then
            c_blnSanityCheck = False
            c_ErrorMessage = "Required data missing. No data updated by application"
            Return
        End If

        If c_blnUpdating Then
            GetVersionFromExe()
        End If

        ' With base URL "base", DownloadPath "apps" and InstallFile "setup.exe" this gives
        ' "base/apps/setup.exe", or "base/setup.exe" when DownloadPath is empty; the local copy
        ' keeps the same file name in the temp dir.
        c_AppDownloadURL = c_strURL
        If c_AppInfo.strDownloadPath <> "" Then
            c_AppDownloadURL = c_AppDownloadURL & "/" & c_AppInfo.strDownloadPath
        End If
        c_AppDownloadURL = c_AppDownloadURL & "/" & c_AppInfo.strInstallFile
        c_LocalSetupPath = c_TempDir & "\" & c_AppInfo.strInstallFile

        'Set install options
        If c_AppInfo.InstallPath <> "" Then
            c_LocalSetupOptions = "/VERYSILENT /DIR=" & c_AppInfo.InstallPath
        Else
            c_LocalSetupOptions = "/VERYSILENT"
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Application-side variant: derives name and folder from AppPath as Process does, always reads
    ''' the installed version, and builds /SILENT options where the updater side uses /VERYSILENT.
    ''' </summary>
    Public Sub InstallerSetupApp()
        c_AppInfo.AppName = System.IO.Path.GetFileNameWithoutExtension(c_FullAppPath)
        c_AppInfo.AppFolder = System.IO.Path.GetDirectoryName(c_FullAppPath)
        ' This default is the running executable's folder, but read_apps_ini_extra below replaces
        ' it with the stored InstallPath entry, which is empty when the key is missing.
        c_AppInfo.InstallPath = c_AppInfo.AppFolder

        read_apps_ini() 'Extract values from apps.ini
        read_apps_ini_extra() 'Get application specific data

        If c_strURL = "" Then
            c_blnSanityCheck = False
            c_ErrorMessage = "Required data missing. No data updated by application"
            Return
        End If

        GetVersionFromExe()

        c_AppDownloadURL = c_strURL
        If c_AppInfo.strDownloadPath <> "" Then
            c_AppDownloadURL = c_AppDownloadURL & "/" & c_AppInfo.strDownloadPath
        End If
        c_AppDownloadURL = c_AppDownloadURL & "/" & c_AppInfo.strInstallFile
        c_LocalSetupPath = c_TempDir & "\" & c_AppInfo.strInstallFile

        'Set install options
        If c_AppInfo.InstallPath <> "" Then
            c_LocalSetupOptions = "/SILENT /DIR=" & c_AppInfo.InstallPath
        Else
            c_LocalSetupOptions = "/SILENT"
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Uses the URL and local path prepared by one of the InstallerSetup methods, so one of them
    ''' must run first; a failed download clears SanityCheck.
    ''' </summary>
    Public Sub DownloadInstallFile()
        CopyURLToFile(c_AppDownloadURL, c_LocalSetupPath, "1000")
    End Sub

    ''' <summary>
    ''' Kills every running process whose name matches ProcessName, as read by read_apps_ini_extra
    ''' or set by UpdateINI.
    ''' </summary>
    Public Sub StopApplication()
        proc_stop(c_ProcessName)
    End Sub

    Public Sub InstallApplication()
        'do the install
        If Not c_blnSanityCheck Then Exit Sub
        ' Replaces the options built by the InstallerSetup methods with /SILENT and a quoted /DIR
        ' built from c_AppInstallPath.
        c_LocalSetupOptions = "/SILENT /DIR=""" + c_AppInstallPath + """"
        ' Blocks until the installer exits, so StartApplication can be called right after.
        ExecuteAndWait(c_LocalSetupPath, c_LocalSetupOptions)
    End Sub

    Public Sub StartApplication()
        If Not c_blnSanityCheck Then Exit Sub
        'Restart program
        wait(5000) 'pause 5 sec
        ' Restarts the executable at AppPath with its own folder as working directory.
        proc_start(c_FullAppPath, c_AppInfo.AppFolder)
    End Sub

    ''' <summary>
    ''' Pauses for interval milliseconds while calling Application.DoEvents in a busy loop, so a
    ''' Windows Forms message loop keeps running; the CPU stays busy for the whole wait.
    ''' </summary>
    Public Sub wait(ByVal interval As Integer)
        Dim sw As New Stopwatch
        sw.Start()
        Do While sw.ElapsedMilliseconds < interval
            Application.DoEvents()
        Loop
        sw.Stop()
    End Sub

    Private Sub proc_stop(ByVal strProcessName As String)
        Dim processlist() As System.Diagnostics.Process
        Dim theprocess As System.Diagnostics.Process

        If Not c_blnSanityCheck Then Exit Sub

        processlist = System.Diagnostics.Process.GetProcessesByName(strProcessName) 'Get entire list of processes

        ' Kill is called on each match without a handler, so a process that cannot be ended raises
        ' an exception to the caller.
        For Each theprocess In processlist
            theprocess.Kill()
        Next

    End Sub

    'Start program in given working directory
    Public Sub proc_start(ByVal strProgramName As String, ByVal strWorkDir As String)
        If Not c_blnSanityCheck Then Exit Sub
        Dim objProc As New System.Diagnostics.Process

        Try
            ' With UseShellExecute False, FileName must name an executable directly; documents or
            ' URLs cannot be opened this way.
            objProc.StartInfo.UseShellExecute = False
            objProc.StartInfo.FileName = strProgramName
            objProc.StartInfo.CreateNoWindow = False
            objProc.StartInfo.WorkingDirectory = strWorkDir
            objProc.Start()
        Catch ex As Exception
            c_blnSanityCheck = False
            c_ErrorMessage = "Could not start process " + strProgramName + vbCrLf + _
                "reason : " + ex.Message
        End Try

    End Sub

    Private Function VersionCheck() As String
        Dim strResult As String = "Undetermined"

        ' A major part of -1 is treated as not installed before any comparison.
        If c_AppInfo.InstalledMajor = -1 Then
            strResult = "Absent, not installed"
        ElseIf c_AppInfo.ReleasedMajor > c_AppInfo.InstalledMajor Then
            strResult = "Older, on Major"
        ElseIf c_AppInfo.ReleasedMajor = c_AppInfo.InstalledMajor Then
            If c_AppInfo.ReleasedMinor > c_AppInfo.InstalledMinor Then
                strResult = "Older, on Minor"
            ElseIf c_AppInfo.ReleasedMinor = c_AppInfo.InstalledMinor Then
                If c_AppInfo.ReleasedBuild > c_AppInfo.InstalledBuild Then
                    strResult = "Older, on Build"
                ElseIf c_AppInfo.ReleasedBuild = c_AppInfo.InstalledBuild Then
                    If c_AppInfo.ReleasedRevision > c_AppInfo.InstalledRevision Then
                        strResult = "Older, on Revision"
                    ElseIf c_AppInfo.ReleasedRevision = c_AppInfo.InstalledRevision Then
                        strResult = "Equal"
                    Else
                        strResult = "Newer, on Revision"
                    End If
                Else
                    strResult = "Newer, on Build"
                End If
            Else
                strResult = "Newer, on Minor"
            End If
        Else
            strResult = "Newer, on Major"
        End If

        Return strResult
    End Function

    'Returns true if no updates is needed
    Private Function isUpToDate() As Boolean
        Dim blnUpToDate As Boolean = False

        If c_AppInfo.InstalledMajor = -1 Then
            blnUpToDate = False
        ElseIf c_AppInfo.ReleasedMajor > c_AppInfo.InstalledMajor Then
            blnUpToDate = False
        ElseIf c_AppInfo.ReleasedMajor = c_AppInfo.InstalledMajor Then
            If c_AppInfo.ReleasedMinor > c_AppInfo.InstalledMinor Then
                blnUpToDate = False
            ElseIf c_AppInfo.ReleasedMinor = c_AppInfo.InstalledMinor Then
                If c_AppInfo.ReleasedBuild > c_AppInfo.InstalledBuild Then
                    blnUpToDate = False
                ElseIf c_AppInfo.ReleasedBuild = c_AppInfo.InstalledBuild Then
                    If c_AppInfo.ReleasedRevision > c_AppInfo.InstalledRevision Then
                        blnUpToDate = False
                    Else
                        blnUpToDate = True
                    End If
                Else
                    blnUpToDate = True
                End If
            Else
                blnUpToDate = True
            End If
        Else
            blnUpToDate = True
        End If

        Return blnUpToDate
    End Function

    ''' <summary>
    ''' Reads per-installation values from the same section read_apps_ini uses; missing keys become
    ''' empty strings, so an absent UpdateURL later stops both InstallerSetup methods.
    ''' </summary>
    Public Sub read_apps_ini_extra()
        Dim ConfFile As New IniFile(c_strAppInfoFile)
        Dim strSection As String

        If Not c_blnSanityCheck Then Exit Sub

        If Not My.Computer.FileSystem.FileExists(c_strAppInfoFile) Then
            c_blnSanityCheck = False
            c_ErrorMessage = "Application information file not found."
            Return
        End If
        'Application info might have changed since file was downloaded.
        'So now get some app specific info
        strSection = "Application_" & c_AppInfo.AppName
        c_AppInfo.InstallPath = ConfFile.GetString(strSection, "InstallPath", "")
        c_strURL = ConfFile.GetString(strSection, "UpdateURL", "")
        c_ProcessName = ConfFile.GetString(strSection, "ProcessName", "")

        Exit Sub
    End Sub

    'Sets SanityCheck to false if no valid info was obtained
    Public Sub read_apps_ini()
        Dim ConfFile As New IniFile(c_strAppInfoFile)
        Dim strKey As String
        Dim strSection As String
        Dim strVersions() As String

        ' Does nothing once SanityCheck is False, so after an earlier failure all release fields
        ' keep their previous values.
        If Not c_blnSanityCheck Then Exit Sub

        If Not My.Computer.FileSystem.FileExists(c_strAppInfoFile) Then
            c_blnSanityCheck = False
            c_ErrorMessage = "Application information file not found."
            Return
        End If

        'A general file with info for all apps is available.
        'readout info for this app
        strSection = "Application_" & c_AppInfo.AppName

        'Check if available version is found
        strKey = ConfFile.GetString(strSection, "Name", "")
        ' A section without a Name key is treated as the application not being listed.
        If strKey = "" Then
            c_blnSanityCheck = False
            c_ErrorMessage = "No info found application information file."
            Exit Sub
        End If

        c_AppInfo.strDescription = ConfFile.GetString(strSection, "Description", "")
        c_AppInfo.strCopyright = ConfFile.GetString(strSection, "Copyright", "")
        c_AppInfo.strDownloadPath = ConfFile.GetString(strSection, "DownloadPath", "")
        c_AppInfo.strInstallFile = ConfFile.GetString(strSection, "InstallFile", "")
        c_AppInfo.strDownloadSize = ConfFile.GetString(strSection, "Downloadsize", "")
        c_AppInfo.strReleased = ConfFile.GetString(strSection, "Available_Version", "")
        strVersions = Split(c_AppInfo.strReleased, ".")
        System.Diagnostics.Debug.Print("App " + c_AppInfo.AppName + ", avail version " + c_AppInfo.strReleased + ", count " + strVersions.Count.ToString)
        Select Case strVersions.Count
            Case 3
                c_AppInfo.ReleasedMajor = strVersions(0)
                c_AppInfo.ReleasedMinor = strVersions(1)
                c_AppInfo.ReleasedBuild = strVersions(2)
                c_AppInfo.ReleasedRevision = 0
            Case 4
                c_AppInfo.ReleasedMajor = strVersions(0)
                c_AppInfo.ReleasedMinor = strVersions(1)
                c_AppInfo.ReleasedBuild = strVersions(2)
                c_AppInfo.ReleasedRevision = strVersions(3)
            Case Else
                c_blnSanityCheck = False
                c_ErrorMessage = "invalid version " + c_AppInfo.strReleased + " found for Application " + c_AppInfo.AppName + "in application definition file"
        End Select
        ' These entries are read even after an invalid version has cleared SanityCheck.
        c_AppInfo.strOnlineInfo = ConfFile.GetString(strSection, "OnlineInfo", "")
        c_AppInfo.strVersionStoredIn = ConfFile.GetString(strSection, "VersionStoredIn", "File")
        c_AppInfo.strRegKey = ConfFile.GetString(strSection, "RegistryKey", "")
        c_AppInfo.strRegSubKey = ConfFile.GetString(strSection, "RegistrySubKey", "")
        c_AppInfo.strVersionKey = ConfFile.GetString(strSection, "VersionRegistrySubKey", "")
        c_AppInfo.strUninstall = ConfFile.GetString(strSection, "Uninstaller", "")

    End Sub

    ''' <summary>
    ''' Starts the program and returns at once without waiting; Process uses it to launch the
    ''' downloaded installer.
    ''' </summary>
    Private Sub ExecuteAndReturn(ByVal strProgram As String, ByVal strArguments As String)
        Try
            Dim oProcInfo As New Diagnostics.ProcessStartInfo
            oProcInfo.FileName = strProgram
            oProcInfo.Arguments = strArguments
            oProcInfo.WindowStyle = ProcessWindowStyle.Normal
            System.Diagnostics.Process.Start(oProcInfo)

        Catch ex As Exception
            c_blnSanityCheck = False
            c_ErrorMessage = "Could not start process " + strProgram + vbCrLf + _
                "reason : " + ex.Message
        End Try
        Exit Sub

    End Sub

    ''' <summary>
    ''' Waits until the started program exits and then releases the Process handle; the calling
    ''' thread is blocked that whole time and no messages are pumped.
    ''' </summary>
    Private Sub ExecuteAndWait(ByVal ProcessPath As String, ByVal strArguments As String)
        Dim MyProcess As System.Diagnostics.Process

        Try
            MyProcess = New System.Diagnostics.Process()
            MyProcess.StartInfo.FileName = ProcessPath
            MyProcess.StartInfo.Arguments = strArguments
            MyProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            MyProcess.Start()
            MyProcess.WaitForExit()
            MyProcess.Close()
        Catch ex As Exception
            c_blnSanityCheck = False
            c_ErrorMessage = "Could not start process " + ProcessPath + vbCrLf + _
                "reason : " + ex.Message
        End Try
        Exit Sub
    End Sub

    'Download INI file with app info from web to temporary dir:
    Public Sub Process()
        Dim strText As String

        ' Application-side check, which needs AppPath and DownloadURL set beforehand: reads the
        ' installed version, tests the network, downloads the info file and compares versions.
        ' When a newer release exists, it prepares the INI and launches the downloaded installer
        ' with AppPath as its argument.
        If Not c_blnSanityCheck Then Exit Sub

        If c_FullAppPath = "" Then
            c_blnSanityCheck = False
            c_ErrorMessage = "AppPath not defined"
            Exit Sub
        End If

        ' The name without extension selects the INI section, so a path ending in "Tool.exe" gives
        ' the name "Tool" and the section "Application_Tool".
        c_AppInfo.AppName = System.IO.Path.GetFileNameWithoutExtension(c_FullAppPath)
        c_AppInfo.AppFolder = System.IO.Path.GetDirectoryName(c_FullAppPath)
        c_AppInfo.InstallPath = c_AppInfo.AppFolder

        GetVersionFromExe()
        If Not c_blnSanityCheck Then Return

        If c_strURL = "" Then
            c_blnSanityCheck = False
            c_ErrorMessage = "URL of software download site not defined"
            Exit Sub
        End If
        'Test for internet connection
        NetworkAvailable() 'Check internet connection
        If Not c_blnNetworkAvailable Then
            'no network availaible, set alarm and retun with error
            c_blnSanityCheck = False
            c_ErrorMessage = "No network available"
            Exit Sub
        End If

        'Get info from online info file
        CopyURLToFile(c_strURL + "/update_info3.txt", c_strAppInfoFile, "10000") 'must be in parameters
        If Not c_blnSanityCheck Then Return

        read_apps_ini() 'Extract values from apps.ini
        If Not c_blnSanityCheck Then Return

        ' The check time is recorded only when c_LastCheckedUsed is True; the constructor sets it
        ' False and no member of this class changes it.
        If c_LastCheckedUsed Then
            c_lngLastChecked = DateDiff("s", CDate("1/1/1970"), Now)
            setLastChecked()
        End If

        'OK check version here
        'Check if an update to the available version is required
        If isUpToDate() Then
            'No updates needed
            c_blnUpdateAvailable = False
        Else
            c_blnUpdateAvailable = True
            strText = VersionCheck()
            System.Diagnostics.Debug.Print("Version check : " + strText)
            ' Writes InstallPath, UpdateURL and this process's name into the freshly downloaded
            ' info file so the updater run can read them back through read_apps_ini_extra.
            UpdateINI()
            ' The installer is always fetched as installer.exe under DownloadURL and saved as
            ' Installer.exe in the temp dir.
            CopyURLToFile(c_strURL + "/installer.exe", c_FullInstallerPath, "10000") 'download setup file to local dir
            If Not c_blnSanityCheck Then
                ' Error boxes on this path are shown whatever the Interactive setting is.
                MsgBox("An error occurred: " + vbCrLf + c_ErrorMessage, MsgBoxStyle.OkOnly, "Manual check for update")
                Exit Sub
            End If
            ' The application's path is the installer's whole argument string; this call returns
            ' without waiting for it.
            ExecuteAndReturn(c_FullInstallerPath, c_FullAppPath) 'Start updater program
            If Not c_blnSanityCheck Then
                MsgBox("An error occurred: " + vbCrLf + c_ErrorMessage, MsgBoxStyle.OkOnly, "Manual check for update")
            End If
        End If

        'No updates available
        If Not c_blnUpdateAvailable And c_Interactive Then
            MsgBox("No update available", MsgBoxStyle.OkOnly, c_AppInfo.AppName + ", manual check for update")
        End If

    End Sub

    'Update ini file according to app info
    Public Sub UpdateINI()
        ' Writes into the application's section of the info file; these three keys are the ones
        ' read_apps_ini_extra reads back.
        Dim ConfFile As New IniFile(c_strAppInfoFile)
        Dim strSection As String
        Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess

        'Get process name

        System.Diagnostics.Debug.Print("Current Process " + proc.ProcessName)
        ' ProcessName becomes the current process's name, which proc_stop later uses to end the
        ' application before installing.
        c_ProcessName = proc.ProcessName

        strSection = "Application_" + c_AppInfo.AppName
        ConfFile.WriteString(strSection, "InstallPath", c_AppInfo.InstallPath)
        ConfFile.WriteString(strSection, "UpdateURL", c_strURL)
        ConfFile.WriteString(strSection, "ProcessName", c_ProcessName)

    End Sub
    ''' <summary>
    ''' Updater-side counterpart that writes caller-supplied values into the same three keys, with
    ''' ProcessName left empty.
    ''' </summary>
    Public Sub UpdaterUpdateINI(ByVal strAppname As String, _
                        ByVal strURL As String, _
                        ByVal strInstallPath As String)
        Dim ConfFile As New IniFile(c_strAppInfoFile)
        Dim strSection As String

        strSection = "Application_" + strAppname
        ConfFile.WriteString(strSection, "InstallPath", strInstallPath)
        ConfFile.WriteString(strSection, "UpdateURL", strURL)
        ConfFile.WriteString(strSection, "ProcessName", "")

    End Sub

    Public ReadOnly Property UpdateAvailable() As Boolean
        Get
            Return c_blnUpdateAvailable
        End Get
    End Property

    'Copy file from WEB to local file
    Private Function CopyURLToFile(ByVal strURL As String, ByVal Filename As String, ByVal strDownloadSize As String) As Boolean
        'Downlad URL to file
        Dim blnOK As Boolean = True
        ' The download overwrites the target file; any exception clears SanityCheck, puts the URL
        ' into ErrorMessage and makes the function return False.
        Try
            Dim wc = New System.Net.WebClient()
            wc.DownloadFile(strURL, Filename)
        Catch ex As Net.HttpListenerException
            c_blnSanityCheck = False
            c_ErrorMessage = "Error accessing " + strURL + vbCrLf + " - " + ex.Message
            blnOK = False
        Catch ex As Exception
            c_blnSanityCheck = False
            c_ErrorMessage = "Error accessing " + strURL + vbCrLf + " - " + ex.Message
            blnOK = False
        End Try
        Return blnOK
    End Function

    ''' <summary>
    ''' Resets all state and prepares a private folder under the system temp path; the info INI and
    ''' the installer both live there.
    ''' </summary>
    Public Sub New()

        c_blnSanityCheck = True
        c_ErrorMessage = ""
        c_strURL = ""
        c_blnUpdateAvailable = False
        c_LastCheckedUsed = False 'Default to not use set time between checks
        c_FullAppPath = ""
        c_FullInstallerPath = ""
        c_strUpdaterMode = "UPDATER" 'default mode is "UPDATER"
        c_AppInfo.AppName = "Undefined"
        c_blnUpdating = False
        c_Interactive = False

        'Get temp dir
        c_TempDir = System.IO.Path.GetTempPath() + "_VELSAVIO_Updater_"
        'Create temp dir
        Try
            ' CreateDirectory also succeeds when the folder already exists, so repeated runs reuse
            ' it.
            My.Computer.FileSystem.CreateDirectory(c_TempDir)
        Catch ex As Exception
            'If no temp dir we are in trouble, but try general temp dir
            c_TempDir = System.IO.Path.GetTempPath()
            ' GetTempPath ends with a backslash; trimming it leaves c_TempDir without a trailing
            ' separator in both branches, which matches the "\" added when file paths are built.
            c_TempDir = c_TempDir.Substring(0, c_TempDir.LastIndexOf("\"))
        End Try

        c_strAppInfoFile = c_TempDir + "\" + "_VELSAVIO_Updater_AppInfo.INI"
        c_FullInstallerPath = c_TempDir + "\" + "Installer.exe"

    End Sub

    Public ReadOnly Property TempDir() As String
        Get
            Return c_TempDir
        End Get
    End Property

    'Find out if class is running in APP or Update mode
    Public Property UpdaterMode() As String
        Get
            Return c_strUpdaterMode
        End Get
        Set(ByVal Value As String)
            ' The value is stored even when invalid; only "APP" and "UPDATER" pass, compared
            ' case-sensitively under the default binary compare, and any other value clears
            ' SanityCheck.
            c_strUpdaterMode = Value
            Select Case c_strUpdaterMode
                Case "APP"
                Case "UPDATER"
                Case Else
                    c_blnSanityCheck = False
                    c_ErrorMessage = "Invalid Mode" + c_strUpdaterMode
            End Select
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return c_FullAppPath
        End Get
        Set(ByVal Value As String)
            c_FullAppPath = Value
        End Set
    End Property

    Public Property Interactive() As Boolean
        Get
            Return c_Interactive
        End Get
        Set(ByVal Value As Boolean)
            c_Interactive = Value
        End Set
    End Property

    Public Property UpdaterINIfile() As String
        Get
            Return c_strUpdaterINIfile
        End Get
        Set(ByVal Value As String)
            c_strUpdaterINIfile = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads SETUP from UpdaterINIfile and applies checkInterval; getIntervalSettings returns True
    ''' on every path, so the result always comes from checkInterval.
    ''' </summary>
    Public ReadOnly Property UpdateCheckRequired() As Boolean
        Get
            Dim needToCheck = False

            'Get data about last check from INI file
            If getIntervalSettings() Then
                needToCheck = checkInterval()
            End If

            Return needToCheck

        End Get
    End Property

    Private Function getIntervalSettings() As Boolean
        'Get settings from INI file

        Dim ConfFile As New IniFile(c_strUpdaterINIfile)
        Dim strSection As String = "SETUP"

        Try
            ' Missing keys give "1 week" and the fallback LastChecked value; a read failure clears
            ' SanityCheck.
            c_DefaultCheckInterval = ConfFile.GetString(strSection, "CheckInterval", "1 week")
            c_lngLastChecked = ConfFile.GetInteger(strSection, "LastChecked", 4711)
        Catch ex As Exception
            c_blnSanityCheck = False
            c_ErrorMessage = "failed in getIntervalSettings"
        End Try

        Return True

    End Function

    Private Sub setLastChecked()
        'write time of check to INI file

        Dim ConfFile As New IniFile(c_strUpdaterINIfile)

        ' Seconds since 1 January 1970 from local time; CInt below narrows the Long to Int32 for
        ' WriteInteger.
        c_lngLastChecked = DateDiff("s", CDate("1/1/1970"), Now)

        Dim strSection As String = "SETUP"

        Try
            ConfFile.WriteInteger(strSection, "LastChecked", CInt(c_lngLastChecked))
        Catch ex As Exception
            c_blnSanityCheck = False
            c_ErrorMessage = "failed in setLastChecked"
        End Try

    End Sub

    ''' <summary>
    ''' Adds the interval length to the last check time and compares it with now: with LastChecked
    ''' 1,000,000 and "1 week", a check is due only once now exceeds 1,604,800.
    ''' </summary>
    Private Function checkInterval() As Boolean
        'return true if time is OK for checking new versions
        Debug.Print(" Seconds since 1 jan 1970 = " & DateDiff("s", CDate("1/1/1970"), Now))

        Dim nextCheck As Boolean
        Dim thisTime As Long

        thisTime = DateDiff("s", CDate("1/1/1970"), Now)
        nextCheck = False

        ' Names are matched exactly; "time you logon" always gives True, and any other text,
        ' including a different case, gives False.
        Select Case c_DefaultCheckInterval
            Case "time you logon"
                nextCheck = True
            Case "1 week"
                If c_lngLastChecked + SECONDS_1WEEK < thisTime Then
                    nextCheck = True
                End If
            Case "2 weeks"
                If c_lngLastChecked + SECONDS_2WEEKS < thisTime Then
                    nextCheck = True
                End If
            Case "1 month"
                If c_lngLastChecked + SECONDS_1MONTH < thisTime Then
                    nextCheck = True
                End If
            Case "3 months"
                If c_lngLastChecked + SECONDS_3MONTHS < thisTime Then
                    nextCheck = True
                End If
            Case "6 months"
                If c_lngLastChecked + SECONDS_6MONTHS < thisTime Then
                    nextCheck = True
                End If
            Case "1 year"
                If c_lngLastChecked + SECONDS_1YEAR < thisTime Then
                    nextCheck = True
                End If
            Case Else
        End Select
        Return nextCheck
    End Function

    Public ReadOnly Property NeedToCheck() As Boolean
        Get
            Return c_blnNeedToCheck
        End Get
    End Property

    ''' <summary>
    ''' True until a step fails; ErrorMessage then holds the text of the last failure.
    ''' </summary>
    Public ReadOnly Property SanityCheck() As Boolean
        Get
            Return c_blnSanityCheck
        End Get
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return c_ErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Base URL without a trailing slash, since "/update_info3.txt", "/installer.exe" and download
    ''' paths are appended with a "/".
    ''' </summary>
    Public Property DownloadURL() As String
        Get
            Return c_strURL
        End Get
        Set(ByVal Value As String)
            c_strURL = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the INI section; Process and InstallerSetupApp overwrite it from AppPath, while
    ''' InstallerSetupUpdater relies on the value set here.
    ''' </summary>
    Public Property AppName() As String
        Get
            Return c_AppInfo.AppName
        End Get
        Set(ByVal Value As String)
            c_AppInfo.AppName = Value
        End Set
    End Property

End Class
