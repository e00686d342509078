' Defines, for each of nine remote operations, a handler delegate and an event-argument class that
' carry the outcome of an asynchronous call. Code in the same assembly builds an argument object
' from a results array, any exception, a cancellation flag and a user state, then passes it to the
' matching handler. The handler reads Result, which first rethrows a stored failure or rejects a
' cancelled call, and only then returns element 0 as a String. Each class keeps its own array and
' no state is shared between them. Option Strict Off allows the implicit conversions used when
' reading results.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Services.Description

Namespace FiveRx
    
    ''' <summary>
    ''' The sender comes first and the typed arguments second. A subscriber should read e.Result
    ''' only when e.Error is Nothing and e.Cancelled is False, or else catch what Result throws.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ladeRzDiensteCompletedEventHandler(ByVal sender As Object, ByVal e As ladeRzDiensteCompletedEventArgs)
    
    ''' <summary>
    ''' Holds the outcome of one completed call. DebuggerStepThrough makes the debugger step over
    ''' these members, and DesignerCategory "code" keeps designers from opening the class as a
    ''' visual component.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ladeRzDiensteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Only element 0 is ever read, so any further elements are ignored.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Because the constructor is Friend, only code in this assembly can create completions of
        ''' this type.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps the exception, flag and state and exposes them as Error,
            ' Cancelled and UserState, which can be read without throwing.
            MyBase.New(exception, cancelled, userState)
            ' Only the reference is stored, not a copy, so later changes to the caller's array
            ' show through Result.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws before the array is touched. A set Error is wrapped in a
                ' TargetInvocationException, and a cancelled call raises
                ' InvalidOperationException, so a failed call may pass Nothing for results without
                ' causing a second error.
                Me.RaiseExceptionIfNecessary
                ' With results = {"OK"} this returns "OK", and Nothing at index 0 returns Nothing.
                ' A null array throws NullReferenceException and an empty one throws
                ' IndexOutOfRangeException. Under Option Strict Off, 42 becomes "42", while an
                ' object with no String conversion throws InvalidCastException.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub pruefeRezeptCompletedEventHandler(ByVal sender As Object, ByVal e As pruefeRezeptCompletedEventArgs)
    
    ''' <summary>
    ''' Has the same shape as the class above, and only the type differs. A handler therefore tells
    ''' completions of different operations apart by the argument type it receives.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class pruefeRezeptCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Nothing is cached, so each read of Result repeats both the check and the
                ' conversion.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub sendeRezeptCompletedEventHandler(ByVal sender As Object, ByVal e As sendeRezeptCompletedEventArgs)
    
    ''' <summary>
    ''' UserState, set through the constructor, lets a handler match this completion to the call
    ''' that started it when several calls overlap.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class sendeRezeptCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' A handler that catches the exception thrown here can still inspect Error for the
                ' cause, since that property does not throw.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub sendeRezepteCompletedEventHandler(ByVal sender As Object, ByVal e As sendeRezepteCompletedEventArgs)
    
    ''' <summary>
    ''' The name differs from the one above only by a plural ending, so take care to attach handlers
    ''' of this type to the matching event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class sendeRezepteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' If Cancelled and Error are both set, the TargetInvocationException takes
                ' precedence over the cancellation error.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ladeRzVersionCompletedEventHandler(ByVal sender As Object, ByVal e As ladeRzVersionCompletedEventArgs)
    
    ''' <summary>
    ''' Result is declared as String, so a version value sent back as a number still arrives as text
    ''' because of the conversion below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ladeRzVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' The exception raised here keeps the original exception as its InnerException, so
                ' callers should unwrap it to see the cause.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ladeStatusRezeptCompletedEventHandler(ByVal sender As Object, ByVal e As ladeStatusRezeptCompletedEventArgs)
    
    ''' <summary>
    ''' Holds no data beyond the base class state and the results array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ladeStatusRezeptCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Result stays read-only, and outside code can reach the stored array only through
                ' this conversion.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ladeRueckweisungenCompletedEventHandler(ByVal sender As Object, ByVal e As ladeRueckweisungenCompletedEventArgs)
    
    ''' <summary>
    ''' Each completion carries a single String, so any structure inside it has to be parsed by the
    ''' handler.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ladeRueckweisungenCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Because Error is checked first, a partly filled array is never read when the
                ' call failed.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub storniereRezeptCompletedEventHandler(ByVal sender As Object, ByVal e As storniereRezeptCompletedEventArgs)
    
    ''' <summary>
    ''' Follows the same rules as its siblings, with its own handler delegate declared just above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class storniereRezeptCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' A cancelled call always throws here, even if results holds a value.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ladeRezepteCompletedEventHandler(ByVal sender As Object, ByVal e As ladeRezepteCompletedEventArgs)
    
    ''' <summary>
    ''' The constructor stores its arguments without checking them, so every check is deferred until
    ''' Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ladeRezepteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' An empty string at index 0 comes back unchanged, which is different from
                ' Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
