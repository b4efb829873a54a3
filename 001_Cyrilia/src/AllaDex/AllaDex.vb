Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AllaDex
    
    ''' <summary>
    ''' SOAP client for the file service. Each operation comes as a blocking call plus two Async
    ''' overloads, which report through a matching Completed event. DebuggerStepThrough makes the
    ''' debugger step over these members. DesignerCategory "code" makes the file open as code
    ''' instead of in a designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="AllaDexSoap", [Namespace]:="http://files.vendor.example/")>  _
    Public Class AllaDex
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each operation has one cached completion delegate, left Nothing until its first async
        ''' call.
        ''' </summary>
        Private AuthorizeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Only GenerateKeySetAsync assigns this field, and only with
        ''' OnGenerateKeySetOperationCompleted. Each operation name, its delegate field, its handler
        ''' and its event form a matched set. Crossing two sets would raise the wrong Completed
        ''' event with the wrong event args type.
        ''' </summary>
        Private GenerateKeySetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The blocking methods never read these fields. An instance that only calls IsAuthorized
        ''' synchronously keeps this field Nothing for its whole life.
        ''' </summary>
        Private IsAuthorizedOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' These fields belong to the instance, so two client objects each build their own
        ''' delegates and each keep their own set of pending async calls in the base class.
        ''' </summary>
        Private UploadFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DownloadFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ListDownloadsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EditFileNameOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RemoveFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private MoveFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetFilePropertyOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateDirectoryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EditDirectoryNameOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RemoveDirectoryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private MoveDirectoryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDirectoryPropertyOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' AddFileToZip and AddFilesToZip differ by one letter. Their fields, handlers and events
        ''' must stay paired by exact name, or one operation's reply is raised as the other's.
        ''' </summary>
        Private AddFileToZipOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AddFilesToZipOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RemoveFileFromZipOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UnpackZipOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The encrypt and decrypt fields are separate. A pending encryption and a pending
        ''' decryption complete through different handlers even when they carry distinct userState
        ''' values.
        ''' </summary>
        Private EncryptFileWithAESOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DecryptFileWithAESOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once credentials are the caller's choice, or when the starting address was
        ''' not local. The Url setter clears default credentials only while this is False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from application settings. A starting address on localhost with a
        ''' port of 1024 or above turns on the current user's Windows credentials, and the flag
        ''' stays False so a later move away can undo that. Any other starting address leaves
        ''' credentials at the base default and marks them as explicitly set, so Url changes never
        ''' touch them.
        ''' </summary>
        Public Sub New()
            ' MyBase.New runs first, so the base class has its own Url and credential defaults in
            ' place before the settings value replaces them.
            MyBase.New
            ' This assignment goes through the shadowed Url setter. Before it, the base address is
            ' Nothing or empty, and IsLocalFileSystemWebService returns False for both. The
            ' setter's credential-clearing branch therefore cannot fire during construction.
            Me.Url = Global.My.MySettings.Default.DraleRio_AllaDex_AllaDex
            ' Worked case: an http address on host localhost with port 8080 gives Port 8080, which
            ' is at least 1024, and a matching host, so this branch runs. The same host with no
            ' port gives 80 and takes the Else branch. A numeric loopback address also takes the
            ' Else branch, because only the name is compared.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed UseDefaultCredentials setter, which sets the
                ' explicit flag to True as a side effect.
                Me.UseDefaultCredentials = true
                ' This line must follow the one above, because it undoes the flag that setter has
                ' just raised. If the two lines were swapped, the flag would stay True, and a
                ' later move of Url to a remote host would keep sending the current user's Windows
                ' credentials.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' With the flag True from the start, no Url assignment ever clears
                ' UseDefaultCredentials. From here on, credential changes are entirely up to the
                ' caller.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base Url only for references typed as this class. Setting Url through
        ''' a SoapHttpClientProtocol or WebClientProtocol reference skips the credential check
        ''' below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' This reads the base value directly. An address set through a base-typed
                ' reference, which skips the setter below, is still seen here.
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url still holds the old address here, so this test compares the address
                ' being left with the one being set. Default credentials are cleared only when
                ' moving from a localhost service to any other host, and only while no caller has
                ' ever set UseDefaultCredentials. A value the caller set by hand survives every
                ' later Url change.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The base property is written directly, so the explicit flag stays False. A
                    ' later move back to localhost does not turn default credentials on again.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base property is written last, so MyBase.Url still holds the old address
                ' while the test above runs. Worked case: with the flag False, moving from
                ' localhost port 8080 to a remote host clears credentials. Moving from localhost
                ' port 8080 to localhost port 9090 changes nothing. Moving between two remote
                ' hosts also changes nothing.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like Url, this runs only for references typed as this class. Any assignment, even of the
        ''' current value, marks credentials as the caller's decision, so the Url setter leaves them
        ''' alone from then on.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Nothing is cached here. A value written through a base-typed reference shows up
                ' in this getter too, but that path leaves the explicit flag unchanged.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The base property is written first, so the new credential choice takes effect
                ' even if nothing ever reads the flag again.
                MyBase.UseDefaultCredentials = value
                ' Only the constructor, on the line right after its own call to this setter, ever
                ' sets the flag back to False. A caller cannot return the object to the automatic
                ' behaviour.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers are looked up when the reply arrives, not when the call starts. A handler
        ''' attached after AuthorizeAsync but before completion still receives that result. One
        ''' removed in between does not.
        ''' </summary>
        Public Event AuthorizeCompleted As AuthorizeCompletedEventHandler
        
        ''' <summary>
        ''' RaiseEvent builds one GenerateKeySetCompletedEventArgs per completed call and passes
        ''' that same object to every attached handler in turn.
        ''' </summary>
        Public Event GenerateKeySetCompleted As GenerateKeySetCompletedEventHandler
        
        ''' <summary>
        ''' Handlers receive Me as sender. One handler shared by several client instances can tell
        ''' them apart that way.
        ''' </summary>
        Public Event IsAuthorizedCompleted As IsAuthorizedCompletedEventHandler
        
        ''' <summary>
        ''' Each operation has its own event and there is no shared completion event. Code that
        ''' tracks every async operation must attach a handler to each of these events.
        ''' </summary>
        Public Event UploadFileCompleted As UploadFileCompletedEventHandler
        
        ''' <summary>
        ''' A DownloadFileAsync result reaches only this event. A handler attached to
        ''' UploadFileCompleted never sees it, even when both calls are pending together.
        ''' </summary>
        Public Event DownloadFileCompleted As DownloadFileCompletedEventHandler
        
        Public Event ListDownloadsCompleted As ListDownloadsCompletedEventHandler
        
        Public Event EditFileNameCompleted As EditFileNameCompletedEventHandler
        
        ''' <summary>
        ''' RemoveFileCompleted and RemoveDirectoryCompleted are separate events. A handler that
        ''' cares about both kinds of removal must subscribe twice.
        ''' </summary>
        Public Event RemoveFileCompleted As RemoveFileCompletedEventHandler
        
        Public Event MoveFileCompleted As MoveFileCompletedEventHandler
        
        Public Event GetFilePropertyCompleted As GetFilePropertyCompletedEventHandler
        
        Public Event CreateDirectoryCompleted As CreateDirectoryCompletedEventHandler
        
        Public Event EditDirectoryNameCompleted As EditDirectoryNameCompletedEventHandler
        
        Public Event RemoveDirectoryCompleted As RemoveDirectoryCompletedEventHandler
        
        Public Event MoveDirectoryCompleted As MoveDirectoryCompletedEventHandler
        
        Public Event GetDirectoryPropertyCompleted As GetDirectoryPropertyCompletedEventHandler
        
        ''' <summary>
        ''' This event fires for the single-file zip operation only. AddFilesToZip reports through
        ''' AddFilesToZipCompleted below.
        ''' </summary>
        Public Event AddFileToZipCompleted As AddFileToZipCompletedEventHandler
        
        Public Event AddFilesToZipCompleted As AddFilesToZipCompletedEventHandler
        
        Public Event RemoveFileFromZipCompleted As RemoveFileFromZipCompletedEventHandler
        
        Public Event UnpackZipCompleted As UnpackZipCompletedEventHandler
        
        ''' <summary>
        ''' Encryption reports here and decryption reports through DecryptFileWithAESCompleted. A
        ''' handler on one event never receives the other's results.
        ''' </summary>
        Public Event EncryptFileWithAESCompleted As EncryptFileWithAESCompletedEventHandler
        
        Public Event DecryptFileWithAESCompleted As DecryptFileWithAESCompletedEventHandler
        
        ''' <summary>
        ''' The first argument is the SOAPAction header sent with the request. The request and
        ''' response namespaces must match the service's, or it will not recognise the message.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/Authorize", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Authorize(ByVal appKey As String, ByVal licCode As String) As String
            ' Invoke finds the operation by this name among the methods that carry
            ' SoapDocumentMethodAttribute, so the string must stay equal to the method name. The
            ' array is matched to the parameters by position. With Wrapped literal style, each
            ' parameter name becomes the XML element name on the wire, so reordering the array or
            ' renaming a parameter changes the request the service receives.
            Dim results() As Object = Me.Invoke("Authorize", New Object() {appKey, licCode})
            ' The single return value sits at index 0, and every operation here returns a plain
            ' String that is not checked here. A SOAP fault from the service surfaces as a
            ' SoapException thrown by Invoke, before this line runs.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState. Only one call with Nothing as its state may be pending at a
        ''' time on this instance, whichever operation it targets.
        ''' </summary>
        Public Overloads Sub AuthorizeAsync(ByVal appKey As String, ByVal licCode As String)
            ' The three-argument overload does all the work. This one only supplies Nothing, so
            ' both overloads share one delegate field and one completion path.
            Me.AuthorizeAsync(appKey, licCode, Nothing)
        End Sub
        
        ''' <summary>
        ''' InvokeAsync returns at once, and the result arrives later through
        ''' OnAuthorizeOperationCompleted. The base class keys pending calls by userState across all
        ''' operations on this instance. A second call whose state is still pending is rejected with
        ''' ArgumentException, and that includes two overlapping calls that both pass Nothing. To
        ''' run calls side by side or cancel one of them, give each a distinct userState.
        ''' </summary>
        Public Overloads Sub AuthorizeAsync(ByVal appKey As String, ByVal licCode As String, ByVal userState As Object)
            ' The delegate is created on the first async Authorize call and reused for every later
            ' one on this instance.
            If (Me.AuthorizeOperationCompleted Is Nothing) Then
                ' AddressOf Me binds the delegate to this instance. Replies to this instance's
                ' calls are raised only on this instance's event, never on another client object's
                ' event.
                Me.AuthorizeOperationCompleted = AddressOf Me.OnAuthorizeOperationCompleted
            End If
            ' The argument array must match the synchronous Authorize above in order and count,
            ' appKey then licCode. InvokeAsync serialises it against that method's parameter list.
            Me.InvokeAsync("Authorize", New Object() {appKey, licCode}, Me.AuthorizeOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The base class created an AsyncOperation when the call started and posts this callback
        ''' to the synchronization context captured then. In a Windows Forms app, handlers therefore
        ''' run on the UI thread that started the call.
        ''' </summary>
        Private Sub OnAuthorizeOperationCompleted(ByVal arg As Object)
            ' AuthorizeCompletedEvent is the hidden field behind the AuthorizeCompleted event.
            ' With no handler attached, the result is dropped silently, and so is any error.
            If (Not (Me.AuthorizeCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands its callback an InvokeCompletedEventArgs, and this CType
                ' relies on that. Any other object would raise InvalidCastException here, on the
                ' thread the callback was posted to.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors and cancellation are not thrown here. They are passed into the event args
                ' with the results, so a handler must look at them before using the result.
                RaiseEvent AuthorizeCompleted(Me, New AuthorizeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The SOAPAction and the wrapper element both follow the operation name. The parameters
        ''' are the same as Authorize's, so only the action and the element name tell the two
        ''' requests apart.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/GenerateKeySet", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerateKeySet(ByVal appKey As String, ByVal licCode As String) As String
            ' Failures arrive as exceptions from Invoke, not as a special return value. Code that
            ' calls GenerateKeySet synchronously must wrap it in a Try block to handle a fault or
            ' a lost connection.
            Dim results() As Object = Me.Invoke("GenerateKeySet", New Object() {appKey, licCode})
            ' The operation has no ByRef parameters, so the response holds a single value and
            ' index 0 is the only slot.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Overlapping calls through this overload clash with any other pending call that also used
        ''' Nothing, including one made for a different operation.
        ''' </summary>
        Public Overloads Sub GenerateKeySetAsync(ByVal appKey As String, ByVal licCode As String)
            Me.GenerateKeySetAsync(appKey, licCode, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is passed through untouched and comes back as UserState in the completed args.
        ''' This is the only link a handler has back to the call that started it.
        ''' </summary>
        Public Overloads Sub GenerateKeySetAsync(ByVal appKey As String, ByVal licCode As String, ByVal userState As Object)
            If (Me.GenerateKeySetOperationCompleted Is Nothing) Then
                ' This delegate is created once and then reused. Attaching or detaching event
                ' handlers later does not require recreating it, because the handler reads the
                ' event field each time it runs.
                Me.GenerateKeySetOperationCompleted = AddressOf Me.OnGenerateKeySetOperationCompleted
            End If
            ' The call returns before the request is sent. Any exception about the arguments or
            ' the state comes from InvokeAsync itself, while service and transport errors come
            ' later through the completed args.
            Me.InvokeAsync("GenerateKeySet", New Object() {appKey, licCode}, Me.GenerateKeySetOperationCompleted, userState)
        End Sub
        
        Private Sub OnGenerateKeySetOperationCompleted(ByVal arg As Object)
            ' In Visual Basic, comparison binds more tightly than Not, so this line reads as Not
            ' (field Is Nothing). It skips building event args when no handler is attached.
            If (Not (Me.GenerateKeySetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed on in that order. When Error
                ' is set, the Results array from the base class is not a usable reply.
                RaiseEvent GenerateKeySetCompleted(Me, New GenerateKeySetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' DataType base64Binary makes the key travel as base64 text. For example, 16 key bytes
        ''' become 24 characters and 32 bytes become 44 characters, because every 3 bytes map to 4
        ''' characters, rounded up.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/IsAuthorized", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsAuthorized(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte) As String
            ' Only the key bytes are sent. No application key or licence code goes with this
            ' request.
            Dim results() As Object = Me.Invoke("IsAuthorized", New Object() {sessionKey})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The async overloads carry no base64 attribute. The wire format comes from the attributed
        ''' synchronous method, which InvokeAsync finds by the operation name string.
        ''' </summary>
        Public Overloads Sub IsAuthorizedAsync(ByVal sessionKey() As Byte)
            Me.IsAuthorizedAsync(sessionKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' A distinct userState per call lets IsAuthorizedAsync run alongside other pending calls,
        ''' and lets CancelAsync target this call alone.
        ''' </summary>
        Public Overloads Sub IsAuthorizedAsync(ByVal sessionKey() As Byte, ByVal userState As Object)
            If (Me.IsAuthorizedOperationCompleted Is Nothing) Then
                ' The handler is private and is reached only through this delegate. Nothing
                ' outside the class can invoke it directly.
                Me.IsAuthorizedOperationCompleted = AddressOf Me.OnIsAuthorizedOperationCompleted
            End If
            ' The array here has one element, matching the single parameter of IsAuthorized above.
            ' Adding a parameter to one method without changing the other would mismatch the
            ' request.
            Me.InvokeAsync("IsAuthorized", New Object() {sessionKey}, Me.IsAuthorizedOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsAuthorizedOperationCompleted(ByVal arg As Object)
            ' When no handler is attached, the completed result and any error are discarded
            ' without a trace, as in the other handlers.
            If (Not (Me.IsAuthorizedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args object is created fresh for each completion, so a handler may keep it
                ' without it being overwritten by a later call.
                RaiseEvent IsAuthorizedCompleted(Me, New IsAuthorizedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Both sessionKey and stream are sent as base64, which makes the data about a third
        ''' larger. A 3,000,000-byte file becomes 4,000,000 characters of request text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/UploadFile", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal stream() As Byte) As String
            ' The whole file goes as one array inside one request, with no chunking here. The
            ' entire upload must finish within a single request.
            Dim results() As Object = Me.Invoke("UploadFile", New Object() {sessionKey, path, fileName, stream})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The four data arguments are forwarded in the same order as the synchronous UploadFile,
        ''' with Nothing added as the state.
        ''' </summary>
        Public Overloads Sub UploadFileAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal stream() As Byte)
            Me.UploadFileAsync(sessionKey, path, fileName, stream, Nothing)
        End Sub
        
        ''' <summary>
        ''' A large upload started here ties up its userState until the reply comes back. Reusing
        ''' that state for another call before then is rejected.
        ''' </summary>
        Public Overloads Sub UploadFileAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal stream() As Byte, ByVal userState As Object)
            If (Me.UploadFileOperationCompleted Is Nothing) Then
                Me.UploadFileOperationCompleted = AddressOf Me.OnUploadFileOperationCompleted
            End If
            ' The order sessionKey, path, fileName, stream must match UploadFile's parameters.
            ' Swapping path and fileName compiles without complaint but sends each value under the
            ' other's element name.
            Me.InvokeAsync("UploadFile", New Object() {sessionKey, path, fileName, stream}, Me.UploadFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadFileOperationCompleted(ByVal arg As Object)
            ' The test reads the hidden event field at completion time. That is why a handler
            ' attached while the upload is still running gets the result.
            If (Not (Me.UploadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Upload failures reach the handler only through the Error value in these args,
                ' never as an exception thrown to the code that started the call.
                RaiseEvent UploadFileCompleted(Me, New UploadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The declared return type is String, not Byte(). The reply is deserialised as text, and
        ''' this method does no further decoding.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/DownloadFile", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownloadFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String) As String
            ' The arguments go in the order sessionKey, path, fileName. The request carries no
            ' content bytes, only the names of what to fetch.
            Dim results() As Object = Me.Invoke("DownloadFile", New Object() {sessionKey, path, fileName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The short overload suits a single download at a time. For parallel downloads, use the
        ''' overload below with a distinct state for each call.
        ''' </summary>
        Public Overloads Sub DownloadFileAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String)
            Me.DownloadFileAsync(sessionKey, path, fileName, Nothing)
        End Sub
        
        ''' <summary>
        ''' The parameters are the same as RemoveFileAsync's. Only the operation name decides
        ''' whether a file is fetched or deleted.
        ''' </summary>
        Public Overloads Sub DownloadFileAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal userState As Object)
            If (Me.DownloadFileOperationCompleted Is Nothing) Then
                Me.DownloadFileOperationCompleted = AddressOf Me.OnDownloadFileOperationCompleted
            End If
            ' The operation name string selects the attributed method DownloadFile. A typo here
            ' shows up only at run time, when InvokeAsync looks the method up.
            Me.InvokeAsync("DownloadFile", New Object() {sessionKey, path, fileName}, Me.DownloadFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnDownloadFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.DownloadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply string sits in Results and reaches the handler unchanged inside the
                ' event args.
                RaiseEvent DownloadFileCompleted(Me, New DownloadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' ListDownloads is one of three operations, with Authorize and GenerateKeySet, that take
        ''' no sessionKey bytes. It sends a single string element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/ListDownloads", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListDownloads(ByVal token As String) As String
            ' A Nothing token is still packed into the array. How the service treats a missing
            ' value is up to the service.
            Dim results() As Object = Me.Invoke("ListDownloads", New Object() {token})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Overlapping ListDownloadsAsync calls through this overload would share the Nothing
        ''' state, so only the first would be accepted.
        ''' </summary>
        Public Overloads Sub ListDownloadsAsync(ByVal token As String)
            Me.ListDownloadsAsync(token, Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegate check and the call use the same field, so the first call creates the
        ''' delegate and every later call reuses it.
        ''' </summary>
        Public Overloads Sub ListDownloadsAsync(ByVal token As String, ByVal userState As Object)
            If (Me.ListDownloadsOperationCompleted Is Nothing) Then
                Me.ListDownloadsOperationCompleted = AddressOf Me.OnListDownloadsOperationCompleted
            End If
            ' The array has one element, for the token.
            Me.InvokeAsync("ListDownloads", New Object() {token}, Me.ListDownloadsOperationCompleted, userState)
        End Sub
        
        Private Sub OnListDownloadsOperationCompleted(ByVal arg As Object)
            ' As elsewhere, an absent handler means any error from this call is silently lost.
            If (Not (Me.ListDownloadsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ListDownloadsCompleted(Me, New ListDownloadsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' fileName is the current name and newFileName is the target name. Both are plain strings
        ''' and are not checked here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/EditFileName", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EditFileName(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal newFileName As String) As String
            ' Swapping fileName and newFileName in this array compiles, but it reverses the
            ' rename, because each position is serialised under its parameter's element name.
            Dim results() As Object = Me.Invoke("EditFileName", New Object() {sessionKey, path, fileName, newFileName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' This overload forwards all four values unchanged and adds Nothing as the state.
        ''' </summary>
        Public Overloads Sub EditFileNameAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal newFileName As String)
            Me.EditFileNameAsync(sessionKey, path, fileName, newFileName, Nothing)
        End Sub
        
        ''' <summary>
        ''' The argument order must match EditFileName exactly, for the reason noted on the
        ''' synchronous call.
        ''' </summary>
        Public Overloads Sub EditFileNameAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal newFileName As String, ByVal userState As Object)
            If (Me.EditFileNameOperationCompleted Is Nothing) Then
                Me.EditFileNameOperationCompleted = AddressOf Me.OnEditFileNameOperationCompleted
            End If
            Me.InvokeAsync("EditFileName", New Object() {sessionKey, path, fileName, newFileName}, Me.EditFileNameOperationCompleted, userState)
        End Sub
        
        Private Sub OnEditFileNameOperationCompleted(ByVal arg As Object)
            ' This handler reads only EditFileNameCompletedEvent, so a rename completes only on
            ' its own event.
            If (Not (Me.EditFileNameCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EditFileNameCompleted(Me, New EditFileNameCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' RemoveFile identifies the file by directory path plus file name. There is no single
        ''' full-path form.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/RemoveFile", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RemoveFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String) As String
            ' No confirmation step happens on the client side. The request is sent as soon as this
            ' line runs.
            Dim results() As Object = Me.Invoke("RemoveFile", New Object() {sessionKey, path, fileName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The parameters are the same as DownloadFileAsync's. Check the method name when editing
        ''' calls to either one.
        ''' </summary>
        Public Overloads Sub RemoveFileAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String)
            Me.RemoveFileAsync(sessionKey, path, fileName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Cancelling through CancelAsync with this userState affects only the client's wait.
        ''' Whether the service had already acted is not reported here.
        ''' </summary>
        Public Overloads Sub RemoveFileAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal userState As Object)
            If (Me.RemoveFileOperationCompleted Is Nothing) Then
                Me.RemoveFileOperationCompleted = AddressOf Me.OnRemoveFileOperationCompleted
            End If
            ' The three arguments are sent in the same order as the synchronous RemoveFile.
            Me.InvokeAsync("RemoveFile", New Object() {sessionKey, path, fileName}, Me.RemoveFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnRemoveFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemoveFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A removal error arrives as the Error value in these args, and a handler must
                ' check it before treating the call as done.
                RaiseEvent RemoveFileCompleted(Me, New RemoveFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' copy is a Boolean that the service reads. This client only passes it along and applies
        ''' no meaning of its own.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/MoveFile", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MoveFile(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal newPath As String, ByVal copy As Boolean) As String
            ' The Boolean is boxed into the Object array and serialised as an xs:boolean element
            ' with the text true or false.
            Dim results() As Object = Me.Invoke("MoveFile", New Object() {sessionKey, path, fileName, newPath, copy})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The copy flag is forwarded as given. This overload sets no default for it.
        ''' </summary>
        Public Overloads Sub MoveFileAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal newPath As String, ByVal copy As Boolean)
            Me.MoveFileAsync(sessionKey, path, fileName, newPath, copy, Nothing)
        End Sub
        
        ''' <summary>
        ''' The extra userState parameter comes last, after copy. Positional callers must not
        ''' mistake it for another data argument.
        ''' </summary>
        Public Overloads Sub MoveFileAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal newPath As String, ByVal copy As Boolean, ByVal userState As Object)
            If (Me.MoveFileOperationCompleted Is Nothing) Then
                Me.MoveFileOperationCompleted = AddressOf Me.OnMoveFileOperationCompleted
            End If
            ' The five values match MoveFile's parameter order: source path and name, then the
            ' destination path, then copy.
            Me.InvokeAsync("MoveFile", New Object() {sessionKey, path, fileName, newPath, copy}, Me.MoveFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnMoveFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.MoveFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply is routed to MoveFileCompleted only, separate from
                ' MoveDirectoryCompleted.
                RaiseEvent MoveFileCompleted(Me, New MoveFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' propertyName is free text. Which names are valid is decided by the service, not by this
        ''' client.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/GetFileProperty", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFileProperty(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal propertyName As String) As String
            ' The property name goes last in the request, after the file it applies to.
            Dim results() As Object = Me.Invoke("GetFileProperty", New Object() {sessionKey, path, fileName, propertyName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards to the overload below with Nothing as the state.
        ''' </summary>
        Public Overloads Sub GetFilePropertyAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal propertyName As String)
            Me.GetFilePropertyAsync(sessionKey, path, fileName, propertyName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Several property queries can be pending at once only if each has its own userState.
        ''' </summary>
        Public Overloads Sub GetFilePropertyAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal propertyName As String, ByVal userState As Object)
            If (Me.GetFilePropertyOperationCompleted Is Nothing) Then
                Me.GetFilePropertyOperationCompleted = AddressOf Me.OnGetFilePropertyOperationCompleted
            End If
            ' The array order must stay equal to GetFileProperty's, or the property name would be
            ' sent in the wrong element.
            Me.InvokeAsync("GetFileProperty", New Object() {sessionKey, path, fileName, propertyName}, Me.GetFilePropertyOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetFilePropertyOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetFilePropertyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The property value comes back as the single string in Results.
                RaiseEvent GetFilePropertyCompleted(Me, New GetFilePropertyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' CreateDirectory takes a parent path plus a new directory name, unlike EditDirectoryName,
        ''' which takes only the directory's own path.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/CreateDirectory", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateDirectory(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal directoryName As String) As String
            ' The three values go in the order sessionKey, path, directoryName.
            Dim results() As Object = Me.Invoke("CreateDirectory", New Object() {sessionKey, path, directoryName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as the state and shares the completion path below.
        ''' </summary>
        Public Overloads Sub CreateDirectoryAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal directoryName As String)
            Me.CreateDirectoryAsync(sessionKey, path, directoryName, Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegate for this operation is created on first use.
        ''' </summary>
        Public Overloads Sub CreateDirectoryAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal directoryName As String, ByVal userState As Object)
            If (Me.CreateDirectoryOperationCompleted Is Nothing) Then
                Me.CreateDirectoryOperationCompleted = AddressOf Me.OnCreateDirectoryOperationCompleted
            End If
            ' This array must match CreateDirectory's parameters in order and count.
            Me.InvokeAsync("CreateDirectory", New Object() {sessionKey, path, directoryName}, Me.CreateDirectoryOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateDirectoryOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateDirectoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A failed creation arrives in the Error value of these args.
                RaiseEvent CreateDirectoryCompleted(Me, New CreateDirectoryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' newPathName is the only naming argument. The directory is identified by path alone, with
        ''' no separate name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/EditDirectoryName", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EditDirectoryName(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal newPathName As String) As String
            ' Swapping path and newPathName in this array would target the new name and send the
            ' old one as the replacement.
            Dim results() As Object = Me.Invoke("EditDirectoryName", New Object() {sessionKey, path, newPathName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as the state.
        ''' </summary>
        Public Overloads Sub EditDirectoryNameAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal newPathName As String)
            Me.EditDirectoryNameAsync(sessionKey, path, newPathName, Nothing)
        End Sub
        
        ''' <summary>
        ''' The argument order mirrors EditDirectoryName, as required for the positional mapping.
        ''' </summary>
        Public Overloads Sub EditDirectoryNameAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal newPathName As String, ByVal userState As Object)
            If (Me.EditDirectoryNameOperationCompleted Is Nothing) Then
                Me.EditDirectoryNameOperationCompleted = AddressOf Me.OnEditDirectoryNameOperationCompleted
            End If
            ' Three elements: sessionKey, path, newPathName.
            Me.InvokeAsync("EditDirectoryName", New Object() {sessionKey, path, newPathName}, Me.EditDirectoryNameOperationCompleted, userState)
        End Sub
        
        Private Sub OnEditDirectoryNameOperationCompleted(ByVal arg As Object)
            If (Not (Me.EditDirectoryNameCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EditDirectoryNameCompleted(Me, New EditDirectoryNameCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' With only two parameters, this is the smallest request among the directory operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/RemoveDirectory", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RemoveDirectory(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String) As String
            ' The whole target is given by path. No file or directory name is sent separately.
            Dim results() As Object = Me.Invoke("RemoveDirectory", New Object() {sessionKey, path})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as the state. The same shared-state limit applies as for the other
        ''' short overloads.
        ''' </summary>
        Public Overloads Sub RemoveDirectoryAsync(ByVal sessionKey() As Byte, ByVal path As String)
            Me.RemoveDirectoryAsync(sessionKey, path, Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegate is built once per instance and then reused.
        ''' </summary>
        Public Overloads Sub RemoveDirectoryAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal userState As Object)
            If (Me.RemoveDirectoryOperationCompleted Is Nothing) Then
                Me.RemoveDirectoryOperationCompleted = AddressOf Me.OnRemoveDirectoryOperationCompleted
            End If
            ' The two-element array must stay in step with RemoveDirectory's parameter list.
            Me.InvokeAsync("RemoveDirectory", New Object() {sessionKey, path}, Me.RemoveDirectoryOperationCompleted, userState)
        End Sub
        
        Private Sub OnRemoveDirectoryOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemoveDirectoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The completion is reported only through RemoveDirectoryCompleted.
                RaiseEvent RemoveDirectoryCompleted(Me, New RemoveDirectoryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Like MoveFile, but there is no name argument. The source directory is identified by path
        ''' alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/MoveDirectory", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MoveDirectory(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal newPath As String, ByVal copy As Boolean) As String
            ' copy is boxed and serialised as true or false, the same way as in MoveFile.
            Dim results() As Object = Me.Invoke("MoveDirectory", New Object() {sessionKey, path, newPath, copy})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The copy flag is forwarded without a default.
        ''' </summary>
        Public Overloads Sub MoveDirectoryAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal newPath As String, ByVal copy As Boolean)
            Me.MoveDirectoryAsync(sessionKey, path, newPath, copy, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState follows copy as the last parameter.
        ''' </summary>
        Public Overloads Sub MoveDirectoryAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal newPath As String, ByVal copy As Boolean, ByVal userState As Object)
            If (Me.MoveDirectoryOperationCompleted Is Nothing) Then
                Me.MoveDirectoryOperationCompleted = AddressOf Me.OnMoveDirectoryOperationCompleted
            End If
            ' Four values, in the order of MoveDirectory's parameters.
            Me.InvokeAsync("MoveDirectory", New Object() {sessionKey, path, newPath, copy}, Me.MoveDirectoryOperationCompleted, userState)
        End Sub
        
        Private Sub OnMoveDirectoryOperationCompleted(ByVal arg As Object)
            If (Not (Me.MoveDirectoryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply reaches MoveDirectoryCompleted handlers only.
                RaiseEvent MoveDirectoryCompleted(Me, New MoveDirectoryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The directory version of GetFileProperty, with no file name argument. propertyName is
        ''' sent unchecked.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/GetDirectoryProperty", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDirectoryProperty(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal propertyName As String) As String
            ' The property name is the last element of the request.
            Dim results() As Object = Me.Invoke("GetDirectoryProperty", New Object() {sessionKey, path, propertyName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as the state.
        ''' </summary>
        Public Overloads Sub GetDirectoryPropertyAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal propertyName As String)
            Me.GetDirectoryPropertyAsync(sessionKey, path, propertyName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Give each property query its own state to run several at once.
        ''' </summary>
        Public Overloads Sub GetDirectoryPropertyAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal propertyName As String, ByVal userState As Object)
            If (Me.GetDirectoryPropertyOperationCompleted Is Nothing) Then
                Me.GetDirectoryPropertyOperationCompleted = AddressOf Me.OnGetDirectoryPropertyOperationCompleted
            End If
            ' The array order must stay equal to GetDirectoryProperty's.
            Me.InvokeAsync("GetDirectoryProperty", New Object() {sessionKey, path, propertyName}, Me.GetDirectoryPropertyOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDirectoryPropertyOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDirectoryPropertyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The property value is the single string in Results.
                RaiseEvent GetDirectoryPropertyCompleted(Me, New GetDirectoryPropertyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' stream is base64-encoded like UploadFile's, so the same growth of about a third applies.
        ''' fileName names the entry that the bytes are sent under.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/AddFileToZip", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddFileToZip(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal stream() As Byte) As String
            ' zipPath and zipName identify the archive, then come the entry name and its bytes.
            ' The whole entry is sent in one request.
            Dim results() As Object = Me.Invoke("AddFileToZip", New Object() {sessionKey, zipPath, zipName, fileName, stream})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' All five data values are forwarded unchanged, with Nothing as the state.
        ''' </summary>
        Public Overloads Sub AddFileToZipAsync(ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal fileName As String, ByVal stream() As Byte)
            Me.AddFileToZipAsync(sessionKey, zipPath, zipName, fileName, stream, Nothing)
        End Sub
        
        ''' <summary>
        ''' While a large entry is uploading, its userState stays pending until the reply arrives.
        ''' </summary>
        Public Overloads Sub AddFileToZipAsync(ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal fileName As String, ByVal stream() As Byte, ByVal userState As Object)
            If (Me.AddFileToZipOperationCompleted Is Nothing) Then
                Me.AddFileToZipOperationCompleted = AddressOf Me.OnAddFileToZipOperationCompleted
            End If
            ' Five elements, in the order of AddFileToZip's parameters.
            Me.InvokeAsync("AddFileToZip", New Object() {sessionKey, zipPath, zipName, fileName, stream}, Me.AddFileToZipOperationCompleted, userState)
        End Sub
        
        Private Sub OnAddFileToZipOperationCompleted(ByVal arg As Object)
            If (Not (Me.AddFileToZipCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Routed only to AddFileToZipCompleted, not to AddFilesToZipCompleted.
                RaiseEvent AddFileToZipCompleted(Me, New AddFileToZipCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' pathsToFiles carries names, not file contents. Each array entry is serialised as a child
        ''' string element inside one pathsToFiles element, in array order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/AddFilesToZip", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddFilesToZip(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal pathsToFiles() As String) As String
            ' The array is passed as a single object in the fourth slot, not spread into separate
            ' arguments.
            Dim results() As Object = Me.Invoke("AddFilesToZip", New Object() {sessionKey, zipPath, zipName, pathsToFiles})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards the path array as given, with Nothing as the state.
        ''' </summary>
        Public Overloads Sub AddFilesToZipAsync(ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal pathsToFiles() As String)
            Me.AddFilesToZipAsync(sessionKey, zipPath, zipName, pathsToFiles, Nothing)
        End Sub
        
        ''' <summary>
        ''' Distinct userState values let several archive builds be pending at once.
        ''' </summary>
        Public Overloads Sub AddFilesToZipAsync(ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal pathsToFiles() As String, ByVal userState As Object)
            If (Me.AddFilesToZipOperationCompleted Is Nothing) Then
                Me.AddFilesToZipOperationCompleted = AddressOf Me.OnAddFilesToZipOperationCompleted
            End If
            ' Four elements, with the string array kept as one element.
            Me.InvokeAsync("AddFilesToZip", New Object() {sessionKey, zipPath, zipName, pathsToFiles}, Me.AddFilesToZipOperationCompleted, userState)
        End Sub
        
        Private Sub OnAddFilesToZipOperationCompleted(ByVal arg As Object)
            If (Not (Me.AddFilesToZipCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply reaches AddFilesToZipCompleted handlers only.
                RaiseEvent AddFilesToZipCompleted(Me, New AddFilesToZipCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' fileName here names the entry inside the archive given by zipPath and zipName.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/RemoveFileFromZip", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RemoveFileFromZip(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal fileName As String) As String
            ' The archive location comes first, then the entry to remove.
            Dim results() As Object = Me.Invoke("RemoveFileFromZip", New Object() {sessionKey, zipPath, zipName, fileName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as the state.
        ''' </summary>
        Public Overloads Sub RemoveFileFromZipAsync(ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal fileName As String)
            Me.RemoveFileFromZipAsync(sessionKey, zipPath, zipName, fileName, Nothing)
        End Sub
        
        ''' <summary>
        ''' The delegate is created once per instance.
        ''' </summary>
        Public Overloads Sub RemoveFileFromZipAsync(ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal fileName As String, ByVal userState As Object)
            If (Me.RemoveFileFromZipOperationCompleted Is Nothing) Then
                Me.RemoveFileFromZipOperationCompleted = AddressOf Me.OnRemoveFileFromZipOperationCompleted
            End If
            ' The array mirrors RemoveFileFromZip's four parameters.
            Me.InvokeAsync("RemoveFileFromZip", New Object() {sessionKey, zipPath, zipName, fileName}, Me.RemoveFileFromZipOperationCompleted, userState)
        End Sub
        
        Private Sub OnRemoveFileFromZipOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemoveFileFromZipCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors from the removal arrive in these args, not as exceptions.
                RaiseEvent RemoveFileFromZipCompleted(Me, New RemoveFileFromZipCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Only the archive's location and name are sent. Where its contents go is left to the
        ''' service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/UnpackZip", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UnpackZip(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String) As String
            ' Three elements: sessionKey, zipPath, zipName.
            Dim results() As Object = Me.Invoke("UnpackZip", New Object() {sessionKey, zipPath, zipName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as the state.
        ''' </summary>
        Public Overloads Sub UnpackZipAsync(ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String)
            Me.UnpackZipAsync(sessionKey, zipPath, zipName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Unpacking may take a while on the service side. Its userState stays pending until the
        ''' reply arrives.
        ''' </summary>
        Public Overloads Sub UnpackZipAsync(ByVal sessionKey() As Byte, ByVal zipPath As String, ByVal zipName As String, ByVal userState As Object)
            If (Me.UnpackZipOperationCompleted Is Nothing) Then
                Me.UnpackZipOperationCompleted = AddressOf Me.OnUnpackZipOperationCompleted
            End If
            ' The array must match UnpackZip's parameter list.
            Me.InvokeAsync("UnpackZip", New Object() {sessionKey, zipPath, zipName}, Me.UnpackZipOperationCompleted, userState)
        End Sub
        
        Private Sub OnUnpackZipOperationCompleted(ByVal arg As Object)
            If (Not (Me.UnpackZipCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply goes to UnpackZipCompleted only.
                RaiseEvent UnpackZipCompleted(Me, New UnpackZipCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' aesKey and aesIv are sent as base64 and their lengths are not checked here. For example,
        ''' a 32-byte key becomes 44 characters and a 16-byte IV becomes 24 characters. The service
        ''' decides which lengths it accepts.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/EncryptFileWithAES", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EncryptFileWithAES(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal aesKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal aesIv() As Byte) As String
            ' The key and IV go last, in that order. Swapping them compiles but sends each value
            ' under the other's element.
            Dim results() As Object = Me.Invoke("EncryptFileWithAES", New Object() {sessionKey, path, fileName, aesKey, aesIv})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards all values with Nothing as the state.
        ''' </summary>
        Public Overloads Sub EncryptFileWithAESAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal aesKey() As Byte, ByVal aesIv() As Byte)
            Me.EncryptFileWithAESAsync(sessionKey, path, fileName, aesKey, aesIv, Nothing)
        End Sub
        
        ''' <summary>
        ''' The parameters are the same as DecryptFileWithAESAsync's. Only the method name chooses
        ''' the direction.
        ''' </summary>
        Public Overloads Sub EncryptFileWithAESAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal aesKey() As Byte, ByVal aesIv() As Byte, ByVal userState As Object)
            If (Me.EncryptFileWithAESOperationCompleted Is Nothing) Then
                Me.EncryptFileWithAESOperationCompleted = AddressOf Me.OnEncryptFileWithAESOperationCompleted
            End If
            ' Five elements, in the order of EncryptFileWithAES's parameters.
            Me.InvokeAsync("EncryptFileWithAES", New Object() {sessionKey, path, fileName, aesKey, aesIv}, Me.EncryptFileWithAESOperationCompleted, userState)
        End Sub
        
        Private Sub OnEncryptFileWithAESOperationCompleted(ByVal arg As Object)
            If (Not (Me.EncryptFileWithAESCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply reaches EncryptFileWithAESCompleted handlers only.
                RaiseEvent EncryptFileWithAESCompleted(Me, New EncryptFileWithAESCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The signature is the same as EncryptFileWithAES's. Only the operation name decides the
        ''' direction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://files.vendor.example/DecryptFileWithAES", RequestNamespace:="http://files.vendor.example/", ResponseNamespace:="http://files.vendor.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DecryptFileWithAES(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal aesKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal aesIv() As Byte) As String
            ' If the operation name string were mistyped as the other AES operation, Invoke would
            ' still find that method and run the opposite transformation.
            Dim results() As Object = Me.Invoke("DecryptFileWithAES", New Object() {sessionKey, path, fileName, aesKey, aesIv})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as the state.
        ''' </summary>
        Public Overloads Sub DecryptFileWithAESAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal aesKey() As Byte, ByVal aesIv() As Byte)
            Me.DecryptFileWithAESAsync(sessionKey, path, fileName, aesKey, aesIv, Nothing)
        End Sub
        
        ''' <summary>
        ''' Give each AES call a distinct userState to run encryption and decryption side by side.
        ''' </summary>
        Public Overloads Sub DecryptFileWithAESAsync(ByVal sessionKey() As Byte, ByVal path As String, ByVal fileName As String, ByVal aesKey() As Byte, ByVal aesIv() As Byte, ByVal userState As Object)
            If (Me.DecryptFileWithAESOperationCompleted Is Nothing) Then
                Me.DecryptFileWithAESOperationCompleted = AddressOf Me.OnDecryptFileWithAESOperationCompleted
            End If
            ' The array must match DecryptFileWithAES's five parameters in order.
            Me.InvokeAsync("DecryptFileWithAES", New Object() {sessionKey, path, fileName, aesKey, aesIv}, Me.DecryptFileWithAESOperationCompleted, userState)
        End Sub
        
        Private Sub OnDecryptFileWithAESOperationCompleted(ByVal arg As Object)
            If (Not (Me.DecryptFileWithAESCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This is the last completion path. Like the others, it passes errors and
                ' cancellation to the handler instead of throwing them.
                RaiseEvent DecryptFileWithAESCompleted(Me, New DecryptFileWithAESCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Makes the base class's protected CancelAsync public. It targets only the pending call
        ''' registered under this exact userState. A state with no pending call has nothing to
        ''' cancel.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Blocking calls carry no userState, so this cannot reach them. It applies only to
            ' calls started through the Async overloads.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' This helper is used by the constructor and the Url setter to decide when default
        ''' credentials are switched on or cleared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A missing address is treated as not local. The constructor then marks
                ' credentials as explicitly set.
                Return false
            End If
            ' The System.Uri constructor throws UriFormatException for a relative or malformed
            ' address. A bad settings value therefore fails in the constructor or the Url setter,
            ' before any call is made.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' An address without an explicit port takes the scheme default, 80 for http and 443
            ' for https, so it never passes the 1024 test.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Worked case: localhost with port 1024 returns True and port 1023 returns False.
                ' The host comparison ignores case, so LOCALHOST also matches.
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
