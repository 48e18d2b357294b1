Imports System.IO
Imports System.Reflection
Imports System.Text

Namespace License

    ''' <summary>
    ''' The licence object of the activation dialog: each n* method calls the export of the same
    ''' name through WelrozaLibrary and returns its status code. The licensing engine decides;
    ''' this class only passes its answers on, shows the engine's refusals and keeps the licence
    ''' number in a file beside the program.
    ''' </summary>
    Partial Public Class ProductLicense

        Private ReadOnly _library As New WelrozaLibrary()

        ' Filled from the engine by nAuditLicense and nReturnVersion.
        Public LicenseStatus As String = "Indeterminate"
        Public LicensePeriod As Integer
        Public PeriodType As String = ""
        Public EvaluationExpiredType As String = ""
        Public Version As String = ""

        ' Pages of the activation server for manual activation and deactivation.
        Public ActivateURL As String = "http://www.activation.example/ECOSYSTEM/activationserver/manual/activate.aspx"
        Public DeactivateURL As String = "http://www.activation.example/ECOSYSTEM/activationserver/manual/deactivate.aspx"

        ' Engine status codes as returned by AuditLicense; anything else is indeterminate.
        Private Shared ReadOnly StatusNames() As String = {"None", "Activated", "Lease-Activated",
           "Evaluation-Ok", "Evaluation-Expired", "Lease-Expired", "Deactivated"}

        Public Function ValidateNalperionLibrary() As Boolean
            Return _library.Validate()
        End Function

        ''' <summary>
        ''' Reads the licence state: the result is the status code, parmPeriod the days or uses
        ''' left, PeriodType and EvaluationExpiredType whether they are uses. A negative result is
        ''' the engine's error and is thrown.
        ''' </summary>
        Public Function nAuditLicense(ByRef parmPeriod As Integer) As Integer
            Dim result As Integer = _library.AuditLicense(parmPeriod)
            If result < 0 Then
                Throw New ApplicationException(My.Settings.CA_Checking_Error & " " & ErrorText(-result))
            End If
            LicenseStatus = If(result < StatusNames.Length, StatusNames(result), "Indeterminate")
            LicensePeriod = parmPeriod
            ' The trial screen's statuses may count uses instead of days: the engine's ViewUses
            ' answers 0 for such a licence.
            Dim uses As Integer
            If (LicenseStatus.StartsWith("Evaluation") OrElse LicenseStatus = "Lease-Expired") AndAlso
               _library.ViewUses(uses) = 0 Then
                PeriodType = "Uses"
            Else
                PeriodType = If(LicenseStatus.StartsWith("Lease"), "Lease", "Trial")
            End If
            EvaluationExpiredType = If(PeriodType = "Uses", "Use", "Day")
            Return result
        End Function

        ''' <summary>
        ''' The engine's version number, e.g. 593, is kept in Version as "5.9.3".
        ''' </summary>
        Public Function nReturnVersion() As Integer
            Dim result As Integer = _library.ReturnVersion()
            Version = String.Join(".", result.ToString().Select(Function(digit) digit.ToString()))
            Return result
        End Function

        Public Function nGetHostName() As Integer
            Return _library.GetHostName(New StringBuilder(256))
        End Function

        Public Function nUsesLicenseCertificate() As Integer
            Return _library.UsesLicenseCertificate()
        End Function

        Public Function nGetActivationMethod() As Integer
            Return _library.GetActivationMethod()
        End Function

        Public Function nDisplayInstallationID(ByRef installationID As String) As Integer
            Dim buffer As New StringBuilder(256)
            Dim result As Integer = _library.DisplayInstallationID(buffer)
            installationID = buffer.ToString()
            Return result
        End Function

        Public Function nGetComputerID(ByRef computerID As String) As Integer
            Dim buffer As New StringBuilder(256)
            Dim result As Integer = _library.GetComputerID(buffer)
            computerID = buffer.ToString()
            Return result
        End Function

        Public Function nInternetActivate(licenseNumber As String) As Integer
            Return Refusal(_library.InternetActivate(licenseNumber, New StringBuilder(ProxyPort), PortNumber),
               My.Settings.CA_Activating_Error)
        End Function

        Public Function nInstallLicense(unlockCode As String) As Integer
            Return Refusal(_library.InstallLicense(unlockCode), My.Settings.CA_Activating_Error)
        End Function

        Public Function nReturnLicense(licenseNumber As String) As Integer
            Return Refusal(_library.ReturnLicense(licenseNumber, New StringBuilder(ProxyPort), PortNumber),
               My.Settings.CA_Removing_Error)
        End Function

        Public Function nRemoveLicense(ByRef removalCode As String) As Integer
            Dim buffer As New StringBuilder(256)
            Dim result As Integer = Refusal(_library.RemoveLicense(buffer), My.Settings.CA_Removing_Error)
            removalCode = buffer.ToString()
            Return result
        End Function

        Public Function nExportLicense(licenseNumber As String, ByRef certificate As String) As Integer
            Dim buffer As New StringBuilder(256)
            Dim result As Integer = Refusal(_library.ExportLicense(licenseNumber, buffer), My.Settings.CA_Removing_Error)
            certificate = buffer.ToString()
            Return result
        End Function

        ''' <summary>
        ''' Shows the engine's message for a nonzero result, and hands the result back.
        ''' </summary>
        Private Function Refusal(result As Integer, caption As String) As Integer
            If result <> 0 Then
                MessageBox.Show(caption & " " & ErrorText(result), My.Settings.CA_Information)
            End If
            Return result
        End Function

        ''' <summary>
        ''' "code: text" from the CA_CPROT_ERROR_RETURN_CODE_n settings; unknown codes read as
        ''' code 30, unknown error.
        ''' </summary>
        Public Function ErrorText(code As Integer) As String
            Dim text As String
            Try
                text = CStr(My.Settings("CA_CPROT_ERROR_RETURN_CODE_" & code.ToString()))
            Catch ex As Configuration.SettingsPropertyNotFoundException
                text = My.Settings.CA_CPROT_ERROR_RETURN_CODE_30
            End Try
            Return code.ToString() & ": " & text
        End Function

        Public ReadOnly Property ComputerID As String
            Get
                Dim id As String = ""
                nGetComputerID(id)
                Return id
            End Get
        End Property

        Public ReadOnly Property LicenseNumber As String
            Get
                Dim number As String = ""
                ReadLicenseFile(number)
                Return number
            End Get
        End Property

        ''' <summary>
        ''' The licence number last activated on this computer, kept beside the program.
        ''' </summary>
        Private ReadOnly Property LicenseFile As String
            Get
                Return Path.Combine(DataFolder, "license.txt")
            End Get
        End Property

        ''' <summary>
        ''' The program's folder, where the engine and the licence and proxy files are kept.
        ''' </summary>
        Friend Shared ReadOnly Property DataFolder As String
            Get
                Return Path.GetDirectoryName([Assembly].GetExecutingAssembly.Location)
            End Get
        End Property

        Public Function ReadLicenseFile(ByRef licenseNumber As String) As Boolean
            If Not File.Exists(LicenseFile) Then Return False
            licenseNumber = File.ReadAllText(LicenseFile).Trim()
            Return licenseNumber <> ""
        End Function

        Public Sub WriteLicenseFile(licenseNumber As String)
            File.WriteAllText(LicenseFile, licenseNumber)
        End Sub

        ''' <summary>
        ''' Drops the dashes and white space that separate groups of digits.
        ''' </summary>
        Public Function RemoveDelimiters(text As String) As String
            Dim kept As New StringBuilder()
            For Each c As Char In text
                If c <> "-"c AndAlso Not Char.IsWhiteSpace(c) Then kept.Append(c)
            Next
            Return kept.ToString()
        End Function

        ''' <summary>
        ''' Groups the text: ReformatString("12345678", 4, "-"c) gives "1234-5678".
        ''' </summary>
        Public Function ReformatString(text As String, groupLength As Integer, delimiter As Char) As String
            Dim grouped As New StringBuilder()
            For i As Integer = 0 To text.Length - 1
                If i > 0 AndAlso i Mod groupLength = 0 Then grouped.Append(delimiter)
                grouped.Append(text(i))
            Next
            Return grouped.ToString()
        End Function

    End Class

End Namespace
