<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Status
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpDiagnostics = New System.Windows.Forms.GroupBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblStatusValue = New System.Windows.Forms.Label()
        Me.lblInstallationID = New System.Windows.Forms.Label()
        Me.txtInstallationID = New System.Windows.Forms.TextBox()
        Me.lblComputerID = New System.Windows.Forms.Label()
        Me.txtComputerID = New System.Windows.Forms.TextBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblVersionValue = New System.Windows.Forms.Label()
        Me.grpProxy = New System.Windows.Forms.GroupBox()
        Me.chkUseProxy = New System.Windows.Forms.CheckBox()
        Me.lblProxyServer = New System.Windows.Forms.Label()
        Me.txtProxyServer = New System.Windows.Forms.TextBox()
        Me.lblProxyPort = New System.Windows.Forms.Label()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.grpAuthentication = New System.Windows.Forms.GroupBox()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.chkSaveAuthentication = New System.Windows.Forms.CheckBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.grpDiagnostics.SuspendLayout()
        Me.grpProxy.SuspendLayout()
        Me.grpAuthentication.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDiagnostics
        '
        Me.grpDiagnostics.Controls.Add(Me.lblStatus)
        Me.grpDiagnostics.Controls.Add(Me.lblStatusValue)
        Me.grpDiagnostics.Controls.Add(Me.lblInstallationID)
        Me.grpDiagnostics.Controls.Add(Me.txtInstallationID)
        Me.grpDiagnostics.Controls.Add(Me.lblComputerID)
        Me.grpDiagnostics.Controls.Add(Me.txtComputerID)
        Me.grpDiagnostics.Controls.Add(Me.lblVersion)
        Me.grpDiagnostics.Controls.Add(Me.lblVersionValue)
        Me.grpDiagnostics.Location = New System.Drawing.Point(12, 12)
        Me.grpDiagnostics.Name = "grpDiagnostics"
        Me.grpDiagnostics.Size = New System.Drawing.Size(436, 132)
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(10, 24)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(130, 18)
        '
        'lblStatusValue
        '
        Me.lblStatusValue.Location = New System.Drawing.Point(145, 24)
        Me.lblStatusValue.Name = "lblStatusValue"
        Me.lblStatusValue.Size = New System.Drawing.Size(280, 18)
        '
        'lblInstallationID
        '
        Me.lblInstallationID.Location = New System.Drawing.Point(10, 50)
        Me.lblInstallationID.Name = "lblInstallationID"
        Me.lblInstallationID.Size = New System.Drawing.Size(130, 18)
        '
        'txtInstallationID
        '
        Me.txtInstallationID.Location = New System.Drawing.Point(145, 47)
        Me.txtInstallationID.Name = "txtInstallationID"
        Me.txtInstallationID.Size = New System.Drawing.Size(280, 20)
        Me.txtInstallationID.ReadOnly = True
        '
        'lblComputerID
        '
        Me.lblComputerID.Location = New System.Drawing.Point(10, 78)
        Me.lblComputerID.Name = "lblComputerID"
        Me.lblComputerID.Size = New System.Drawing.Size(130, 18)
        '
        'txtComputerID
        '
        Me.txtComputerID.Location = New System.Drawing.Point(145, 75)
        Me.txtComputerID.Name = "txtComputerID"
        Me.txtComputerID.Size = New System.Drawing.Size(280, 20)
        Me.txtComputerID.ReadOnly = True
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(10, 106)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(130, 18)
        '
        'lblVersionValue
        '
        Me.lblVersionValue.Location = New System.Drawing.Point(145, 106)
        Me.lblVersionValue.Name = "lblVersionValue"
        Me.lblVersionValue.Size = New System.Drawing.Size(280, 18)
        '
        'grpProxy
        '
        Me.grpProxy.Controls.Add(Me.chkUseProxy)
        Me.grpProxy.Controls.Add(Me.lblProxyServer)
        Me.grpProxy.Controls.Add(Me.txtProxyServer)
        Me.grpProxy.Controls.Add(Me.lblProxyPort)
        Me.grpProxy.Controls.Add(Me.txtProxyPort)
        Me.grpProxy.Controls.Add(Me.grpAuthentication)
        Me.grpProxy.Location = New System.Drawing.Point(12, 152)
        Me.grpProxy.Name = "grpProxy"
        Me.grpProxy.Size = New System.Drawing.Size(436, 236)
        '
        'chkUseProxy
        '
        Me.chkUseProxy.Location = New System.Drawing.Point(10, 22)
        Me.chkUseProxy.Name = "chkUseProxy"
        Me.chkUseProxy.Size = New System.Drawing.Size(415, 20)
        '
        'lblProxyServer
        '
        Me.lblProxyServer.Location = New System.Drawing.Point(10, 52)
        Me.lblProxyServer.Name = "lblProxyServer"
        Me.lblProxyServer.Size = New System.Drawing.Size(200, 18)
        '
        'txtProxyServer
        '
        Me.txtProxyServer.Location = New System.Drawing.Point(215, 49)
        Me.txtProxyServer.Name = "txtProxyServer"
        Me.txtProxyServer.Size = New System.Drawing.Size(210, 20)
        '
        'lblProxyPort
        '
        Me.lblProxyPort.Location = New System.Drawing.Point(10, 80)
        Me.lblProxyPort.Name = "lblProxyPort"
        Me.lblProxyPort.Size = New System.Drawing.Size(200, 18)
        '
        'txtProxyPort
        '
        Me.txtProxyPort.Location = New System.Drawing.Point(215, 77)
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(80, 20)
        '
        'grpAuthentication
        '
        Me.grpAuthentication.Controls.Add(Me.lblUsername)
        Me.grpAuthentication.Controls.Add(Me.txtUsername)
        Me.grpAuthentication.Controls.Add(Me.lblPassword)
        Me.grpAuthentication.Controls.Add(Me.txtPassword)
        Me.grpAuthentication.Controls.Add(Me.chkSaveAuthentication)
        Me.grpAuthentication.Location = New System.Drawing.Point(10, 106)
        Me.grpAuthentication.Name = "grpAuthentication"
        Me.grpAuthentication.Size = New System.Drawing.Size(415, 120)
        '
        'lblUsername
        '
        Me.lblUsername.Location = New System.Drawing.Point(10, 26)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(190, 18)
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(205, 23)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(200, 20)
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(10, 54)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(190, 18)
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(205, 51)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(200, 20)
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'chkSaveAuthentication
        '
        Me.chkSaveAuthentication.Location = New System.Drawing.Point(10, 84)
        Me.chkSaveAuthentication.Name = "chkSaveAuthentication"
        Me.chkSaveAuthentication.Size = New System.Drawing.Size(395, 20)
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(348, 398)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 26)
        '
        'Status
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 436)
        Me.Controls.Add(Me.grpDiagnostics)
        Me.Controls.Add(Me.grpProxy)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Status"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.grpAuthentication.ResumeLayout(False)
        Me.grpProxy.ResumeLayout(False)
        Me.grpDiagnostics.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpDiagnostics As System.Windows.Forms.GroupBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblStatusValue As System.Windows.Forms.Label
    Friend WithEvents lblInstallationID As System.Windows.Forms.Label
    Friend WithEvents txtInstallationID As System.Windows.Forms.TextBox
    Friend WithEvents lblComputerID As System.Windows.Forms.Label
    Friend WithEvents txtComputerID As System.Windows.Forms.TextBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblVersionValue As System.Windows.Forms.Label
    Friend WithEvents grpProxy As System.Windows.Forms.GroupBox
    Friend WithEvents chkUseProxy As System.Windows.Forms.CheckBox
    Friend WithEvents lblProxyServer As System.Windows.Forms.Label
    Friend WithEvents txtProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyPort As System.Windows.Forms.Label
    Friend WithEvents txtProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents grpAuthentication As System.Windows.Forms.GroupBox
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents chkSaveAuthentication As System.Windows.Forms.CheckBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
