' Wraps a native licensing DLL that sits beside the executing assembly, picking the 64-bit or
' 32-bit file by operating system bitness. The private Library property opens the DLL on first
' access and caches it, so all later calls share one instance. Validate should run first: it
' forces that load and reports failure through a message box and its return value rather than by
' exception. Each public method then looks up one named export as a delegate declared in the
' partial class and returns the native integer result unchanged, with ByRef and StringBuilder
' arguments carrying values back.
Imports System.IO
Imports System.Reflection
Imports System.Text

Public Class WelrozaLibrary

    ''' <summary>
    ''' The unmanaged licensing component, loaded on first use.
    ''' </summary>
    Private _welrozaLibrary As UnmanagedLibrary = Nothing

    ''' <summary>
    ''' Does no work, so constructing the wrapper never touches the DLL; loading waits for the first
    ''' Library access.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Makes sure that the requisite licensing DLL is loaded.
    ''' </summary>
    ''' <returns>True if the licensing component could be loaded.</returns>
    Public Function Validate() As Boolean
        Dim success As Boolean = False

        Dim unusedUnmanagedLibrary As UnmanagedLibrary = Nothing
        ' Reading Library triggers the one-time load, and any exception it raises is swallowed
        ' here so failure shows only through the return value and the message box.
        Try
            unusedUnmanagedLibrary = Library
        Catch ex As Exception
        End Try

        ' The local keeps its initial Nothing when Library threw, so success means the load
        ' completed.
        success = Not IsNothing(unusedUnmanagedLibrary)

        If Not success Then
            Dim msg As String

            ' Uses the same operating system bitness test as Library, so the message names the
            ' file that was actually tried.
            If Environment.Is64BitOperatingSystem Then
                msg = "Unable to find licensing component filechck64.dll."
            Else
                msg = "Unable to find licensing component filechck32.dll."
            End If

            ' The caption comes from the Application_Name setting, and the box blocks the calling
            ' thread until the user dismisses it.
            MessageBox.Show(msg, My.Settings.Application_Name, MessageBoxButtons.OK,
               MessageBoxIcon.Exclamation)
        End If

        Return success
    End Function

