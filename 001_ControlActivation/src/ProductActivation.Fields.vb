Partial Public Class ProductActivation
    Inherits System.Windows.Forms.Form

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' The licence object: the engine's answers and the licence file.
    Friend oProductActivation As New License.ProductLicense()

    ' Width and height of grpLeft, from which ScreenConfigure and ScreenSetup place the panels.
    Private grpLeftWidth As Integer
    Private grpLeftHeight As Integer
    Private workGetActivationMethod As Integer
    Private blnReadLicense As Boolean
    Private blnLicenseDeactivate As Boolean
    Private TrialType As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
