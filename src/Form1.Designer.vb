<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartAtLogonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmailSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MonitorSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckReloadProfileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenLogfileFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenSettingsFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckForUpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProbleemoplosingsinformatieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UTCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GotoWebsiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton()
        Me.WebInfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tmrEverySecond = New System.Windows.Forms.Timer(Me.components)
        Me.tmrEveryMinute = New System.Windows.Forms.Timer(Me.components)
        Me.tmrEvery10Seconds = New System.Windows.Forms.Timer(Me.components)
        Me.rtbMonitorStatus = New System.Windows.Forms.RichTextBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.rtbOverallStatus = New System.Windows.Forms.RichTextBox()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.HelpToolStripMenuItem, Me.GotoWebsiteToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(422, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StartAtLogonToolStripMenuItem, Me.EmailSettingsToolStripMenuItem, Me.MonitorSettingsToolStripMenuItem, Me.CheckReloadProfileToolStripMenuItem, Me.OpenLogfileFolderToolStripMenuItem, Me.OpenSettingsFolderToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'StartAtLogonToolStripMenuItem
        '
        Me.StartAtLogonToolStripMenuItem.Checked = True
        Me.StartAtLogonToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.StartAtLogonToolStripMenuItem.Name = "StartAtLogonToolStripMenuItem"
        Me.StartAtLogonToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.StartAtLogonToolStripMenuItem.Text = "Start at logon"
        '
        'EmailSettingsToolStripMenuItem
        '
        Me.EmailSettingsToolStripMenuItem.Name = "EmailSettingsToolStripMenuItem"
        Me.EmailSettingsToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.EmailSettingsToolStripMenuItem.Text = "Email Settings"
        Me.EmailSettingsToolStripMenuItem.Visible = False
        '
        'MonitorSettingsToolStripMenuItem
        '
        Me.MonitorSettingsToolStripMenuItem.Name = "MonitorSettingsToolStripMenuItem"
        Me.MonitorSettingsToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.MonitorSettingsToolStripMenuItem.Text = "Monitor Settings"
        Me.MonitorSettingsToolStripMenuItem.Visible = False
        '
        'CheckReloadProfileToolStripMenuItem
        '
        Me.CheckReloadProfileToolStripMenuItem.Name = "CheckReloadProfileToolStripMenuItem"
        Me.CheckReloadProfileToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.CheckReloadProfileToolStripMenuItem.Text = "Check/Reload Profile"
        Me.CheckReloadProfileToolStripMenuItem.Visible = False
        '
        'OpenLogfileFolderToolStripMenuItem
        '
        Me.OpenLogfileFolderToolStripMenuItem.Name = "OpenLogfileFolderToolStripMenuItem"
        Me.OpenLogfileFolderToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.OpenLogfileFolderToolStripMenuItem.Text = "Open Logfile Folder"
        '
        'OpenSettingsFolderToolStripMenuItem
        '
        Me.OpenSettingsFolderToolStripMenuItem.Name = "OpenSettingsFolderToolStripMenuItem"
        Me.OpenSettingsFolderToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.OpenSettingsFolderToolStripMenuItem.Text = "Open Settings Folder"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckForUpdateToolStripMenuItem, Me.ProbleemoplosingsinformatieToolStripMenuItem, Me.UTCToolStripMenuItem, Me.ToolStripSeparator1, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'CheckForUpdateToolStripMenuItem
        '
        Me.CheckForUpdateToolStripMenuItem.Name = "CheckForUpdateToolStripMenuItem"
        Me.CheckForUpdateToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.CheckForUpdateToolStripMenuItem.Text = "Check for Update"
        '
        'ProbleemoplosingsinformatieToolStripMenuItem
        '
        Me.ProbleemoplosingsinformatieToolStripMenuItem.Name = "ProbleemoplosingsinformatieToolStripMenuItem"
        Me.ProbleemoplosingsinformatieToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.ProbleemoplosingsinformatieToolStripMenuItem.Text = "Problem solving information"
        '
        'UTCToolStripMenuItem
        '
        Me.UTCToolStripMenuItem.Name = "UTCToolStripMenuItem"
        Me.UTCToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.UTCToolStripMenuItem.Text = "TimeZone Info"
        '
        'GotoWebsiteToolStripMenuItem
        '
        Me.GotoWebsiteToolStripMenuItem.Name = "GotoWebsiteToolStripMenuItem"
        Me.GotoWebsiteToolStripMenuItem.Size = New System.Drawing.Size(84, 20)
        Me.GotoWebsiteToolStripMenuItem.Text = "Goto Website"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel2, Me.ToolStripSplitButton1, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 330)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(422, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(90, 17)
        Me.ToolStripStatusLabel2.Text = "--- web status ---"
        '
        'ToolStripSplitButton1
        '
        Me.ToolStripSplitButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSplitButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WebInfoToolStripMenuItem})
        Me.ToolStripSplitButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        Me.ToolStripSplitButton1.Size = New System.Drawing.Size(16, 20)
        Me.ToolStripSplitButton1.Text = "ToolStripSplitButton1"
        '
        'WebInfoToolStripMenuItem
        '
        Me.WebInfoToolStripMenuItem.Name = "WebInfoToolStripMenuItem"
        Me.WebInfoToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.WebInfoToolStripMenuItem.Text = "WebInfo"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(301, 17)
        Me.ToolStripStatusLabel3.Spring = True
        Me.ToolStripStatusLabel3.Text = "--- AppUptime ---"
        Me.ToolStripStatusLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tmrEverySecond
        '
        Me.tmrEverySecond.Interval = 1000
        '
        'tmrEvery10Seconds
        '
        Me.tmrEvery10Seconds.Interval = 10000
        '
        'rtbMonitorStatus
        '
        Me.rtbMonitorStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbMonitorStatus.Location = New System.Drawing.Point(0, 0)
        Me.rtbMonitorStatus.Name = "rtbMonitorStatus"
        Me.rtbMonitorStatus.Size = New System.Drawing.Size(422, 231)
        Me.rtbMonitorStatus.TabIndex = 5
        Me.rtbMonitorStatus.Text = ""
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.rtbOverallStatus)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.rtbMonitorStatus)
        Me.SplitContainer1.Size = New System.Drawing.Size(422, 306)
        Me.SplitContainer1.SplitterDistance = 71
        Me.SplitContainer1.TabIndex = 6
        '
        'rtbOverallStatus
        '
        Me.rtbOverallStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbOverallStatus.Location = New System.Drawing.Point(0, 0)
        Me.rtbOverallStatus.Name = "rtbOverallStatus"
        Me.rtbOverallStatus.Size = New System.Drawing.Size(422, 71)
        Me.rtbOverallStatus.TabIndex = 0
        Me.rtbOverallStatus.Text = ""
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(202, 6)
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 352)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tmrEverySecond As System.Windows.Forms.Timer
    Friend WithEvents tmrEveryMinute As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSplitButton1 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents WebInfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForUpdateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProbleemoplosingsinformatieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartAtLogonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents EmailSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonitorSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrEvery10Seconds As System.Windows.Forms.Timer
    Friend WithEvents rtbMonitorStatus As System.Windows.Forms.RichTextBox
    Friend WithEvents CheckReloadProfileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GotoWebsiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents rtbOverallStatus As System.Windows.Forms.RichTextBox
    Friend WithEvents OpenLogfileFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenSettingsFolderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UTCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator

End Class
