''' <summary>
''' Splash form whose Load handler is empty, so it adds no behavior beyond the designer's.
''' </summary>
Public NotInheritable Class SplashScreen

#Region " Declarations "

#End Region

#Region " Methods "

#End Region


#Region " Event Handlers "
    Private Sub SplashScreen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#End Region

End Class