#Region "Public methods"

    ''' <summary>
    ''' Like every method below, this resolves the export on each call instead of caching the
    ''' delegate; if the DLL never loaded, the Library access repeats the load attempt and any
    ''' exception reaches the caller, so call Validate first.
    ''' </summary>
    Public Function CheckLicense(ByRef parmValue As Long) As Integer
        Dim result As Integer

        Dim checkLicenseProc As CheckLicenseDelegate =
           Library.GetUnmanagedFunction(Of CheckLicenseDelegate)("CheckLicense")
        ' The delegate also takes parmValue ByRef, so a value written by the native function lands
        ' in the caller's variable.
        result = checkLicenseProc(parmValue)

        Return result
    End Function

    ''' <summary>
    ''' The native side writes into the StringBuilder's buffer, whose size follows its capacity, so
    ''' the caller should size it before the call.
    ''' </summary>
    Public Function DisplayInstallationID(installationID As StringBuilder) As Integer
        Dim result As Integer

        Dim displayInstallationIDProc As DisplayInstallationIDDelegate =
           Library.GetUnmanagedFunction(Of DisplayInstallationIDDelegate)("DisplayInstallationID")
        result = displayInstallationIDProc(installationID)

        Return result
    End Function

    Public Function AuditLicense(ByRef parmValue As Integer) As Integer
        Dim result As Integer

        Dim auditLicenseProc As AuditLicenseDelegate =
           Library.GetUnmanagedFunction(Of AuditLicenseDelegate)("AuditLicense")
        result = auditLicenseProc(parmValue)

        Return result
    End Function

    Public Function EnterAuthenticationInformation(parmProxyUsername As StringBuilder,
       parmProxyPassword As StringBuilder) As Integer
        Dim result As Integer

        Dim enterAuthenticationInfoProc As EnterAuthenticationInformationDelegate =
           Library.GetUnmanagedFunction(Of EnterAuthenticationInformationDelegate)("EnterAuthenticationInformation")
        result = enterAuthenticationInfoProc(parmProxyUsername, parmProxyPassword)

        Return result
    End Function

    Public Function ExportLicense(parmLicenseNumber As String, parmReturnCode As StringBuilder) As Integer
        Dim result As Integer

        Dim exportLicenseProc As ExportLicenseDelegate =
           Library.GetUnmanagedFunction(Of ExportLicenseDelegate)("ExportLicense")
        result = exportLicenseProc(parmLicenseNumber, parmReturnCode)

        Return result
    End Function

    Public Function GetActivationMethod() As Integer
        Dim result As Integer

        Dim getActivationMethodProc As GetActivationMethodDelegate =
           Library.GetUnmanagedFunction(Of GetActivationMethodDelegate)("GetActivationMethod")
        result = getActivationMethodProc()

        Return result
    End Function

    Public Function GetComputerID(computerID As StringBuilder) As Integer
        Dim result As Integer

        Dim getComputerIDProc As GetComputerIDDelegate =
           Library.GetUnmanagedFunction(Of GetComputerIDDelegate)("GetComputerID")
        result = getComputerIDProc(computerID)

        Return result
    End Function

    Public Function GetHostName(parmHostName As StringBuilder) As Integer
        Dim result As Integer

        Dim getHostNameProc As GetHostNameDelegate =
           Library.GetUnmanagedFunction(Of GetHostNameDelegate)("GetHostName")
        result = getHostNameProc(parmHostName)

        Return result
    End Function

    Public Function InstallLicense(parmUnlockCode As String) As Integer
        Dim result As Integer

        Dim installLicenseProc As InstallLicenseDelegate =
           Library.GetUnmanagedFunction(Of InstallLicenseDelegate)("InstallLicense")
        result = installLicenseProc(parmUnlockCode)

        Return result
    End Function

    ''' <summary>
    ''' parmLicenseCode goes in as a string, parmProxyPort as a writable StringBuilder buffer and
    ''' parmPortNumber by value, matching InternetActivateDelegate.
    ''' </summary>
    Public Function InternetActivate(parmLicenseCode As String, parmProxyPort As StringBuilder,
       parmPortNumber As Integer) As Integer
        Dim result As Integer

        Dim internetActivateProc As InternetActivateDelegate =
           Library.GetUnmanagedFunction(Of InternetActivateDelegate)("InternetActivate")
        result = internetActivateProc(parmLicenseCode, parmProxyPort, parmPortNumber)

        Return result
    End Function

    Public Function RemoveLicense(parmRemovalCode As StringBuilder) As Integer
        Dim result As Integer

        Dim removeLicenseProc As RemoveLicenseDelegate =
           Library.GetUnmanagedFunction(Of RemoveLicenseDelegate)("RemoveLicense")
        result = removeLicenseProc(parmRemovalCode)

        Return result
    End Function

    ''' <summary>
    ''' Same argument shape as InternetActivate, bound to the ReturnLicense export instead.
    ''' </summary>
    Public Function ReturnLicense(parmLicenseCode As String, parmProxyPort As StringBuilder,
       parmPortNumber As Integer) As Integer
        Dim result As Integer

        Dim returnLicenseProc As ReturnLicenseDelegate =
           Library.GetUnmanagedFunction(Of ReturnLicenseDelegate)("ReturnLicense")
        result = returnLicenseProc(parmLicenseCode, parmProxyPort, parmPortNumber)

        Return result
    End Function

    Public Function ReturnVersion() As Integer
        Dim result As Integer

        Dim returnVersionProc As ReturnVersionDelegate =
           Library.GetUnmanagedFunction(Of ReturnVersionDelegate)("ReturnVersion")
        result = returnVersionProc()

        Return result
    End Function

    Public Function UsesLicenseCertificate() As Integer
        Dim result As Integer

        Dim usesLicenseCertificateProc As UsesLicenseCertificateDelegate =
           Library.GetUnmanagedFunction(Of UsesLicenseCertificateDelegate)("UsesLicenseCertificate")
        result = usesLicenseCertificateProc()

        Return result
    End Function

    ''' <summary>
    ''' All three Long arguments are ByRef, so values set by the native function come back in the
    ''' caller's variables.
    ''' </summary>
    Public Function ValidateDLL(ByRef customerNumber As Long, ByRef productNumber As Long,
       ByRef parmValue As Long) As Integer
        Dim result As Integer

        Dim validateDLLProc As ValidateDLLDelegate =
           Library.GetUnmanagedFunction(Of ValidateDLLDelegate)("ValidateDLL")
        result = validateDLLProc(customerNumber, productNumber, parmValue)

        Return result
    End Function

    Public Function ViewExpirationDate(ByRef month As Long, ByRef day As Long, ByRef year As Long) As Integer
        Dim result As Integer

        Dim viewExpirationDateProc As ViewExpirationDateDelegate =
           Library.GetUnmanagedFunction(Of ViewExpirationDateDelegate)("ViewExpirationDate")

        result = viewExpirationDateProc(month, day, year)

        Return result
    End Function

    ''' <summary>
    ''' This overload and the next both bind the ViewUses export, one through a delegate with no
    ''' argument and one through a delegate with a ByRef Integer.
    ''' </summary>
    Public Function ViewUses() As Integer
        Dim result As Integer

        Dim viewUsesProc As ViewUsesDelegate = Library.GetUnmanagedFunction(Of ViewUsesDelegate)("ViewUses")
        result = viewUsesProc()

        Return result
    End Function

    Public Function ViewUses(ByRef parmUsesNum As Integer) As Integer
        Dim result As Integer

        Dim viewUsesProc As ViewUsesParmDelegate = Library.GetUnmanagedFunction(Of ViewUsesParmDelegate)("ViewUses")
        result = viewUsesProc(parmUsesNum)

        Return result
    End Function

#End Region

    ''' <summary>
    ''' Return an UnmanagedLibrary instance for the licensing component.
    ''' </summary>
    Private ReadOnly Property Library As UnmanagedLibrary
        Get
            Dim libraryName32 As String
            Dim fullyQualifiedPathToLibrary As String

            ' Only a successful pass fills the field; if the UnmanagedLibrary constructor throws,
            ' the field stays Nothing and the next access tries again.
            If _welrozaLibrary Is Nothing Then
                ' The DLL is looked for in the folder of the executing assembly, not the current
                ' working directory.
                Dim applicationPath As String = Path.GetDirectoryName([Assembly].GetExecutingAssembly.Location)

                Dim libraryName64 As String = "filechck64.dll"
                libraryName32 = "filechck32.dll"

                fullyQualifiedPathToLibrary = String.Empty
                ' For example, on a 64-bit operating system the path ends in filechck64.dll inside
                ' applicationPath.
                If Environment.Is64BitOperatingSystem Then
                    fullyQualifiedPathToLibrary = Path.Combine(applicationPath, libraryName64)
                Else
                    fullyQualifiedPathToLibrary = Path.Combine(applicationPath,
                       libraryName32)
                End If

                _welrozaLibrary = New UnmanagedLibrary(fullyQualifiedPathToLibrary)
            End If

            Return _welrozaLibrary
        End Get
    End Property

End Class
