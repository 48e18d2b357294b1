' Carries the outcome of asynchronous web service calls back to the code that started them, with
' one completion-argument class and one handler delegate type per operation. Each argument class
' is given the raw result array, the error, the cancel flag and the caller's state token. It
' passes the last three to AsyncCompletedEventArgs and keeps the array. Reading Result first
' checks for an error or a cancellation through the base class, and only then converts the first
' array element to a String. Handlers should therefore inspect Error or Cancelled before reading
' Result if they want to avoid an exception.
Option Strict On
Option Explicit On


Namespace LiveCA

    ''' <summary>
    ''' Holds the completion data for the trial registration definition request; its Result text is
    ''' only available when the call neither failed nor was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class GetTrialRegDefinitionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Raw return values of the call; only index 0 is ever read, so an empty array makes Result
        ''' throw IndexOutOfRangeException.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code inside this assembly can build these arguments.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class stores exception, cancelled and userState, which drive
            ' RaiseExceptionIfNecessary and are exposed as Error, Cancelled and UserState.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or
                ' InvalidOperationException when it was cancelled, so a failed call never yields a
                ' result value.
                Me.RaiseExceptionIfNecessary()
                ' CStr returns Nothing for Nothing and converts other types where Visual Basic
                ' allows, raising InvalidCastException otherwise; for example results = {"abc"}
                ' gives "abc".
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same shape as the other argument classes, used for the user name check.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Class CheckUserNameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Stores the array reference itself, so later changes its creator makes to that array show
        ''' through Result.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Reading this property again repeats the check and the conversion; nothing is
                ' cached between reads.
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion arguments for the trial activation call.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Class TrialRegActivateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Check Cancelled or Error before reading Result, because either state makes the
                ' getter throw instead of returning.
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion arguments for the RegisterExisting call, following the same error-then-result
    ''' order.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class RegisterExistingCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion arguments for the RegActivate call.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Class RegActivateCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion arguments for the combo data request.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class GetComboDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' The check runs before any index access, so a failed call whose results array is
                ' Nothing raises the wrapped error rather than a NullReferenceException.
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion arguments for the trial combo data request; reading Result works exactly as in
    ''' the other classes.
    ''' </summary>
    <System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Class GetTrialComboDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Each delegate fixes the signature a handler must have for one completion event; sender is
    ''' the object raising the event and e carries that call's outcome.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub CheckRegistrationCompletedEventHandler(ByVal sender As Object, ByVal e As CheckRegistrationCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub CheckUserNameCompletedEventHandler(ByVal sender As Object, ByVal e As CheckUserNameCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub GetComboDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetComboDataCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub GetRegDefinitionCompletedEventHandler(ByVal sender As Object, ByVal e As GetRegDefinitionCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub GetTrialComboDataCompletedEventHandler(ByVal sender As Object, ByVal e As GetTrialComboDataCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub GetTrialRegDefinitionCompletedEventHandler(ByVal sender As Object, ByVal e As GetTrialRegDefinitionCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub LoadTrialNotesCompletedEventHandler(ByVal sender As Object, ByVal e As LoadTrialNotesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub RegActivateCompletedEventHandler(ByVal sender As Object, ByVal e As RegActivateCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub RegisterExistingCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterExistingCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
    Public Delegate Sub TrialRegActivateCompletedEventHandler(ByVal sender As Object, ByVal e As TrialRegActivateCompletedEventArgs)

End Namespace
