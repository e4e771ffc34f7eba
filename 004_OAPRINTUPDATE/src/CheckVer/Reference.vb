' Client proxy for a remote SOAP operation, Check_Ver, which sends one string and receives one
' string. Callers can use the blocking Check_Ver, the BeginCheck_Ver/EndCheck_Ver pair, or
' Check_VerAsync. Check_VerAsync reports completion through OnCheck_VerOperationCompleted as a
' Check_VerCompleted event carrying Check_VerCompletedEventArgs. The constructor and the shadowed
' Url and UseDefaultCredentials properties share the useDefaultCredentialsSetExplicitly flag. With
' it, default credentials switched on automatically for a localhost endpoint are switched off
' again if the URL later moves to another host.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CheckVer
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="albumbackup_CheckVerSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class albumbackup_CheckVer
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Built on the first Check_VerAsync call and reused by every later call.
        ''' </summary>
        Private Check_VerOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller assigns UseDefaultCredentials, or when the starting URL is not local;
        ''' while True the Url setter never touches credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning Me.Url goes through the shadowed setter below rather than straight to the
            ' base property.
            Me.Url = "http://www.updates.example/service/albumbackup_CheckVer.asmx"
            ' Default credentials are enabled only for a localhost URL on port 1024 or higher.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must follow the line above, because the shadowed UseDefaultCredentials setter
                ' has just set the flag to True; resetting it marks the choice as automatic.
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
                ' Credentials are cleared only when moving from a local URL to a non-local one
                ' with no explicit caller choice, e.g. localhost:8080 to a remote host.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False.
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
                ' Any assignment, even False, stops later Url changes from altering credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event Check_VerCompleted As Check_VerCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Check_Ver", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Check_Ver(ByVal _Yzm As String) As String
            ' Invoke returns the response values in order; element 0 is the single string result.
            Dim results() As Object = Me.Invoke("Check_Ver", New Object() {_Yzm})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginCheck_Ver(ByVal _Yzm As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Check_Ver", New Object() {_Yzm}, callback, asyncState)
        End Function
        
        Public Function EndCheck_Ver(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub Check_VerAsync(ByVal _Yzm As String)
            Me.Check_VerAsync(_Yzm, Nothing)
        End Sub
        
        Public Overloads Sub Check_VerAsync(ByVal _Yzm As String, ByVal userState As Object)
            ' Lazy creation means one delegate instance serves all async calls.
            If (Me.Check_VerOperationCompleted Is Nothing) Then
                Me.Check_VerOperationCompleted = AddressOf Me.OnCheck_VerOperationCompleted
            End If
            Me.InvokeAsync("Check_Ver", New Object() {_Yzm}, Me.Check_VerOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheck_VerOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the completion and its results are dropped.
            If (Not (Me.Check_VerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Check_VerCompleted(Me, New Check_VerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw, and nothing here
            ' catches it.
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
    Partial Public Class Check_VerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws the call's exception, or an error if the call was cancelled, before the
                ' result is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Signature that Check_VerCompleted handlers must match.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.9149")>  _
    Public Delegate Sub Check_VerCompletedEventHandler(ByVal sender As Object, ByVal e As Check_VerCompletedEventArgs)
    
End Namespace
