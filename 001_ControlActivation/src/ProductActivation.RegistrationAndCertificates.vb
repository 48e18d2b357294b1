' Runs the registration, activation, license removal and certificate import/export screens of the
' activation form. Each button or link handler sets ScreenMode to a Mode value and calls
' ScreenSetup to switch the visible screen. Registration_Process checks the tagged input controls
' in tblPanel1 and asks oCA whether the username is free. It then copies the control values into
' the rows of ds, writes them as XML, and encrypts that XML together with a key built from the
' installation ID, license number and computer ID. It sends both to oCA.RegActivate and finishes
' with ActivateAfterregistration. Timer1 and PanelProgress are shared progress state: a handler
' enables the timer before slow work, the first tick shows the panel, and the handler disables the
' timer and hides the panel when it finishes or bails out.
Partial Public Class ProductActivation
    Inherits System.Windows.Forms.Form

#Region " Enumerations "

#Region " ProductActivation Screen Mode "
    ''' <summary>
    ''' Screen states stored in ScreenMode; handlers assign one of these and then call ScreenSetup,
    ''' which builds the screen from it.
    ''' </summary>
    Public Enum Mode As Short
        ActivationRequired = 0
        ActivateApplication = 1
        SuccessfulActivation = 2
        UnsuccessfulActivation = 3
        RegisterApplication = 4
        TryApplication = 5
        TrialApplication = 6
        DeactivateApplication = 7
        ManualActivation = 8
        ManualDeactivation = 9
        CheckRegistration = 10
        ImportCertificate = 11
        ExportCertificate = 12
    End Enum

#End Region

#End Region

#Region " Variable declaration "

#End Region

#Region " Form Methods "

