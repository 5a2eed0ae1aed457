<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmailSettings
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
        Me.lblAddressFrom = New System.Windows.Forms.Label()
        Me.txtAddressFrom = New System.Windows.Forms.TextBox()
        Me.lblSMTP = New System.Windows.Forms.Label()
        Me.txtSMTP = New System.Windows.Forms.TextBox()
        Me.lblAddressTo = New System.Windows.Forms.Label()
        Me.txtAddressTo = New System.Windows.Forms.TextBox()
        Me.lblAddressCc = New System.Windows.Forms.Label()
        Me.txtAddressCc = New System.Windows.Forms.TextBox()
        Me.lblSubjectPrefix = New System.Windows.Forms.Label()
        Me.txtSubjectPrefix = New System.Windows.Forms.TextBox()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblAddressFrom
        '
        Me.lblAddressFrom.AutoSize = True
        Me.lblAddressFrom.Location = New System.Drawing.Point(12, 18)
        Me.lblAddressFrom.Name = "lblAddressFrom"
        Me.lblAddressFrom.Text = "Address from"
        '
        'txtAddressFrom
        '
        Me.txtAddressFrom.Location = New System.Drawing.Point(110, 15)
        Me.txtAddressFrom.Name = "txtAddressFrom"
        Me.txtAddressFrom.Size = New System.Drawing.Size(250, 20)
        Me.txtAddressFrom.TabIndex = 0
        '
        'lblSMTP
        '
        Me.lblSMTP.AutoSize = True
        Me.lblSMTP.Location = New System.Drawing.Point(12, 44)
        Me.lblSMTP.Name = "lblSMTP"
        Me.lblSMTP.Text = "SMTP server"
        '
        'txtSMTP
        '
        Me.txtSMTP.Location = New System.Drawing.Point(110, 41)
        Me.txtSMTP.Name = "txtSMTP"
        Me.txtSMTP.Size = New System.Drawing.Size(250, 20)
        Me.txtSMTP.TabIndex = 1
        '
        'lblAddressTo
        '
        Me.lblAddressTo.AutoSize = True
        Me.lblAddressTo.Location = New System.Drawing.Point(12, 70)
        Me.lblAddressTo.Name = "lblAddressTo"
        Me.lblAddressTo.Text = "Address to"
        '
        'txtAddressTo
        '
        Me.txtAddressTo.Location = New System.Drawing.Point(110, 67)
        Me.txtAddressTo.Name = "txtAddressTo"
        Me.txtAddressTo.Size = New System.Drawing.Size(250, 20)
        Me.txtAddressTo.TabIndex = 2
        '
        'lblAddressCc
        '
        Me.lblAddressCc.AutoSize = True
        Me.lblAddressCc.Location = New System.Drawing.Point(12, 96)
        Me.lblAddressCc.Name = "lblAddressCc"
        Me.lblAddressCc.Text = "Address cc"
        '
        'txtAddressCc
        '
        Me.txtAddressCc.Location = New System.Drawing.Point(110, 93)
        Me.txtAddressCc.Name = "txtAddressCc"
        Me.txtAddressCc.Size = New System.Drawing.Size(250, 20)
        Me.txtAddressCc.TabIndex = 3
        '
        'lblSubjectPrefix
        '
        Me.lblSubjectPrefix.AutoSize = True
        Me.lblSubjectPrefix.Location = New System.Drawing.Point(12, 122)
        Me.lblSubjectPrefix.Name = "lblSubjectPrefix"
        Me.lblSubjectPrefix.Text = "Subject prefix"
        '
        'txtSubjectPrefix
        '
        Me.txtSubjectPrefix.Location = New System.Drawing.Point(110, 119)
        Me.txtSubjectPrefix.Name = "txtSubjectPrefix"
        Me.txtSubjectPrefix.Size = New System.Drawing.Size(250, 20)
        Me.txtSubjectPrefix.TabIndex = 4
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Location = New System.Drawing.Point(12, 148)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Text = "Username"
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(110, 145)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(250, 20)
        Me.txtUsername.TabIndex = 5
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(12, 174)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Text = "Password"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(110, 171)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(250, 20)
        Me.txtPassword.TabIndex = 6
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(204, 205)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 24)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(285, 205)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmEmailSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(374, 241)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtUsername)
        Me.Controls.Add(Me.lblUsername)
        Me.Controls.Add(Me.txtSubjectPrefix)
        Me.Controls.Add(Me.lblSubjectPrefix)
        Me.Controls.Add(Me.txtAddressCc)
        Me.Controls.Add(Me.lblAddressCc)
        Me.Controls.Add(Me.txtAddressTo)
        Me.Controls.Add(Me.lblAddressTo)
        Me.Controls.Add(Me.txtSMTP)
        Me.Controls.Add(Me.lblSMTP)
        Me.Controls.Add(Me.txtAddressFrom)
        Me.Controls.Add(Me.lblAddressFrom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmEmailSettings"
        Me.Text = "Email Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAddressFrom As System.Windows.Forms.Label
    Friend WithEvents txtAddressFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblSMTP As System.Windows.Forms.Label
    Friend WithEvents txtSMTP As System.Windows.Forms.TextBox
    Friend WithEvents lblAddressTo As System.Windows.Forms.Label
    Friend WithEvents txtAddressTo As System.Windows.Forms.TextBox
    Friend WithEvents lblAddressCc As System.Windows.Forms.Label
    Friend WithEvents txtAddressCc As System.Windows.Forms.TextBox
    Friend WithEvents lblSubjectPrefix As System.Windows.Forms.Label
    Friend WithEvents txtSubjectPrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
