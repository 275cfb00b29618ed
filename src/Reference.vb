' Wraps a SOAP web service that turns a licence code and a computer name into a licence string. It
' offers a blocking call and an event-based asynchronous call, both built on the base
' SoapHttpClientProtocol. The async path registers one callback, which the base class invokes on
' completion; that callback repackages the results into a completed-event argument whose Result
' property rethrows any error. The constructor reads the endpoint from application settings. A
' flag tracks whether the caller chose default credentials, so moving the Url off a localhost
' endpoint can clear credentials that were only switched on automatically.
Option Strict On
Option Explicit On



<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="LicenceRequestSoap", [Namespace]:="http://licence.telsaren.com/")>  _
Public NotInheritable Class LicenceRequest
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    Private GeneratateLicenceOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Stays false only while default credentials were turned on automatically by the constructor
    ''' for a localhost endpoint; any explicit set of UseDefaultCredentials makes it true.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    Public Sub New()
        MyBase.New
        Me.Url = My.MySettings.Default.Obfusasm_LicenceRequest_LicenceRequest
        ' A localhost endpoint on port 1024 or above gets default credentials implicitly;
        ' otherwise the flag is set to true, so later Url changes never touch credentials.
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
            ' Example: built against localhost on port 8080, then pointed at a remote host; the
            ' flag is false, the new url is not local and the old one is, so the implicitly
            ' enabled credentials are dropped before switching. MyBase is used so the flag stays
            ' false.
            If (((Me.useDefaultCredentialsSetExplicitly = false)  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(MyBase.Url) = true)) Then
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
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    Public Event GeneratateLicenceCompleted As GeneratateLicenceCompletedEventHandler
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://licence.telsaren.com/GeneratateLicence", RequestNamespace:="http://licence.de"& _ 
        "vextras.com/", ResponseNamespace:="http://licence.telsaren.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GeneratateLicence(ByVal licenceCode As String, ByVal computerName As String) As String
        ' Invoke blocks until the reply arrives and returns the wrapped response values; the first
        ' is the licence string.
        Dim results() As Object = Me.Invoke("GeneratateLicence", New Object() {licenceCode, computerName})
        Return CType(results(0),String)
    End Function
    
    Public Overloads Sub GeneratateLicenceAsync(ByVal licenceCode As String, ByVal computerName As String)
        Me.GeneratateLicenceAsync(licenceCode, computerName, Nothing)
    End Sub
    
    Public Overloads Sub GeneratateLicenceAsync(ByVal licenceCode As String, ByVal computerName As String, ByVal userState As Object)
        ' The delegate is created lazily once and reused for every later async call.
        If (Me.GeneratateLicenceOperationCompleted Is Nothing) Then
            Me.GeneratateLicenceOperationCompleted = AddressOf Me.OnGeneratateLicenceOperationCompleted
        End If
        Me.InvokeAsync("GeneratateLicence", New Object() {licenceCode, computerName}, Me.GeneratateLicenceOperationCompleted, userState)
    End Sub
    
    Private Sub OnGeneratateLicenceOperationCompleted(ByVal arg As Object)
        ' With no subscribers attached, the completion result is discarded.
        If (Not (Me.GeneratateLicenceCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GeneratateLicenceCompleted(Me, New GeneratateLicenceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
    
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        ' A null or empty url counts as not local instead of reaching the Uri constructor, which
        ' throws on relative or malformed strings.
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        Dim wsUri As System.Uri = New System.Uri(url)
        ' Any host other than localhost (compared case-insensitively) counts as remote, as do
        ' ports below 1024; for example localhost on port 80 is not local, while on port 8080 it
        ' is.
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
Public Delegate Sub GeneratateLicenceCompletedEventHandler(ByVal sender As Object, ByVal e As GeneratateLicenceCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public NotInheritable Class GeneratateLicenceCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            ' Throws when the call failed or was cancelled, so results(0) is read only after a
            ' successful call.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class
