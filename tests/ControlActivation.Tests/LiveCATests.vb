Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports ControlActivation.Tests.Dialog

''' <summary>
''' The dialog's jobs on the activation web service, against the LiveCA stand-in: the branches after the licence number's
''' registration check, a new user, an existing user, the Status form and proxy.
''' </summary>
Public Class LiveCATests
    Implements IClassFixture(Of LiveCAServerFixture), IDisposable

    ' Rules of these licence numbers in the stand-in's licences.txt.
    Private Const Forced As String = "12345-12345-12345"
    Private Const Forced2 As String = "11111-22222-33333"
    Private Const Allowed As String = "123456-123456-123456"

    Private Shared ReadOnly ProxyFile As String = Path.Combine(Dialog.Folder, "proxy.txt")
    Private ReadOnly _service As LiveCAServerFixture

    Public Sub New(service As LiveCAServerFixture)
        _service = service
        service.Reset()
        File.Delete(ProxyFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(ProxyFile)
    End Sub

    Private Shared ReadOnly Property EngineRefusal As String
        Get
            Return Settings.CA_Activating_Error & " 69: " & Settings.CA_CPROT_ERROR_RETURN_CODE_69
        End Get
    End Property

    ''' <summary>Types the licence number on the activation screen and clicks Activate; returns the messages shown.</summary>
    Private Shared Function Activate(d As Dialog, licence As String, Optional answer As DialogResult = DialogResult.No) As List(Of String)
        d.Form.optActivate.Checked = True
        d.Form.btnContinue.PerformClick()
        d.Form.txtLicense.Text = licence
        Return d.Answering(Sub() d.Form.btnActivate.PerformClick(), answer)
    End Function

    ''' <summary>The registration form's input for a field name of the service's definition.</summary>
    Private Shared Function Field(d As Dialog, name As String) As Control
        Return d.Form.tblPanel1.Controls.Cast(Of Control)().Single(Function(c) c.Tag IsNot Nothing AndAlso c.Tag.ToString().Split("|"c)(2) = name)
    End Function

    ''' <summary>Fills the registration form and clicks Continue; returns the messages shown.</summary>
    Private Shared Function Register(d As Dialog, user As String, password As String, confirm As String) As List(Of String)
        Field(d, "FirstName").Text = "Ada"
        Field(d, "LastName").Text = "Lovelace"
        Field(d, "Username").Text = user
        Field(d, "Email").Text = "ada@example.org"
        Field(d, "password").Text = password
        Field(d, "confirmpassword").Text = confirm
        Return d.Answering(Sub() d.Form.btnContinue.PerformClick())
    End Function

    Private Function Users() As IEnumerable(Of XElement)
        Dim file As String = Path.Combine(_service.DataFolder, "users.xml")
        Return If(IO.File.Exists(file), XDocument.Load(file).Root.Elements("User"), Enumerable.Empty(Of XElement)())
    End Function

    <Fact>
    Public Sub ForcedLicenceRegistersANewUserOnTheServicesForm()
        Using d As New Dialog()
            Assert.Empty(Activate(d, Forced))
            Assert.Equal(ProductActivation.Mode.RegisterApplication, d.Mode)
            Assert.Equal({"First Name", "Last Name", "Company Name", "Username", "E-mail address", "PASSWORD", "Confirm Password"},
                         d.Form.tblPanel1.Controls.OfType(Of Label)().Where(Function(l) l.Visible AndAlso l.Text <> "").Select(Function(l) l.Text))
            Assert.Equal({"Austria", "Germany", "Switzerland", "United Kingdom", "United States"}, CType(Field(d, "Country"), ComboBox).Items.Cast(Of String)())

            ' Stored by the service; the engine stand-in then refuses the activation.
            Assert.Equal({EngineRefusal}, Register(d, "ada", "secret1", "secret1"))
            Assert.Equal(ProductActivation.Mode.UnsuccessfulActivation, d.Mode)
        End Using
        Dim user As XElement = Users().Single()
        Assert.Equal("ada", user.Attribute("name").Value)
        Assert.Equal("ada@example.org", user.Elements("Field").Single(Function(f) f.Attribute("name").Value = "Email").Value)
    End Sub

    <Fact>
    Public Sub TakenUserNameAndUnequalPasswordsAreMarkedAndNothingIsStored()
        Using d As New Dialog()
            Activate(d, Forced)
            Register(d, "ada", "secret1", "secret1")
        End Using
        Using d As New Dialog()
            Activate(d, Forced2)
            Assert.Empty(Register(d, "ada", "other", "others"))
            Assert.Equal(ProductActivation.Mode.RegisterApplication, d.Mode)
            Assert.Equal(Settings.CA_Registration_Username_NotUnique, d.Form.ErrorProvider1.GetError(Field(d, "Username")))
            Assert.Equal(Settings.CA_Registration_Password_Mismatch, d.Form.ErrorProvider1.GetError(Field(d, "confirmpassword")))
        End Using
        Assert.Single(Users())
    End Sub

    <Fact>
    Public Sub ExistingUserLogsInAndAWrongPasswordIsRefused()
        Using d As New Dialog()
            Activate(d, Forced)
            Register(d, "ada", "secret1", "secret1")
        End Using
        Using d As New Dialog()
            Assert.Equal({Settings.Text_Registration_option}, Activate(d, Allowed, DialogResult.Yes))
            Assert.Equal(ProductActivation.Mode.CheckRegistration, d.Mode)
            Assert.True(d.Form.grpAlreadyRegistered.Visible)
            d.Form.txtRegisteredUsername.Text = "ada"
            d.Form.txtRegisteredPassword.Text = "secret2"
            Assert.Equal({Settings.Text_PanelMain_Registration_InvalidUsernameAndPassword}, d.Answering(Sub() d.Form.btnAlreadyRegistered.PerformClick()))
            Assert.Equal(ProductActivation.Mode.CheckRegistration, d.Mode)

            d.Form.txtRegisteredPassword.Text = "secret1"
            Assert.Equal({EngineRefusal}, d.Answering(Sub() d.Form.btnAlreadyRegistered.PerformClick()))
            Assert.Equal(ProductActivation.Mode.UnsuccessfulActivation, d.Mode)
        End Using
        Assert.Contains("123456123456123456" & vbTab & "ada", File.ReadAllLines(Path.Combine(_service.DataFolder, "registered.txt")))
    End Sub

    <Fact>
    Public Sub ExistingUserBoxOnTheRegistrationFormLeadsToTheLogin()
        Using d As New Dialog()
            Activate(d, Forced)
            CType(d.Form.tblPanel1.Controls("checkboxExistingUser"), CheckBox).Checked = True
            Assert.False(Field(d, "Username").Enabled)
            d.Form.btnContinue.PerformClick()
            Assert.Equal(ProductActivation.Mode.CheckRegistration, d.Mode)
            Assert.True(d.Form.grpAlreadyRegistered.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub RegisteredAndAllowedLicencesGoOnToActivateAndAnUnreachableServiceStopsBeforeIt()
        File.WriteAllText(Path.Combine(_service.DataFolder, "registered.txt"), "123451234512345" & vbTab & "ada" & vbLf)
        Using d As New Dialog()
            Assert.Equal({"This code has already been registered.", EngineRefusal}, Activate(d, Forced))
        End Using
        Using d As New Dialog()
            Assert.Equal({Settings.Text_Registration_option, EngineRefusal}, Activate(d, Allowed, DialogResult.No))
            Assert.Equal(ProductActivation.Mode.ActivateApplication, d.Mode)
        End Using
        Using d As New Dialog()
            d.Form.oCA.Url = "http://127.0.0.1:5219/ECOSYSTEM/ControlActivation.asmx"
            Assert.Equal({Settings.CA_CPROT_ERROR_RETURN_CODE_30}, Activate(d, Forced2))
            Assert.Equal(ProductActivation.Mode.ActivateApplication, d.Mode)
        End Using
    End Sub

    <Fact>
    Public Sub StatusFormSavesAProxyThatTheNextWebCallUses()
        Using d As New Dialog()
            Dim shown As New List(Of String)
            Dim timer As New Timer() With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim status As Status = Application.OpenForms.OfType(Of Status)().FirstOrDefault()
                    If status Is Nothing Then Return
                    timer.Stop()
                    shown.AddRange({status.lblStatusValue.Text, status.txtInstallationID.Text})
                    status.chkUseProxy.Checked = True
                    status.txtProxyServer.Text = "127.0.0.1"
                    status.txtProxyPort.Text = LiveCAServerFixture.Port.ToString()
                    status.btnClose.PerformClick()
                End Sub
            timer.Start()
            ' The title bar's "?" button.
            GetType(ProductActivation).GetMethod("OnHelpButtonClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(d.Form, {New CancelEventArgs()})
            Assert.Equal({Settings.CA_Status_No_License, d.InstallationID()}, shown)

            ' Only the proxy knows this name: the call gets through by the proxy or not at all.
            d.Form.oCA.Url = "http://liveca.invalid/ECOSYSTEM/ControlActivation.asmx"
            Assert.Empty(Activate(d, Forced))
            Assert.Equal(ProductActivation.Mode.RegisterApplication, d.Mode)
            Assert.Contains("CheckRegistration http://liveca.invalid/ECOSYSTEM/ControlActivation.asmx", _service.Calls)
        End Using
    End Sub

    <Fact>
    Public Sub StatusFormRefusesAnInvalidProxyAndSavesNothing()
        Using d As New Dialog()
            Using status As New Status()
                status.Show()
                status.chkUseProxy.Checked = True
                status.txtProxyServer.Text = "bad name!"
                status.txtProxyPort.Text = "8080"
                Assert.Equal({Settings.CA_Proxy_Server_Invalid}, d.Answering(Sub() status.btnClose.PerformClick()))
                status.txtProxyServer.Text = "proxy.example"
                status.txtProxyPort.Text = "70000"
                Assert.Equal({Settings.CA_Proxy_Port_Invalid}, d.Answering(Sub() status.btnClose.PerformClick()))
                Assert.False(status.IsDisposed)
            End Using
        End Using
        Assert.False(File.Exists(ProxyFile))
    End Sub

End Class