#Region " Form Private Methods "
    ''' <summary>
    ''' Returns True only when RegActivate raised no exception and ActivateAfterregistration
    ''' returned True. Validation failures set pRegErrFlag to True and leave through Exit Function
    ''' with the default False. A web error also returns False, without touching the flag. A failing
    ''' installation ID or computer ID lookup throws ApplicationException to the caller instead.
    ''' </summary>
    Private Function Registration_Process(ByRef pRegErrFlag As Boolean) As Boolean
        Dim iCtrl As Control

        Dim sInstallationID As String
        Dim sGetComputerID As String
        Dim strPasswordCtrl As New Control
        Dim strConfirmPasswordCtrl As New Control
        Dim strUsernameCtrl As New Control
        Dim iRtnCA As String

        Dim arrInfo() As String = {""}
        Dim pXMLData As IO.StringWriter

        ' The proxy is configured before any oCA call in this method, since both CheckUserName and
        ' RegActivate go through oCA.
        SetupWebProxy(oCA)

        ' While the timer runs, each DoEvents below lets a Tick through, and the first Tick makes
        ' PanelProgress visible.
        Timer1.Enabled = True

        ' Clear out any messages set by the ErrorProvider control
        For Each iCtrl In New ArrayList(tblPanel1.Controls)
            ' Setting an empty message removes the error icon left from a previous attempt, so
            ' only the current problems are shown.
            ErrorProvider1.SetError(iCtrl, "")
        Next

        ' The caller's flag is reset so that a failure from an earlier call does not carry over.
        pRegErrFlag = False

        For Each iCtrl In tblPanel1.Controls
            ' Pumps the message queue so the form stays responsive and Timer1 can tick during the
            ' loop.
            Application.DoEvents()

            ' Convert datarow value into form control value
            If TypeOf iCtrl Is TextBox Or TypeOf iCtrl Is ComboBox Or TypeOf iCtrl Is CheckBox Then
                ' Be sure the control has a tag value
                If Not iCtrl.Tag Is Nothing Then
                    ' A tag is split on "|": field 0 is matched against the Displayname column,
                    ' field 1 equal to "1" marks a mandatory text box, and field 2 names a role.
                    ' For example, the tag "Name|1|Username" gives arrInfo(0)="Name",
                    ' arrInfo(1)="1" and arrInfo(2)="Username".
                    arrInfo = iCtrl.Tag.ToString().Split(CChar("|"))
                Else
                    ' An untagged control skips the rest of the loop body, so it gets neither role
                    ' detection nor the empty-value checks.
                    Continue For
                End If

                ' Role names are compared exactly and with case, so "password", "confirmpassword"
                ' and "Username" must appear in the tag with exactly this spelling.
                If arrInfo(2) = "password" Then
                    strPasswordCtrl = iCtrl
                End If
                If arrInfo(2) = "confirmpassword" Then
                    strConfirmPasswordCtrl = iCtrl
                End If
                If arrInfo(2) = "Username" Then
                    strUsernameCtrl = iCtrl
                End If
            End If

            ' Check for empty values
            If TypeOf iCtrl Is TextBox Then
                If CType(iCtrl, TextBox).Text = "" Then
                    ' Only text boxes whose second tag field is "1" are required; an empty
                    ' optional text box passes.
                    If arrInfo(1) = "1" Then
                        ErrorProvider1.SetError(iCtrl, My.Settings.CA_Registration_Mandatory_Text)
                        pRegErrFlag = True
                    End If
                End If
            End If

            ' Check for empty ComboBox values
            If TypeOf iCtrl Is ComboBox Then
                ' Every combo box is checked, whatever its mandatory flag says, so each one needs
                ' a selection whose text is not empty.
                If CType(iCtrl, ComboBox).SelectedItem.ToString = "" Then
                    ErrorProvider1.SetError(iCtrl, My.Settings.CA_Registration_Mandatory_Select)
                    pRegErrFlag = True
                End If
            End If

        Next

        If Not IsNothing(strPasswordCtrl) And Not IsNothing(strConfirmPasswordCtrl) Then
            ' Both password boxes get the same mismatch message, so the user sees the error next
            ' to each field.
            If strPasswordCtrl.Text <> strConfirmPasswordCtrl.Text Then
                'Dim the password text box
                ErrorProvider1.SetError(strPasswordCtrl, My.Settings.CA_Registration_Password_Mismatch)
                'Dim the "confirm password" text box
                ErrorProvider1.SetError(strConfirmPasswordCtrl, My.Settings.CA_Registration_Password_Mismatch)
                pRegErrFlag = True
            End If
        End If

        If Not IsNothing(strUsernameCtrl) Then
            Try
                'Check the username if its not used by someone else.
                iRtnCA = oCA.CheckUserName(oProductActivation.Encrypt(strUsernameCtrl.Text))

            Catch ex As Exception
                'Cannot connect to web server
                Timer1.Enabled = False
                ' The progress state is cleared here because Exit Function skips the cleanup at
                ' the end of the method.
                PanelProgress.Visible = False
                MessageBox.Show(My.Settings.CA_CPROT_ERROR_RETURN_CODE_30, My.Settings.CA_Information)
                Exit Function
            End Try
            iRtnCA = oProductActivation.Decrypt(iRtnCA)
            ' A decrypted reply of "YES" means the name is already in use, and it is reported like
            ' any other field error.
            If iRtnCA = "YES" Then
                ErrorProvider1.SetError(strUsernameCtrl, My.Settings.CA_Registration_Username_NotUnique)
                pRegErrFlag = True
            End If
        End If


        Application.DoEvents()

        ' Any error, from fields, passwords or the username, stops the method before the rows of
        ' ds are changed or anything is sent.
        If pRegErrFlag = True Then
            Timer1.Enabled = False
            PanelProgress.Visible = False
            Exit Function
        End If

        ' Update data row based on value from form control
        For Each dr As DataRow In ds.Tables(0).Rows
            Application.DoEvents()
            For Each iCtrl In tblPanel1.Controls
                ' Verification of the tag value, getting the info is done in arrInfo

                If IsNothing(iCtrl.Tag) Then
                Else
                    ' Get the tag value
                    If TypeOf iCtrl Is TextBox Or TypeOf iCtrl Is ComboBox Or TypeOf iCtrl Is CheckBox Then
                        ' Only these three control types are parsed here; any other control type
                        ' gets no branch below, so it stores nothing.
                        arrInfo = iCtrl.Tag.ToString().Split(CChar("|"))
                    End If

                    ' Convert form control values into datarow value
                    If TypeOf iCtrl Is TextBox Then
                        If dr("Displayname").ToString() = arrInfo(0) Then
                            dr("value") = CType(iCtrl, TextBox).Text
                            Exit For
                        End If
                    End If

                    ' Convert form control values into datarow value
                    If TypeOf iCtrl Is ComboBox Then
                        If dr("Displayname").ToString() = arrInfo(0) Then
                            dr("value") = CType(iCtrl, ComboBox).SelectedItem
                            Exit For
                        End If
                    End If

                    ' Convert form control values into datarow value
                    If TypeOf iCtrl Is CheckBox Then
                        If dr("Displayname").ToString() = arrInfo(0) Then
                            ' A check box is stored as 1 when checked and as 0 otherwise,
                            ' including the indeterminate state.
                            If CType(iCtrl, CheckBox).CheckState = CheckState.Checked Then
                                dr("value") = 1
                            Else
                                dr("value") = 0
                            End If
                            Exit For
                        End If
                    End If
                End If
            Next
        Next

        pXMLData = New IO.StringWriter
        ' The data set name is set before serializing, and WriteSchema puts the table schema
        ' inline with the rows, so the XML sent carries its own column definitions.
        ds.DataSetName = "DRegDefault"
        ds.Tables(0).WriteXml(pXMLData, XmlWriteMode.WriteSchema)

        Dim sLicenseNumber As String

        ' The license code must be placed in a computer independent manner. 
        ' Therefore this key should always be the same. Use removedelimiters to make it computer-independent
        sLicenseNumber = oProductActivation.RemoveDelimiters(txtLicense.Text)


        ' Get the Installation ID and Computer ID
        Dim result As Integer = 0
        ' This buffer receives the installation ID from nDisplayInstallationID and is the first
        ' part of the combined key.
        Dim buf As String = ""

        sInstallationID = ""

        Try
            ' Display the Installation ID Number
            result = oProductActivation.nDisplayInstallationID(buf)
            ' A nonzero result is an error code. The error text is only collected inside the Try
            ' and thrown after it, so the method's own Catch does not swallow the
            ' ApplicationException.
            If result <> 0 Then
                sInstallationID = "nDisplayInstallationID: Execution error [ returnResult=" & result.ToString & "]"
            End If

        Catch ex As Exception
            sInstallationID = "nDisplayInstallationID: Execution error [" + ex.Message + "]"

        End Try

        If sInstallationID <> "" Then
            ' This exception leaves the method entirely, so the registration data is never sent.
            Throw New ApplicationException(sInstallationID)
        End If

        sGetComputerID = ""

        result = 0
        Try
            ' Get Computer ID
            result = oProductActivation.nGetComputerID(sGetComputerID)
            If result <> 0 Then
                ' sInstallationID is reused here as the error holder; it is certainly empty at
                ' this point, because a non-empty value would have thrown above.
                sInstallationID = "nGetComputerID: Execution error [ returnResult=" & result.ToString & "]"

            End If
        Catch ex As Exception
            sInstallationID = "nGetComputerID: Execution error [" + ex.Message + "]"

        End Try

        If sInstallationID <> "" Then
            Throw New ApplicationException(sInstallationID)
        End If

        ' Compute Installation Key ID and initialized
        sInstallationID = buf + sLicenseNumber + sGetComputerID

        Dim sCrptedReg As String
        Dim sCrptedOrgReg As String


        ' The key encrypted next is installation ID, license number and computer ID joined in that
        ' order. For example, "1111" + "222333" + "44" gives "111122233344". Changing the order
        ' changes what the server receives.
        sCrptedReg = oProductActivation.Encrypt(pXMLData.ToString)
        sCrptedOrgReg = oProductActivation.Encrypt(sInstallationID)

        Application.DoEvents()
        Try
            ' Only an exception counts as a failure here; RegActivate's return value is not read.
            oCA.RegActivate(sCrptedReg, sCrptedOrgReg)
        Catch ex As Exception
            MessageBox.Show(My.Settings.CA_CPROT_ERROR_RETURN_CODE_30, My.Settings.CA_Information)
            Exit Function
        End Try

        Application.DoEvents()
        ' The method's result is the result of activation, which is attempted right after
        ' registration is sent.
        If ActivateAfterregistration() Then
            Registration_Process = True
        Else
            Registration_Process = False
        End If

        ' Progress cleanup runs only on this success path; the early exits above do their own
        ' cleanup.
        Timer1.Enabled = False
        PanelProgress.Visible = False
    End Function

    'Converts string into xmlreader
    Public Function LoadXMLReader(ByVal xml As String) As System.Xml.XmlReader
        ' Builds a reader for a string that may hold several top-level elements, such as "<item
        ' Text=\"A\" Value=\"1\"/><item Text=\"B\" Value=\"2\"/>". The caller owns the returned
        ' reader.
        Dim pNt As System.Xml.NameTable
        pNt = New System.Xml.NameTable()

        Dim pNsManager As System.Xml.XmlNamespaceManager
        pNsManager = New System.Xml.XmlNamespaceManager(pNt)

        ' The "rk" prefix is bound in the parser context, so elements such as rk:item parse
        ' without declaring the namespace in the string.
        pNsManager.AddNamespace("rk", "urn:combo-items")

        Dim pContext As System.Xml.XmlParserContext
        pContext = New System.Xml.XmlParserContext(Nothing, _
                                                   pNsManager, Nothing, _
                                                   System.Xml.XmlSpace.None)

        Dim oXReader As System.Xml.XmlReader
        Dim oXSettings As System.Xml.XmlReaderSettings
        oXSettings = New System.Xml.XmlReaderSettings
        ' Fragment conformance accepts input with more than one root element, or none, which
        ' Document conformance would reject.
        oXSettings.ConformanceLevel = System.Xml.ConformanceLevel.Fragment
        oXReader = System.Xml.XmlReader.Create(New System.IO.StringReader(xml), oXSettings, pContext)

        Return oXReader

    End Function

    'Add pair into combobox
    Public Sub LoadComboBox(ByVal xr As System.Xml.XmlReader, ByVal cb As ComboBox)
        ' Reads the reader to its end, so the caller should pass a fresh reader, for example one
        ' from LoadXMLReader.
        Dim sDispText As String
        Dim sValue As String

        'Loop one
        While xr.Read
            Select Case xr.NodeType
                Case Xml.XmlNodeType.Element

                    sDispText = xr.GetAttribute("Text")
                    sValue = xr.GetAttribute("Value")

                    ' Only elements that carry attributes add an entry, and the entry is the Text
                    ' attribute alone, so the combo box holds display strings and nothing else.
                    If xr.HasAttributes Then
                        cb.Items.Add(sDispText)
                    End If
            End Select
        End While

    End Sub

    ''' <summary>
    ''' The first tick after Timer1 is enabled shows the panel, moves it to the fixed position (340,
    ''' 140) and brings it to the front. Later ticks do nothing while the panel is visible. If the
    ''' panel is hidden while the timer still runs, the next tick shows it again, so handlers switch
    ''' off the timer together with hiding the panel.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Evaluate if progress bar is visible
        If PanelProgress.Visible = False Then
            PanelProgress.Visible = True
            PanelProgress.Top = 140
            PanelProgress.Left = 340
            PanelProgress.BringToFront()
            PanelProgress.BorderStyle = BorderStyle.FixedSingle
        End If

    End Sub


#End Region


#Region " Form Event Handlers "
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim frm As New HelpAbout
        frm.ShowDialog()
    End Sub

#Region " Copy Control Button "
    Private Sub btnCopy_InstallationID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy_InstallationID.Click
        ' Passing True keeps the copied text on the clipboard after the application exits.
        Clipboard.SetDataObject(txtInstallationID.Text, True)
    End Sub
    Private Sub btnCopy_RemovalCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy_RemovalCode.Click
        Clipboard.SetDataObject(txtRemovalCode.Text, True)
    End Sub

    Private Sub btnCopy_InstallationID2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy_InstallationID2.Click
        Clipboard.SetDataObject(txtInstallationID2.Text, True)

    End Sub

#End Region


    Private Sub lnklblManualDeactivation_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblManualDeactivation.LinkClicked
        Select Case workGetActivationMethod
            Case 0
                ScreenMode = Mode.ManualDeactivation
            Case 1 'registering an existing user
                ScreenMode = Mode.ExportCertificate
            Case 2 ' Use only in case of unresolved problems.
                ScreenMode = Mode.ManualDeactivation
            Case 3 'Registration workflow
                ScreenMode = Mode.ExportCertificate
        End Select

        ScreenMode = Mode.ManualDeactivation
        ScreenSetup()

    End Sub


    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim mesg As DialogResult

        ' Removal only goes ahead after an explicit Yes; any other answer does nothing.
        mesg = MessageBox.Show("Are you sure you want to remove your license?", My.Settings.CA_Information, MessageBoxButtons.YesNo)

        If mesg = Windows.Forms.DialogResult.Yes Then
            Dim result As Integer = 0
            Dim buf As String = ""

            Try
                ' Remove the license 
                result = oProductActivation.nRemoveLicense(buf)
            Catch ex As Exception
                ' If the native call throws, the handler stops here and the removal code and
                ' installation ID boxes are left as they were.
                MessageBox.Show(ex.Message, My.Settings.CA_Information)
                Exit Sub
            End Try

            ' Verify if the function succeeded
            If result = 0 Then
                MessageBox.Show("License removal successful.", My.Settings.CA_Information)

                ' In case the following will fail, then use the raw string
                Try
                    ' The removal code is shown in three groups of four, so "ABCD1234WXYZ" becomes
                    ' "ABCD-1234-WXYZ". A buffer shorter than 12 characters makes Substring throw,
                    ' and the raw buffer is shown instead.
                    txtRemovalCode.Text = buf.Substring(0, 4) + "-" + buf.Substring(4, 4) + "-" + buf.Substring(8, 4)
                Catch ex As Exception
                    txtRemovalCode.Text = buf
                End Try

                Dim sError As String
                Dim sInstallationID As String

                ' Display the Installation ID Number
                result = 0

                sInstallationID = ""
                sError = ""
                Try
                    ' After removal, a fresh installation ID is fetched, which the user needs for
                    ' manual deactivation.
                    result = oProductActivation.nDisplayInstallationID(sInstallationID)
                    If result <> 0 Then
                        sError = "nDisplayInstallationID: Execution error [ returnResult=" & result.ToString & "]"

                    End If
                Catch ex As Exception
                    sError = "nDisplayInstallationID: Execution error [" + ex.Message + "]"

                End Try

                If sError <> "" Then
                    ' This exception is not caught here, so it escapes the click handler.
                    Throw New ApplicationException(sError)
                Else
                    txtInstallationID2.Text = oProductActivation.ReformatString(sInstallationID, 4, "-"c)
                End If

                ' The remove button is disabled and Back is hidden, so the user cannot start the
                ' removal a second time or leave this screen by going back.
                btnRemove.Enabled = False
                btnBack.Visible = False

            End If  ' result = 0
        End If  ' mesg = DialogResult.Yes

    End Sub

    Private Sub lnklblManualUnlock_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblManualUnlock.LinkClicked
        ScreenMode = Mode.ManualActivation
        ScreenSetup()

    End Sub

    Protected Overrides Sub OnHelpButtonClicked(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim frmStatus As New Status
        frmStatus.ShowDialog()
        ' Cancelling the event stops the form's default help behavior after the Status dialog
        ' closes.
        e.Cancel = True

    End Sub

    Private Sub btnPaste2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste2.Click
        ' The paste happens only when the clipboard holds text; otherwise the unlock code box is
        ' left unchanged.
        If Clipboard.GetDataObject().GetDataPresent(System.Windows.Forms.DataFormats.Text) Then
            txtUnlockCode.Text = Clipboard.GetDataObject().GetData(System.Windows.Forms.DataFormats.Text).ToString
        End If
    End Sub


    ''' <summary>
    ''' Strips the delimiters, then regroups numeric codes by their length. For example, 15 digits
    ''' "123451234512345" become "12345-12345-12345", and 18 digits become three groups of six. Any
    ''' other length, or any non-numeric code, is returned without delimiters.
    ''' </summary>
    Private Function Display_LicenseCode(ByVal pLicenseCode As String) As String
        '<Summary>Remove delimiters from the code and added them according to 
        'predefined positional values</Summary>
        Dim sOutput As String

        pLicenseCode = oProductActivation.RemoveDelimiters(pLicenseCode)

        If IsNumeric(pLicenseCode) = True Then
            Select Case pLicenseCode.Length
                Case 15  ' Yearly pLicenseCode
                    sOutput = pLicenseCode.Substring(0, 5) + "-" + pLicenseCode.Substring(5, 5) + "-" + pLicenseCode.Substring(10, 5)
                Case 18  ' Used in control activation ; It includes both Installation ID and LicenseCode
                    sOutput = pLicenseCode.Substring(0, 6) + "-" + pLicenseCode.Substring(6, 6) + "-" + pLicenseCode.Substring(12, 6)
                Case Else
                    sOutput = pLicenseCode
            End Select
        Else
            sOutput = pLicenseCode
        End If
        Return sOutput

    End Function

    Private Sub btnAlreadyRegistered_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlreadyRegistered.Click
        Dim sExist As String
        Dim sEncryptedPassword As String
        Dim sEncryptedUsername As String
        Dim sEncryptedLicenseCode As String
        Dim sUsername As String
        Dim sPassword As String
        Dim sLicenseCode As String

        Dim RowCounter As Integer

        ' Surrounding spaces are trimmed, so a value made only of spaces counts as empty and is
        ' rejected below.
        sUsername = txtRegisteredUsername.Text.Trim
        sPassword = txtRegisteredPassword.Text.Trim

        If sUsername = "" Then
            MessageBox.Show(My.Settings.Text_PanelMain_Registration_InvalidUsername, My.Settings.CA_Information)
            Exit Sub
        End If

        If sPassword = "" Then
            MessageBox.Show(My.Settings.Text_PanelMain_Registration_InvalidPassword, My.Settings.CA_Information)
            Exit Sub
        End If

        SetupWebProxy(oCA)
        sEncryptedUsername = oProductActivation.Encrypt(sUsername)
        sEncryptedPassword = oProductActivation.Encrypt(sPassword)
        ' The license is sent without delimiters, so "12345-12345-12345" and "123451234512345"
        ' reach the server as the same code.
        sLicenseCode = oProductActivation.RemoveDelimiters(txtLicense.Text)
        sEncryptedLicenseCode = oProductActivation.Encrypt(sLicenseCode)

        ' The panel starts hidden and the timer starts running, so the first tick shows the panel
        ' in its fixed position.
        PanelProgress.Visible = False
        Timer1.Enabled = True
        Application.DoEvents()

        ' Initialize progress status bar
        RowCounter = 1
        ' Pumps the message queue 100 times before the blocking web call, giving Timer1 a chance
        ' to tick and show the progress panel.
        Do
            Application.DoEvents()

            RowCounter += 1
        Loop Until RowCounter > 100

        Try
            sExist = oCA.RegisterExisting(sEncryptedUsername, sEncryptedPassword, sEncryptedLicenseCode)

        Catch ex As Exception
            PanelProgress.Visible = False
            Timer1.Enabled = False

            MessageBox.Show(My.Settings.CA_CPROT_ERROR_RETURN_CODE_30, My.Settings.CA_Information)
            Exit Sub
        End Try

        Application.DoEvents()

        PanelProgress.Visible = False
        Timer1.Enabled = False

        ' The server's reply is decrypted first. "OKAY" goes on to activation, "INVALID" keeps the
        ' user on this screen with a message, and "ERROR" shows the unsuccessful screen. Any other
        ' reply matches no case, so nothing visible happens.
        Select Case oProductActivation.Decrypt(sExist)
            Case "OKAY"
                ' Both outcomes hide the two registration groups before ScreenSetup, so neither
                ' group is left showing on the result screen.
                If ActivateAfterregistration() Then
                    ScreenMode = Mode.SuccessfulActivation
                    grpAlreadyRegistered.Visible = False
                    grpNotRegistered.Visible = False
                    ScreenSetup()
                Else
                    ScreenMode = Mode.UnsuccessfulActivation
                    grpAlreadyRegistered.Visible = False
                    grpNotRegistered.Visible = False
                    ScreenSetup()
                End If
            Case "INVALID"
                MessageBox.Show(My.Settings.Text_PanelMain_Registration_InvalidUsernameAndPassword, My.Settings.CA_Information)
            Case "ERROR"
                ScreenMode = Mode.UnsuccessfulActivation
                grpAlreadyRegistered.Visible = False
                grpNotRegistered.Visible = False
                ScreenSetup()
        End Select


    End Sub

    Private Sub btnRegisterNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegisterNow.Click
        ScreenMode = Mode.RegisterApplication
        ScreenSetup()
    End Sub

    Private Sub RunApplication()
        Const sPage As String = "mailto:support@galdavo.com?subject=Request for an Zalravel Sticky license..."

        Try
            ' Opens the default mail handler through a mailto URI; any failure to start it is
            ' shown as a missing mail client.
            System.Diagnostics.Process.Start(sPage)

        Catch
            MessageBox.Show(My.Settings.Text_Email_Client_Not_Present, My.Settings.CA_Information)

        End Try

    End Sub

#Region " License Code Installation "
    Private Sub lnklblImportCertificate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnklblImportCertificate.Click
        ' Switches to the certificate import screen; ScreenSetup builds it from ScreenMode.
        ScreenMode = Mode.ImportCertificate
        ScreenSetup()
    End Sub
#End Region

#Region " License Code Removal "
    Private Sub lnklblExportCertificate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnklblExportCertificate.Click

        ' Switches to the certificate export screen.
        ScreenMode = Mode.ExportCertificate
        ScreenSetup()
    End Sub

    Private Sub btnCopy_InstallationID3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy_InstallationID3.Click
        ' Passing True keeps the installation ID on the clipboard after the application exits.
        Clipboard.SetDataObject(txtInstallationID3.Text, True)

    End Sub

    Private Sub btnCopy_ExportCertificate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy_ExportCertificate.Click
        Clipboard.SetDataObject(txtExportCertificate.Text, True)

    End Sub

    Private Sub btnPaste_LicenseCertificate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste_LicenseCertificate.Click
        If Clipboard.GetDataObject().GetDataPresent(System.Windows.Forms.DataFormats.Text) Then
            ' Pastes only text; the certificate is checked later, when the import button is
            ' pressed.
            txtLicenseCertificate.Text = Clipboard.GetDataObject().GetData(System.Windows.Forms.DataFormats.Text).ToString
        End If

    End Sub

    Private Sub btnPaste_EC_LicenseCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste_EC_LicenseCode.Click
        If Clipboard.GetDataObject().GetDataPresent(System.Windows.Forms.DataFormats.Text) Then
            txtExportLN.Text = Clipboard.GetDataObject().GetData(System.Windows.Forms.DataFormats.Text).ToString
        End If

    End Sub

    Private Sub btnImportCertificate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportCertificate.Click
        Dim result As Integer


        Dim sCertificate As String

        '<Summary>Allow to have two types of certificates
        'Plain license: 16 digits (with or without delimiters)
        'Encrypted license: 187 - provided in the new implementation
        '</Summary>

        sCertificate = oProductActivation.RemoveDelimiters(txtLicenseCertificate.Text.Trim)
        ' After delimiter removal, only 16 characters (plain) or 187 characters are accepted. For
        ' example, "1234-5678-9012-3456" becomes 16 digits and passes, while 15 digits are
        ' rejected.
        If Not (sCertificate.Length = 187 Or sCertificate.Length = 16) Then
            MessageBox.Show(My.Settings.CA_License_Not_Enough_Digits, My.Settings.CA_Information)
            Exit Sub
        End If


        ' Initialize result, this buffer will have when function return
        result = 0

        Try
            ' Install the license 
            result = oProductActivation.nInstallLicense(sCertificate)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Settings.CA_Information)
            Exit Sub
        End Try

        ' Verify if the function succeeded
        If result <> 0 Then
            ScreenMode = Mode.UnsuccessfulActivation
            ScreenSetup()
        Else
            ' License renewed successfully
            ScreenMode = Mode.SuccessfulActivation
            ScreenSetup()
        End If

    End Sub

    Private Sub btnExportCertificate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportCertificate.Click
        Dim mesg As DialogResult

        Dim sLicenseCode As String = oProductActivation.RemoveDelimiters(txtExportLN.Text)

        ' Accepts only numeric codes of 15 or 18 digits after delimiter removal, the same lengths
        ' that Display_LicenseCode formats. An empty code is also rejected by the length test.
        If sLicenseCode = "" Or _
          Not (sLicenseCode.Length = 15 Or sLicenseCode.Length = 18) Or _
          Not IsNumeric(sLicenseCode) Then
            MessageBox.Show(My.Settings.CA_Cannot_Retrieve_Deactiavate, My.Settings.CA_Information)
            Exit Sub
        End If

        mesg = MessageBox.Show("Are you sure?", My.Settings.CA_Information, MessageBoxButtons.YesNo)

        If mesg = Windows.Forms.DialogResult.Yes Then
            Dim sImportCertificate As String
            sImportCertificate = ""
            ' Export the license 
            If oProductActivation.nExportLicense(sLicenseCode, sImportCertificate) = 0 Then
                MessageBox.Show(My.Settings.Text_PanelMain_DeActivateApplication_Successful, My.Settings.CA_Information)
                txtExportCertificate.Text = sImportCertificate
                ' On success the export button is disabled and Back is hidden, so the same license
                ' cannot be exported again from this screen.
                btnExportCertificate.Enabled = False
                btnBack.Visible = False

            End If
        End If

    End Sub


    ' Manual Activation
    Private Sub lnklblWebActivate2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblWebActivate2.LinkClicked
        Try
            ' Opens the activation URL with the default handler; any exception is reported as a
            ' missing internet connection.
            System.Diagnostics.Process.Start(oProductActivation.ActivateURL)

        Catch
            MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)

        End Try

    End Sub

    Private Sub lnklblWebDeactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnklblWebDeactivate.Click

        Try
            ' Opens the deactivation URL the same way, with the same fallback message.
            System.Diagnostics.Process.Start(oProductActivation.DeactivateURL)

        Catch
            MessageBox.Show(My.Settings.Text_Internet_Connection_Not_Present, My.Settings.CA_Information)

        End Try

    End Sub

    Private Sub btnPaste_DeactivateLN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste_DeactivateLN.Click
        If Clipboard.GetDataObject().GetDataPresent(System.Windows.Forms.DataFormats.Text) Then
            txtDeactivateLN.Text = Clipboard.GetDataObject().GetData(System.Windows.Forms.DataFormats.Text).ToString
        End If

    End Sub

    Private Sub btnCopy_IC_LicenseCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy_IC_LicenseCode.Click
        ' Passing True keeps the license number on the clipboard after the application exits.
        Clipboard.SetDataObject(txtImportLN.Text, True)

    End Sub

    Private Sub lnklblImportCertificate2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblImportCertificate2.LinkClicked
        ' We changed to this screen since we want to be completely disconnected 
        ' from the Web Server 
        blnDeactivateImportLicense = True
        ScreenMode = Mode.ImportCertificate
        ScreenSetup()
    End Sub

#End Region


#End Region

#End Region


End Class
