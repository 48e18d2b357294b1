''' <summary>
''' The title bar's "?" button (ProductActivation.OnHelpButtonClicked): the licence status and the numbers
''' support asks for, and the proxy that the web service calls and the engine's online calls go through.
''' Close saves the proxy; the dialog reads it again before its next web call.
''' </summary>
Public Class Status

    Private ReadOnly oProductActivation As New License.ProductLicense

    Private Sub Status_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = My.Settings.Application_Name
        grpDiagnostics.Text = My.Settings.Text_Status_Diagnostics
        lblStatus.Text = My.Settings.Text_Status_LicenseStatus
        lblInstallationID.Text = My.Settings.Text_Status_InstallationID
        lblComputerID.Text = My.Settings.Text_Status_ComputerID
        lblVersion.Text = My.Settings.Text_Status_FilechckVersion
        grpProxy.Text = My.Settings.Text_Status_ProxySettings
        chkUseProxy.Text = My.Settings.Text_Status_UseProxy
        lblProxyServer.Text = My.Settings.Text_Status_ProxyServer
        lblProxyPort.Text = My.Settings.Text_Status_ProxyPort
        grpAuthentication.Text = My.Settings.Text_Status_OptionalAuthentication
        lblUsername.Text = My.Settings.Text_Status_Username
        lblPassword.Text = My.Settings.Text_Status_Password
        chkSaveAuthentication.Text = My.Settings.Text_Status_SaveAuthenticationInformation
        btnClose.Text = My.Settings.Text_Status_Close

        Try
            Dim period As Integer = 0
            Dim installationID As String = ""
            Dim computerID As String = ""
            oProductActivation.nAuditLicense(period)
            oProductActivation.nReturnVersion()
            oProductActivation.nDisplayInstallationID(installationID)
            oProductActivation.nGetComputerID(computerID)
            lblStatusValue.Text = StatusText(oProductActivation.LicenseStatus)
            txtInstallationID.Text = oProductActivation.ReformatString(installationID, 4, "-"c)
            txtComputerID.Text = computerID
            lblVersionValue.Text = oProductActivation.Version
        Catch ex As Exception
            lblStatusValue.Text = ex.Message
        End Try

        Dim server As String = ""
        Dim port As Integer = 0
        Dim username As String = ""
        Dim password As String = ""
        oProductActivation.ReadProxyFile(server, port, username, password)
        chkUseProxy.Checked = server <> ""
        txtProxyServer.Text = server
        txtProxyPort.Text = If(port = 0, "", port.ToString())
        txtUsername.Text = username
        txtPassword.Text = password
        chkSaveAuthentication.Checked = username <> ""
        chkUseProxy_CheckedChanged(chkUseProxy, EventArgs.Empty)
        Me.ActiveControl = chkUseProxy
    End Sub

    Private Function StatusText(ByVal licenseStatus As String) As String
        Select Case licenseStatus
            Case "None"
                Return My.Settings.CA_Status_No_License
            Case "Activated"
                Return My.Settings.CA_Status_Unlimited_License
            Case "Lease-Activated"
                Return My.Settings.CA_Status_Product_Leased
            Case "Evaluation-Ok"
                Return My.Settings.CA_Status_Evaluation_Mode
            Case "Evaluation-Expired"
                Return My.Settings.CA_Status_Evaluation_Expired
            Case "Lease-Expired"
                Return My.Settings.CA_Status_Lease_Expired
            Case "Deactivated"
                Return My.Settings.CA_Status_License_Returned
            Case Else
                Return My.Settings.CA_Status_Indeterminate
        End Select
    End Function

    Private Sub chkUseProxy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseProxy.CheckedChanged
        txtProxyServer.Enabled = chkUseProxy.Checked
        txtProxyPort.Enabled = chkUseProxy.Checked
        grpAuthentication.Enabled = chkUseProxy.Checked
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        If Not chkUseProxy.Checked Then
            oProductActivation.WriteProxyFile("", 0, "", "", False)
        Else
            Dim server As String = txtProxyServer.Text.Trim()
            Dim port As Integer
            If Uri.CheckHostName(server) = UriHostNameType.Unknown Then
                MessageBox.Show(My.Settings.CA_Proxy_Server_Invalid, My.Settings.CA_Information)
                Exit Sub
            End If
            If Not Integer.TryParse(txtProxyPort.Text.Trim(), port) OrElse port < 1 OrElse port > 65535 Then
                MessageBox.Show(My.Settings.CA_Proxy_Port_Invalid, My.Settings.CA_Information)
                Exit Sub
            End If
            oProductActivation.WriteProxyFile(server, port, txtUsername.Text.Trim(), txtPassword.Text, chkSaveAuthentication.Checked)
        End If
        Me.Close()
    End Sub

End Class
