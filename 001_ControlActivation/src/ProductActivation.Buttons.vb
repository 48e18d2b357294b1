' Drives the activation wizard form: each button handler branches on ScreenMode, validates input,
' calls the activation object or the remote service, sets the next ScreenMode and calls
' ScreenSetup to redraw. Activation takes one of two routes. An unlock code can be installed
' locally, or a license number is checked against the service and then activated over the
' internet; both can end by writing the license file. The registration region builds a scrollable
' input form at run time from an encrypted XML definition the service returns. The ds DataSet,
' ScreenMode and the Boolean flags are shared between these handlers.
Imports System.IO
Imports System.Security
Imports System.Security.Permissions
Imports System.Xml
Imports Microsoft.Win32
Imports System.Threading

Partial Public Class ProductActivation
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled by Registration_Setup from the decrypted definition using its inline schema; the form
    ''' is built from Tables(0).
    ''' </summary>
    Public ds As New DataSet
    ''' <summary>
    ''' Compared with "Install" and "Trial" in btnBack_Click to pick which starting screen Back
    ''' returns to.
    ''' </summary>
    Private ScreenPurpose As String
    ''' <summary>
    ''' Current wizard step, holding a Mode value; every handler here branches on it, and
    ''' ScreenSetup redraws the form from it.
    ''' </summary>
    Private ScreenMode As Short
    ''' <summary>
    ''' When True together with a non-empty unlock code, btnActivate_Click takes the local unlock
    ''' path instead of the online one; btnBack_Click clears it.
    ''' </summary>
    Private blnUnlockCode As Boolean
    Private blnCreateForm As Boolean
    ''' <summary>
    ''' Decides whether Back from the ImportCertificate screen goes to DeactivateApplication or to
    ''' ActivateApplication.
    ''' </summary>
    Private blnDeactivateImportLicense As Boolean

    ''' <summary>
    ''' Runs either the unlock-code install or the online license check and activation, then updates
    ''' ScreenMode. Every failed check shows a message and returns with the screen unchanged.
    ''' </summary>
    Private Sub btnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActivate.Click


        Dim lRetCode As Integer

        ' The proxy is configured before any call on oCA below.
        SetupWebProxy(oCA)

        Dim dResult As DialogResult
        Dim sLicense As String
        Dim sReCancel As String
        Dim eResult As String

        ' Both boxes are cleaned first so the length and numeric checks below judge only the
        ' cleaned text.
        sLicense = oProductActivation.RemoveDelimiters(txtLicense.Text)
        sReCancel = oProductActivation.RemoveDelimiters(txtUnlockCode.Text)


        ' Install license
        If blnUnlockCode And sReCancel <> "" Or ScreenMode = Mode.ManualActivation Then
            If Not IsNumeric(sReCancel) Then
                MessageBox.Show(My.Settings.CA_UnlockCode_Only_Numbers, My.Settings.CA_Information)
                Exit Sub
            End If
            ' Only 5, 10, 15 or 16 digits pass; a 12-digit code is rejected here before any
            ' install is attempted.
            If Not (sReCancel.Length = 5 Or sReCancel.Length = 10 Or sReCancel.Length = 15 Or sReCancel.Length = 16) Then
                MessageBox.Show(My.Settings.CA_UnlockCode_Not_Enough_Digits, My.Settings.CA_Information)
                Exit Sub
            End If

            ' Check if Cancellation Code provided is valid
            lRetCode = 0
            Try
                ' An exception ends the handler with its message shown and ScreenMode left as it
                ' was.
                lRetCode = oProductActivation.nInstallLicense(sReCancel)
            Catch ex As Exception
                MessageBox.Show(ex.Message, My.Settings.CA_Information)
                Exit Sub
            End Try

            ' A non-zero return shows the unsuccessful screen and returns before the license file
            ' step at the end.
            If lRetCode <> 0 Then
                ScreenMode = Mode.UnsuccessfulActivation
                ScreenSetup()
                Exit Sub
            End If

            ' Falls through to the license-file step, which writes txtLicense's cleaned text if
            ' that box is not empty.
            ScreenMode = Mode.SuccessfulActivation

            ' Activation Code required
        Else
            ' Checked before IsNumeric so an empty box gets the not-enough-digits message rather
            ' than the numbers-only one.
            If sLicense.Length = 0 Then
                MessageBox.Show(My.Settings.CA_License_Not_Enough_Digits, My.Settings.CA_Information)
                Exit Sub
            End If
            If Not IsNumeric(sLicense) Then
                MessageBox.Show(My.Settings.CA_License_Only_Numbers, My.Settings.CA_Information)
                Exit Sub
            End If
            ' Only 15- or 18-digit license numbers pass.
            If Not (sLicense.Length = 15) And Not (sLicense.Length = 18) Then
                MessageBox.Show(My.Settings.CA_License_Not_Enough_Digits, My.Settings.CA_Information)
                Exit Sub
            End If

            ' The license goes to the service encrypted, and the reply is decrypted before being
            ' compared with the plain words below.
            eResult = oProductActivation.Encrypt(sLicense)

            ' Is this user allowed to Register ?
            Dim sRegAccepted As String = ""
            Try
                ' Any failure in the service call or in decrypting its reply is reported as the
                ' return-code-30 message.
                sRegAccepted = oProductActivation.Decrypt(oCA.CheckRegistration(eResult))
            Catch oAppEx As Exception
                MessageBox.Show(My.Settings.CA_CPROT_ERROR_RETURN_CODE_30, My.Settings.CA_Information)
                Exit Sub
            End Try

            ' "REGISTERED" only shows a notice and then continues to activation. "ALLOWED"
            ' continues unless the user answers Yes. Any other reply also continues. Only
            ' "FORCED", or a Yes, leaves for a registration screen.
            Select Case sRegAccepted
                Case "REGISTERED"
                    ' Already registered
                    MessageBox.Show("This code has already been registered.", My.Settings.Application_Name, MessageBoxButtons.OK)

                Case "ALLOWED"
                    ' Existing user ?
                    dResult = MessageBox.Show(My.Settings.Text_Registration_option, My.Settings.Application_Name, MessageBoxButtons.YesNo)
                    If dResult = DialogResult.Yes Then
                        ScreenMode = Mode.CheckRegistration
                        ScreenSetup()
                        Exit Sub
                    End If

                Case "FORCED"
                    ' New user screen
                    ScreenMode = Mode.RegisterApplication
                    ScreenSetup()
                    Exit Sub
            End Select

            ' Activation
            Try

                ' The DoEvents calls pump pending window messages so the form repaints and the
                ' timer is serviced before the blocking activation call.
                PanelProgress.Visible = False
                Timer1.Enabled = True
                Application.DoEvents()
                Dim iLoop As Integer
                For iLoop = 1 To 100
                    Application.DoEvents()
                Next iLoop

                lRetCode = 0
                Try
                    ' Finally stops the timer and hides the progress panel on success and on error
                    ' alike, including when the Catch exits the handler.
                    lRetCode = oProductActivation.nInternetActivate(sLicense)
                Catch oErr As Exception
                    MessageBox.Show(oErr.Message, My.Settings.CA_Information)
                    Exit Sub
                Finally
                    PanelProgress.Visible = False
                    Timer1.Enabled = False
                End Try

                Application.DoEvents()
                ' A non-zero code leaves the screen as it is, with no mode change and no license
                ' file written.
                If lRetCode <> 0 Then Exit Sub

            Catch oErr As Exception
                PanelProgress.Visible = False
                Timer1.Enabled = False
                MessageBox.Show(oErr.Message, My.Settings.CA_Information)
                Exit Sub
            End Try

            ' Turn on Force Registration after they do the FIRST activate process
            Select Case ScreenMode
                Case Mode.ActivateApplication
                    If My.Settings.Application_Force_Registration = "After" Then
                        ScreenMode = Mode.CheckRegistration
                    Else
                        ScreenMode = Mode.SuccessfulActivation
                    End If

            End Select
        End If

        ' Reached after either route. The file is written whenever the license box is non-empty
        ' after cleaning.
        If sLicense.Length > 0 Then
            oProductActivation.WriteLicenseFile(sLicense)
        End If

        ScreenSetup()

    End Sub

    ''' <summary>
    ''' Maps each screen to the one before it. Clearing blnUnlockCode first makes the next Activate
    ''' use the online route unless the mode is ManualActivation.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click

        blnUnlockCode = False

        Select Case ScreenMode
            Case Mode.ActivateApplication ' Activate Product
                ' A ScreenPurpose other than "Install" or "Trial" leaves ScreenMode unchanged, but
                ' the screen is still redrawn.
                Select Case ScreenPurpose
                    Case "Install"
                        ScreenMode = Mode.ActivationRequired
                    Case "Trial"
                        ScreenMode = Mode.TrialApplication
                End Select
                ScreenSetup()

            Case Mode.TryApplication ' Already Activated Product
                Select Case ScreenPurpose
                    Case "Install"
                        ScreenMode = Mode.ActivationRequired
                    Case "Trial"
                        ScreenMode = Mode.TrialApplication
                End Select
                ScreenSetup()

            ' The manual activation, manual deactivation and export screens all return to the
            ' deactivation screen.
            Case Mode.ManualActivation, Mode.ManualDeactivation, Mode.ExportCertificate ' Activate Unlock
                ScreenMode = Mode.DeactivateApplication
                ScreenSetup()
            Case Mode.DeactivateApplication
                ScreenMode = Mode.TrialApplication
                ScreenSetup()
            Case Mode.RegisterApplication ' Register New User
                ScreenMode = Mode.ActivateApplication

                ScreenSetup()

            Case Mode.CheckRegistration ' Register Existing user
                ScreenMode = Mode.ActivateApplication
                ScreenSetup()

            Case Mode.ImportCertificate ' Register New User
                If blnDeactivateImportLicense = True Then
                    ScreenMode = Mode.DeactivateApplication
                Else
                    ScreenMode = Mode.ActivateApplication
                End If
                ScreenSetup()
        End Select
    End Sub

    ''' <summary>
    ''' Every listed mode closes the form; a mode not listed here, such as TrialApplication, makes
    ''' Cancel do nothing.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Select Case ScreenMode
            Case Mode.ActivationRequired ' Activate or Try
                ' Shutdown
                CloseDown()
            Case Mode.ActivateApplication ' Activate Product
                ' Shutdown
                CloseDown()
            Case Mode.SuccessfulActivation, Mode.UnsuccessfulActivation ' Successful or Unsuccessful Intall
                ' Shutdown
                CloseDown()
            Case Mode.CheckRegistration
                CloseDown()
            Case Mode.RegisterApplication ' Register New User
                ' Shutdown
                CloseDown()
            Case Mode.TryApplication ' Already Activated Product
                ' Shutdown
                CloseDown()
            Case Mode.DeactivateApplication ' Deactivate/AboutCP
                ' Shutdown
                CloseDown()
            Case Mode.ManualActivation ' Activate Unlock
                ' Shutdown
                CloseDown()
            Case Mode.ManualDeactivation ' Activate Unlock
                ' Shutdown
                CloseDown()
            Case Mode.ImportCertificate ' Register Existing User
                ' Shutdown
                CloseDown()
            Case Mode.ExportCertificate ' Successful Deactivation
                ' Shutdown
                CloseDown()
        End Select
    End Sub

    ''' <summary>
    ''' Acts on the option chosen on the current screen: advance to another screen, start the
    ''' application, open the purchase page, register or deactivate.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click

        Dim iLoop As Integer
        Dim bRegErrFlag As Boolean
        Select Case ScreenMode
            Case Mode.ActivationRequired
                If optActivate.Checked Then
                    ScreenMode = Mode.ActivateApplication
                    ScreenSetup()
                ElseIf optTry.Checked Then
                    Try
                        ' If the application cannot be started, a message is shown and the handler
                        ' returns with the form still open.
                        RunApplication()
                    Catch
                        MessageBox.Show(My.Settings.Text_Application_Not_Present, My.Settings.CA_Information)
                        Exit Sub
                    End Try
                    CloseDown()

                    ScreenMode = Mode.TryApplication
                    ScreenSetup()
                ElseIf optBuy.Checked Then
                    Try
                        ' Opens the purchase address through the shell; any failure is reported as
                        ' a missing internet connection, and the form closes either way.
                        System.Diagnostics.Process.Start(My.Settings.Application_Purchase_URL)
                    Catch oAppEx As Exception
                        MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)
                    End Try
                    CloseDown()
                End If

            Case Mode.TrialApplication
                If optTrialActivate.Checked Then
                    ScreenMode = Mode.ActivateApplication
                    ScreenSetup()
                ElseIf optTrialTry.Checked Then
                    Try
                        RunApplication()
                    Catch
                        MessageBox.Show(My.Settings.Text_Application_Not_Present, My.Settings.CA_Information)
                        Exit Sub
                    End Try
                    CloseDown()

                    ScreenMode = Mode.TryApplication
                    ScreenSetup()
                ElseIf optTrialBuy.Checked Then
                    Try
                        System.Diagnostics.Process.Start(My.Settings.Application_Purchase_URL)
                    Catch oAppEx As Exception
                        MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)
                    End Try
                    CloseDown()
                ElseIf optTrialDeactivate.Checked Then
                    ScreenMode = Mode.DeactivateApplication
                    ScreenSetup()
                    ' Showing Back after ScreenSetup lets btnBack_Click return from
                    ' DeactivateApplication to TrialApplication.
                    btnBack.Visible = True
                End If


            Case Mode.RegisterApplication

                ' ExistingUser reads the checkbox added by Registration_Setup, and it also enables
                ' or disables the other registration fields to match.
                If ExistingUser() Then
                    ScreenMode = Mode.CheckRegistration                       'RegistrationForm
                    ScreenSetup()

                Else
                    ' Registration Process

                    If Registration_Process(bRegErrFlag) Then 'registration successful -> screenmode = 2
                        ScreenMode = Mode.SuccessfulActivation
                        tblPanel1.Visible = False
                        ScreenSetup()
                    Else
                        ' If bRegErrFlag is True after a failed registration, mode and screen are
                        ' left as they are.
                        If bRegErrFlag = False Then ' registration unsuccessful -> screenmode = 3
                            ScreenMode = Mode.UnsuccessfulActivation
                            ScreenSetup()
                        End If
                        Exit Sub
                    End If

                End If

            Case Mode.DeactivateApplication

                ' Choosing No only closes the form.
                If optDeactivateNo.Checked = True Then
                    ' Show Application
                    Try
                    Catch        'Application not present
                        MessageBox.Show(My.Settings.Text_Application_Not_Present, My.Settings.CA_Information)
                    End Try
                    CloseDown()

                ElseIf optDeactivateYes.Checked = True Then
                    ' Deactivation

                    ' check license number
                    Dim sLicense As String
                    Dim lRetCode As Integer

                    sLicense = oProductActivation.RemoveDelimiters(txtDeactivateLN.Text)

                    ' Precedence makes this "empty, or neither 15 nor 18 digits"; both failures
                    ' share one message with the non-numeric check below.
                    If sLicense = "" Or Not (sLicense.Length = 15) And Not (sLicense.Length = 18) Then
                        MessageBox.Show(My.Settings.CA_Cannot_Retrieve_Deactiavate, My.Settings.CA_Information)
                        Exit Sub
                    End If

                    If Not IsNumeric(sLicense) Then
                        MessageBox.Show(My.Settings.CA_Cannot_Retrieve_Deactiavate, My.Settings.CA_Information)
                        Exit Sub
                    End If

                    PanelProgress.Visible = False
                    Timer1.Enabled = True
                    Application.DoEvents()
                    For iLoop = 1 To 100
                        Application.DoEvents()
                    Next iLoop

                    ' do it
                    lRetCode = 0
                    Try
                        ' Returns the license through the activation object; a thrown error resets
                        ' the progress display before showing its message.
                        lRetCode = oProductActivation.nReturnLicense(sLicense)
                    Catch oErr As Exception
                        PanelProgress.Visible = False
                        Timer1.Enabled = False

                        MessageBox.Show(oErr.Message, My.Settings.CA_Information)
                        Exit Sub
                    End Try

                    Application.DoEvents()

                    PanelProgress.Visible = False
                    Timer1.Enabled = False

                    ' A non-zero code shows nothing here and leaves the form open on the
                    ' deactivation screen.
                    If lRetCode = 0 Then
                        MessageBox.Show(My.Settings.Text_PanelMain_DeActivateApplication_Successful, My.Settings.CA_Information)

                        ' Shutdown
                        CloseDown()
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Copies clipboard text into the license box unchanged; delimiters are stripped later, when
    ''' Activate is pressed.
    ''' </summary>
    Private Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        Dim iData As IDataObject = Clipboard.GetDataObject()
        If (iData.GetDataPresent(DataFormats.Text)) Then
            txtLicense.Text = iData.GetData(DataFormats.Text).ToString()
        End If
    End Sub

    ''' <summary>
    ''' Starts the application if it can, reports a failure, and closes the form in both cases.
    ''' </summary>
    Private Sub btnStartTrial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartTrial.Click
        Try
            RunApplication()
        Catch
            MessageBox.Show(My.Settings.Text_Application_Not_Present, My.Settings.CA_Information)
        End Try
        CloseDown()

    End Sub
    Private Sub picVendorLogo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picVendorLogo.Click

        Try
            System.Diagnostics.Process.Start(My.Settings.Application_Website_URL)
        Catch oAppEx As Exception
            MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)
        End Try

    End Sub
    ''' <summary>
    ''' Start Trial is enabled only after the accept option is clicked; decline disables it again.
    ''' </summary>
    Private Sub optAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAccept.Click
        If Me.optAccept.Checked Then
            btnStartTrial.Enabled = True
        End If
    End Sub

    Private Sub optDecline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDecline.Click
        If Me.optDecline.Checked Then
            btnStartTrial.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The splash screen is closed first if it exists, then this form is closed and disposed.
    ''' </summary>
    Private Sub CloseDown()
        If Not My.Application.SplashScreen Is Nothing Then
            My.Application.SplashScreen.Close()
        End If
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            ' The help file is looked up in the startup folder and opened at topic id "1"; any
            ' exception is reported as the file not being found.
            Help.ShowHelp(Me, Application.StartupPath & "/" & My.Settings.CA_Help_Filename, HelpNavigator.TopicId, "1")

        Catch oErr As Exception
            MessageBox.Show("Help file not found: " & My.Settings.CA_Help_Filename, My.Settings.CA_Information)
            Exit Sub
        End Try

    End Sub

