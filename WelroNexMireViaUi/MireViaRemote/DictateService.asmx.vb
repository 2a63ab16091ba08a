' Supplies completion types for asynchronous calls on a SOAP web service client: one event-args
' class per operation with a typed result, plus the handler delegates whose signatures name those
' args. Each args class stores the results array handed to it and exposes element 0, cast to the
' operation's return type, through Result. The constructors are Friend, so only code in this
' assembly creates them, passing the outcome of a finished call. A handler should check Error and
' Cancelled, inherited from AsyncCompletedEventArgs, before reading Result, because Result
' rethrows on either.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel


Namespace MireViaRemote

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class SetDictateWriteTmpFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Return values of the web method in order; Result reads only the first.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Exception and cancellation state go to the base class; the array reference is kept as
        ''' passed.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws InvalidOperationException if cancelled, or a TargetInvocationException
                ' wrapping Error if the call failed, before any result is read.
                Me.RaiseExceptionIfNecessary()
                ' CType turns a Nothing element into False; an empty array throws
                ' IndexOutOfRangeException.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class GetDictateCloseTmpFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Like the write-file args, Result is element 0 cast to Boolean, rethrowing a stored
        ''' failure first.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class SetDictateCloseTmpFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                ' Rethrows stored failures, so read Result only when Error is Nothing and
                ' Cancelled is False.
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class SetDictateTmpFileNameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Unlike the other three classes shown here, this result is a String.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                ' CType keeps a Nothing element as Nothing, so handlers must allow for a Nothing
                ' result.
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Each delegate takes the object raising the completed event and that operation's args;
    ''' handlers match one of these signatures.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub DictateStateDescriptionCompletedEventHandler(ByVal sender As Object, ByVal e As DictateStateDescriptionCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub GetDictateCloseTmpFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetDictateCloseTmpFileCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub GetDictateReadTmpFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetDictateReadTmpFileCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub GetDictateTmpFilenameCompletedEventHandler(ByVal sender As Object, ByVal e As GetDictateTmpFilenameCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub HasDictateCompletedEventHandler(ByVal sender As Object, ByVal e As HasDictateCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub SetDictateCloseTmpFileCompletedEventHandler(ByVal sender As Object, ByVal e As SetDictateCloseTmpFileCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub SetDictateTmpFileNameCompletedEventHandler(ByVal sender As Object, ByVal e As SetDictateTmpFileNameCompletedEventArgs)

    ''' <summary>
    ''' The write-file handler receives SetDictateWriteTmpFileCompletedEventArgs, whose Result is
    ''' the Boolean taken from element 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")> _
    Public Delegate Sub SetDictateWriteTmpFileCompletedEventHandler(ByVal sender As Object, ByVal e As SetDictateWriteTmpFileCompletedEventArgs)

End Namespace
