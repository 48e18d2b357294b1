Option Strict On
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace LiveCA

    ''' <summary>
    ''' SOAP 1.1 client of the activation web service. Every argument and every reply is text that the
    ''' licence object has encrypted. The address comes from the setting
    ''' ControlActivation_LiveCA_ControlActivation, which ControlActivation.exe.config can override.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
     WebServiceBindingAttribute(Name:="ControlActivationSoap", [Namespace]:="http://tempuri.org/")> _
    Public Class ControlActivation
        Inherits SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
            Me.Url = Global.ControlActivation.My.MySettings.Default.ControlActivation_LiveCA_ControlActivation
        End Sub

        ''' <summary>Registration state of a licence number: REGISTERED, ALLOWED, FORCED or another word.</summary>
        <SoapDocumentMethodAttribute("http://tempuri.org/CheckRegistration", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CheckRegistration(ByVal sLicense As String) As String
            Return CStr(Me.Invoke("CheckRegistration", New Object() {sLicense})(0))
        End Function

        ''' <summary>The registration form: DataSet XML with its schema, one row per field.</summary>
        <SoapDocumentMethodAttribute("http://tempuri.org/GetRegDefinition", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetRegDefinition(ByVal sLicense As String, ByVal sLanguage As String) As String
            Return CStr(Me.Invoke("GetRegDefinition", New Object() {sLicense, sLanguage})(0))
        End Function

        ''' <summary>The items of a dropdown list as XML elements with Text and Value attributes.</summary>
        <SoapDocumentMethodAttribute("http://tempuri.org/GetComboData", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function GetComboData(ByVal sOptions As String) As String
            Return CStr(Me.Invoke("GetComboData", New Object() {sOptions})(0))
        End Function

        ''' <summary>YES when the user name is already taken.</summary>
        <SoapDocumentMethodAttribute("http://tempuri.org/CheckUserName", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function CheckUserName(ByVal sUserName As String) As String
            Return CStr(Me.Invoke("CheckUserName", New Object() {sUserName})(0))
        End Function

        ''' <summary>Stores a new user from the filled-in registration table and the installation key.</summary>
        <SoapDocumentMethodAttribute("http://tempuri.org/RegActivate", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function RegActivate(ByVal sRegistration As String, ByVal sInstallationKey As String) As String
            Return CStr(Me.Invoke("RegActivate", New Object() {sRegistration, sInstallationKey})(0))
        End Function

        ''' <summary>Registers the licence to an existing user: OKAY, INVALID or ERROR.</summary>
        <SoapDocumentMethodAttribute("http://tempuri.org/RegisterExisting", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function RegisterExisting(ByVal sUserName As String, ByVal sPassword As String, ByVal sLicense As String) As String
            Return CStr(Me.Invoke("RegisterExisting", New Object() {sUserName, sPassword, sLicense})(0))
        End Function

    End Class

End Namespace
