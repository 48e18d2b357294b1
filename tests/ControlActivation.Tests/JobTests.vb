Imports ControlActivation.Tests.Dialog

''' <summary>One test a job of the activation dialog, through the real form and engine stand-in.</summary>
<Collection("Dialog")>
Public Class JobTests
    Implements IClassFixture(Of LiveCAServerFixture)

    ''' <summary>Online activation asks the web service first: its stand-in runs for these tests.</summary>
    Public Sub New(service As LiveCAServerFixture)
    End Sub

    <Fact>
    Public Sub StartShowsActivationChoicesForAnUnlicensedComputer()
        Using d As New Dialog()
            Assert.Equal("None", d.Form.oProductActivation.LicenseStatus)
            Assert.Equal(Settings.Text_Title_ActivationRequired, d.Form.lblScreenTitle.Text)
            Assert.True(d.Form.pnlActivationRequired.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub WellFormedLicenseNumberReachesTheEngineWhichRefusesIt()
        Using d As New Dialog()
            d.Form.optActivate.Checked = True
            d.Form.btnContinue.PerformClick()
            d.Form.txtLicense.Text = "98765-43210-98765"
            Dim seen = d.Answering(Sub() d.Form.btnActivate.PerformClick())
            Assert.Equal({Settings.CA_Activating_Error & " 69: " & Settings.CA_CPROT_ERROR_RETURN_CODE_69}, seen)
            Assert.Equal(ProductActivation.Mode.ActivateApplication, d.Mode)
            Assert.False(IO.File.Exists(IO.Path.Combine(Folder, "license.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub UnlockCodeScreenShowsInstallationIDAndEngineRefusesTheCode()
        Using d As New Dialog()
            d.Form.optActivate.Checked = True
            d.Form.btnContinue.PerformClick()
            d.Invoke("lnklblManualActiviate_LinkClicked")
            Assert.True(d.Form.pnlInstallationID.Visible)
            Assert.Matches("^\d{4}-\d{4}-\d{4}-\d{4}$", d.Form.txtInstallationID.Text)
            Assert.Equal(d.InstallationID(), d.Form.txtInstallationID.Text)
            d.Form.txtUnlockCode.Text = "12345-12345"
            Dim seen = d.Answering(Sub() d.Form.btnActivate.PerformClick())
            Assert.Equal({Settings.CA_Activating_Error & " 3: " & Settings.CA_CPROT_ERROR_RETURN_CODE_3}, seen)
            Assert.Equal(ProductActivation.Mode.UnsuccessfulActivation, d.Mode)
            Assert.True(d.Form.PicActFailure.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CertificateImportShowsInstallationIDAndEngineRefusesTheCertificate()
        Using d As New Dialog("generation=0 certificate=1")
            d.Form.optActivate.Checked = True
            d.Form.btnContinue.PerformClick()
            Assert.True(d.Form.lnklblImportCertificate.Visible)
            d.Invoke("lnklblImportCertificate_Click")
            Assert.Equal(ProductActivation.Mode.ImportCertificate, d.Mode)
            Assert.Equal(d.InstallationID(), d.Form.txtInstallationID3.Text)
            d.Form.txtLicenseCertificate.Text = "ABCD-EFGH-IJKL-MNOP"
            Dim seen = d.Answering(Sub() d.Form.btnImportCertificate.PerformClick())
            Assert.Equal({Settings.CA_Activating_Error & " 3: " & Settings.CA_CPROT_ERROR_RETURN_CODE_3}, seen)
            Assert.Equal(ProductActivation.Mode.UnsuccessfulActivation, d.Mode)
        End Using
    End Sub

    <Fact>
    Public Sub ReturnOnlineIsRefusedAndTheDialogStays()
        Using d As New Dialog(licence:="123456789012345")
            d.ShowMode(ProductActivation.Mode.DeactivateApplication)
            Assert.Equal("12345-67890-12345", d.Form.txtDeactivateLN.Text)
            d.Form.optDeactivateYes.Checked = True
            Dim seen = d.Answering(Sub() d.Form.btnContinue.PerformClick())
            Assert.Equal({Settings.CA_Removing_Error & " 69: " & Settings.CA_CPROT_ERROR_RETURN_CODE_69}, seen)
            Assert.False(d.Form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ManualDeactivationGivesRemovalCodeAndNewInstallationID()
        Using d As New Dialog()
            d.ShowMode(ProductActivation.Mode.DeactivateApplication)
            d.Invoke("lnklblManualDeactivation_LinkClicked")
            Assert.True(d.Form.pnlManualDeactivation.Visible)
            Dim before As String = d.InstallationID()
            Dim seen = d.Answering(Sub() d.Form.btnRemove.PerformClick(), DialogResult.Yes)
            Assert.Equal(2, seen.Count)
            Assert.Equal("License removal successful.", seen(1))
            Assert.Matches("^\d{4}-\d{4}-\d{4}$", d.Form.txtRemovalCode.Text)
            Assert.Equal(d.InstallationID(), d.Form.txtInstallationID2.Text)
            Assert.NotEqual(before, d.Form.txtInstallationID2.Text)
            d.Form.oProductActivation.nAuditLicense(0)
            Assert.Equal("Deactivated", d.Form.oProductActivation.LicenseStatus)
        End Using
    End Sub

    <Fact>
    Public Sub BuyGoesToThePurchasePageAndCloses()
        Using d As New Dialog()
            d.Form.optBuy.Checked = True
            Dim seen = d.Answering(Sub() d.Form.btnContinue.PerformClick())
            ' No browser here: the purchase page can't open, which the dialog says before closing.
            Assert.Equal({Settings.Text_Internet_Connection_Not_Present}, seen)
            Assert.True(d.Form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub RegisterOnlineGoesToTheRegistrationPageAndCloses()
        Settings.Application_Force_Registration = "After"
        Try
            Using d As New Dialog(licence:="123456789012345")
                Assert.Equal(Settings.Text_PanelMain_SuccessfulRegistration_RegisterOnline, d.Form.lnklblRegisterOnline.Text)
                Assert.Matches("^\d{10}$", d.Form.oProductActivation.ComputerID)
                Assert.Equal("123456789012345", d.Form.oProductActivation.LicenseNumber)
                Dim seen = d.Answering(Sub() d.Invoke("lnklblRegisterOnline_LinkClicked"))
                Assert.Equal({Settings.Text_Internet_Connection_Not_Present}, seen)
                Assert.True(d.Form.IsDisposed)
            End Using
        Finally
            Settings.Application_Force_Registration = "During"
        End Try
    End Sub

    <Fact>
    Public Sub AboutShowsApplicationAndEngineVersion()
        Using d As New Dialog()
            Dim seen = d.Answering(Sub() d.Invoke("LinkLabel1_LinkClicked"))
            Assert.Single(seen)
            Assert.StartsWith("HelpAbout: ", seen(0))
            Assert.Contains(Settings.Application_Name, seen(0))
            Assert.Contains(Settings.Text_Status_FilechckVersion & " 6.0.1", seen(0).Replace(vbCrLf, " "))
        End Using
    End Sub

    <Fact>
    Public Sub SupportLinksAndCopyPasteButtons()
        Using d As New Dialog()
            Assert.Equal({Settings.Text_Internet_Connection_Not_Present}, d.Answering(Sub() d.Invoke("lnklblSupportWebText_LinkClicked")))
            Assert.Equal({Settings.Text_Email_Client_Not_Present}, d.Answering(Sub() d.Invoke("lnklblSupportEmailText_LinkClicked")))
            d.Form.optActivate.Checked = True
            d.Form.btnContinue.PerformClick()
            d.Invoke("lnklblManualActiviate_LinkClicked")
            d.Form.btnCopy_InstallationID.PerformClick()
            Assert.Equal(d.InstallationID(), Clipboard.GetText())
            Clipboard.SetText("12345-12345-12345")
            d.Form.btnPaste.PerformClick()
            Assert.Equal("12345-12345-12345", d.Form.txtLicense.Text)
        End Using
    End Sub

End Class
