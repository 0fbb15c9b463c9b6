' Client proxy for a SOAP web service operation that takes a token and a key string and returns a
' single string. A synchronous call goes through Invoke. The asynchronous overloads go through
' InvokeAsync with a shared callback, which wraps the base completion data in typed event args and
' raises CallgetNFeCompleted. The endpoint comes from application settings. A flag records whether
' UseDefaultCredentials was set by the caller, so that credentials enabled automatically for a
' localhost endpoint are switched off when Url moves to another host.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="getNFeBinding", [Namespace]:="urn:dalrator")>  _
Public Class getNFe
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Private CallgetNFeOperationCompleted As System.Threading.SendOrPostCallback
    
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    ''' <summary>
    ''' A localhost endpoint on port 1024 or above gets default credentials automatically, and the
    ''' flag stays false so the Url setter may undo this later. For any other endpoint the flag is
    ''' set true, so the Url setter never changes the credentials.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.Url = Global.Integracao.wsTeste.My.MySettings.Default.Integracao_wsTeste_ServiceService
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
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
            ' Credentials are cleared only when the old URL was local, the caller never set them,
            ' and the new URL is not local. For example, moving from localhost port 8080 to a
            ' remote host turns off the automatically enabled default credentials.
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
            ' Marking the value as explicit stops later Url changes from overriding the caller's
            ' choice.
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    Public Event CallgetNFeCompleted As CallgetNFeCompletedEventHandler
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:getNFeAction", RequestNamespace:="urn:Service", ResponseNamespace:="urn:Service", Use:=System.Web.Services.Description.SoapBindingUse.Encoded, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)>  _
    Public Function CallgetNFe(ByVal token As String, ByVal chave As String) As <System.Xml.Serialization.SoapElementAttribute("getNFeReturn")> String
        ' Invoke returns the response parts in order, and element 0 is the getNFeReturn value.
        Dim results() As Object = Me.Invoke("CallgetNFe", New Object() {token, chave})
        Return CType(results(0),String)
    End Function
    
    Public Overloads Sub CallgetNFeAsync(ByVal token As String, ByVal chave As String)
        Me.CallgetNFeAsync(token, chave, Nothing)
    End Sub
    
    Public Overloads Sub CallgetNFeAsync(ByVal token As String, ByVal chave As String, ByVal userState As Object)
        ' The callback delegate is created on the first async call and reused for every later one.
        If (Me.CallgetNFeOperationCompleted Is Nothing) Then
            Me.CallgetNFeOperationCompleted = AddressOf Me.OnCallgetNFeOperationCompleted
        End If
        Me.InvokeAsync("CallgetNFe", New Object() {token, chave}, Me.CallgetNFeOperationCompleted, userState)
    End Sub
    
    Private Sub OnCallgetNFeOperationCompleted(ByVal arg As Object)
        ' When no handler is attached, the completion is dropped and its results are not kept
        ' anywhere.
        If (Not (Me.CallgetNFeCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent CallgetNFeCompleted(Me, New CallgetNFeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
    
    ''' <summary>
    ''' Returns true only when the host is localhost, compared case-insensitively, and the port is
    ''' 1024 or higher. A localhost URL on port 80 therefore returns false.
    ''' </summary>
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        ' A relative or malformed URL makes the Uri constructor throw instead of returning false.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CallgetNFeCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the raw response array passed in from the completed invocation.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            ' Throws if the call failed or was cancelled, so the cast below is reached only after
            ' a successful call.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

''' <summary>
''' Handler signature for the completion event, which receives the proxy as the sender.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
Public Delegate Sub CallgetNFeCompletedEventHandler(ByVal sender As Object, ByVal e As CallgetNFeCompletedEventArgs)
