<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProxySettings
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkUseProxy = New System.Windows.Forms.CheckBox()
        Me.lblProxyName = New System.Windows.Forms.Label()
        Me.txtProxyName = New System.Windows.Forms.TextBox()
        Me.lblProxyPort = New System.Windows.Forms.Label()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.lblProxyUserName = New System.Windows.Forms.Label()
        Me.txtProxyUserName = New System.Windows.Forms.TextBox()
        Me.lblProxyUserPWD = New System.Windows.Forms.Label()
        Me.txtProxyUserPWD = New System.Windows.Forms.TextBox()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'chkUseProxy
        '
        Me.chkUseProxy.AutoSize = True
        Me.chkUseProxy.Location = New System.Drawing.Point(12, 12)
        Me.chkUseProxy.Name = "chkUseProxy"
        Me.chkUseProxy.Text = "Use a proxy server"
        '
        'lblProxyName
        '
        Me.lblProxyName.AutoSize = True
        Me.lblProxyName.Location = New System.Drawing.Point(12, 44)
        Me.lblProxyName.Name = "lblProxyName"
        Me.lblProxyName.Text = "Server"
        '
        'txtProxyName
        '
        Me.txtProxyName.Location = New System.Drawing.Point(100, 41)
        Me.txtProxyName.Name = "txtProxyName"
        Me.txtProxyName.Size = New System.Drawing.Size(150, 20)
        '
        'lblProxyPort
        '
        Me.lblProxyPort.AutoSize = True
        Me.lblProxyPort.Location = New System.Drawing.Point(12, 70)
        Me.lblProxyPort.Name = "lblProxyPort"
        Me.lblProxyPort.Text = "Port"
        '
        'txtProxyPort
        '
        Me.txtProxyPort.Location = New System.Drawing.Point(100, 67)
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(60, 20)
        '
        'lblProxyUserName
        '
        Me.lblProxyUserName.AutoSize = True
        Me.lblProxyUserName.Location = New System.Drawing.Point(12, 96)
        Me.lblProxyUserName.Name = "lblProxyUserName"
        Me.lblProxyUserName.Text = "User Name"
        '
        'txtProxyUserName
        '
        Me.txtProxyUserName.Location = New System.Drawing.Point(100, 93)
        Me.txtProxyUserName.Name = "txtProxyUserName"
        Me.txtProxyUserName.Size = New System.Drawing.Size(150, 20)
        '
        'lblProxyUserPWD
        '
        Me.lblProxyUserPWD.AutoSize = True
        Me.lblProxyUserPWD.Location = New System.Drawing.Point(12, 122)
        Me.lblProxyUserPWD.Name = "lblProxyUserPWD"
        Me.lblProxyUserPWD.Text = "Password"
        '
        'txtProxyUserPWD
        '
        Me.txtProxyUserPWD.Location = New System.Drawing.Point(100, 119)
        Me.txtProxyUserPWD.Name = "txtProxyUserPWD"
        Me.txtProxyUserPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyUserPWD.Size = New System.Drawing.Size(150, 20)
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(94, 152)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 23)
        Me.cmdSave.Text = "Save"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(175, 152)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.Text = "Cancel"
        '
        'FrmProxySettings
        '
        Me.ClientSize = New System.Drawing.Size(264, 187)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkUseProxy, Me.lblProxyName, Me.txtProxyName, Me.lblProxyPort, Me.txtProxyPort, Me.lblProxyUserName, Me.txtProxyUserName, Me.lblProxyUserPWD, Me.txtProxyUserPWD, Me.cmdSave, Me.cmdCancel})
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmProxySettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Proxy Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkUseProxy As System.Windows.Forms.CheckBox
    Friend WithEvents lblProxyName As System.Windows.Forms.Label
    Friend WithEvents txtProxyName As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyPort As System.Windows.Forms.Label
    Friend WithEvents txtProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyUserName As System.Windows.Forms.Label
    Friend WithEvents txtProxyUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyUserPWD As System.Windows.Forms.Label
    Friend WithEvents txtProxyUserPWD As System.Windows.Forms.TextBox
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
