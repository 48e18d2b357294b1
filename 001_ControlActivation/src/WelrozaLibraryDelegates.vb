' Declares the delegate signatures that WelrozaLibrary's public methods use to call the native
' licensing DLL, one per export name the wrapper looks up, with two for ViewUses. Each delegate
' fixes how arguments are marshaled: ByRef parameters let the native function write back into
' caller variables, StringBuilder parameters act as writable text buffers, and String parameters
' are passed in only. All of them return Integer, which the wrapper methods hand straight back to
' their callers. The delegates are Private, so only code inside the class can bind or invoke them,
' and a signature changed here must still match both the wrapper call and the native export.
Partial Public Class WelrozaLibrary
#Region "Delegates"
    Private Delegate Function AuditLicenseDelegate(ByRef parmValue As Integer) As Integer

    Private Delegate Function CheckLicenseDelegate(ByRef parmValue As Long) As Integer

    Private Delegate Function DisplayInstallationIDDelegate(parmInstallationID As System.Text.StringBuilder) As Integer

    Private Delegate Function EnterAuthenticationInformationDelegate(parmProxyUsername As Text.StringBuilder, parmProxyPassword As Text.StringBuilder) As Integer

    Private Delegate Function ExportLicenseDelegate(parmLicenseNumber As String, parmReturnCode As Text.StringBuilder) As Integer

    Private Delegate Function GetActivationMethodDelegate() As Integer

    Private Delegate Function GetComputerIDDelegate(parmComputerID As System.Text.StringBuilder) As Integer

    Private Delegate Function GetHostNameDelegate(parmHostName As System.Text.StringBuilder) As Integer

    Private Delegate Function InstallLicenseDelegate(parmUnlockCode As String) As Integer

    Private Delegate Function InternetActivateDelegate(parmLicenseCode As String, parmProxyPort As System.Text.StringBuilder, parmPortNumber As Integer) As Integer

    Private Delegate Function RemoveLicenseDelegate(parmRemovalCode As System.Text.StringBuilder) As Integer

    Private Delegate Function ReturnLicenseDelegate(parmLicenseCode As String, parmProxyPort As Text.StringBuilder, parmPortNumber As Integer) As Integer

    Private Delegate Function ReturnVersionDelegate() As Integer

    Private Delegate Function UsesLicenseCertificateDelegate() As Integer

    Private Delegate Function ValidateDLLDelegate(ByRef customerNumber As Long, ByRef productNumber As Long,
       ByRef parmValue As Long) As Integer

    Private Delegate Function ViewExpirationDateDelegate(ByRef parmMonth As Integer,
       ByRef parmDay As Integer, ByRef parmYear As Integer) As Integer

    Private Delegate Function ViewUsesDelegate() As Integer

    Private Delegate Function ViewUsesParmDelegate(ByRef parmUsesNum As Integer) As Integer

#End Region
End Class
