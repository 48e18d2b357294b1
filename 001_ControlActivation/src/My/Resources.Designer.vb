Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The images of My/Resources.resx. An image the file does not hold reads as Nothing, which
    ''' leaves its picture box blank.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ControlActivation.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ajax_loader1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ajax_loader1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ControlActivationLogo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ControlActivationLogo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nal_licensing_logo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("nal_licensing_logo"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
