''' <summary>
''' The activation dialog's link to the activation web service: the SOAP client and its proxy.
''' </summary>
Partial Public Class ProductActivation
    Inherits System.Windows.Forms.Form

    Friend oCA As New LiveCA.ControlActivation

    ''' <summary>
    ''' Reads the proxy file again before each web call, so a proxy saved in the Status form is used by
    ''' the next call. The licence object keeps the values for the engine's online calls; an empty
    ''' server name means no proxy.
    ''' </summary>
    Private Sub SetupWebProxy(ByVal ca As LiveCA.ControlActivation)
        Dim sServer As String = ""
        Dim iPort As Integer = 0
        Dim sUsername As String = ""
        Dim sPassword As String = ""

        oProductActivation.ReadProxyFile(sServer, iPort, sUsername, sPassword)
        oProductActivation.ProxyPort = sServer
        oProductActivation.PortNumber = iPort
        oProductActivation.ProxyUsername = sUsername
        oProductActivation.ProxyPassword = sPassword

        If sServer = "" Then
            ca.Proxy = Nothing
        Else
            ca.Proxy = New System.Net.WebProxy(sServer, iPort)
            If sUsername <> "" Then
                ca.Proxy.Credentials = New System.Net.NetworkCredential(sUsername, sPassword)
            End If
        End If
    End Sub

End Class
