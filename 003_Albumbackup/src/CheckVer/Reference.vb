' Calls a single remote SOAP operation, Check_Ver, which takes one string and returns one string.
' Callers either block on Check_Ver or start Check_VerAsync and receive the reply through the
' Check_VerCompleted event, whose arguments expose it as Result. The endpoint comes from
' application settings. A private flag records whether UseDefaultCredentials was chosen by the
' caller or switched on automatically for a local endpoint, so that a later Url change can undo
' only the automatic choice.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CheckVer
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="albumbackup_CheckVerSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class albumbackup_CheckVer
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first asynchronous call and reused by every later one.
        ''' </summary>
        Private Check_VerOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only after the constructor switched default credentials on by itself for a local
        ''' endpoint; any assignment through UseDefaultCredentials makes it True.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.Albumbackup_CheckVer_albumbackup_CheckVer
            ' A local endpoint (host "localhost" on port 1024 or above) gets the current user's
            ' credentials without counting as an explicit choice.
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
                ' Credentials are withdrawn only when they were turned on automatically and the
                ' new URL is not local. For example, moving from localhost on port 8080 to another
                ' host clears them, while a value the caller set is left alone.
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
                ' Marking the choice as explicit stops later Url changes from overriding it.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event Check_VerCompleted As Check_VerCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Check_Ver", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Check_Ver(ByVal _Yzm As String) As String
            ' Blocks until the reply arrives. Element 0 holds the operation's single return value,
            ' and SOAP faults surface as exceptions thrown by Invoke.
            Dim results() As Object = Me.Invoke("Check_Ver", New Object() {_Yzm})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub Check_VerAsync(ByVal _Yzm As String)
            Me.Check_VerAsync(_Yzm, Nothing)
        End Sub
        
        Public Overloads Sub Check_VerAsync(ByVal _Yzm As String, ByVal userState As Object)
            If (Me.Check_VerOperationCompleted Is Nothing) Then
                Me.Check_VerOperationCompleted = AddressOf Me.OnCheck_VerOperationCompleted
            End If
            Me.InvokeAsync("Check_Ver", New Object() {_Yzm}, Me.Check_VerOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheck_VerOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completion is dropped and any error goes unseen.
            If (Not (Me.Check_VerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Check_VerCompleted(Me, New Check_VerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Only the host name "localhost", in any letter case, counts as local. An IP loopback
        ''' address fails, and so does a URL without a port, because Uri reports the scheme default
        ''' such as 80, which is below 1024. A malformed URL throws from the Uri constructor.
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Check_VerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw Invoke results; element 0 is the returned string.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws InvalidOperationException if the call was cancelled, or a
                ' TargetInvocationException wrapping the call's error, before the result is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace

Namespace CheckVer
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Check_VerCompletedEventHandler(ByVal sender As Object, ByVal e As Check_VerCompletedEventArgs)
End Namespace
