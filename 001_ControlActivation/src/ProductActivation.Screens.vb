' Builds and switches the screens of the activation dialog. ScreenConfigure fills fixed texts from
' application settings and asks the activation object whether licensing uses certificates, which
' decides the activation and deactivation links that appear. It then lays out the form and its
' group boxes. ScreenSetup reads ScreenMode, hides every panel and footer button, and shows only
' what that mode needs, fetching the installation ID where the mode displays one. ScreenSetup
' places the current panel using the grpLeftWidth that ScreenConfigure records, so ScreenConfigure
' has to run first. The link handlers open pages or a mail client or switch the activate panel
' into unlock-code entry, and ActivateAfterregistration validates a license number, runs internet
' activation and saves the license when it succeeds.
Imports System.Security.Permissions
Imports System.IO
Imports System
Imports ControlActivation.License
Imports System.ComponentModel

Partial Public Class ProductActivation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Throws an ApplicationException carrying the settings text for code 30 when nGetHostName
    ''' returns nonzero, but only if the Version string with its dots removed is 593 or more. For
    ''' example "5.9.3" becomes 593 and takes the check, while "5.9.2" becomes 592 and skips it.
    ''' CDec raises an exception if what remains after removing the dots is not a number.
    ''' </summary>
    Private Sub VersionConfigure()
        Dim returnResult As Integer = oProductActivation.nReturnVersion()

        If CDec(oProductActivation.Version.Replace(".", "")) >= 593 Then
            returnResult = oProductActivation.nGetHostName()
            If returnResult <> 0 Then
                Throw New ApplicationException(My.Settings.CA_CPROT_ERROR_RETURN_CODE_30)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the fixed texts, chooses the visible links and sizes and places the form, its group
    ''' boxes and the result pictures. grpLeft's measured width and height are kept in grpLeftWidth
    ''' and grpLeftHeight for ScreenSetup's panel placement.
    ''' </summary>
    Private Sub ScreenConfigure()
        ' set fixed text
        Me.rtbTermsAndConditions.Text = My.Settings.Application_TermsAndConditions
        Me.rtbDeactivateNotes.Text = My.Settings.Text_PanelMain_DeActivateApplication_Notes
        Me.rtbActivateNotes.Text = My.Settings.Text_PanelMain_ActivateApplication_Notes
        Me.lblTryApplicationText.Text = My.Settings.Text_PanelMain_TryApplication_Info
        Me.rtbManualDeActivationNotes.Text = My.Settings.Text_PanelMain_ManualDeActivation_Notes
        'Manual Deactivtion
        If My.Settings.Application_Force_Registration = "After" Then
            lnklblRegisterOnline.Text = My.Settings.Text_PanelMain_SuccessfulRegistration_RegisterOnline
        Else
            lnklblRegisterOnline.Text = ""
        End If

        ' determine configuration of licensing
        Dim returnResult As Integer
        Dim oException As Exception
        ' Any exception from nUsesLicenseCertificate is treated as 0, so a failure falls back to
        ' the non-certificate link set in the Select Case below.
        Try
            returnResult = oProductActivation.nUsesLicenseCertificate()
        Catch oException
            returnResult = 0
        End Try
        ' workGetActivationMethod is a form field; a failure leaves it 0 instead of stopping
        ' configuration.
        Try
            workGetActivationMethod = oProductActivation.nGetActivationMethod()
        Catch oException
            workGetActivationMethod = 0
        End Try

        ' Activation
        lnklblManualActiviate.Text = ""
        lnklblWebActivate.Text = ""
        lnklblImportCertificate.Text = ""
        lnklblWebActivate2.Text = ""
        lnklblManualActiviate.Visible = False
        lnklblWebActivate.Visible = False
        lnklblImportCertificate.Visible = False
        lnklblWebActivate2.Visible = False

        ' Deactivation
        lnklblManualDeactivation.Text = ""
        lnklblManualUnlock.Text = ""
        lnklblExportCertificate.Text = ""
        lnklblImportCertificate2.Text = ""
        lnklblWebDeactivate.Text = ""
        lnklblManualDeactivation.Visible = False
        lnklblManualUnlock.Visible = False
        lnklblExportCertificate.Visible = False
        lnklblImportCertificate2.Visible = False
        lnklblWebDeactivate.Visible = False

        ' The value from nUsesLicenseCertificate picks one of two link sets. 0 gives the
        ' manual-activate, web-activate and manual-unlock links, and 1 gives the
        ' import-certificate, certificate web-activation and web-deactivation links.
        Select Case returnResult
            Case 0 ' web activation has no web deactivation
                ' Activation
                If My.Settings.Flag_PanelMain_ActivateApplication_Show_Option1 Then
                    ' Manual Activate requested
                    lnklblManualActiviate.Text = My.Settings.Text_PanelMain_ActivateApplication_ManualActivate
                    lnklblManualActiviate.Visible = True
                End If
                If My.Settings.Flag_PanelMain_ActivateApplication_Show_Option2 Then
                    lnklblWebActivate.Text = My.Settings.Text_PanelMain_ActivateApplication_WebActivate
                    lnklblWebActivate.Visible = False
                End If
                ' Deactivation
                If My.Settings.Flag_PanelMain_DeActivateApplication_Show_Option2 Then
                    ' Web De-activation is allowed
                    ' For Web DeActivation, only show the Manual Unlock
                    lnklblManualUnlock.Text = My.Settings.Text_PanelMain_ActivateApplication_ManualUnlock
                    lnklblManualUnlock.Visible = True
                End If
            Case 1
                ' Activation
                If My.Settings.Flag_PanelMain_ActivateApplication_Show_Option1 Then
                    ' Import Certificate    (1)
                    lnklblImportCertificate.Text = My.Settings.Text_PanelMain_ActivateApplication_ImportCertificate
                    lnklblImportCertificate.Visible = True
                    ' Both import links share one text; lnklblImportCertificate2 belongs to the
                    ' deactivation group cleared above.
                    lnklblImportCertificate2.Text = My.Settings.Text_PanelMain_ActivateApplication_ImportCertificate
                    lnklblImportCertificate2.Visible = True
                End If
                If My.Settings.Flag_PanelMain_ActivateApplication_Show_Option2 Then
                    lnklblWebActivate2.Text = My.Settings.Text_PanelMain_ImportCertificate_WebActivateCertificate
                    lnklblWebActivate2.Visible = True
                End If
                ' Deactivation
                If My.Settings.Flag_PanelMain_DeActivateApplication_Show_Option2 Then
                    ' Export Certificate    (2)
                    ' Manual De-activate click will take them to Import Certificate, as their certificate is already imported
                    ' Web De-activation will generate and automatically upload the file
                    lnklblWebDeactivate.Visible = True
                    lnklblWebDeactivate.Text = My.Settings.Text_PanelMain_ExportCertificate_WebDeactivateCertificate
                End If
        End Select

        ' Manual deactivation depends only on its own flag, outside the certificate Select Case.
        If My.Settings.Flag_PanelMain_DeActivateApplication_Show_Option1 Then
            'Manual Change
            ' Manual DeActivate requested
            lnklblManualDeactivation.Text = My.Settings.Text_PanelMain_DeActivateApplication_ManualDeactivate
            lnklblManualDeactivation.Visible = True
        End If

        ' This size is replaced further down once the group boxes have been placed.
        With Me
            .Size = New System.Drawing.Size(648, 452)
            .FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            .MinimizeBox = False
            .MaximizeBox = False
            .AcceptButton = btnContinue
            .CancelButton = btnCancel
            .HelpButton = True
            .CenterToScreen()
        End With

        hlpControlActivation.HelpNamespace = My.Settings.CA_Help_Filename

        With grpLeft
            .Location = New Point(2, 1)
            .Size = New Size(150, 412)
            .AutoSize = True
        End With
        ' The sizes are read back after AutoSize is set, so these fields hold the box's actual
        ' size rather than the literal values.
        grpLeftWidth = grpLeft.Size.Width
        grpLeftHeight = grpLeft.Size.Height

        With grpTop
            ' grpTop starts 4 pixels right of grpLeft; with grpLeftWidth 150 it sits at x 154.
            .Location = New Point(grpLeftWidth + 4, 1)
            .Size = New Size(482, 42)
            .AutoSize = True
        End With

        With grpBottom
            ' The bottom edge lines up with grpLeft's, using grpBottom's height before the resize
            ' that follows. With height 48 and grpLeftHeight 412, y = 364.
            .Location = New Point(grpLeftWidth + 4, grpLeftHeight - grpBottom.Size.Height)
            .Size = New Size(482, 48)
            .AutoSize = True
        End With


        ' Both pictures share one position so success and failure images appear in the same spot;
        ' ScreenSetup toggles which one is visible.
        With PicActSuccess
            'Picture Success / Failure
            .Location = New Point(191, 81)
        End With
        With PicActFailure
            .Location = New Point(191, 81)
        End With

        ' Width is grpLeft plus grpBottom plus 22, and height is grpLeft plus 36. With 150, 482
        ' and 412 unchanged by AutoSize, that gives 654 by 448.
        Me.Size = New System.Drawing.Size((grpLeft.Size.Width + grpBottom.Size.Width + 22), grpLeft.Size.Height + 36)

        ' grpBottom takes the activation-required panel's width only after the form size was
        ' computed from its earlier width.
        grpBottom.Width = pnlActivationRequired.Size.Width

        ' Manual Deactivation
        lblEnterProofOfRemovalCode.Text = My.Settings.Text_PanelMain_ManualDeactivation_GenerateProofOfRemovalCode

        ' Import Certificate
        lblEnterLicenseCertificate.Text = My.Settings.Text_PanelMain_ImportCertificate_EnterActivationCertificate
        btnImportCertificate.Text = My.Settings.Text_PanelMain_ImportCertificate_Import
        lblInstallationID3.Text = My.Settings.Text_PanelMain_ActivateApplication_InstallationID
        lblImportLN.Text = My.Settings.Text_PanelMain_ActivateApplication_LicenseNumber
        ' lnklblWebActivate2 and lnklblWebDeactivate get the same texts the Select Case gave them,
        ' and their visibility stays as chosen there.
        lnklblWebActivate2.Text = My.Settings.Text_PanelMain_ImportCertificate_WebActivateCertificate
        rtbImportNotes.Text = My.Settings.Text_PanelMain_ImportCertificate_Notes

        ' Export Certificate
        lblEnterRemovalCertificate.Text = My.Settings.Text_PanelMain_ExportCertificate_EnterLicenseNumber
        lblExportLN.Text = My.Settings.Text_PanelMain_ActivateApplication_LicenseNumber
        btnExportCertificate.Text = My.Settings.Text_PanelMain_ExportCertificate_Export
        lnklblWebDeactivate.Text = My.Settings.Text_PanelMain_ExportCertificate_WebDeactivateCertificate
        rtbExportNotes.Text = My.Settings.Text_PanelMain_ExportCertificate_Notes

    End Sub

    ''' <summary>
    ''' Shows the screen for the current ScreenMode. Every panel, group box and footer button is
    ''' first hidden and the buttons re-enabled, so each mode starts from the same state and turns
    ''' on only what it needs. pnlCurrent defaults to pnlActivationRequired in case no mode matches.
    ''' Modes that show an installation ID throw an ApplicationException to the caller if
    ''' nDisplayInstallationID fails, before any panel is made visible.
    ''' </summary>
    Private Sub ScreenSetup()
        Dim oException As ApplicationException

        Dim pnlCurrent As System.Windows.Forms.Panel = pnlActivationRequired

        pnlActivationRequired.Visible = False
        pnlActivateApplication.Visible = False
        pnlSuccessfulActivation.Visible = False
        pnlTryApplication.Visible = False
        pnlTrialApplication.Visible = False
        pnlDeactivateApplication.Visible = False
        pnlManualDeactivation.Visible = False

        pnlImportCertificate.Visible = False
        pnlExportCertificate.Visible = False

        grpAlreadyRegistered.Visible = False
        grpNotRegistered.Visible = False

        btnHelp.Visible = False
        btnBack.Visible = False
        btnStartTrial.Visible = False
        btnContinue.Visible = False
        btnCancel.Visible = False

        ' Re-enabling matters because a mode may disable a button, as TryApplication does with
        ' btnStartTrial, and that would otherwise carry over to the next screen shown.
        btnHelp.Enabled = True
        btnBack.Enabled = True
        btnStartTrial.Enabled = True
        btnContinue.Enabled = True
        btnCancel.Enabled = True

        Dim returnResult As Integer = 0
        Dim InstallationID As String = ""
        Dim ErrorMessage As String = ""

        Select Case ScreenMode
            Case Mode.ActivationRequired
                lblScreenTitle.Text = My.Settings.Text_Title_ActivationRequired
                pnlCurrent = pnlActivationRequired
                btnHelp.Visible = True
                btnContinue.Visible = True
                btnCancel.Visible = True
                If My.Settings.CA_Show_Buy = False Then optBuy.Visible = False
                If My.Settings.CA_Show_Try = False Then optTry.Visible = False
            Case Mode.ActivateApplication
                ' blnReadLicense keeps a license number the user has typed from being overwritten
                ' by the saved one each time this mode is shown again.
                If Not blnReadLicense Then
                    ' only read the license file once
                    Dim oldLicense As String = ""
                    If oProductActivation.ReadLicenseFile(oldLicense) Then
                        txtLicense.Text = Display_LicenseCode(oldLicense)
                    Else
                        txtLicense.Text = ""
                    End If
                    blnReadLicense = True
                End If
                lblScreenTitle.Text = My.Settings.Text_Title_ActivateApplication
                Try
                    ' A nonzero return and an exception both become one message, thrown as an
                    ' ApplicationException so the caller sees a single failure type. The
                    ' ManualActivation and ImportCertificate cases repeat this pattern.
                    returnResult = oProductActivation.nDisplayInstallationID(InstallationID)
                    If returnResult <> 0 Then
                        ErrorMessage = "nDisplayInstallationID: Execution error [ returnResult=" & returnResult.ToString() & "]"
                    End If
                Catch ex As Exception
                    ErrorMessage = "nDisplayInstallationID: Execution error [" & ex.Message & "]"
                End Try
                If ErrorMessage <> "" Then
                    oException = New ApplicationException(ErrorMessage)
                    Throw oException
                End If
                txtInstallationID.Text = oProductActivation.ReformatString(InstallationID, 4, "-"c)
                ' This mode hides the installation ID panel; ManualActivation and the
                ' manual-activate link show it.
                pnlInstallationID.Visible = False
                pnlCurrent = pnlActivateApplication
                btnHelp.Visible = True
                btnBack.Visible = True
                btnCancel.Visible = True
            Case Mode.SuccessfulActivation
                ' Manual Activation
                lblScreenTitle.Text = My.Settings.Text_Title_SuccessfulActivation
                pnlCurrent = pnlSuccessfulActivation
                tblPanel1.Visible = False 'hide panel top
                btnHelp.Visible = True
                btnCancel.Visible = True
                btnCancel.Text = My.Settings.Text_PanelBottom_Exit
                btnCancel.Focus()
                PicActFailure.Visible = False
                PicActSuccess.Visible = True
            ' Success and failure share pnlSuccessfulActivation and differ only in title and which
            ' picture is visible; in both, Cancel becomes Exit.
            Case Mode.UnsuccessfulActivation
                lblScreenTitle.Text = My.Settings.Text_Title_UnSuccessfulActivation
                pnlCurrent = pnlSuccessfulActivation
                tblPanel1.Visible = False 'hide panel top
                btnHelp.Visible = True
                btnCancel.Visible = True
                btnCancel.Text = My.Settings.Text_PanelBottom_Exit
                btnCancel.Focus()
                PicActFailure.Visible = True
                PicActSuccess.Visible = False
            ' CheckRegistration also reuses pnlSuccessfulActivation, showing neither picture but
            ' the already-registered group.
            Case Mode.CheckRegistration
                lblScreenTitle.Text = My.Settings.Text_Title_RegisterApplication
                pnlCurrent = pnlSuccessfulActivation
                tblPanel1.Visible = False 'hide panel top
                btnHelp.Visible = True
                btnBack.Visible = True
                btnCancel.Visible = True
                PicActFailure.Visible = False
                PicActSuccess.Visible = False
                grpAlreadyRegistered.Visible = True
            Case Mode.RegisterApplication
                lblScreenTitle.Text = My.Settings.Text_Title_RegisterApplication

                pnlCurrent = pnlSuccessfulActivation
                tblPanel1.Visible = True 'show top panel instructions
                btnHelp.Visible = True
                btnBack.Visible = True
                btnContinue.Visible = True
                btnCancel.Visible = True
                PicActFailure.Visible = False
                PicActSuccess.Visible = False
                ' Registration_Setup runs only when blnCreateForm is set. If it throws, the
                ' message is shown and a Back click is simulated so the user leaves this screen.
                If blnCreateForm Then
                    Try

                        Registration_Setup()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, My.Settings.CA_Information)
                        btnBack.PerformClick()
                    End Try

                End If

            Case Mode.TryApplication
                ' Trial from evaluation

                lblScreenTitle.Text = My.Settings.Text_Title_TryApplication & " " & My.Settings.Application_Name
                pnlCurrent = pnlTryApplication
                btnHelp.Visible = True
                btnBack.Visible = True
                btnCancel.Visible = True
                btnStartTrial.Visible = True
                ' The trial button is visible but disabled when this screen opens.
                btnStartTrial.Enabled = False


            Case Mode.TrialApplication
                'hide try application screen to activate screen "activate the application screen"
                lblScreenTitle.Text = My.Settings.Text_Title_ActivateApplication
                pnlCurrent = pnlTrialApplication
                btnHelp.Visible = True
                btnContinue.Visible = True
                If My.Settings.CA_Show_Buy = False Then optTrialBuy.Visible = False
                If My.Settings.CA_Show_Try = False Then optTrialTry.Visible = False
                ' The deactivate option is hidden on the trial screen whatever the settings say.
                optTrialDeactivate.Visible = False
            Case Mode.DeactivateApplication
                ' Unlike ActivateApplication, this reads the saved license every time the mode is
                ' shown, replacing whatever the text box held.
                Dim oldLicense As String = ""
                If oProductActivation.ReadLicenseFile(oldLicense) Then
                    txtDeactivateLN.Text = Display_LicenseCode(oldLicense)
                Else
                    txtDeactivateLN.Text = ""
                End If
                'show activeted application screen
                lblScreenTitle.Text = My.Settings.Text_Title_DeActivateApplication
                pnlCurrent = pnlDeactivateApplication
                btnHelp.Visible = True
                btnContinue.Visible = True
                btnCancel.Text = My.Settings.Text_PanelBottom_Exit
                btnCancel.Visible = True
            Case Mode.ManualActivation
                'activatation process.
                'get activation number
                Dim oldLicense As String = ""
                If oProductActivation.ReadLicenseFile(oldLicense) Then
                    txtLicense.Text = Display_LicenseCode(oldLicense)
                Else
                    txtLicense.Text = ""
                End If
                ' Setting blnUnlockCode here stops the manual-activate and web-activate link
                ' handlers from repeating the unlock-code switch.
                blnUnlockCode = True

                lblScreenTitle.Text = My.Settings.Text_Title_UnlockApplication & " " & My.Settings.Application_Name
                lblEnterCode.Text = My.Settings.Text_PanelMain_ActivateApplication_EnterUnlockCode

                Try
                    returnResult = oProductActivation.nDisplayInstallationID(InstallationID)
                    If returnResult <> 0 Then
                        ErrorMessage = "nDisplayInstallationID: Execution error [ returnResult=" & returnResult.ToString() & "]"
                    End If
                Catch ex As Exception
                    ErrorMessage = "nDisplayInstallationID: Execution error [" & ex.Message & "]"
                End Try
                If ErrorMessage <> "" Then
                    oException = New ApplicationException(ErrorMessage)
                    Throw oException
                End If
                ' This uses the same panel as ActivateApplication, but with the installation ID
                ' panel shown and the activation links hidden. Cancel is not made visible in this
                ' mode.
                txtInstallationID.Text = oProductActivation.ReformatString(InstallationID, 4, "-"c)
                pnlInstallationID.Visible = True
                lnklblManualActiviate.Visible = False
                lnklblWebActivate.Visible = False
                lnklblWebActivate2.Visible = False
                lnklblImportCertificate.Visible = False

                pnlCurrent = pnlActivateApplication
                btnHelp.Visible = True
                btnBack.Visible = True
            Case Mode.ManualDeactivation
                ' Manual Deactivation
                lblScreenTitle.Text = My.Settings.Text_PanelMain_ManualDeactivation_Remove
                pnlCurrent = pnlManualDeactivation
                btnHelp.Visible = True
                btnBack.Visible = True
                btnCancel.Text = My.Settings.Text_PanelBottom_Exit
                btnCancel.Visible = True
            Case Mode.ImportCertificate
                ' Import Certificate
                lblScreenTitle.Text = My.Settings.Text_Title_ImportCertificate
                ' The license number comes from the deactivate screen when blnLicenseDeactivate is
                ' set, otherwise from the activate screen.
                If blnLicenseDeactivate Then
                    txtImportLN.Text = txtDeactivateLN.Text
                Else
                    txtImportLN.Text = txtLicense.Text
                End If

                Try
                    returnResult = oProductActivation.nDisplayInstallationID(InstallationID)
                    If returnResult <> 0 Then
                        ErrorMessage = "nDisplayInstallationID: Execution error [ returnResult=" & returnResult.ToString() & "]"
                    End If
                Catch ex As Exception
                    ErrorMessage = "nDisplayInstallationID: Execution error [" & ex.Message & "]"
                End Try
                If ErrorMessage <> "" Then
                    oException = New ApplicationException(ErrorMessage)
                    Throw oException
                End If
                txtInstallationID3.Text = oProductActivation.ReformatString(InstallationID, 4, "-"c)

                pnlCurrent = pnlImportCertificate
                tblPanel1.Visible = False 'hide panel top
                btnHelp.Visible = True
                btnBack.Visible = True
                btnCancel.Visible = True
                PicActFailure.Visible = False
                PicActSuccess.Visible = False
            Case Mode.ExportCertificate
                ' Export Certificate
                txtExportLN.Text = txtDeactivateLN.Text.Trim()
                lblScreenTitle.Text = My.Settings.Text_Title_ExportCertificate
                pnlCurrent = pnlExportCertificate
                tblPanel1.Visible = False 'hide panel top
                btnHelp.Visible = True
                btnBack.Visible = True
                btnCancel.Visible = True
                PicActFailure.Visible = False
                PicActSuccess.Visible = False
        End Select

        With pnlCurrent
            ' set location of screen current
            .Visible = True
            ' Every mode's panel goes to the same spot: right of grpLeft and just under grpTop,
            ' which starts at y 1 and is 42 high, hence y 43. With grpLeftWidth 150, the panel
            ' sits at x 154.
            .Location = New Point(grpLeftWidth + 4, 43)
            .Size = New System.Drawing.Size(482, 316)
            .AutoSize = True
        End With
    End Sub

