' Client proxy for one SOAP operation, RegisterData, which sends an XML string and returns a
' string. The constructor takes the endpoint address from application settings. Url and
' UseDefaultCredentials hide the base properties to track whether credentials were chosen by the
' caller or only switched on automatically for a localhost endpoint. The asynchronous path works
' like this: RegisterDataAsync starts the call, OnRegisterDataOperationCompleted wraps the outcome
' in RegisterDataCompletedEventArgs and raises RegisterDataCompleted, and Result either returns
' the string or rethrows the failure.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RegWelrivia
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="RegHypoSoap", [Namespace]:="http://www.regservice.example/")>  _
    Public Class RegHypo
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first asynchronous call and reused by every later one.
        ''' </summary>
        Private RegisterDataOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Is false only while default credentials were turned on by the constructor itself. Any
        ''' assignment through UseDefaultCredentials makes it true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = Global.VelneVan.My.MySettings.Default.VelneVan_RegWelrivia_RegHypo
            ' An endpoint counts as local when its host is localhost and its port is 1024 or
            ' higher. In that case default credentials are enabled implicitly.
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
                ' Any assignment counts as explicit, even one that keeps the current value.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event RegisterDataCompleted As RegisterDataCompletedEventHandler

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.regservice.example/RegisterData", RequestNamespace:="http://www.regservice.example/", ResponseNamespace:="http://www.regservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegisterData(ByVal xmlData As String) As String
            ' Blocks until the response arrives. The single wrapped return value is the first
            ' element, and faults from the service surface as exceptions.
            Dim results() As Object = Me.Invoke("RegisterData", New Object() {xmlData})
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        Public Overloads Sub RegisterDataAsync(ByVal xmlData As String)
            Me.RegisterDataAsync(xmlData, Nothing)
        End Sub

        '''<remarks/>
        Public Overloads Sub RegisterDataAsync(ByVal xmlData As String, ByVal userState As Object)
            If (Me.RegisterDataOperationCompleted Is Nothing) Then
                Me.RegisterDataOperationCompleted = AddressOf Me.OnRegisterDataOperationCompleted
            End If
            ' Returns at once, and completion is reported later through
            ' OnRegisterDataOperationCompleted. The userState value lets the caller match the
            ' result to the request or cancel it.
            Me.InvokeAsync("RegisterData", New Object() {xmlData}, Me.RegisterDataOperationCompleted, userState)
        End Sub

        Private Sub OnRegisterDataOperationCompleted(ByVal arg As Object)
            ' Reads the event's backing field, so a completion with no subscribers is dropped
            ' silently.
            If (Not (Me.RegisterDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegisterDataCompleted(Me, New RegisterDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Null or empty input returns false before a Uri is built, because building a Uri from
            ' it would throw.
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
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")>  _
    Public Delegate Sub RegisterDataCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterDataCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RegisterDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws when the call failed or was cancelled, so results(0) is read only after a
                ' successful response.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
