Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace License

    ''' <summary>
    ''' The licence object's part for the activation web service: the cipher its calls use and the proxy
    ''' settings (kept in proxy.txt in DataFolder, written by the Status form).
    ''' </summary>
    Partial Public Class ProductLicense

        ' Shared with the activation web service, which decrypts the arguments and encrypts its replies alike.
        Private Const CipherPassphrase As String = "ControlActivation LiveCA"

        ' Credentials the user chose not to save stay for this run only.
        Private Shared SessionUsername As String = ""
        Private Shared SessionPassword As String = ""

        ''' <summary>Proxy server name or address (the engine's online calls take it as their proxy host).</summary>
        Public Property ProxyPort As String = ""
        ''' <summary>Proxy port.</summary>
        Public Property PortNumber As Integer
        Public Property ProxyUsername As String = ""
        Public Property ProxyPassword As String = ""

        Private Shared ReadOnly Property ProxyFile As String
            Get
                Return Path.Combine(DataFolder, "proxy.txt")
            End Get
        End Property

        Private Shared Function CipherKey() As Byte()
            Using sha As SHA256 = SHA256.Create()
                Return sha.ComputeHash(Encoding.UTF8.GetBytes(CipherPassphrase))
            End Using
        End Function

        ''' <summary>AES-256-CBC: a random IV, then the cipher text, in Base64.</summary>
        Public Function Encrypt(ByVal text As String) As String
            Using aes As Aes = Aes.Create()
                aes.Key = CipherKey()
                Using enc As ICryptoTransform = aes.CreateEncryptor()
                    Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
                    Dim cipher As Byte() = enc.TransformFinalBlock(plain, 0, plain.Length)
                    Dim all(aes.IV.Length + cipher.Length - 1) As Byte
                    aes.IV.CopyTo(all, 0)
                    cipher.CopyTo(all, aes.IV.Length)
                    Return Convert.ToBase64String(all)
                End Using
            End Using
        End Function

        Public Function Decrypt(ByVal text As String) As String
            Dim all As Byte() = Convert.FromBase64String(text)
            Using aes As Aes = Aes.Create()
                aes.Key = CipherKey()
                aes.IV = all.Take(16).ToArray()
                Using dec As ICryptoTransform = aes.CreateDecryptor()
                    Return Encoding.UTF8.GetString(dec.TransformFinalBlock(all, 16, all.Length - 16))
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The saved proxy: server, port, username and password (empty server: no proxy). Credentials not saved
        ''' to the file come from this run's Status form.
        ''' </summary>
        Public Sub ReadProxyFile(ByRef server As String, ByRef port As Integer, ByRef username As String, ByRef password As String)
            server = ""
            port = 0
            username = SessionUsername
            password = SessionPassword
            If Not File.Exists(ProxyFile) Then Exit Sub
            Dim lines As String() = File.ReadAllLines(ProxyFile)
            server = lines(0)
            port = CInt(lines(1))
            If lines(2) <> "" Then
                username = lines(2)
                password = Decrypt(lines(3))
            End If
        End Sub

        ''' <summary>Saves the proxy; the password is stored encrypted, and only when saveAuthentication is set.</summary>
        Public Sub WriteProxyFile(ByVal server As String, ByVal port As Integer, ByVal username As String, ByVal password As String, ByVal saveAuthentication As Boolean)
            SessionUsername = username
            SessionPassword = password
            If Not saveAuthentication Then
                username = ""
                password = ""
            End If
            File.WriteAllLines(ProxyFile, {server, port.ToString(), username, Encrypt(password)})
        End Sub

    End Class

End Namespace