#Region "Registration dynamic form"

    ''' <summary>
    ''' Builds the registration inputs in tblPanel1 from the service's definition. Label and input
    ''' controls are added in pairs, so with two columns each label sits beside its input. Service
    ''' failures are rethrown as ApplicationException carrying the return-code-30 message, for the
    ''' caller to handle.
    ''' </summary>
    Private Sub Registration_Setup()

        SetupWebProxy(oCA)
        Application.DoEvents()

        ' Parameters
        Dim sCPMSerial As String
        Dim sDefinition As String

        ' Timing setup
        ' 10 minutes
        Timer1.Enabled = True
        ' 600000 ms is the 10 minutes noted above, applied to the service calls made while
        ' building the form.
        oCA.Timeout = 600000

        ' The serial comes from the license box, so that box must still hold the number used for
        ' activation.
        sCPMSerial = oProductActivation.RemoveDelimiters(txtLicense.Text)

        Try
            ' Both the serial and the language setting are sent encrypted; on failure the progress
            ' display is reset before rethrowing.
            sDefinition = oCA.GetRegDefinition(oProductActivation.Encrypt(sCPMSerial), oProductActivation.Encrypt(My.Settings.CA_Language))
        Catch ex As Exception
            Timer1.Enabled = False
            PanelProgress.Visible = False
            Throw New System.ApplicationException(My.Settings.CA_CPROT_ERROR_RETURN_CODE_30)
        End Try

        Dim Reader As New StringReader(oProductActivation.Decrypt(sDefinition))
        ' ReadSchema takes the column types from the schema embedded in the decrypted XML.
        ds.ReadXml(Reader, XmlReadMode.ReadSchema)
        Dim rowCount As Integer
        rowCount = 0

        Dim dr As DataRow
        Dim ctlLabel As Control
        Dim sValue As String
        Dim bVisible As Boolean
        Dim tbHeader As TextBox

        ' Cleaning
        tblPanel1.Controls.Clear()

        ' The panel takes the size of the success panel, and AutoScroll lets a long definition
        ' scroll within it.
        With tblPanel1
            .Top = 0
            .Left = 0
            .Height = pnlSuccessfulActivation.Height
            .Width = pnlSuccessfulActivation.Width
            .AutoScroll = True

        End With

        'Text boxes
        tbHeader = New TextBox()
        tbHeader.Text = My.Settings.CA_Registration_Header_Text
        tblPanel1.Controls.Add(tbHeader)
        tbHeader.Margin = New Padding(10, 0, 10, 0)
        tbHeader.Anchor = AnchorStyles.Right Or AnchorStyles.Left
        tbHeader.Multiline = True
        tbHeader.WordWrap = True
        tbHeader.BorderStyle = BorderStyle.None
        tbHeader.Height = My.Settings.CA_Registration_Header_Height
        tbHeader.Name = "registrationHeader"
        ' The header spans both columns, so the label/input pairs after it start on their own row.
        tblPanel1.SetColumnSpan(tbHeader, 2)

        ' Add existing user checkbox

        Dim ctlInput As Control = New CheckBox()
        Dim lbl As Control = New Label()
        ctlInput.Name = "checkboxExistingUser"
        ctlInput.Text = "Existing user?"
        lbl.Text = ""
        lbl.Margin = New Padding(5, 6, 0, 0)
        ctlInput.Margin = New Padding(10, 0, 100, 0)
        ctlInput.Anchor = AnchorStyles.Right Or AnchorStyles.Left
        AddHandler DirectCast(ctlInput, System.Windows.Forms.CheckBox).CheckedChanged, AddressOf ExistingUserChecked
        tblPanel1.Controls.Add(lbl)
        tblPanel1.Controls.Add(ctlInput)


        ' Each definition row adds one label and one input, in row order.
        For Each dr In ds.Tables(0).Rows

            Application.DoEvents()

            'Set visibility
            sValue = CStr(dr("Displayname"))
            bVisible = True

            ' Only these seven display names are shown. Other rows still get hidden controls with
            ' their Tags, so they stay in tblPanel1.Controls. Example: a row named "Phone" is
            ' created but not visible.
            If Not (sValue = "First Name") And Not (sValue = "Last Name") And Not (sValue = "Company Name") And Not (sValue = "Username") And Not (sValue = "E-mail address") And Not (sValue = "PASSWORD") And Not (sValue = "Confirm Password") Then
                bVisible = False
            End If

            ' FieldType 1 to 5 selects the control. Any other value adds nothing, and the two
            ' visibility lines after the Select then apply to the previous row's pair.
            Select Case dr("FieldType").ToString
                Case "1" ' Text Box
                    ctlInput = New TextBox()
                    lbl = New Label()
                    CType(ctlInput, System.Windows.Forms.TextBox).MaxLength = CInt(dr("maxlength"))
                    ' The Tag packs display name, mandatory flag and field name separated by "|".
                    ' A row named "First Name" gives a Tag beginning "First Name|".
                    ctlInput.Tag = dr("Displayname").ToString & "|" & dr("Manditory").ToString & "|" & dr("Fieldname").ToString
                    lbl.Text = dr("Displayname").ToString
                    lbl.Margin = New Padding(5, 6, 0, 0)
                    ctlInput.Margin = New Padding(10, 0, 100, 0)
                    ctlInput.Anchor = AnchorStyles.Right Or AnchorStyles.Left
                    tblPanel1.Controls.Add(lbl)
                    tblPanel1.Controls.Add(ctlInput)

                Case "2" ' Dropdown list
                    ctlInput = New ComboBox()
                    lbl = New Label()
                    ctlInput.Tag = dr("Displayname").ToString & "|" & dr("Manditory").ToString & "|" & dr("Fieldname").ToString
                    lbl.Text = dr("Displayname").ToString

                    Dim sXML As String
                    Dim Reader1 As XmlReader
                    Try
                        ' The row's Options value is sent encrypted to fetch the list items; a
                        ' failure resets progress and rethrows like the definition call.
                        sXML = oCA.GetComboData(oProductActivation.Encrypt(dr("Options").ToString))
                    Catch ex As Exception
                        Timer1.Enabled = False
                        PanelProgress.Visible = False
                        Throw New System.ApplicationException(My.Settings.CA_CPROT_ERROR_RETURN_CODE_30)
                    End Try

                    ' The decrypted item XML is read into the combo box by LoadXMLReader and
                    ' LoadComboBox.
                    Reader1 = LoadXMLReader(oProductActivation.Decrypt(sXML))

                    LoadComboBox(Reader1, ctlInput)
                    CType(ctlInput, System.Windows.Forms.ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
                    ' Setting SelectedIndex to 0 needs at least one loaded item; an empty list
                    ' makes this assignment throw ArgumentOutOfRangeException.
                    CType(ctlInput, System.Windows.Forms.ComboBox).SelectedIndex = 0
                    lbl.Margin = New Padding(5, 6, 0, 0)
                    ctlInput.Margin = New Padding(10, 0, 100, 0)
                    ctlInput.Anchor = AnchorStyles.Right Or AnchorStyles.Left
                    tblPanel1.Controls.Add(lbl)
                    tblPanel1.Controls.Add(ctlInput)

                ' Numeric fields are plain text boxes limited by maxlength. Without an Anchor they
                ' are not stretched to the column width.
                Case "3" ' Numeric
                    ctlInput = New TextBox()
                    lbl = New Label()
                    CType(ctlInput, System.Windows.Forms.TextBox).MaxLength = CInt(dr("maxlength"))
                    ctlInput.Tag = dr("Displayname").ToString & "|" & dr("Manditory").ToString & "|" & dr("Fieldname").ToString
                    lbl.Text = dr("Displayname").ToString
                    lbl.Margin = New Padding(5, 6, 0, 0)
                    ctlInput.Margin = New Padding(10, 0, 100, 0)
                    tblPanel1.Controls.Add(lbl)
                    tblPanel1.Controls.Add(ctlInput)

                Case "4" ' Password
                    ctlInput = New TextBox()
                    lbl = New Label()
                    CType(ctlInput, System.Windows.Forms.TextBox).MaxLength = CInt(dr("maxlength"))
                    ' Masks typed characters; MaxLength still applies.
                    CType(ctlInput, System.Windows.Forms.TextBox).PasswordChar = "*"
                    ctlInput.Tag = dr("Displayname").ToString & "|" & dr("Manditory").ToString & "|" & dr("Fieldname").ToString
                    lbl.Text = dr("Displayname").ToString
                    lbl.Margin = New Padding(5, 6, 0, 0)
                    ctlInput.Margin = New Padding(10, 0, 100, 0)
                    tblPanel1.Controls.Add(lbl)
                    tblPanel1.Controls.Add(ctlInput)

                Case "5" ' Check Box
                    ctlInput = New CheckBox()
                    lbl = New Label()
                    ctlInput.Tag = dr("Displayname").ToString & "|" & dr("Manditory").ToString & "|" & dr("Fieldname").ToString
                    ' The checkbox carries its own caption, so its label is left blank to keep the
                    ' pairing.
                    ctlInput.Text = dr("Displayname").ToString
                    lbl.Text = ""
                    lbl.Margin = New Padding(5, 6, 0, 0)
                    ctlInput.Margin = New Padding(10, 0, 100, 0)
                    ctlInput.Anchor = AnchorStyles.Right Or AnchorStyles.Left
                    tblPanel1.Controls.Add(lbl)
                    tblPanel1.Controls.Add(ctlInput)
            End Select

            lbl.Visible = bVisible
            ctlInput.Visible = bVisible

        Next
        ' Progress is reset only after every row is built; errors were handled in the Catch blocks
        ' above.
        Timer1.Enabled = False
        PanelProgress.Visible = False
        blnCreateForm = False

    End Sub

    ''' <summary>
    ''' Handles the existing-user checkbox: while it is ticked, the other registration controls are
    ''' disabled so only that choice applies, and they are re-enabled when it is cleared.
    ''' </summary>
    Sub ExistingUserChecked(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim bIsChecked As Boolean = False

        ' The lookup yields Nothing until Registration_Setup has built the form, and then the
        ' handler does nothing.
        Dim cb As CheckBox = CType(tblPanel1.Controls("checkboxExistingUser"), CheckBox)

        If Not cb Is Nothing Then
            bIsChecked = cb.Checked
            Dim ctrl As Control

            For Each ctrl In tblPanel1.Controls
                If ctrl IsNot cb AndAlso ctrl.Name IsNot "registrationHeader" Then
                    ctrl.Enabled = Not bIsChecked
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the existing-user checkbox state, or False when the form has not been built. It also
    ''' reapplies the enabled state to every other control in the panel, before btnContinue_Click
    ''' chooses between CheckRegistration and Registration_Process.
    ''' </summary>
    Private Function ExistingUser() As Boolean
        Dim bIsChecked As Boolean = False

        Dim cb As CheckBox = CType(tblPanel1.Controls("checkboxExistingUser"), CheckBox)

        If Not cb Is Nothing Then
            bIsChecked = cb.Checked
            Dim ctrl As Control

            For Each ctrl In tblPanel1.Controls
                If ctrl IsNot cb Then
                    ctrl.Enabled = Not bIsChecked
                End If
            Next
        End If

        Return bIsChecked
    End Function


#End Region

End Class
