' Wraps nine SOAP operations of one remote service as typed calls. Each operation sends one or two
' string parameters and returns a single string result. Each has a blocking method and two Async
' overloads that report through a public event. Both paths go through the base
' SoapHttpClientProtocol, whose Invoke and InvokeAsync find the calling method's SOAP attributes
' by an operation-name string, so those strings must match the method names exactly. The shadowed
' Url and UseDefaultCredentials properties share the useDefaultCredentialsSetExplicitly flag,
' which decides whether leaving a localhost endpoint turns default credentials off.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace FiveRx
    
    ''' <summary>
    ''' The binding attribute ties every SOAP method below to one named binding. DebuggerStepThrough
    ''' makes the debugger step over these members unless a breakpoint is set inside them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FiverxLinkServiceSoapBinding", [Namespace]:="http://impl.webservice.fiverx.vsa/")>  _
    Public Class FiverxLinkService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Holds one completion callback per operation. Each is created the first time its
        ''' operation's Async overload runs, then reused, and points at the matching private
        ''' On...OperationCompleted handler.
        ''' </summary>
        Private ladeRzDiensteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private pruefeRezeptOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendeRezeptOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendeRezepteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ladeRzVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ladeStatusRezeptOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ladeRueckweisungenOperationCompleted As System.Threading.SendOrPostCallback
        
        Private storniereRezeptOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ladeRezepteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials counts as chosen by a caller. The Url setter turns
        ''' default credentials off automatically only while this stays False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigned through the shadowed Url property rather than MyBase.Url, so the credential
            ' check in its setter runs as it would for any later assignment.
            Me.Url = "https://SET-Your-Url-for-Webservice.de"
            ' Example: this https URL names no port, so Uri reports 443, which is below 1024, and
            ' its host is not localhost. The check returns False, and the Else branch marks
            ' credentials as explicit, which turns off the automatic reset in the Url setter for
            ' this instance.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' For a localhost endpoint on port 1024 or above, default credentials are switched
                ' on but flagged as not explicit, so a later move to a non-local URL can switch
                ' them off again.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are cleared only on a move from a local to a non-local URL, and only
                ' if no caller assigned them. Example: old host localhost on port 8080, new remote
                ' host, flag False gives credentials off. Because of AndAlso, the new value is
                ' parsed only when the first two tests pass, and only then can a malformed value
                ' make System.Uri throw before MyBase.Url changes.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned after the check so that the test above still sees the previous endpoint
                ' in MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even of False, marks the value as explicit, and the Url setter
                ' then leaves it alone for the life of the instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by the matching private completion handler when an Async call finishes.
        ''' InvokeAsync posts completion through the synchronization context current when the call
        ''' started, so handlers run there.
        ''' </summary>
        Public Event ladeRzDiensteCompleted As ladeRzDiensteCompletedEventHandler
        
        Public Event pruefeRezeptCompleted As pruefeRezeptCompletedEventHandler
        
        Public Event sendeRezeptCompleted As sendeRezeptCompletedEventHandler
        
        Public Event sendeRezepteCompleted As sendeRezepteCompletedEventHandler
        
        Public Event ladeRzVersionCompleted As ladeRzVersionCompletedEventHandler
        
        Public Event ladeStatusRezeptCompleted As ladeStatusRezeptCompletedEventHandler
        
        Public Event ladeRueckweisungenCompleted As ladeRueckweisungenCompletedEventHandler
        
        Public Event storniereRezeptCompleted As storniereRezeptCompletedEventHandler
        
        Public Event ladeRezepteCompleted As ladeRezepteCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped: the parameters become unqualified child elements of a wrapper
        ''' element in the request namespace, and the reply's result element is unwrapped into the
        ''' return value. With IsNullable True, a Nothing argument is sent as an explicit nil
        ''' element rather than left out. The empty first argument gives an empty SOAPAction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ladeRzDienste(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamDienste As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            ' Invoke finds this method's SOAP metadata by the name string and serializes the array
            ' in the parameters' declaration order. It blocks until the reply arrives and throws
            ' on a SOAP fault or a transport error.
            Dim results() As Object = Me.Invoke("ladeRzDienste", New Object() {rzeParamDienste, rzeParamVersion})
            ' results(0) holds the unwrapped result element, and the CType gives Nothing when the
            ' service returns that element as nil.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload that starts the call with userState Nothing, so the completion args
        ''' carry no caller token.
        ''' </summary>
        Public Overloads Sub ladeRzDiensteAsync(ByVal rzeParamDienste As String, ByVal rzeParamVersion As String)
            Me.ladeRzDiensteAsync(rzeParamDienste, rzeParamVersion, Nothing)
        End Sub
        
        Public Overloads Sub ladeRzDiensteAsync(ByVal rzeParamDienste As String, ByVal rzeParamVersion As String, ByVal userState As Object)
            ' Created once per instance, then reused by every later Async call of this operation.
            If (Me.ladeRzDiensteOperationCompleted Is Nothing) Then
                Me.ladeRzDiensteOperationCompleted = AddressOf Me.OnladeRzDiensteOperationCompleted
            End If
            ' InvokeAsync returns at once. On completion it calls the callback with
            ' InvokeCompletedEventArgs carrying Results, Error, Cancelled and the userState given
            ' here.
            Me.InvokeAsync("ladeRzDienste", New Object() {rzeParamDienste, rzeParamVersion}, Me.ladeRzDiensteOperationCompleted, userState)
        End Sub
        
        Private Sub OnladeRzDiensteOperationCompleted(ByVal arg As Object)
            ' The event's backing field ladeRzDiensteCompletedEvent is Nothing while no handler is
            ' attached, so the args object is built only when someone listens. A completion with
            ' no listener is dropped.
            If (Not (Me.ladeRzDiensteCompletedEvent) Is Nothing) Then
                ' The cast holds because the base class passes InvokeCompletedEventArgs to
                ' callbacks registered through InvokeAsync.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error and Cancelled are forwarded unchanged beside Results, so handlers need to
                ' inspect them before relying on the result.
                RaiseEvent ladeRzDiensteCompleted(Me, New ladeRzDiensteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same binding settings as ladeRzDienste. rzePruefung and rzeParamVersion are sent as
        ''' sibling elements in that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function pruefeRezept(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzePruefung As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            ' "pruefeRezept" is both the key Invoke uses to find this method and the default
            ' wrapper element name, so renaming the Function without changing this string breaks
            ' the call at run time.
            Dim results() As Object = Me.Invoke("pruefeRezept", New Object() {rzePruefung, rzeParamVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub pruefeRezeptAsync(ByVal rzePruefung As String, ByVal rzeParamVersion As String)
            Me.pruefeRezeptAsync(rzePruefung, rzeParamVersion, Nothing)
        End Sub
        
        Public Overloads Sub pruefeRezeptAsync(ByVal rzePruefung As String, ByVal rzeParamVersion As String, ByVal userState As Object)
            If (Me.pruefeRezeptOperationCompleted Is Nothing) Then
                Me.pruefeRezeptOperationCompleted = AddressOf Me.OnpruefeRezeptOperationCompleted
            End If
            ' The order of the Object array must mirror the synchronous pruefeRezept signature,
            ' because serialization maps array positions to that method's parameters.
            Me.InvokeAsync("pruefeRezept", New Object() {rzePruefung, rzeParamVersion}, Me.pruefeRezeptOperationCompleted, userState)
        End Sub
        
        Private Sub OnpruefeRezeptOperationCompleted(ByVal arg As Object)
            ' Skips building the args object when no handler is attached to pruefeRezeptCompleted.
            If (Not (Me.pruefeRezeptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent pruefeRezeptCompleted(Me, New pruefeRezeptCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendeRezept(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeLeistung As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            ' rzeLeistung is sent as the text of its own element, so any markup inside the string
            ' is escaped rather than embedded as XML.
            Dim results() As Object = Me.Invoke("sendeRezept", New Object() {rzeLeistung, rzeParamVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub sendeRezeptAsync(ByVal rzeLeistung As String, ByVal rzeParamVersion As String)
            Me.sendeRezeptAsync(rzeLeistung, rzeParamVersion, Nothing)
        End Sub
        
        Public Overloads Sub sendeRezeptAsync(ByVal rzeLeistung As String, ByVal rzeParamVersion As String, ByVal userState As Object)
            ' The first Async call binds OnsendeRezeptOperationCompleted, and later calls reuse
            ' the same delegate.
            If (Me.sendeRezeptOperationCompleted Is Nothing) Then
                Me.sendeRezeptOperationCompleted = AddressOf Me.OnsendeRezeptOperationCompleted
            End If
            Me.InvokeAsync("sendeRezept", New Object() {rzeLeistung, rzeParamVersion}, Me.sendeRezeptOperationCompleted, userState)
        End Sub
        
        Private Sub OnsendeRezeptOperationCompleted(ByVal arg As Object)
            ' A completion that arrives after the last handler was removed is discarded without
            ' notice.
            If (Not (Me.sendeRezeptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent sendeRezeptCompleted(Me, New sendeRezeptCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same two-string request shape as sendeRezept, but the operation name differs, so only
        ''' the wrapper element tells the two apart on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendeRezepte(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeLeistung As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            Dim results() As Object = Me.Invoke("sendeRezepte", New Object() {rzeLeistung, rzeParamVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub sendeRezepteAsync(ByVal rzeLeistung As String, ByVal rzeParamVersion As String)
            Me.sendeRezepteAsync(rzeLeistung, rzeParamVersion, Nothing)
        End Sub
        
        Public Overloads Sub sendeRezepteAsync(ByVal rzeLeistung As String, ByVal rzeParamVersion As String, ByVal userState As Object)
            If (Me.sendeRezepteOperationCompleted Is Nothing) Then
                Me.sendeRezepteOperationCompleted = AddressOf Me.OnsendeRezepteOperationCompleted
            End If
            ' Uses its own callback field, so completions of sendeRezept and sendeRezepte never
            ' share a handler even when both are pending.
            Me.InvokeAsync("sendeRezepte", New Object() {rzeLeistung, rzeParamVersion}, Me.sendeRezepteOperationCompleted, userState)
        End Sub
        
        Private Sub OnsendeRezepteOperationCompleted(ByVal arg As Object)
            If (Not (Me.sendeRezepteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' UserState lets a handler match this completion to the call that started it when
                ' several are pending.
                RaiseEvent sendeRezepteCompleted(Me, New sendeRezepteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' One of two single-argument operations, with ladeRueckweisungen. Its Object array has one
        ''' element, and its Async overloads take one parameter before userState.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ladeRzVersion(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamLadeVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            ' A one-element array, because the request wrapper contains only the
            ' rzeParamLadeVersion element.
            Dim results() As Object = Me.Invoke("ladeRzVersion", New Object() {rzeParamLadeVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ladeRzVersionAsync(ByVal rzeParamLadeVersion As String)
            Me.ladeRzVersionAsync(rzeParamLadeVersion, Nothing)
        End Sub
        
        Public Overloads Sub ladeRzVersionAsync(ByVal rzeParamLadeVersion As String, ByVal userState As Object)
            If (Me.ladeRzVersionOperationCompleted Is Nothing) Then
                Me.ladeRzVersionOperationCompleted = AddressOf Me.OnladeRzVersionOperationCompleted
            End If
            ' The callback is wired on the first call, and the completion path matches the
            ' two-parameter operations.
            Me.InvokeAsync("ladeRzVersion", New Object() {rzeParamLadeVersion}, Me.ladeRzVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnladeRzVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ladeRzVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ladeRzVersionCompleted(Me, New ladeRzVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' rzeParamStatus is serialized first and rzeParamVersion second, inside the
        ''' ladeStatusRezept wrapper element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ladeStatusRezept(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamStatus As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            Dim results() As Object = Me.Invoke("ladeStatusRezept", New Object() {rzeParamStatus, rzeParamVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ladeStatusRezeptAsync(ByVal rzeParamStatus As String, ByVal rzeParamVersion As String)
            Me.ladeStatusRezeptAsync(rzeParamStatus, rzeParamVersion, Nothing)
        End Sub
        
        Public Overloads Sub ladeStatusRezeptAsync(ByVal rzeParamStatus As String, ByVal rzeParamVersion As String, ByVal userState As Object)
            If (Me.ladeStatusRezeptOperationCompleted Is Nothing) Then
                Me.ladeStatusRezeptOperationCompleted = AddressOf Me.OnladeStatusRezeptOperationCompleted
            End If
            ' Returns before the reply arrives, and the result is delivered only through
            ' ladeStatusRezeptCompleted.
            Me.InvokeAsync("ladeStatusRezept", New Object() {rzeParamStatus, rzeParamVersion}, Me.ladeStatusRezeptOperationCompleted, userState)
        End Sub
        
        Private Sub OnladeStatusRezeptOperationCompleted(ByVal arg As Object)
            If (Not (Me.ladeStatusRezeptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ladeStatusRezeptCompleted(Me, New ladeStatusRezeptCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes only the version string, so the request wrapper holds a single child element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ladeRueckweisungen(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            Dim results() As Object = Me.Invoke("ladeRueckweisungen", New Object() {rzeParamVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ladeRueckweisungenAsync(ByVal rzeParamVersion As String)
            Me.ladeRueckweisungenAsync(rzeParamVersion, Nothing)
        End Sub
        
        Public Overloads Sub ladeRueckweisungenAsync(ByVal rzeParamVersion As String, ByVal userState As Object)
            If (Me.ladeRueckweisungenOperationCompleted Is Nothing) Then
                Me.ladeRueckweisungenOperationCompleted = AddressOf Me.OnladeRueckweisungenOperationCompleted
            End If
            ' Results and errors of this call arrive only through ladeRueckweisungenCompleted.
            Me.InvokeAsync("ladeRueckweisungen", New Object() {rzeParamVersion}, Me.ladeRueckweisungenOperationCompleted, userState)
        End Sub
        
        Private Sub OnladeRueckweisungenOperationCompleted(ByVal arg As Object)
            If (Not (Me.ladeRueckweisungenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ladeRueckweisungenCompleted(Me, New ladeRueckweisungenCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' rzeParamStorno precedes rzeParamVersion in the request, matching the order of the array
        ''' passed to Invoke below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function storniereRezept(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamStorno As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            Dim results() As Object = Me.Invoke("storniereRezept", New Object() {rzeParamStorno, rzeParamVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub storniereRezeptAsync(ByVal rzeParamStorno As String, ByVal rzeParamVersion As String)
            Me.storniereRezeptAsync(rzeParamStorno, rzeParamVersion, Nothing)
        End Sub
        
        Public Overloads Sub storniereRezeptAsync(ByVal rzeParamStorno As String, ByVal rzeParamVersion As String, ByVal userState As Object)
            If (Me.storniereRezeptOperationCompleted Is Nothing) Then
                Me.storniereRezeptOperationCompleted = AddressOf Me.OnstorniereRezeptOperationCompleted
            End If
            ' Starts the operation without waiting. A failure surfaces as Error in
            ' storniereRezeptCompletedEventArgs rather than as an exception here.
            Me.InvokeAsync("storniereRezept", New Object() {rzeParamStorno, rzeParamVersion}, Me.storniereRezeptOperationCompleted, userState)
        End Sub
        
        Private Sub OnstorniereRezeptOperationCompleted(ByVal arg As Object)
            If (Not (Me.storniereRezeptCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent storniereRezeptCompleted(Me, New storniereRezeptCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' rzeParamLaden and rzeParamVersion are sent as two nullable, unqualified elements under
        ''' the ladeRezepte wrapper.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://fiverx.de/spec/abrechnungsservice/types", ResponseNamespace:="http://fiverx.de/spec/abrechnungsservice/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ladeRezepte(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamLaden As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal rzeParamVersion As String) As <System.Xml.Serialization.XmlElementAttribute("result", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String
            Dim results() As Object = Me.Invoke("ladeRezepte", New Object() {rzeParamLaden, rzeParamVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ladeRezepteAsync(ByVal rzeParamLaden As String, ByVal rzeParamVersion As String)
            Me.ladeRezepteAsync(rzeParamLaden, rzeParamVersion, Nothing)
        End Sub
        
        Public Overloads Sub ladeRezepteAsync(ByVal rzeParamLaden As String, ByVal rzeParamVersion As String, ByVal userState As Object)
            If (Me.ladeRezepteOperationCompleted Is Nothing) Then
                Me.ladeRezepteOperationCompleted = AddressOf Me.OnladeRezepteOperationCompleted
            End If
            ' As with the other operations, the name string must equal the synchronous method name
            ' for InvokeAsync to find its metadata.
            Me.InvokeAsync("ladeRezepte", New Object() {rzeParamLaden, rzeParamVersion}, Me.ladeRezepteOperationCompleted, userState)
        End Sub
        
        Private Sub OnladeRezepteOperationCompleted(ByVal arg As Object)
            If (Not (Me.ladeRezepteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Builds the typed args from the four values the base class collected for this
                ' call.
                RaiseEvent ladeRezepteCompleted(Me, New ladeRezepteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Makes the base class's protected CancelAsync public. It cancels the pending Async call
        ''' started with this same userState, and that call's handler then sees Cancelled True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats a URL as local only when its host is localhost, in any letter case, and its port
        ''' is 1024 or higher. Nothing, or the String.Empty instance itself, returns False without
        ''' parsing.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A string that is not an absolute URI makes this constructor throw
            ' UriFormatException, which propagates to the caller of the Url setter or to the
            ' constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
