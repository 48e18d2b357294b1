Imports ControlActivation.Tests.Dialog

''' <summary>
''' The dialog's input rules: what it refuses itself, with its own message, and what it hands on to
''' the engine (whose refusal then shows).
''' </summary>
<Collection("Dialog")>
Public Class InputRuleTests

    Private Shared ReadOnly EngineRefusesCode As String = Settings.CA_Activating_Error & " 3: " & Settings.CA_CPROT_ERROR_RETURN_CODE_3

    <Fact>
    Public Sub LicenseNumberMustBe15Or18DigitsBeforeAnythingIsAsked()
        Using d As New Dialog()
            d.ShowMode(ProductActivation.Mode.ActivateApplication)
            For Each entry In {({"", Settings.CA_License_Not_Enough_Digits}), ({"12345-abcde-12345", Settings.CA_License_Only_Numbers}),
                               ({"12345-12345-1234", Settings.CA_License_Not_Enough_Digits})}
                d.Form.txtLicense.Text = entry(0)
                Assert.Equal({entry(1)}, d.Answering(Sub() d.Form.btnActivate.PerformClick()))
            Next
            Assert.Equal(ProductActivation.Mode.ActivateApplication, d.Mode)
        End Using
    End Sub

    <Fact>
    Public Sub LicenseNumberToReturnMustBe15Or18Digits()
        Using d As New Dialog()
            d.ShowMode(ProductActivation.Mode.DeactivateApplication)
            d.Form.optDeactivateYes.Checked = True
            For Each number In {"1234567890123456", "12345678901234a"}
                d.Form.txtDeactivateLN.Text = number
                Assert.Equal({Settings.CA_Cannot_Retrieve_Deactiavate}, d.Answering(Sub() d.Form.btnContinue.PerformClick()))
            Next
            d.Form.txtDeactivateLN.Text = "123456-123456-123456"
            Assert.Equal({Settings.CA_Removing_Error & " 69: " & Settings.CA_CPROT_ERROR_RETURN_CODE_69},
               d.Answering(Sub() d.Form.btnContinue.PerformClick()))
        End Using
    End Sub

    <Fact>
    Public Sub UnlockCodeMustBe5Or10Or15Or16Digits()
        Using d As New Dialog()
            d.ShowMode(ProductActivation.Mode.ManualActivation)
            d.Form.txtUnlockCode.Text = "1234a"
            Assert.Equal({Settings.CA_UnlockCode_Only_Numbers}, d.Answering(Sub() d.Form.btnActivate.PerformClick()))
            For Each code In {"1234", "123456", "12345-12345-12345-12"}
                d.Form.txtUnlockCode.Text = code
                Assert.Equal({Settings.CA_UnlockCode_Not_Enough_Digits}, d.Answering(Sub() d.Form.btnActivate.PerformClick()))
            Next
            For Each code In {"12345", "12345-12345", "12345-12345-12345", "1234-1234-1234-1234"}
                d.ShowMode(ProductActivation.Mode.ManualActivation)
                d.Form.txtUnlockCode.Text = code
                Assert.Equal({EngineRefusesCode}, d.Answering(Sub() d.Form.btnActivate.PerformClick()))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CertificateMustBe16Or187Characters()
        Using d As New Dialog("generation=0 certificate=1")
            d.ShowMode(ProductActivation.Mode.ImportCertificate)
            For Each certificate In {"ABCD-EFGH-IJKL-MNO", New String("A"c, 186)}
                d.Form.txtLicenseCertificate.Text = certificate
                Assert.Equal({Settings.CA_License_Not_Enough_Digits}, d.Answering(Sub() d.Form.btnImportCertificate.PerformClick()))
            Next
            For Each certificate In {" ABCD EFGH IJKL MNOP ", New String("A"c, 187)}
                d.ShowMode(ProductActivation.Mode.ImportCertificate)
                d.Form.txtLicenseCertificate.Text = certificate
                Assert.Equal({EngineRefusesCode}, d.Answering(Sub() d.Form.btnImportCertificate.PerformClick()))
            Next
        End Using
    End Sub

End Class
