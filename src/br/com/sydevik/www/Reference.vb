Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace br.com.sydevik.www
    
    ''' <summary>
    ''' Client proxy for one SOAP binding with four operations. Each operation has a blocking method
    ''' that returns the decoded reply, plus a pair of *Async methods whose outcome arrives through
    ''' a matching Completed event. The constructor, the shadowed Url and UseDefaultCredentials
    ''' properties and useDefaultCredentialsSetExplicitly work together to decide whether the
    ''' current user's default credentials are sent. That decision depends on whether the endpoint
    ''' is a high-port localhost URL.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="validaempresaSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class validaempresa
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks handed to InvokeAsync, one per operation. Each stays Nothing until
        ''' the first async call of its operation. After that it points at the matching
        ''' On...OperationCompleted method for the life of the instance.
        ''' </summary>
        Private verificaCNPJOperationCompleted As System.Threading.SendOrPostCallback
        
        Private cadastraempresaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private gravalogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private verificaregistroOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller has assigned UseDefaultCredentials through this class, or when the
        ''' starting URL was not local. While it is False, the Url setter may switch the default
        ''' credentials off again when the endpoint moves away from localhost.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The service URL comes from the application settings. Any later change to Url passes
        ''' through the shadowed setter below.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The endpoint comes from the application setting of this name. If that setting holds
            ' text that is not an absolute URI, the local check below throws and construction
            ' fails. For example, a setting with host localhost on port 8080 turns default
            ' credentials on, while one on port 80 or on any other host leaves them off.
            Me.Url = My.MySettings.Default.ValvoRio_br_com_sydevik_www_validaempresa
            ' This runs after Url is set. During that assignment MyBase.Url was still Nothing, so
            ' the setter's local check was false and left the credentials alone.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowed property also sets
                ' useDefaultCredentialsSetExplicitly to true, so the next line must come after it.
                ' Swapping them would make the default credentials look user-chosen, and the Url
                ' setter would then keep them when the URL moves off localhost.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting URL counts as an explicit choice, so later Url changes
                ' never reset UseDefaultCredentials for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property only for callers typed as validaempresa. Code that holds
        ''' the proxy as a SoapHttpClientProtocol or another base type reaches the base Url directly
        ''' and skips the credential reset below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are dropped only when all three hold: the current URL is a
                ' localhost service, the credentials were switched on by the constructor and not
                ' by a caller, and the new URL is not local. An explicit UseDefaultCredentials
                ' choice survives any later URL change.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes through MyBase, not Me, so useDefaultCredentialsSetExplicitly
                    ' stays False; going through the shadowed property would mark the value as a
                    ' caller's choice and stop later resets. Example: the constructor URL is
                    ' localhost on 8080, then Url is set to a remote host, and the credentials go
                    ' from True to False here.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new URL is stored only after the test above, because that test needs the old
                ' value still in MyBase.Url to tell whether the proxy is leaving a local endpoint.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like Url, this shadows the base property. A change made through a base-type reference
        ''' does not set the flag, so the Url setter can still undo it if the proxy started on a
        ''' local URL.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even to False, marks the value as chosen by the caller. From
                ' then on the Url setter no longer clears it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised once for each finished verificaCNPJAsync call, from
        ''' OnverificaCNPJOperationCompleted; the blocking verificaCNPJ never raises it. Its
        ''' arguments decode the reply as Boolean through Result.
        ''' </summary>
        Public Event verificaCNPJCompleted As verificaCNPJCompletedEventHandler
        
        ''' <summary>
        ''' Raised for each finished cadastraempresaAsync call; its Result is the String reply.
        ''' </summary>
        Public Event cadastraempresaCompleted As cadastraempresaCompletedEventHandler
        
        ''' <summary>
        ''' Uses the plain AsyncCompletedEventArgs type, since gravalog has no return value to
        ''' carry.
        ''' </summary>
        Public Event gravalogCompleted As gravalogCompletedEventHandler
        
        ''' <summary>
        ''' Raised for each finished verificaregistroAsync call; its Result is the String reply.
        ''' </summary>
        Public Event verificaregistroCompleted As verificaregistroCompletedEventHandler
        
        ''' <summary>
        ''' Blocking call. Invoke serializes the three strings under the SOAP action and namespaces
        ''' in this attribute, waits for the reply, and throws on a service fault or a transport
        ''' failure, so no False is returned in those cases.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/verificaCNPJ", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function verificaCNPJ(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String) As Boolean
            ' With the Wrapped style, the arguments are serialized in this array's order, and
            ' results(0) holds the response value. Reordering the array changes what the service
            ' receives.
            Dim results() As Object = Me.Invoke("verificaCNPJ", New Object() {vCNPJ, vRazSocial, vTelefone})
            ' If the response lacks the value, results(0) is Nothing, and CType to Boolean turns
            ' it into False.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Passing Nothing as userState makes the completion event report Nothing in UserState, so
        ''' handlers cannot tell overlapping calls apart by it.
        ''' </summary>
        Public Overloads Sub verificaCNPJAsync(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String)
            Me.verificaCNPJAsync(vCNPJ, vRazSocial, vTelefone, Nothing)
        End Sub
        
        Public Overloads Sub verificaCNPJAsync(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String, ByVal userState As Object)
            ' The callback delegate is created on first use and then reused for every later async
            ' call on this instance.
            If (Me.verificaCNPJOperationCompleted Is Nothing) Then
                ' AddressOf builds a delegate bound to this instance. Caching it means every
                ' pending verificaCNPJ call shares one callback.
                Me.verificaCNPJOperationCompleted = AddressOf Me.OnverificaCNPJOperationCompleted
            End If
            ' InvokeAsync returns at once while the request runs in the background. The callback
            ' is posted through the synchronization context captured when the call started, so a
            ' call made from a UI thread gets its Completed event back on that thread.
            Me.InvokeAsync("verificaCNPJ", New Object() {vCNPJ, vRazSocial, vTelefone}, Me.verificaCNPJOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' verificaCNPJCompletedEvent is the hidden delegate field Visual Basic creates for the
        ''' verificaCNPJCompleted event, so testing it for Nothing checks whether any handler is
        ''' attached. The parameter is typed Object to fit SendOrPostCallback.
        ''' </summary>
        Private Sub OnverificaCNPJOperationCompleted(ByVal arg As Object)
            ' When nobody is subscribed, the completion is ignored, including any error it
            ' carries.
            If (Not (Me.verificaCNPJCompletedEvent) Is Nothing) Then
                ' The base class passes InvokeCompletedEventArgs to this callback. It bundles the
                ' reply values, any exception, the cancelled flag and the caller's userState.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array is handed over unread, so an error surfaces only when a
                ' handler reads e.Result, not here.
                RaiseEvent verificaCNPJCompleted(Me, New verificaCNPJCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request and error rules as verificaCNPJ, with six strings sent in parameter order
        ''' and the reply decoded as one String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/cadastraempresa", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cadastraempresa(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String, ByVal vEmail As String, ByVal vCidade As String, ByVal vUF As String) As String
            ' Swapping two arguments of the same type at the call site, such as vEmail and
            ' vCidade, still compiles but sends each value under the other's element name.
            Dim results() As Object = Me.Invoke("cadastraempresa", New Object() {vCNPJ, vRazSocial, vTelefone, vEmail, vCidade, vUF})
            ' A reply without the value element yields Nothing here, not an empty string.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload with no user state, forwarding Nothing to the full overload.
        ''' </summary>
        Public Overloads Sub cadastraempresaAsync(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String, ByVal vEmail As String, ByVal vCidade As String, ByVal vUF As String)
            Me.cadastraempresaAsync(vCNPJ, vRazSocial, vTelefone, vEmail, vCidade, vUF, Nothing)
        End Sub
        
        ''' <summary>
        ''' Every pending cadastraempresa call shares the one cached callback, so the userState
        ''' passed here is the only thing that tells their completions apart.
        ''' </summary>
        Public Overloads Sub cadastraempresaAsync(ByVal vCNPJ As String, ByVal vRazSocial As String, ByVal vTelefone As String, ByVal vEmail As String, ByVal vCidade As String, ByVal vUF As String, ByVal userState As Object)
            If (Me.cadastraempresaOperationCompleted Is Nothing) Then
                Me.cadastraempresaOperationCompleted = AddressOf Me.OncadastraempresaOperationCompleted
            End If
            ' This array must match the one in cadastraempresa element for element, since both are
            ' serialized against the same method description.
            Me.InvokeAsync("cadastraempresa", New Object() {vCNPJ, vRazSocial, vTelefone, vEmail, vCidade, vUF}, Me.cadastraempresaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each finished cadastraempresaAsync call. With no handler attached, the
        ''' result and any error are dropped unseen.
        ''' </summary>
        Private Sub OncadastraempresaOperationCompleted(ByVal arg As Object)
            If (Not (Me.cadastraempresaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Reading Result on these arguments rethrows the error of a failed call before any
                ' String is returned.
                RaiseEvent cadastraempresaCompleted(Me, New cadastraempresaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Has no return value, but Invoke still waits for the service's reply and throws on a
        ''' fault. A normal return therefore means the service answered without error.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/gravalog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub gravalog(ByVal MacAdress As String, ByVal CNPJ As String, ByVal log As String, ByVal app As String, ByVal machinename As String)
            ' The results array from Invoke is ignored, since the reply carries no value.
            Me.Invoke("gravalog", New Object() {MacAdress, CNPJ, log, app, machinename})
        End Sub
        
        ''' <summary>
        ''' Overload without user state; completions then report Nothing as UserState.
        ''' </summary>
        Public Overloads Sub gravalogAsync(ByVal MacAdress As String, ByVal CNPJ As String, ByVal log As String, ByVal app As String, ByVal machinename As String)
            Me.gravalogAsync(MacAdress, CNPJ, log, app, machinename, Nothing)
        End Sub
        
        ''' <summary>
        ''' A caller that needs to cancel a pending gravalog call should use this overload with its
        ''' own userState object and later pass that same object to CancelAsync.
        ''' </summary>
        Public Overloads Sub gravalogAsync(ByVal MacAdress As String, ByVal CNPJ As String, ByVal log As String, ByVal app As String, ByVal machinename As String, ByVal userState As Object)
            If (Me.gravalogOperationCompleted Is Nothing) Then
                Me.gravalogOperationCompleted = AddressOf Me.OngravalogOperationCompleted
            End If
            ' Same five strings, in the same order, as the blocking gravalog.
            Me.InvokeAsync("gravalog", New Object() {MacAdress, CNPJ, log, app, machinename}, Me.gravalogOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' With no Result to read, a gravalogCompleted handler learns of failure only from e.Error
        ''' or e.Cancelled.
        ''' </summary>
        Private Sub OngravalogOperationCompleted(ByVal arg As Object)
            If (Not (Me.gravalogCompletedEvent) Is Nothing) Then
                ' Results on invokeArgs is not passed on here, because the event argument type has
                ' no place for it.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' gravalog returns nothing, so its completion carries only the error, the
                ' cancelled flag and the user state, with no Result.
                RaiseEvent gravalogCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the two strings and decodes the reply as one String. Faults and transport errors
        ''' throw from Invoke, as for the other operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/verificaregistro", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function verificaregistro(ByVal MacAdress As String, ByVal ProdID As String) As String
            ' MacAdress goes first and ProdID second, matching the parameter order the request is
            ' serialized from.
            Dim results() As Object = Me.Invoke("verificaregistro", New Object() {MacAdress, ProdID})
            ' A reply without the value element gives Nothing rather than an empty string.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as userState, like the other short *Async overloads.
        ''' </summary>
        Public Overloads Sub verificaregistroAsync(ByVal MacAdress As String, ByVal ProdID As String)
            Me.verificaregistroAsync(MacAdress, ProdID, Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback is created on first use, as for the other operations.
        ''' </summary>
        Public Overloads Sub verificaregistroAsync(ByVal MacAdress As String, ByVal ProdID As String, ByVal userState As Object)
            If (Me.verificaregistroOperationCompleted Is Nothing) Then
                Me.verificaregistroOperationCompleted = AddressOf Me.OnverificaregistroOperationCompleted
            End If
            ' Returns at once; the outcome arrives later through verificaregistroCompleted.
            Me.InvokeAsync("verificaregistro", New Object() {MacAdress, ProdID}, Me.verificaregistroOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Builds the typed event arguments only when a handler is attached; otherwise the reply
        ''' and any error are discarded.
        ''' </summary>
        Private Sub OnverificaregistroOperationCompleted(ByVal arg As Object)
            If (Not (Me.verificaregistroCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The handler gets the String reply through e.Result, which throws first if the
                ' call failed or was cancelled.
                RaiseEvent verificaregistroCompleted(Me, New verificaregistroCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This cancels only calls started through the *Async methods with the same userState
        ''' object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' The base method is Protected; this Public Shadows wrapper makes it callable by users
            ' of the proxy. It matches pending calls by the userState object they were started
            ' with.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Nothing returns False before the Uri constructor can see it. Any other text that is not
        ''' an absolute URI makes New Uri throw, and that surfaces from the constructor or the Url
        ''' setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' This early exit lets the Url setter test the still-unset base URL during
            ' construction without reaching New Uri.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Event arguments for verificaCNPJCompleted. They keep the raw results array of the async call
    ''' and decode its first element as Boolean only when Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class verificaCNPJCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the same array reference taken from InvokeCompletedEventArgs, not a copy.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly builds these arguments; handlers only receive
        ''' them.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Check e.Error and e.Cancelled before reading this. RaiseExceptionIfNecessary throws
        ''' InvalidOperationException for a cancelled call and a TargetInvocationException wrapping
        ''' the error for a failed one.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                ' This throws if the call failed or was cancelled, so results(0) is read only
                ' after a successful call. With an error or a cancel, the array may hold no value.
                Me.RaiseExceptionIfNecessary
                ' If the service answered true, results(0) is a boxed True and this returns True.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event arguments for cadastraempresaCompleted, built like verificaCNPJCompletedEventArgs but
    ''' decoding a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class cadastraempresaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend constructor, called only from OncadastraempresaOperationCompleted in this file.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' This throws on error or cancel before the string result is read.
                Me.RaiseExceptionIfNecessary
                ' Returns Nothing if the reply lacked the value element.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event arguments for verificaregistroCompleted, decoding the first reply value as a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class verificaregistroCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend constructor, called only from OnverificaregistroOperationCompleted in this file.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' This throws on error or cancel before the string result is read.
                Me.RaiseExceptionIfNecessary
                ' As with cadastraempresa, a missing reply value reads as Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Handler signature for verificaCNPJCompleted; sender is the validaempresa instance that made
    ''' the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub verificaCNPJCompletedEventHandler(ByVal sender As Object, ByVal e As verificaCNPJCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for cadastraempresaCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub cadastraempresaCompletedEventHandler(ByVal sender As Object, ByVal e As cadastraempresaCompletedEventArgs)
    
    ''' <summary>
    ''' gravalog handlers take the plain base argument type, so they have no Result property.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub gravalogCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Handler signature for verificaregistroCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub verificaregistroCompletedEventHandler(ByVal sender As Object, ByVal e As verificaregistroCompletedEventArgs)

End Namespace

''' <summary>
''' SOAP client for consultaCadastro, a Wrapped operation that takes its header and data messages as
''' plain strings inside the request body. It offers three ways to call: blocking, Begin/End with an
''' IAsyncResult, and the event-based consultaCadastroAsync with consultaCadastroCompleted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NfeConsultaCadastroSoapBinding", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro")>  _
Public Class CadConsultaCadastro
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Cached completion callback, created on the first consultaCadastroAsync call.
    ''' </summary>
    Private consultaCadastroOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' No SoapVersion is set here, so this proxy sends the base class default, unlike
    ''' CadConsultaCadastro2.
    ''' </summary>
    Public Sub New()
        MyBase.New
        ' The URL is read once, at construction. Changing gURL_CadConsultaCadastro later does
        ' not affect instances that already exist.
        Me.Url = gURL_CadConsultaCadastro
    End Sub
    
    ''' <summary>
    ''' Raised only for calls started with consultaCadastroAsync, never for the blocking or
    ''' Begin/End forms.
    ''' </summary>
    Public Event consultaCadastroCompleted As consultaCadastroCompletedEventHandler
    
    ''' <summary>
    ''' Unlike the Soap12 proxies below, nfeCabecMsg travels here as a string child of the body
    ''' wrapper, not as a SOAP header object. The reply is one string.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro/consultaCadastro", RequestNamespace:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro", ResponseNamespace:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function consultaCadastro(ByVal nfeCabecMsg As String, ByVal nfeDadosMsg As String) As String
        ' The header string goes first and the data string second, in the order the request is
        ' serialized.
        Dim results() As Object = Me.Invoke("consultaCadastro", New Object() {nfeCabecMsg, nfeDadosMsg})
        ' A reply missing its value element gives Nothing.
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Starts the request and returns at once. The callback, if given, runs when the reply arrives,
    ''' and asyncState comes back as IAsyncResult.AsyncState. Each Begin call needs one matching
    ''' EndconsultaCadastro to collect the result or the error.
    ''' </summary>
    Public Function BeginconsultaCadastro(ByVal nfeCabecMsg As String, ByVal nfeDadosMsg As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("consultaCadastro", New Object() {nfeCabecMsg, nfeDadosMsg}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Pass the IAsyncResult returned by BeginconsultaCadastro on this same proxy. A SOAP fault
    ''' or a transport error is thrown here, not in Begin.
    ''' </summary>
    Public Function EndconsultaCadastro(ByVal asyncResult As System.IAsyncResult) As String
        ' EndInvoke waits for the call to finish if it has not already.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Decoded the same way as the blocking consultaCadastro.
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Forwards with Nothing as userState.
    ''' </summary>
    Public Overloads Sub consultaCadastroAsync(ByVal nfeCabecMsg As String, ByVal nfeDadosMsg As String)
        Me.consultaCadastroAsync(nfeCabecMsg, nfeDadosMsg, Nothing)
    End Sub
    
    Public Overloads Sub consultaCadastroAsync(ByVal nfeCabecMsg As String, ByVal nfeDadosMsg As String, ByVal userState As Object)
        ' The callback delegate is created once and reused, as in validaempresa.
        If (Me.consultaCadastroOperationCompleted Is Nothing) Then
            Me.consultaCadastroOperationCompleted = AddressOf Me.OnconsultaCadastroOperationCompleted
        End If
        ' Same two strings, same order, as the blocking call.
        Me.InvokeAsync("consultaCadastro", New Object() {nfeCabecMsg, nfeDadosMsg}, Me.consultaCadastroOperationCompleted, userState)
    End Sub
    
    Private Sub OnconsultaCadastroOperationCompleted(ByVal arg As Object)
        ' Completion args are built only when a handler is attached. Otherwise the result and
        ' any error are discarded.
        If (Not (Me.consultaCadastroCompletedEvent) Is Nothing) Then
            ' The base class passes InvokeCompletedEventArgs, so this cast holds.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Errors are not thrown here; they wait in the event arguments until Result is read.
            RaiseEvent consultaCadastroCompleted(Me, New consultaCadastroCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Public wrapper over the protected base cancel. Pass the userState object that was given to
    ''' consultaCadastroAsync.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
End Class

''' <summary>
''' Handler signature for consultaCadastroCompleted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")>  _
Public Delegate Sub consultaCadastroCompletedEventHandler(ByVal sender As Object, ByVal e As consultaCadastroCompletedEventArgs)

''' <summary>
''' Event arguments for consultaCadastroCompleted, decoding the first reply value as a String.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class consultaCadastroCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    ''' <summary>
    ''' Friend constructor, called only from OnconsultaCadastroOperationCompleted.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            ' A handler that reads Result without first checking e.Error turns a failed call into
            ' an exception inside the handler itself.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

''' <summary>
''' SOAP 1.2 client for consultaCadastro2. The data message is an XmlNode sent as the whole body,
''' and the header is the nfeCabecMsg object held in nfeCabecMsgValue. It offers blocking, Begin/End
''' and event-based forms, like CadConsultaCadastro.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="CadConsultaCadastro2Soap12", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2")>  _
Public Class CadConsultaCadastro2
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' The header object, used both ways: it is sent with each call and replaced by any header the
    ''' service returns. It stays Nothing until a caller sets it.
    ''' </summary>
    Private nfeCabecMsgValueField As nfeCabecMsg
    
    ''' <summary>
    ''' Cached completion callback for consultaCadastro2Async.
    ''' </summary>
    Private consultaCadastro2OperationCompleted As System.Threading.SendOrPostCallback
    
    Public Sub New()
        MyBase.New
        ' SOAP 1.2 is set here, in the constructor, so every request from this proxy uses the
        ' 1.2 envelope and content type that the binding name declares.
        Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
        ' Reads the same gURL_CadConsultaCadastro variable as CadConsultaCadastro, so both proxies
        ' target one address with different envelopes and message layouts.
        Me.Url = gURL_CadConsultaCadastro
    End Sub
    
    ''' <summary>
    ''' This property is the SOAP header source for consultaCadastro2. Set it before the call.
    ''' Because the direction is InOut, a header returned by the service is deserialized back
    ''' into this property after the call.
    ''' </summary>
    Public Property nfeCabecMsgValue() As nfeCabecMsg
        Get
            Return Me.nfeCabecMsgValueField
        End Get
        Set
            Me.nfeCabecMsgValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Raised only for calls started with consultaCadastro2Async.
    ''' </summary>
    Public Event consultaCadastro2Completed As consultaCadastro2CompletedEventHandler
    
    ''' <summary>
    ''' With the Bare style, nfeDadosMsg is written directly as the body element, with no
    ''' wrapper named after the operation. The node passed in must already be the full data
    ''' message.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2/consultaCadastro2", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("nfeCabecMsgValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut)>  _
    Public Function consultaCadastro2(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2")> ByVal nfeDadosMsg As System.Xml.XmlNode) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/CadConsultaCadastro2")> System.Xml.XmlNode
        ' The array has one element because Bare style maps the single parameter to the whole
        ' body. The header is not in this array; the proxy reads it from nfeCabecMsgValue.
        Dim results() As Object = Me.Invoke("consultaCadastro2", New Object() {nfeDadosMsg})
        ' The returned node is the reply body element, in the namespace named on the return
        ' attribute.
        Return CType(results(0),System.Xml.XmlNode)
    End Function
    
    ''' <summary>
    ''' The header is taken from nfeCabecMsgValue when the request is sent, so set it before calling
    ''' Begin.
    ''' </summary>
    Public Function BeginconsultaCadastro2(ByVal nfeDadosMsg As System.Xml.XmlNode, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("consultaCadastro2", New Object() {nfeDadosMsg}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' This takes the IAsyncResult from BeginconsultaCadastro2. Any response header is written
    ''' to nfeCabecMsgValue when the call completes, as in the synchronous call.
    ''' </summary>
    Public Function EndconsultaCadastro2(ByVal asyncResult As System.IAsyncResult) As System.Xml.XmlNode
        ' Waits if the call has not finished yet, and throws here for a fault or transport error.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Decoded the same way as the blocking consultaCadastro2.
        Return CType(results(0),System.Xml.XmlNode)
    End Function
    
    ''' <summary>
    ''' Forwards with Nothing as userState.
    ''' </summary>
    Public Overloads Sub consultaCadastro2Async(ByVal nfeDadosMsg As System.Xml.XmlNode)
        Me.consultaCadastro2Async(nfeDadosMsg, Nothing)
    End Sub
    
    ''' <summary>
    ''' The callback is created on first use and shared by every pending consultaCadastro2Async
    ''' call.
    ''' </summary>
    Public Overloads Sub consultaCadastro2Async(ByVal nfeDadosMsg As System.Xml.XmlNode, ByVal userState As Object)
        If (Me.consultaCadastro2OperationCompleted Is Nothing) Then
            Me.consultaCadastro2OperationCompleted = AddressOf Me.OnconsultaCadastro2OperationCompleted
        End If
        ' Returns at once; nfeCabecMsgValue supplies the header as for the other call forms.
        Me.InvokeAsync("consultaCadastro2", New Object() {nfeDadosMsg}, Me.consultaCadastro2OperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' With no handler attached, the reply node and any error are dropped.
    ''' </summary>
    Private Sub OnconsultaCadastro2OperationCompleted(ByVal arg As Object)
        If (Not (Me.consultaCadastro2CompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The reply node reaches the handler through e.Result.
            RaiseEvent consultaCadastro2Completed(Me, New consultaCadastro2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Public wrapper over the protected base cancel, keyed by the userState given to
    ''' consultaCadastro2Async.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
End Class

''' <summary>
''' Handler signature for consultaCadastro2Completed.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")>  _
Public Delegate Sub consultaCadastro2CompletedEventHandler(ByVal sender As Object, ByVal e As consultaCadastro2CompletedEventArgs)

''' <summary>
''' Event arguments for consultaCadastro2Completed, decoding the first reply value as an XmlNode.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")>  _
Public Class consultaCadastro2CompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    ''' <summary>
    ''' Friend constructor, called only from OnconsultaCadastro2OperationCompleted.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As System.Xml.XmlNode
        Get
            ' A failed or cancelled call throws here before the results array is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),System.Xml.XmlNode)
        End Get
    End Property
End Class

''' <summary>
''' SOAP 1.2 client for nfeRecepcaoLote2, with one blocking call and no async members. The header
''' comes from nfeCabecMsgValue and the XmlNode data message forms the whole body. The endpoint is
''' read from gURL_NfeRecepcao once, at construction.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NfeRecepcao2Soap12", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeRecepcao2")>  _
Public Class NfeRecepcao2
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' The header sent with each call, and replaced by any header the reply carries.
    ''' </summary>
    Private nfeCabecMsgValueField As nfeCabecMsg
    
    Public Sub New()
        MyBase.New
        Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
        ' Set after SoapVersion; both are plain property writes, and the URL is fixed for this
        ' instance unless Url is assigned later.
        Me.Url = gURL_NfeRecepcao
    End Sub
    
    ''' <summary>
    ''' Set before calling nfeRecepcaoLote2; read it after the call to see the reply header.
    ''' </summary>
    Public Property nfeCabecMsgValue() As nfeCabecMsg
        Get
            Return Me.nfeCabecMsgValueField
        End Get
        Set
            Me.nfeCabecMsgValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The SOAP action and the element namespaces on the parameter and return value are what the
    ''' service matches on. Changing any of them changes the message sent.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/NfeRecepcao2/nfeRecepcaoLote2", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("nfeCabecMsgValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut)>  _
    Public Function nfeRecepcaoLote2(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeRecepcao2")> ByVal nfeDadosMsg As System.Xml.XmlNode) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeRecepcao2")> System.Xml.XmlNode
        ' One-element array, as Bare style maps the single node to the body.
        Dim results() As Object = Me.Invoke("nfeRecepcaoLote2", New Object() {nfeDadosMsg})
        ' Faults throw from Invoke before this line; otherwise the reply body node is returned.
        Return CType(results(0),System.Xml.XmlNode)
    End Function
End Class

''' <summary>
''' SOAP 1.2 client for nfeRetRecepcao2, built like NfeRecepcao2: one blocking call, a header object
''' in nfeCabecMsgValue, an XmlNode body, and the endpoint from gURL_NfeRetRecepcao.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NfeRetRecepcao2Soap12", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeRetRecepcao2")>  _
Public Class NfeRetRecepcao2
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Header object sent with each call and refreshed from the reply.
    ''' </summary>
    Private nfeCabecMsgValueField As nfeCabecMsg
    
    Public Sub New()
        MyBase.New
        Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
        ' The endpoint is captured at construction from gURL_NfeRetRecepcao.
        Me.Url = gURL_NfeRetRecepcao
    End Sub
    
    ''' <summary>
    ''' Must hold the header before nfeRetRecepcao2 is called.
    ''' </summary>
    Public Property nfeCabecMsgValue() As nfeCabecMsg
        Get
            Return Me.nfeCabecMsgValueField
        End Get
        Set
            Me.nfeCabecMsgValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Bare style with an InOut header, as in the other Soap12 proxies; only the action and
    ''' namespace differ.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/NfeRetRecepcao2/nfeRetRecepcao2", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("nfeCabecMsgValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut)>  _
    Public Function nfeRetRecepcao2(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeRetRecepcao2")> ByVal nfeDadosMsg As System.Xml.XmlNode) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeRetRecepcao2")> System.Xml.XmlNode
        ' The single node forms the request body.
        Dim results() As Object = Me.Invoke("nfeRetRecepcao2", New Object() {nfeDadosMsg})
        Return CType(results(0),System.Xml.XmlNode)
    End Function
End Class

''' <summary>
''' SOAP 1.2 client for nfeConsultaNF2, built like NfeRecepcao2, with its endpoint from
''' gURL_NfeConsulta.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NfeConsulta2Soap12", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeConsulta2")>  _
Public Class NfeConsulta2
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Header object sent with each call and refreshed from the reply.
    ''' </summary>
    Private nfeCabecMsgValueField As nfeCabecMsg
    
    Public Sub New()
        MyBase.New
        Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
        ' The endpoint is captured at construction from gURL_NfeConsulta.
        Me.Url = gURL_NfeConsulta
    End Sub
    
    ''' <summary>
    ''' Must hold the header before nfeConsultaNF2 is called.
    ''' </summary>
    Public Property nfeCabecMsgValue() As nfeCabecMsg
        Get
            Return Me.nfeCabecMsgValueField
        End Get
        Set
            Me.nfeCabecMsgValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Bare style with an InOut header; the node passed in must already be the complete data
    ''' message.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/NfeConsulta2/nfeConsultaNF2", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("nfeCabecMsgValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut)>  _
    Public Function nfeConsultaNF2(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeConsulta2")> ByVal nfeDadosMsg As System.Xml.XmlNode) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeConsulta2")> System.Xml.XmlNode
        ' The single node forms the request body.
        Dim results() As Object = Me.Invoke("nfeConsultaNF2", New Object() {nfeDadosMsg})
        Return CType(results(0),System.Xml.XmlNode)
    End Function
End Class

''' <summary>
''' SOAP 1.2 client for nfeCancelamentoNF2, built like NfeRecepcao2. It reads gURL_NfeCancelamento,
''' the same variable NfeCancelamento uses, so the two proxies share one address but differ in SOAP
''' version and message layout.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NfeCancelamento2Soap12", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeCancelamento2")>  _
Public Class NfeCancelamento2
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Header object sent with each call and refreshed from the reply.
    ''' </summary>
    Private nfeCabecMsgValueField As nfeCabecMsg
    
    Public Sub New()
        MyBase.New
        Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
        ' Shared with NfeCancelamento, as noted above.
        Me.Url = gURL_NfeCancelamento
    End Sub
    
    ''' <summary>
    ''' Must hold the header before nfeCancelamentoNF2 is called.
    ''' </summary>
    Public Property nfeCabecMsgValue() As nfeCabecMsg
        Get
            Return Me.nfeCabecMsgValueField
        End Get
        Set
            Me.nfeCabecMsgValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Bare style with an InOut header, unlike the Wrapped string form in NfeCancelamento.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/NfeCancelamento2/nfeCancelamentoNF2", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("nfeCabecMsgValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut)>  _
    Public Function nfeCancelamentoNF2(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeCancelamento2")> ByVal nfeDadosMsg As System.Xml.XmlNode) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeCancelamento2")> System.Xml.XmlNode
        ' The single node forms the request body.
        Dim results() As Object = Me.Invoke("nfeCancelamentoNF2", New Object() {nfeDadosMsg})
        Return CType(results(0),System.Xml.XmlNode)
    End Function
End Class

''' <summary>
''' SOAP 1.2 client for nfeInutilizacaoNF2, built like NfeRecepcao2. It reads gURL_NfeInutilizacao,
''' the same variable NfeInutilizacao uses.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NfeInutilizacao2Soap12", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeInutilizacao2")>  _
Public Class NfeInutilizacao2
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Header object sent with each call and refreshed from the reply.
    ''' </summary>
    Private nfeCabecMsgValueField As nfeCabecMsg
    
    Public Sub New()
        MyBase.New
        Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
        ' Shared with NfeInutilizacao, so changing the variable before construction moves both
        ' proxies.
        Me.Url = gURL_NfeInutilizacao
    End Sub
    
    ''' <summary>
    ''' Must hold the header before nfeInutilizacaoNF2 is called.
    ''' </summary>
    Public Property nfeCabecMsgValue() As nfeCabecMsg
        Get
            Return Me.nfeCabecMsgValueField
        End Get
        Set
            Me.nfeCabecMsgValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Bare style with an InOut header, unlike the Wrapped string form in NfeInutilizacao.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/NfeInutilizacao2/nfeInutilizacaoNF2", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("nfeCabecMsgValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut)>  _
    Public Function nfeInutilizacaoNF2(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeInutilizacao2")> ByVal nfeDadosMsg As System.Xml.XmlNode) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeInutilizacao2")> System.Xml.XmlNode
        ' The single node forms the request body.
        Dim results() As Object = Me.Invoke("nfeInutilizacaoNF2", New Object() {nfeDadosMsg})
        Return CType(results(0),System.Xml.XmlNode)
    End Function
End Class

''' <summary>
''' SOAP 1.2 client for nfeRecepcaoEvento, built like NfeRecepcao2, with its endpoint from
''' gURL_RecepcaoEvento.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="RecepcaoEventoSoap12", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/RecepcaoEvento")>  _
Public Class RecepcaoEvento
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Header object sent with each call and refreshed from the reply.
    ''' </summary>
    Private nfeCabecMsgValueField As nfeCabecMsg
    
    Public Sub New()
        MyBase.New
        Me.SoapVersion = System.Web.Services.Protocols.SoapProtocolVersion.Soap12
        ' The endpoint is captured at construction from gURL_RecepcaoEvento.
        Me.Url = gURL_RecepcaoEvento
    End Sub
    
    ''' <summary>
    ''' Must hold the header before nfeRecepcaoEvento is called.
    ''' </summary>
    Public Property nfeCabecMsgValue() As nfeCabecMsg
        Get
            Return Me.nfeCabecMsgValueField
        End Get
        Set
            Me.nfeCabecMsgValueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Bare style with an InOut header, as in the other Soap12 proxies here.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/RecepcaoEvento/nfeRecepcaoEvento", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare),  _
     System.Web.Services.Protocols.SoapHeaderAttribute("nfeCabecMsgValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut)>  _
    Public Function nfeRecepcaoEvento(<System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/RecepcaoEvento")> ByVal nfeDadosMsg As System.Xml.XmlNode) As <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/RecepcaoEvento")> System.Xml.XmlNode
        ' The single node forms the request body.
        Dim results() As Object = Me.Invoke("nfeRecepcaoEvento", New Object() {nfeDadosMsg})
        Return CType(results(0),System.Xml.XmlNode)
    End Function
End Class

''' <summary>
''' Client for nfeCancelamentoNF using the base class's default SOAP version and a Wrapped body. The
''' header and data messages are both plain strings and the reply is one string. It shares
''' gURL_NfeCancelamento with NfeCancelamento2.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NfeCancelamentoSoapBinding", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeCancelamento")>  _
Public Class NfeCancelamento
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Public Sub New()
        MyBase.New
        ' Same endpoint variable as NfeCancelamento2.
        Me.Url = gURL_NfeCancelamento
    End Sub
    
    ''' <summary>
    ''' Wrapped style puts the two strings under a wrapper element named for the operation, in the
    ''' request namespace given here.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/NfeCancelamento/nfeCancelamentoNF", RequestNamespace:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeCancelamento", ResponseNamespace:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeCancelamento", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function nfeCancelamentoNF(ByVal nfeCabecMsg As String, ByVal nfeDadosMsg As String) As String
        ' The header string goes first, then the data string.
        Dim results() As Object = Me.Invoke("nfeCancelamentoNF", New Object() {nfeCabecMsg, nfeDadosMsg})
        ' A reply missing its value element gives Nothing.
        Return CType(results(0),String)
    End Function
End Class

''' <summary>
''' Client for nfeInutilizacaoNF in the same string-based, Wrapped form as NfeCancelamento. It
''' shares gURL_NfeInutilizacao with NfeInutilizacao2.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="NfeInutilizacaoSoapBinding", [Namespace]:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeInutilizacao")>  _
Public Class NfeInutilizacao
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Public Sub New()
        MyBase.New
        ' Same endpoint variable as NfeInutilizacao2.
        Me.Url = gURL_NfeInutilizacao
    End Sub
    
    ''' <summary>
    ''' Wrapped style with both messages as string children of the operation element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.portalfiscal.inf.br/nfe/wsdl/NfeInutilizacao/nfeInutilizacaoNF", RequestNamespace:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeInutilizacao", ResponseNamespace:="http://www.portalfiscal.inf.br/nfe/wsdl/NfeInutilizacao", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function nfeInutilizacaoNF(ByVal nfeCabecMsg As String, ByVal nfeDadosMsg As String) As String
        ' The header string goes first, then the data string.
        Dim results() As Object = Me.Invoke("nfeInutilizacaoNF", New Object() {nfeCabecMsg, nfeDadosMsg})
        ' A reply missing its value element gives Nothing.
        Return CType(results(0),String)
    End Function
End Class

''' <summary>
''' The header body is made of the cUF and versaoDados elements plus any extra attributes.
''' Inheriting from SoapHeader is what lets the proxy place it in the envelope.
''' </summary>
Public Class nfeCabecMsg
    Inherits System.Web.Services.Protocols.SoapHeader
    
    ''' <summary>
    ''' Backing field for cUF, written as a child element of the header. XmlSerializer leaves the
    ''' element out while it is Nothing.
    ''' </summary>
    Private cUFField As String
    
    ''' <summary>
    ''' Backing field for versaoDados, treated like cUF.
    ''' </summary>
    Private versaoDadosField As String
    
    ''' <summary>
    ''' Stays Nothing until a caller sets it or a reply header carries attributes that match no
    ''' property.
    ''' </summary>
    Private anyAttrField() As System.Xml.XmlAttribute
    
    ''' <summary>
    ''' Public read and write, so the serializer can write it into outgoing headers and fill it from
    ''' reply headers.
    ''' </summary>
    Public Property cUF() As String
        Get
            Return Me.cUFField
        End Get
        Set
            Me.cUFField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Serialized and filled in the same way as cUF.
    ''' </summary>
    Public Property versaoDados() As String
        Get
            Return Me.versaoDadosField
        End Get
        Set
            Me.versaoDadosField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XML attributes on the header that match no property are collected here and serialized
    ''' again on the next send, so they are not lost.
    ''' </summary>
    <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
    Public Property AnyAttr() As System.Xml.XmlAttribute()
        Get
            Return Me.anyAttrField
        End Get
        Set
            Me.anyAttrField = value
        End Set
    End Property
End Class
