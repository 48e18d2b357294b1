Imports System.IO
Imports System.Reflection
Imports ControlActivation.My

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the real activation dialog: starts it on fresh engine and licence files, reaches its
''' private screen modes and handlers, and answers the modal windows it opens.
''' </summary>
Friend Class Dialog
    Implements IDisposable

    Friend Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(ProductActivation).Assembly.Location)
    Friend ReadOnly Form As ProductActivation

    ''' <summary>Starts the dialog; engineState is the stand-in's state file, licence the licence file.</summary>
    Friend Sub New(Optional engineState As String = Nothing, Optional licence As String = Nothing)
        For Each name In {"filechck.state", "license.txt"}
            File.Delete(Path.Combine(Folder, name))
        Next
        If engineState IsNot Nothing Then File.WriteAllText(Path.Combine(Folder, "filechck.state"), engineState)
        If licence IsNot Nothing Then File.WriteAllText(Path.Combine(Folder, "license.txt"), licence)
        Form = New ProductActivation()
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Sets the screen mode, as the dialog's own code does, and builds the screen.</summary>
    Friend Sub ShowMode(mode As ProductActivation.Mode)
        GetType(ProductActivation).GetField("ScreenMode", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, CShort(mode))
        Invoke("ScreenSetup")
    End Sub

    Friend ReadOnly Property Mode As ProductActivation.Mode
        Get
            Return CType(GetType(ProductActivation).GetField("ScreenMode", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), ProductActivation.Mode)
        End Get
    End Property

    ''' <summary>Calls a private handler of the form, e.g. a link label's LinkClicked.</summary>
    Friend Sub Invoke(handler As String)
        Dim method As MethodInfo = GetType(ProductActivation).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance)
        method.Invoke(Form, If(method.GetParameters().Length = 0, Nothing, New Object() {Form, Nothing}))
    End Sub

    ''' <summary>
    ''' Runs the action and answers each modal window it opens; returns their texts (a message
    ''' box's message, or the window's type and labels).
    ''' </summary>
    Friend Function Answering(action As Action, Optional answer As DialogResult = DialogResult.No) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer() With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each window As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If Not window.Modal Then Continue For
                    Dim message As FieldInfo = window.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    seen.Add(If(message IsNot Nothing, CStr(message.GetValue(window)),
                       window.GetType().Name & ": " & String.Join(" ", window.Controls.Cast(Of Control)().Select(Function(c) c.Text))))
                    window.DialogResult = answer
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return seen
    End Function

    Friend Shared ReadOnly Property Settings As MySettings
        Get
            Return MySettings.Default
        End Get
    End Property

    ''' <summary>The stand-in engine's installation ID as the dialog shows it.</summary>
    Friend Function InstallationID() As String
        Dim id As String = ""
        Form.oProductActivation.nDisplayInstallationID(id)
        Return Form.oProductActivation.ReformatString(id, 4, "-"c)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Dispose()
    End Sub

End Class