#Region " LINK BUTTONS LOGO "

    ''' <summary>
    ''' Any exception from Process.Start, whatever its cause, shows the no-internet message.
    ''' </summary>
    Private Sub picTrustedLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picTrustedLogo.Click

        Try
            System.Diagnostics.Process.Start("http://www.verified-unlock.example")
        Catch
            MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the logo above: any failure to start the page shows the no-internet message.
    ''' </summary>
    Private Sub picPoweredByLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picPoweredByLogo.Click

        Try
            System.Diagnostics.Process.Start("http://www.licensing-vendor.example/products")
        Catch
            MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)
        End Try

    End Sub

#End Region

#Region " LINK BUTTONS LEFT MENU "

    ''' <summary>
    ''' Opens the support address from settings; failures of any kind show the no-internet message.
    ''' </summary>
    Private Sub lnklblSupportWebText_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblSupportWebText.LinkClicked
        Try
            System.Diagnostics.Process.Start(My.Settings.Support_URL)
        Catch
            MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)
        End Try
    End Sub

    ''' <summary>
    ''' The mailto: prefix hands the support address to the default mail client; any failure shows
    ''' the no-email-client message.
    ''' </summary>
    Private Sub lnklblSupportEmailText_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblSupportEmailText.LinkClicked

        Try
            System.Diagnostics.Process.Start("mailto:" & My.Settings.Support_Email)
        Catch
            MessageBox.Show(My.Settings.Text_Email_Client_Not_Present, My.Settings.CA_Information)
        End Try

    End Sub

#End Region

#Region " LICENSE ACTIVATION "

    ''' <summary>
    ''' Switches the activate panel to unlock-code entry the first time only. It changes the prompt,
    ''' shows the installation ID and the web-activate link, and sets blnUnlockCode so later clicks
    ''' do nothing.
    ''' </summary>
    Private Sub lnklblManualActiviate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblManualActiviate.LinkClicked

        If Not blnUnlockCode Then
            'transfer to unlock application screen
            lblEnterCode.Text = My.Settings.Text_PanelMain_ActivateApplication_EnterUnlockCode
            pnlInstallationID.Visible = True
            lnklblWebActivate.Visible = True
            blnUnlockCode = True
        End If
    End Sub

    ''' <summary>
    ''' Makes the same switch as the manual link when it has not happened yet, but leaves
    ''' lnklblWebActivate's visibility alone. It then opens ActivateURL on every click.
    ''' </summary>
    Private Sub lnklblWebActivate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblWebActivate.LinkClicked
        'transfer to unlock application screen
        If Not blnUnlockCode Then
            lblEnterCode.Text = My.Settings.Text_PanelMain_ActivateApplication_EnterUnlockCode
            pnlInstallationID.Visible = True
            blnUnlockCode = True
        End If
        Try
            System.Diagnostics.Process.Start(oProductActivation.ActivateURL)
        Catch
            MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)
        End Try

    End Sub

    ''' <summary>
    ''' The page opens only when registration is set to "After", with the computer ID and license
    ''' number passed as SiteID and serial query values. CloseDown runs in every case, including
    ''' after a failed launch.
    ''' </summary>
    Private Sub lnklblRegisterOnline_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblRegisterOnline.LinkClicked
        If My.Settings.Application_Force_Registration = "After" Then
            Try
                System.Diagnostics.Process.Start(My.Settings.Application_Register_URL & "?SiteID=" & oProductActivation.ComputerID & "&serial=" & oProductActivation.LicenseNumber)
            Catch
                MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)
            End Try
        End If
        CloseDown()
    End Sub

    ''' <summary>
    ''' Returns True only when the license text, with delimiters removed, is numeric and 15 or 18
    ''' characters long, nInternetActivate returns 0, and the license file has been written. Every
    ''' other path shows a message or simply returns, leaving the result False. SetupWebProxy is
    ''' called on oCA before anything is validated.
    ''' </summary>
    Private Function ActivateAfterregistration() As Boolean
        SetupWebProxy(oCA)
        Dim LicenseString As String = oProductActivation.RemoveDelimiters(txtLicense.Text)

        ActivateAfterregistration = False

        ' Numbers are checked before length, so "12AB" gets the numbers-only message rather than
        ' the length one.
        If Not IsNumeric(LicenseString) Then
            MessageBox.Show(My.Settings.CA_License_Only_Numbers, My.Settings.CA_Information)
        Else
            ' For example, a 15-digit or 18-digit number passes, while 16 or 17 digits are refused
            ' with the not-enough-digits message.
            If Not (LicenseString.Length = 15 Or LicenseString.Length = 18) Then
                MessageBox.Show(My.Settings.CA_License_Not_Enough_Digits, My.Settings.CA_Information)
            Else
                'create activitaion here
                Try
                    PanelProgress.Visible = False
                    ' The timer starts and the loop pumps the message queue 100 times so the form
                    ' can repaint before nInternetActivate runs on this thread.
                    Timer1.Enabled = True
                    Application.DoEvents()
                    Dim iLoop As Integer
                    For iLoop = 1 To 100
                        Application.DoEvents()
                    Next

                    Dim returnResult As Integer = 0
                    ' The inner Finally hides PanelProgress and stops the timer whether activation
                    ' returns or throws. A thrown exception is shown and the function returns
                    ' False.
                    Try
                        returnResult = oProductActivation.nInternetActivate(LicenseString)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, My.Settings.CA_Information)
                        Exit Function
                    Finally
                        PanelProgress.Visible = False
                        Timer1.Enabled = False
                    End Try
                    Application.DoEvents()

                    ' A nonzero code returns False without a message from this method.
                    If returnResult <> 0 Then
                        Exit Function
                    End If
                Catch ex As Exception
                    ' The outer handler covers failures in the progress and event-pumping steps,
                    ' resetting the same controls before returning False.
                    PanelProgress.Visible = False
                    Timer1.Enabled = False
                    MessageBox.Show(ex.Message, My.Settings.CA_Information)
                    Exit Function
                End Try
                ' The license file is written only after a 0 result, storing the number without
                ' delimiters.
                oProductActivation.WriteLicenseFile(LicenseString)
                Return True
            End If
        End If

    End Function

#End Region

End Class
