' A SOAP client proxy for a web service with two operations, each sending a session string, a
' config string and a key and getting back an integer. Each operation can be called synchronously,
' where Invoke blocks and the first result element is cast to Integer. It can also be called
' asynchronously, where InvokeAsync later runs a cached callback that wraps the outcome in a typed
' event-args object and raises the matching completed event. The Url and UseDefaultCredentials
' properties share a flag recording whether the caller chose the credentials, so that credentials
' switched on automatically for a local endpoint are dropped when the URL moves elsewhere.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace mapGuideWS

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="mapGuideDataSvcSoap", [Namespace]:="http://tempuri.org/")>  _
Public Class mapGuideDataSvc
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Callback passed to InvokeAsync, created on the first asynchronous call and reused afterward,
    ''' so every call of this operation completes through the same handler.
    ''' </summary>
    Private RetrieveMarkerIdOperationCompleted As System.Threading.SendOrPostCallback
    
    Private RetrieveCongestionIdOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' While False, the Url setter may turn default credentials off when the address leaves a local
    ''' endpoint; once True, it leaves the caller's choice alone.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    Public Sub New()
        MyBase.New
        Me.Url = "http://localhost:55929/mapGuideDataSvc.asmx"
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            ' Assigning through the shadowed property sets the flag to True, so the next line must
            ' run after it to record that credentials were enabled automatically.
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
            ' Credentials are dropped only when all three hold: the old URL is local, the caller
            ' never set credentials, and the new URL is not local. Moving from a localhost port
            ' 8080 endpoint to a remote host turns them off, while moving to localhost port 9000
            ' keeps them. The test reads MyBase.Url before it is replaced, since it needs the old
            ' address.
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                MyBase.UseDefaultCredentials = false
            End If
            MyBase.Url = value
        End Set
    End Property
    
    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set
            MyBase.UseDefaultCredentials = value
            ' Any assignment, even of the current value, counts as explicit and stops the Url
            ' setter from changing credentials later.
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    Public Event RetrieveMarkerIdCompleted As RetrieveMarkerIdCompletedEventHandler
    
    Public Event RetrieveCongestionIdCompleted As RetrieveCongestionIdCompletedEventHandler
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RetrieveMarkerId", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function RetrieveMarkerId(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String) As Integer
        ' The arguments go out as wrapped literal SOAP elements in declaration order. Invoke
        ' blocks until the reply arrives and throws on a SOAP fault, so results is then never
        ' read.
        Dim results() As Object = Me.Invoke("RetrieveMarkerId", New Object() {Session, MG_CONFIG, Key})
        ' The single return value is element zero; CType throws if it cannot be converted to
        ' Integer.
        Return CType(results(0),Integer)
    End Function
    
    Public Overloads Sub RetrieveMarkerIdAsync(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String)
        ' With no user state, the completed event reports UserState as Nothing.
        Me.RetrieveMarkerIdAsync(Session, MG_CONFIG, Key, Nothing)
    End Sub
    
    Public Overloads Sub RetrieveMarkerIdAsync(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String, ByVal userState As Object)
        If (Me.RetrieveMarkerIdOperationCompleted Is Nothing) Then
            ' The callback is only attached when the field is empty, so repeated calls do not
            ' create new delegates.
            Me.RetrieveMarkerIdOperationCompleted = AddressOf Me.OnRetrieveMarkerIdOperationCompleted
        End If
        Me.InvokeAsync("RetrieveMarkerId", New Object() {Session, MG_CONFIG, Key}, Me.RetrieveMarkerIdOperationCompleted, userState)
    End Sub
    
    Private Sub OnRetrieveMarkerIdOperationCompleted(ByVal arg As Object)
        ' RetrieveMarkerIdCompletedEvent is the backing field of the event; with no subscriber the
        ' outcome, including any error, is discarded.
        If (Not (Me.RetrieveMarkerIdCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Result is not read here, so a failed or cancelled call only throws when a handler
            ' reads e.Result.
            RaiseEvent RetrieveMarkerIdCompleted(Me, New RetrieveMarkerIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RetrieveCongestionId", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function RetrieveCongestionId(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String) As Integer
        ' Same pattern as RetrieveMarkerId: the call blocks and element zero of the reply is the
        ' integer result.
        Dim results() As Object = Me.Invoke("RetrieveCongestionId", New Object() {Session, MG_CONFIG, Key})
        Return CType(results(0),Integer)
    End Function
    
    Public Overloads Sub RetrieveCongestionIdAsync(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String)
        Me.RetrieveCongestionIdAsync(Session, MG_CONFIG, Key, Nothing)
    End Sub
    
    Public Overloads Sub RetrieveCongestionIdAsync(ByVal Session As String, ByVal MG_CONFIG As String, ByVal Key As String, ByVal userState As Object)
        If (Me.RetrieveCongestionIdOperationCompleted Is Nothing) Then
            ' Created once and reused, as for the marker operation.
            Me.RetrieveCongestionIdOperationCompleted = AddressOf Me.OnRetrieveCongestionIdOperationCompleted
        End If
        Me.InvokeAsync("RetrieveCongestionId", New Object() {Session, MG_CONFIG, Key}, Me.RetrieveCongestionIdOperationCompleted, userState)
    End Sub
    
    Private Sub OnRetrieveCongestionIdOperationCompleted(ByVal arg As Object)
        ' Without a subscriber, completion of this operation is silently ignored.
        If (Not (Me.RetrieveCongestionIdCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent RetrieveCongestionIdCompleted(Me, New RetrieveCongestionIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Cancels the pending asynchronous call started with the same userState object.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
    
    ''' <summary>
    ''' Returns True only for a non-empty URL whose host is localhost in any letter case and whose
    ''' port is 1024 or higher; localhost on port 80 gives False. A non-empty string that is not an
    ''' absolute URI makes the Uri constructor throw.
    ''' </summary>
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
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

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class RetrieveMarkerIdCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Raw reply array from the service, kept unchanged until Result reads it.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Integer
        Get
            ' Throws if the call failed or was cancelled, so element zero is only read after a
            ' successful reply.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Integer)
        End Get
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class RetrieveCongestionIdCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Integer
        Get
            ' The same guard as in the marker args: the error or cancellation is raised before the
            ' results array is touched.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Integer)
        End Get
    End Property
End Class

''' <summary>
''' Handler signature for the marker completion event; e carries the typed Result plus error,
''' cancellation and user state.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
Public Delegate Sub RetrieveMarkerIdCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveMarkerIdCompletedEventArgs)

''' <summary>
''' Handler signature for the congestion completion event, matching the marker one.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
Public Delegate Sub RetrieveCongestionIdCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveCongestionIdCompletedEventArgs)

End Namespace
