' Client proxy for a SOAP service operation, getNFe, which sends a token and a chave and returns
' one string. getNFe blocks until the reply arrives. getNFeAsync returns at once, and the reply
' comes back through a cached callback that wraps it in getNFeCompletedEventArgs and raises
' getNFeCompleted. The constructor, Url and UseDefaultCredentials share a flag. Default
' credentials are switched on for a localhost endpoint on a high port and turned off again when
' Url moves away from it, unless the caller has set them explicitly.
Option Strict On
Option Explicit On


Namespace My
    
    Partial Class MyApplication
    End Class
End Namespace


<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Web.Services.WebServiceBindingAttribute(Name:="wsDalratorNFeBinding", [Namespace]:="urn:dalrator")>  _
Public Class wsDalratorNFeService
    Inherits Global.System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Private getNFeOperationCompleted As Global.System.Threading.SendOrPostCallback
    
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    Public Sub New()
        MyBase.New
        ' Assigning through the shadowed Url runs its setter, so the credential rule there applies
        ' before the flag below is set.
        Me.Url = Global.Integracao.wsNFe.My.MySettings.Default.Integracao_wsNFe_wsDalratorService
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
            ' Credentials are cleared only when all three hold: the URL moves from a local address
            ' to a non-local one, and no caller has set UseDefaultCredentials.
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
            ' Any explicit assignment, true or false, fixes the value against the automatic reset
            ' in the Url setter.
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    Public Event getNFeCompleted As getNFeCompletedEventHandler
    
    <Global.System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:dalratorNFeAction", RequestNamespace:="urn:dalrator", ResponseNamespace:="urn:dalrator", Use:=Global.System.Web.Services.Description.SoapBindingUse.Literal)>  _
    Public Function getNFe(ByVal token As String, ByVal chave As String) As <Global.System.Xml.Serialization.XmlElementAttribute("return")> String
        Dim results() As Object = Me.Invoke("getNFe", New Object() {token, chave})
        ' The reply's "return" element comes back as the first entry of the results.
        Return CType(results(0),String)
    End Function
    
    Public Overloads Sub getNFeAsync(ByVal token As String, ByVal chave As String)
        Me.getNFeAsync(token, chave, Nothing)
    End Sub
    
    Public Overloads Sub getNFeAsync(ByVal token As String, ByVal chave As String, ByVal userState As Object)
        ' The callback delegate is created on the first async call and reused for every later one.
        If (Me.getNFeOperationCompleted Is Nothing) Then
            Me.getNFeOperationCompleted = AddressOf Me.OngetNFeOperationCompleted
        End If
        Me.InvokeAsync("getNFe", New Object() {token, chave}, Me.getNFeOperationCompleted, userState)
    End Sub
    
    Private Sub OngetNFeOperationCompleted(ByVal arg As Object)
        ' With no handler attached, the completed result is dropped.
        If (Not (Me.getNFeCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getNFeCompleted(Me, New getNFeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
    
    ''' <summary>
    ''' A null or empty URL counts as non-local, and a malformed one makes the Uri constructor
    ''' throw. Localhost on port 80 returns false because only ports from 1024 upward qualify.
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

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class getNFeCompletedEventArgs
    Inherits Global.System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            ' Reading Result after a failed or cancelled call throws here instead of returning a
            ' value.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
Public Delegate Sub getNFeCompletedEventHandler(ByVal sender As Object, ByVal e As getNFeCompletedEventArgs)
