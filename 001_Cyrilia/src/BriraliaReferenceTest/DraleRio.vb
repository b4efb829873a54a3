Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace BriraliaReferenceTest
    
    ''' <summary>
    ''' Client for the SOAP service. Each operation comes in four parts: a blocking method, two
    ''' Async overloads, a private completion callback and a public Completed event. The service
    ''' address is read from application settings and can be replaced through Url.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="DraleRioSoap", [Namespace]:="http://www.cyrilia.nl/briraliaws")>  _
    Public Class DraleRio
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' These hold one completion delegate per operation. Each is created on the first
        ''' asynchronous call of its operation and kept for the life of the object.
        ''' </summary>
        Private GetVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Created by TestCompareAsync on its first run, this delegate routes every later
        ''' TestCompare completion to OnTestCompareOperationCompleted.
        ''' </summary>
        Private TestCompareOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This plays the same role for SetStatus. SetStatusAsync fills it once and reuses it on
        ''' every later SetStatus call.
        ''' </summary>
        Private SetStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for SetBrondataStatus, bound to
        ''' OnSetBrondataStatusOperationCompleted the first time SetBrondataStatusAsync runs.
        ''' </summary>
        Private SetBrondataStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This holds the route to OnSetBrondataStartedOperationCompleted and stays Nothing until
        ''' SetBrondataStartedAsync is first called.
        ''' </summary>
        Private SetBrondataStartedOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' GetOverzichtKlantAsync fills this lazily and hands it to InvokeAsync for every
        ''' GetOverzichtKlant call made afterwards.
        ''' </summary>
        Private GetOverzichtKlantOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion route for GetOverzichtAdviseur. It is Nothing until the
        ''' asynchronous form of that operation is first used.
        ''' </summary>
        Private GetOverzichtAdviseurOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' GetUitnodigingenAsync sets this to point at OnGetUitnodigingenOperationCompleted, and
        ''' the delegate is then reused unchanged.
        ''' </summary>
        Private GetUitnodigingenOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for GetStatussen, created on the first asynchronous
        ''' GetStatussen call.
        ''' </summary>
        Private GetStatussenOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for GetStatus. It is separate from the GetStatussen
        ''' field above, so the two operations never share a callback.
        ''' </summary>
        Private GetStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' GetAdviesAdviseurAsync binds this to OnGetAdviesAdviseurOperationCompleted on its first
        ''' run.
        ''' </summary>
        Private GetAdviesAdviseurOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion route for GetAdviesHbx, set once by GetAdviesHbxAsync.
        ''' </summary>
        Private GetAdviesHbxOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for SaveAdviesKlant. Its callback raises
        ''' SaveAdviesKlantCompleted with the raw result array.
        ''' </summary>
        Private SaveAdviesKlantOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion route for GetAdviesKlantByEmailAndKlantcode and is kept apart
        ''' from the GetAdviesKlant field below.
        ''' </summary>
        Private GetAdviesKlantByEmailAndKlantcodeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for GetAdviesKlant, created by GetAdviesKlantAsync on
        ''' first use.
        ''' </summary>
        Private GetAdviesKlantOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion route for GetGegevensKlant, set lazily by GetGegevensKlantAsync.
        ''' </summary>
        Private GetGegevensKlantOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for RemoveUitnodiging. The forceDelete argument plays no
        ''' part in how it is set or used.
        ''' </summary>
        Private RemoveUitnodigingOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion route for ResetWachtwoord, created the first time
        ''' ResetWachtwoordAsync runs.
        ''' </summary>
        Private ResetWachtwoordOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for GetAdviseurIdFromUitnodigingId, bound on its first
        ''' asynchronous use.
        ''' </summary>
        Private GetAdviseurIdFromUitnodigingIdOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion route for GetUitnodigingAdviseurIdFromEmailadress. Its name
        ''' follows the operation name, so each field pairs with exactly one operation.
        ''' </summary>
        Private GetUitnodigingAdviseurIdFromEmailadressOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for VerstuurUitnodigingVoorbeeld. Its callback reports
        ''' no result because that operation is a Sub.
        ''' </summary>
        Private VerstuurUitnodigingVoorbeeldOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This field belongs to VerwerkUitnoding only. The next field, with the longer spelling,
        ''' belongs to VerwerkUitnodiging.
        ''' </summary>
        Private VerwerkUitnodingOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This field belongs to VerwerkUitnodiging. Swapping it with the field above would raise
        ''' the other operation's completed event.
        ''' </summary>
        Private VerwerkUitnodigingOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion route for GetDocumentenOverzicht, created by
        ''' GetDocumentenOverzichtAsync on first use.
        ''' </summary>
        Private GetDocumentenOverzichtOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the completion delegate for UseHeader, one of the two operations here that take
        ''' no arguments.
        ''' </summary>
        Private UseHeaderOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' After construction this flag can only become true, never false again. Once it is true,
        ''' changes to Url no longer touch UseDefaultCredentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Construction reads the configured address and sets the starting credential mode from it.
        ''' The value it leaves in useDefaultCredentialsSetExplicitly then governs every later
        ''' change to Url.
        ''' </summary>
        Public Sub New()
            ' The base constructor must finish first, because the shadowed Url setter below reads
            ' MyBase.Url and writes base properties.
            MyBase.New
            ' This assignment goes through the shadowed Url property. The base class has no prior
            ' address yet, so the credential rule in the setter does not fire here and the setter
            ' only stores the value.
            Me.Url = Global.My.MySettings.Default.DraleRio_BriraliaReferenceTest_DraleRio
            ' The configured address is always parsed here, so a malformed setting throws from the
            ' constructor.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' A localhost address on port 1024 or above sends the current Windows credentials
                ' by default.
                Me.UseDefaultCredentials = true
                ' This must come after the assignment above. The shadowed UseDefaultCredentials
                ' setter marks the choice as explicit, and this line clears that mark so that a
                ' later move to a non-local Url can still turn default credentials off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any address that is not local, the current credential setting counts as
                ' deliberate. Later Url changes then leave UseDefaultCredentials alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Because this shadows rather than overrides, assigning Url through a variable typed as
        ''' SoapHttpClientProtocol skips the credential rule and the explicit flag.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reading applies no rule, so this returns the base address whichever reference
                ' was used to set it.
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url is read before the assignment below, so this test compares the
                ' previous address with the new one. Default credentials are dropped only when
                ' leaving a localhost address on port 1024 or above for an address that is not
                ' one, and only while nobody has assigned UseDefaultCredentials. Example: moving
                ' from localhost on port 8080 to a remote host turns them off, while moving from
                ' one remote host to another leaves them as they are.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Only the base property is written here, so the explicit flag stays false. A
                    ' later move back to a localhost address does not turn default credentials on
                    ' again.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new address is stored only after the test, so the check above still sees the
                ' old one.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' This records that the caller chose a value. An assignment made through a reference typed
        ''' as the base class is not recorded, so the Url setter may still change it later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' The getter returns the base value, so it also shows changes made by the Url
                ' setter and by code that holds a base-typed reference.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The value is stored in the base class first, so the flag below is set only once
                ' the new setting is in place.
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even of the value already held, freezes the setting against the
                ' automatic change in the Url setter.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' These events are raised after an asynchronous call ends, whether it succeeded, failed or
        ''' was cancelled. The blocking methods never raise them.
        ''' </summary>
        Public Event GetVersionCompleted As GetVersionCompletedEventHandler
        
        ''' <summary>
        ''' OnTestCompareOperationCompleted raises this with plain AsyncCompletedEventArgs, because
        ''' TestCompare returns nothing.
        ''' </summary>
        Public Event TestCompareCompleted As TestCompareCompletedEventHandler
        
        ''' <summary>
        ''' SetStatus returns nothing, so handlers of this event get only the error, the
        ''' cancellation flag and userState.
        ''' </summary>
        Public Event SetStatusCompleted As SetStatusCompletedEventHandler
        
        ''' <summary>
        ''' This is raised after a SetBrondataStatusAsync call ends, and its arguments hold no
        ''' result value.
        ''' </summary>
        Public Event SetBrondataStatusCompleted As SetBrondataStatusCompletedEventHandler
        
        ''' <summary>
        ''' This is raised after a SetBrondataStartedAsync call ends, also with no result value in
        ''' its arguments.
        ''' </summary>
        Public Event SetBrondataStartedCompleted As SetBrondataStartedCompletedEventHandler
        
        ''' <summary>
        ''' Handlers receive GetOverzichtKlantCompletedEventArgs, built from the raw result array of
        ''' the call.
        ''' </summary>
        Public Event GetOverzichtKlantCompleted As GetOverzichtKlantCompletedEventHandler
        
        ''' <summary>
        ''' This is raised once for each GetOverzichtAdviseurAsync call, as long as a handler is
        ''' attached when the completion callback runs.
        ''' </summary>
        Public Event GetOverzichtAdviseurCompleted As GetOverzichtAdviseurCompletedEventHandler
        
        ''' <summary>
        ''' This carries the GetUitnodigingen result array together with the error, the cancellation
        ''' flag and the state.
        ''' </summary>
        Public Event GetUitnodigingenCompleted As GetUitnodigingenCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for GetStatussen completions. GetStatus has its own event just below.
        ''' </summary>
        Public Event GetStatussenCompleted As GetStatussenCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for GetStatus completions only.
        ''' </summary>
        Public Event GetStatusCompleted As GetStatusCompletedEventHandler
        
        ''' <summary>
        ''' This is raised after a GetAdviesAdviseurAsync call ends and carries its result array.
        ''' </summary>
        Public Event GetAdviesAdviseurCompleted As GetAdviesAdviseurCompletedEventHandler
        
        ''' <summary>
        ''' This is raised after a GetAdviesHbxAsync call ends and carries its result array.
        ''' </summary>
        Public Event GetAdviesHbxCompleted As GetAdviesHbxCompletedEventHandler
        
        ''' <summary>
        ''' This is raised after a SaveAdviesKlantAsync call ends. Handlers should check Error
        ''' before reading the returned string.
        ''' </summary>
        Public Event SaveAdviesKlantCompleted As SaveAdviesKlantCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for GetAdviesKlantByEmailAndKlantcode completions and is separate from
        ''' GetAdviesKlantCompleted.
        ''' </summary>
        Public Event GetAdviesKlantByEmailAndKlantcodeCompleted As GetAdviesKlantByEmailAndKlantcodeCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for GetAdviesKlant completions only.
        ''' </summary>
        Public Event GetAdviesKlantCompleted As GetAdviesKlantCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for GetGegevensKlant completions and carries the result array of the
        ''' call.
        ''' </summary>
        Public Event GetGegevensKlantCompleted As GetGegevensKlantCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for RemoveUitnodiging completions. The forceDelete value is not echoed in
        ''' the arguments, so pass it in userState if the handler needs it.
        ''' </summary>
        Public Event RemoveUitnodigingCompleted As RemoveUitnodigingCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for ResetWachtwoord completions. The emaild argument is not echoed back,
        ''' so userState is the only way to tie a result to its input.
        ''' </summary>
        Public Event ResetWachtwoordCompleted As ResetWachtwoordCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for GetAdviseurIdFromUitnodigingId completions.
        ''' </summary>
        Public Event GetAdviseurIdFromUitnodigingIdCompleted As GetAdviseurIdFromUitnodigingIdCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for GetUitnodigingAdviseurIdFromEmailadress completions.
        ''' </summary>
        Public Event GetUitnodigingAdviseurIdFromEmailadressCompleted As GetUitnodigingAdviseurIdFromEmailadressCompletedEventHandler
        
        ''' <summary>
        ''' This is raised with AsyncCompletedEventArgs only, because VerstuurUitnodigingVoorbeeld
        ''' is a Sub.
        ''' </summary>
        Public Event VerstuurUitnodigingVoorbeeldCompleted As VerstuurUitnodigingVoorbeeldCompletedEventHandler
        
        ''' <summary>
        ''' This is raised only for the VerwerkUitnoding operation, never for VerwerkUitnodiging.
        ''' </summary>
        Public Event VerwerkUitnodingCompleted As VerwerkUitnodingCompletedEventHandler
        
        ''' <summary>
        ''' This is raised only for the VerwerkUitnodiging operation.
        ''' </summary>
        Public Event VerwerkUitnodigingCompleted As VerwerkUitnodigingCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for GetDocumentenOverzicht completions.
        ''' </summary>
        Public Event GetDocumentenOverzichtCompleted As GetDocumentenOverzichtCompletedEventHandler
        
        ''' <summary>
        ''' This is raised for UseHeader completions and carries its result array.
        ''' </summary>
        Public Event UseHeaderCompleted As UseHeaderCompletedEventHandler
        
        ''' <summary>
        ''' The SOAPAction and both namespaces must match the service's own description. Literal use
        ''' with Wrapped parameters means the body is one element named after the operation, holding
        ''' one child per parameter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetVersion", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetVersion() As String
            ' Invoke finds the operation by this name string together with the SoapDocumentMethod
            ' attribute, so the string must stay equal to the method name. The empty array,
            ' declared with upper bound -1, sends no parameters. A SOAP fault from the server
            ' surfaces as a SoapException thrown from this call.
            Dim results() As Object = Me.Invoke("GetVersion", New Object(-1) {})
            ' In Wrapped style the single return value sits at index 0. With Option Strict Off,
            ' CType converts it at run time.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' This passes Nothing as userState, so calls started this way cannot be told apart in the
        ''' event or cancelled one by one.
        ''' </summary>
        Public Overloads Sub GetVersionAsync()
            ' Forwarding with Nothing keeps the delegate setup and the InvokeAsync call in one
            ' place, the overload below.
            Me.GetVersionAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' userState comes back unchanged in the completed event, and it is the key CancelAsync
        ''' uses to find this call. Give concurrent calls distinct values if they must be told apart
        ''' or cancelled one by one.
        ''' </summary>
        Public Overloads Sub GetVersionAsync(ByVal userState As Object)
            ' The delegate is created on the first asynchronous call and reused by every later
            ' call of this operation.
            If (Me.GetVersionOperationCompleted Is Nothing) Then
                ' AddressOf binds the callback to this instance, so completions reach this
                ' object's own event handlers and no other client's.
                Me.GetVersionOperationCompleted = AddressOf Me.OnGetVersionOperationCompleted
            End If
            ' This returns at once. The outcome arrives through OnGetVersionOperationCompleted,
            ' which is posted through the SendOrPostCallback to the synchronization context that
            ' was current when the call started.
            Me.InvokeAsync("GetVersion", New Object(-1) {}, Me.GetVersionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs that the base class hands to the callback. The cast
        ''' relies on the call having been started through InvokeAsync in this class.
        ''' </summary>
        Private Sub OnGetVersionOperationCompleted(ByVal arg As Object)
            ' GetVersionCompletedEvent is the hidden field behind the event. When no handler is
            ' attached, the result is dropped here, and so is any error, so a failed call that
            ' nobody listens to passes without notice.
            If (Not (Me.GetVersionCompletedEvent) Is Nothing) Then
                ' The cast runs only after a handler is known to exist, so when there are no
                ' handlers the argument is never looked at.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed on exactly as received and
                ' are not checked here. Handlers should look at Error and Cancelled before using
                ' the result.
                RaiseEvent GetVersionCompleted(Me, New GetVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This SOAPAction selects the server's TestCompare operation. The request carries two
        ''' string elements, and no reply value is read.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/TestCompare", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub TestCompare(ByVal uitnodigingId As String, ByVal xk As String)
            ' The values go in the same order as the method's parameters. With Wrapped literal
            ' style the parameter names become the element names in the request body, so renaming
            ' uitnodigingId or xk changes what the server receives.
            Me.Invoke("TestCompare", New Object() {uitnodigingId, xk})
        End Sub
        
        ''' <summary>
        ''' Without userState, the handler cannot tell overlapping TestCompare completions apart.
        ''' </summary>
        Public Overloads Sub TestCompareAsync(ByVal uitnodigingId As String, ByVal xk As String)
            Me.TestCompareAsync(uitnodigingId, xk, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState given here comes back in TestCompareCompleted and is the key for
        ''' CancelAsync.
        ''' </summary>
        Public Overloads Sub TestCompareAsync(ByVal uitnodigingId As String, ByVal xk As String, ByVal userState As Object)
            If (Me.TestCompareOperationCompleted Is Nothing) Then
                Me.TestCompareOperationCompleted = AddressOf Me.OnTestCompareOperationCompleted
            End If
            ' The argument array is built the same way as in the blocking TestCompare, so both
            ' paths send the same request body.
            Me.InvokeAsync("TestCompare", New Object() {uitnodigingId, xk}, Me.TestCompareOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' This callback runs through the synchronization context captured when the call started. A
        ''' call started on a UI thread therefore reports back on that thread.
        ''' </summary>
        Private Sub OnTestCompareOperationCompleted(ByVal arg As Object)
            If (Not (Me.TestCompareCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' TestCompare returns no value, so the plain AsyncCompletedEventArgs carries only
                ' the error, the cancellation flag and the state. The same holds for every
                ' operation declared as a Sub.
                RaiseEvent TestCompareCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The server's SetStatus operation receives a string element and then an integer element,
        ''' in that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/SetStatus", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetStatus(ByVal adviesID As String, ByVal status As Integer)
            ' status is sent as an integer exactly as given, with no range check on this side.
            Me.Invoke("SetStatus", New Object() {adviesID, status})
        End Sub
        
        Public Overloads Sub SetStatusAsync(ByVal adviesID As String, ByVal status As Integer)
            ' This forwards with Nothing as userState, like every overload here that omits it.
            Me.SetStatusAsync(adviesID, status, Nothing)
        End Sub
        
        Public Overloads Sub SetStatusAsync(ByVal adviesID As String, ByVal status As Integer, ByVal userState As Object)
            If (Me.SetStatusOperationCompleted Is Nothing) Then
                Me.SetStatusOperationCompleted = AddressOf Me.OnSetStatusOperationCompleted
            End If
            ' Both arguments are copied into a new array when the call starts, so changing the
            ' caller's variables afterwards does not change the request.
            Me.InvokeAsync("SetStatus", New Object() {adviesID, status}, Me.SetStatusOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' As with TestCompare, no result is passed on, because SetStatus is a Sub.
                RaiseEvent SetStatusCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The status flag is sent after uitnodigingId as an XML boolean element, written as true
        ''' or false.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/SetBrondataStatus", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetBrondataStatus(ByVal uitnodigingId As String, ByVal status As Boolean)
            ' No reply value is read, but a SOAP fault still surfaces as an exception from this
            ' call.
            Me.Invoke("SetBrondataStatus", New Object() {uitnodigingId, status})
        End Sub
        
        Public Overloads Sub SetBrondataStatusAsync(ByVal uitnodigingId As String, ByVal status As Boolean)
            ' This has no state, so it cannot be cancelled apart from other stateless calls.
            Me.SetBrondataStatusAsync(uitnodigingId, status, Nothing)
        End Sub
        
        Public Overloads Sub SetBrondataStatusAsync(ByVal uitnodigingId As String, ByVal status As Boolean, ByVal userState As Object)
            If (Me.SetBrondataStatusOperationCompleted Is Nothing) Then
                Me.SetBrondataStatusOperationCompleted = AddressOf Me.OnSetBrondataStatusOperationCompleted
            End If
            ' The Boolean is boxed into the Object array here, just as in the blocking
            ' SetBrondataStatus.
            Me.InvokeAsync("SetBrondataStatus", New Object() {uitnodigingId, status}, Me.SetBrondataStatusOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetBrondataStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetBrondataStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event arguments hold no result, because SetBrondataStatus is a Sub.
                RaiseEvent SetBrondataStatusCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request has a single string element, and the operation returns no value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/SetBrondataStarted", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetBrondataStarted(ByVal uitnodigingId As String)
            ' The result array from Invoke is not needed, because the operation is a Sub.
            Me.Invoke("SetBrondataStarted", New Object() {uitnodigingId})
        End Sub
        
        Public Overloads Sub SetBrondataStartedAsync(ByVal uitnodigingId As String)
            Me.SetBrondataStartedAsync(uitnodigingId, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState given here is the key CancelAsync uses to stop this particular call.
        ''' </summary>
        Public Overloads Sub SetBrondataStartedAsync(ByVal uitnodigingId As String, ByVal userState As Object)
            If (Me.SetBrondataStartedOperationCompleted Is Nothing) Then
                Me.SetBrondataStartedOperationCompleted = AddressOf Me.OnSetBrondataStartedOperationCompleted
            End If
            ' This returns at once. A fault shows up only as Error in SetBrondataStartedCompleted.
            Me.InvokeAsync("SetBrondataStarted", New Object() {uitnodigingId}, Me.SetBrondataStartedOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetBrondataStartedOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetBrondataStartedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This ends with AsyncCompletedEventArgs, because SetBrondataStarted is a Sub.
                RaiseEvent SetBrondataStartedCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This is the first operation here that returns a single string. The later
        ''' string-returning operations follow the same Invoke and CType pattern.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetOverzichtKlant", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOverzichtKlant(ByVal uitnodigingId As String) As String
            ' The one uitnodigingId value becomes the only child of the request element.
            Dim results() As Object = Me.Invoke("GetOverzichtKlant", New Object() {uitnodigingId})
            ' If results(0) is Nothing, CType returns Nothing, so callers must allow for Nothing
            ' as well as a string.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetOverzichtKlantAsync(ByVal uitnodigingId As String)
            Me.GetOverzichtKlantAsync(uitnodigingId, Nothing)
        End Sub
        
        Public Overloads Sub GetOverzichtKlantAsync(ByVal uitnodigingId As String, ByVal userState As Object)
            If (Me.GetOverzichtKlantOperationCompleted Is Nothing) Then
                Me.GetOverzichtKlantOperationCompleted = AddressOf Me.OnGetOverzichtKlantOperationCompleted
            End If
            ' The result does not come back here. It arrives later in
            ' GetOverzichtKlantCompletedEventArgs through the callback.
            Me.InvokeAsync("GetOverzichtKlant", New Object() {uitnodigingId}, Me.GetOverzichtKlantOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetOverzichtKlantOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetOverzichtKlantCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array is handed over as received, not just its first element.
                RaiseEvent GetOverzichtKlantCompleted(Me, New GetOverzichtKlantCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This has the same request shape as GetOverzichtKlant, one uitnodigingId element, but a
        ''' different SOAPAction and operation name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetOverzichtAdviseur", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOverzichtAdviseur(ByVal uitnodigingId As String) As String
            Dim results() As Object = Me.Invoke("GetOverzichtAdviseur", New Object() {uitnodigingId})
            ' A failed call never reaches this line, because Invoke throws first.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetOverzichtAdviseurAsync(ByVal uitnodigingId As String)
            Me.GetOverzichtAdviseurAsync(uitnodigingId, Nothing)
        End Sub
        
        Public Overloads Sub GetOverzichtAdviseurAsync(ByVal uitnodigingId As String, ByVal userState As Object)
            If (Me.GetOverzichtAdviseurOperationCompleted Is Nothing) Then
                Me.GetOverzichtAdviseurOperationCompleted = AddressOf Me.OnGetOverzichtAdviseurOperationCompleted
            End If
            ' This returns at once. The outcome of the call reaches only the handlers of
            ' GetOverzichtAdviseurCompleted.
            Me.InvokeAsync("GetOverzichtAdviseur", New Object() {uitnodigingId}, Me.GetOverzichtAdviseurOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetOverzichtAdviseurOperationCompleted(ByVal arg As Object)
            ' Handlers are read when this callback runs, not when the call starts, so a handler
            ' attached in between still receives the result.
            If (Not (Me.GetOverzichtAdviseurCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetOverzichtAdviseurCompleted(Me, New GetOverzichtAdviseurCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends one gebruiker element and reads back a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetUitnodigingen", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUitnodigingen(ByVal gebruiker As String) As String
            ' The gebruiker value is passed to the serializer as given, with no check on this
            ' side.
            Dim results() As Object = Me.Invoke("GetUitnodigingen", New Object() {gebruiker})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetUitnodigingenAsync(ByVal gebruiker As String)
            Me.GetUitnodigingenAsync(gebruiker, Nothing)
        End Sub
        
        Public Overloads Sub GetUitnodigingenAsync(ByVal gebruiker As String, ByVal userState As Object)
            If (Me.GetUitnodigingenOperationCompleted Is Nothing) Then
                Me.GetUitnodigingenOperationCompleted = AddressOf Me.OnGetUitnodigingenOperationCompleted
            End If
            ' Each call builds its own one-element array, so calls running at the same time do not
            ' share argument storage.
            Me.InvokeAsync("GetUitnodigingen", New Object() {gebruiker}, Me.GetUitnodigingenOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUitnodigingenOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUitnodigingenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The result array, error, cancellation flag and state are passed on together in
                ' one event argument object.
                RaiseEvent GetUitnodigingenCompleted(Me, New GetUitnodigingenCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends an invoer element. The parameter name becomes the element name, so it cannot
        ''' be renamed on this side alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetStatussen", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStatussen(ByVal invoer As String) As String
            Dim results() As Object = Me.Invoke("GetStatussen", New Object() {invoer})
            ' The returned value is converted at run time, because Option Strict is off for this
            ' file.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetStatussenAsync(ByVal invoer As String)
            Me.GetStatussenAsync(invoer, Nothing)
        End Sub
        
        Public Overloads Sub GetStatussenAsync(ByVal invoer As String, ByVal userState As Object)
            If (Me.GetStatussenOperationCompleted Is Nothing) Then
                Me.GetStatussenOperationCompleted = AddressOf Me.OnGetStatussenOperationCompleted
            End If
            ' The same invoer value would produce the same request from the blocking GetStatussen.
            Me.InvokeAsync("GetStatussen", New Object() {invoer}, Me.GetStatussenOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetStatussenOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetStatussenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises GetStatussenCompleted, not GetStatusCompleted, even though the names
                ' differ by only a few letters.
                RaiseEvent GetStatussenCompleted(Me, New GetStatussenCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends an id element. It is not to be confused with GetStatussen above, which has
        ''' its own SOAPAction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetStatus", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetStatus(ByVal id As String) As String
            Dim results() As Object = Me.Invoke("GetStatus", New Object() {id})
            ' If results(0) is Nothing, the caller gets Nothing back.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetStatusAsync(ByVal id As String)
            Me.GetStatusAsync(id, Nothing)
        End Sub
        
        Public Overloads Sub GetStatusAsync(ByVal id As String, ByVal userState As Object)
            If (Me.GetStatusOperationCompleted Is Nothing) Then
                Me.GetStatusOperationCompleted = AddressOf Me.OnGetStatusOperationCompleted
            End If
            ' The name string GetStatus must match this method's name, or Invoke cannot find the
            ' operation's attribute.
            Me.InvokeAsync("GetStatus", New Object() {id}, Me.GetStatusOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This is raised only when a handler is attached at the moment the callback runs.
                RaiseEvent GetStatusCompleted(Me, New GetStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends an invoer element to the GetAdviesAdviseur operation and reads back a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetAdviesAdviseur", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAdviesAdviseur(ByVal invoer As String) As String
            Dim results() As Object = Me.Invoke("GetAdviesAdviseur", New Object() {invoer})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetAdviesAdviseurAsync(ByVal invoer As String)
            Me.GetAdviesAdviseurAsync(invoer, Nothing)
        End Sub
        
        Public Overloads Sub GetAdviesAdviseurAsync(ByVal invoer As String, ByVal userState As Object)
            If (Me.GetAdviesAdviseurOperationCompleted Is Nothing) Then
                Me.GetAdviesAdviseurOperationCompleted = AddressOf Me.OnGetAdviesAdviseurOperationCompleted
            End If
            ' This returns at once. A fault shows up as Error in
            ' GetAdviesAdviseurCompletedEventArgs instead of an exception.
            Me.InvokeAsync("GetAdviesAdviseur", New Object() {invoer}, Me.GetAdviesAdviseurOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAdviesAdviseurOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAdviesAdviseurCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The full result array goes to the event arguments unchanged.
                RaiseEvent GetAdviesAdviseurCompleted(Me, New GetAdviesAdviseurCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends an id element to the GetAdviesHbx operation and reads back a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetAdviesHbx", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAdviesHbx(ByVal id As String) As String
            Dim results() As Object = Me.Invoke("GetAdviesHbx", New Object() {id})
            ' The return value comes from index 0, the single element of the wrapped response.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetAdviesHbxAsync(ByVal id As String)
            Me.GetAdviesHbxAsync(id, Nothing)
        End Sub
        
        Public Overloads Sub GetAdviesHbxAsync(ByVal id As String, ByVal userState As Object)
            If (Me.GetAdviesHbxOperationCompleted Is Nothing) Then
                Me.GetAdviesHbxOperationCompleted = AddressOf Me.OnGetAdviesHbxOperationCompleted
            End If
            ' The userState passed in here comes back unchanged in GetAdviesHbxCompleted.
            Me.InvokeAsync("GetAdviesHbx", New Object() {id}, Me.GetAdviesHbxOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAdviesHbxOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAdviesHbxCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The result is passed on without being checked. Handlers must test Error and
                ' Cancelled first.
                RaiseEvent GetAdviesHbxCompleted(Me, New GetAdviesHbxCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request carries invoer and then klantIsGereed, a Boolean written as true or false.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/SaveAdviesKlant", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaveAdviesKlant(ByVal invoer As String, ByVal klantIsGereed As Boolean) As String
            ' The Boolean is boxed into the Object array next to the string, and the order must
            ' follow the parameter list.
            Dim results() As Object = Me.Invoke("SaveAdviesKlant", New Object() {invoer, klantIsGereed})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SaveAdviesKlantAsync(ByVal invoer As String, ByVal klantIsGereed As Boolean)
            Me.SaveAdviesKlantAsync(invoer, klantIsGereed, Nothing)
        End Sub
        
        Public Overloads Sub SaveAdviesKlantAsync(ByVal invoer As String, ByVal klantIsGereed As Boolean, ByVal userState As Object)
            If (Me.SaveAdviesKlantOperationCompleted Is Nothing) Then
                Me.SaveAdviesKlantOperationCompleted = AddressOf Me.OnSaveAdviesKlantOperationCompleted
            End If
            ' Both values are captured when the call starts, so the request reflects them as they
            ' were at that moment.
            Me.InvokeAsync("SaveAdviesKlant", New Object() {invoer, klantIsGereed}, Me.SaveAdviesKlantOperationCompleted, userState)
        End Sub
        
        Private Sub OnSaveAdviesKlantOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaveAdviesKlantCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The returned string reaches handlers inside SaveAdviesKlantCompletedEventArgs.
                RaiseEvent SaveAdviesKlantCompleted(Me, New SaveAdviesKlantCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request carries email and then klantcode. Both are strings, so passing them in
        ''' swapped order compiles but sends them under the wrong element names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetAdviesKlantByEmailAndKlantcode", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAdviesKlantByEmailAndKlantcode(ByVal email As String, ByVal klantcode As String) As String
            ' The array order matches the parameter order, which the server pairs with its element
            ' names.
            Dim results() As Object = Me.Invoke("GetAdviesKlantByEmailAndKlantcode", New Object() {email, klantcode})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetAdviesKlantByEmailAndKlantcodeAsync(ByVal email As String, ByVal klantcode As String)
            Me.GetAdviesKlantByEmailAndKlantcodeAsync(email, klantcode, Nothing)
        End Sub
        
        Public Overloads Sub GetAdviesKlantByEmailAndKlantcodeAsync(ByVal email As String, ByVal klantcode As String, ByVal userState As Object)
            If (Me.GetAdviesKlantByEmailAndKlantcodeOperationCompleted Is Nothing) Then
                Me.GetAdviesKlantByEmailAndKlantcodeOperationCompleted = AddressOf Me.OnGetAdviesKlantByEmailAndKlantcodeOperationCompleted
            End If
            ' This uses its own completion delegate, separate from the one for GetAdviesKlant.
            Me.InvokeAsync("GetAdviesKlantByEmailAndKlantcode", New Object() {email, klantcode}, Me.GetAdviesKlantByEmailAndKlantcodeOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAdviesKlantByEmailAndKlantcodeOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAdviesKlantByEmailAndKlantcodeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises GetAdviesKlantByEmailAndKlantcodeCompleted only. Handlers of
                ' GetAdviesKlantCompleted are not called.
                RaiseEvent GetAdviesKlantByEmailAndKlantcodeCompleted(Me, New GetAdviesKlantByEmailAndKlantcodeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends an invoer element to the GetAdviesKlant operation and reads back a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetAdviesKlant", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAdviesKlant(ByVal invoer As String) As String
            Dim results() As Object = Me.Invoke("GetAdviesKlant", New Object() {invoer})
            ' If results(0) is Nothing, CType yields Nothing.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetAdviesKlantAsync(ByVal invoer As String)
            Me.GetAdviesKlantAsync(invoer, Nothing)
        End Sub
        
        Public Overloads Sub GetAdviesKlantAsync(ByVal invoer As String, ByVal userState As Object)
            If (Me.GetAdviesKlantOperationCompleted Is Nothing) Then
                Me.GetAdviesKlantOperationCompleted = AddressOf Me.OnGetAdviesKlantOperationCompleted
            End If
            ' This returns before the server answers. The result reaches GetAdviesKlantCompleted
            ' handlers.
            Me.InvokeAsync("GetAdviesKlant", New Object() {invoer}, Me.GetAdviesKlantOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAdviesKlantOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAdviesKlantCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The result array, error, cancellation flag and state are forwarded together.
                RaiseEvent GetAdviesKlantCompleted(Me, New GetAdviesKlantCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends a klantcode element and reads back a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetGegevensKlant", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetGegevensKlant(ByVal klantcode As String) As String
            Dim results() As Object = Me.Invoke("GetGegevensKlant", New Object() {klantcode})
            ' The caller receives the string, or Nothing if index 0 holds Nothing.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetGegevensKlantAsync(ByVal klantcode As String)
            Me.GetGegevensKlantAsync(klantcode, Nothing)
        End Sub
        
        Public Overloads Sub GetGegevensKlantAsync(ByVal klantcode As String, ByVal userState As Object)
            If (Me.GetGegevensKlantOperationCompleted Is Nothing) Then
                Me.GetGegevensKlantOperationCompleted = AddressOf Me.OnGetGegevensKlantOperationCompleted
            End If
            ' The klantcode value is copied into a new array for this call only.
            Me.InvokeAsync("GetGegevensKlant", New Object() {klantcode}, Me.GetGegevensKlantOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetGegevensKlantOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetGegevensKlantCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This is raised only when a handler is attached at the time the callback runs.
                RaiseEvent GetGegevensKlantCompleted(Me, New GetGegevensKlantCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' forceDelete is passed through unchanged as the second request element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/RemoveUitnodiging", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RemoveUitnodiging(ByVal uitnodigingID As String, ByVal forceDelete As Boolean) As String
            ' The element names are uitnodigingID, with a capital ID, and forceDelete, taken from
            ' the parameter names.
            Dim results() As Object = Me.Invoke("RemoveUitnodiging", New Object() {uitnodigingID, forceDelete})
            ' A fault from the server is thrown by Invoke before this conversion runs.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RemoveUitnodigingAsync(ByVal uitnodigingID As String, ByVal forceDelete As Boolean)
            Me.RemoveUitnodigingAsync(uitnodigingID, forceDelete, Nothing)
        End Sub
        
        Public Overloads Sub RemoveUitnodigingAsync(ByVal uitnodigingID As String, ByVal forceDelete As Boolean, ByVal userState As Object)
            If (Me.RemoveUitnodigingOperationCompleted Is Nothing) Then
                Me.RemoveUitnodigingOperationCompleted = AddressOf Me.OnRemoveUitnodigingOperationCompleted
            End If
            ' Both arguments, including forceDelete, are captured when the call starts.
            Me.InvokeAsync("RemoveUitnodiging", New Object() {uitnodigingID, forceDelete}, Me.RemoveUitnodigingOperationCompleted, userState)
        End Sub
        
        Private Sub OnRemoveUitnodigingOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemoveUitnodigingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The returned string reaches handlers through
                ' RemoveUitnodigingCompletedEventArgs.
                RaiseEvent RemoveUitnodigingCompleted(Me, New RemoveUitnodigingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The parameter name emaild is also the name of the request element, so it must keep this
        ''' exact spelling for the server to find the value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/ResetWachtwoord", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ResetWachtwoord(ByVal emaild As String) As String
            ' The single emaild value becomes the request's only child element.
            Dim results() As Object = Me.Invoke("ResetWachtwoord", New Object() {emaild})
            ' If results(0) is Nothing, the caller gets Nothing back.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ResetWachtwoordAsync(ByVal emaild As String)
            Me.ResetWachtwoordAsync(emaild, Nothing)
        End Sub
        
        Public Overloads Sub ResetWachtwoordAsync(ByVal emaild As String, ByVal userState As Object)
            If (Me.ResetWachtwoordOperationCompleted Is Nothing) Then
                Me.ResetWachtwoordOperationCompleted = AddressOf Me.OnResetWachtwoordOperationCompleted
            End If
            ' This returns at once. Completion reaches ResetWachtwoordCompleted handlers only.
            Me.InvokeAsync("ResetWachtwoord", New Object() {emaild}, Me.ResetWachtwoordOperationCompleted, userState)
        End Sub
        
        Private Sub OnResetWachtwoordOperationCompleted(ByVal arg As Object)
            If (Not (Me.ResetWachtwoordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The result is forwarded without being checked, so handlers must look at Error
                ' first.
                RaiseEvent ResetWachtwoordCompleted(Me, New ResetWachtwoordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends an uitnodigingId element and reads the answer back as a string. No numeric
        ''' conversion happens on this side.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetAdviseurIdFromUitnodigingId", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAdviseurIdFromUitnodigingId(ByVal uitnodigingId As String) As String
            ' The request has the same shape as the other single-uitnodigingId operations, and
            ' only the operation name differs.
            Dim results() As Object = Me.Invoke("GetAdviseurIdFromUitnodigingId", New Object() {uitnodigingId})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetAdviseurIdFromUitnodigingIdAsync(ByVal uitnodigingId As String)
            Me.GetAdviseurIdFromUitnodigingIdAsync(uitnodigingId, Nothing)
        End Sub
        
        Public Overloads Sub GetAdviseurIdFromUitnodigingIdAsync(ByVal uitnodigingId As String, ByVal userState As Object)
            If (Me.GetAdviseurIdFromUitnodigingIdOperationCompleted Is Nothing) Then
                Me.GetAdviseurIdFromUitnodigingIdOperationCompleted = AddressOf Me.OnGetAdviseurIdFromUitnodigingIdOperationCompleted
            End If
            ' The userState given here is what CancelAsync matches to stop this call.
            Me.InvokeAsync("GetAdviseurIdFromUitnodigingId", New Object() {uitnodigingId}, Me.GetAdviseurIdFromUitnodigingIdOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAdviseurIdFromUitnodigingIdOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAdviseurIdFromUitnodigingIdCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The full result array is handed to the event arguments as received.
                RaiseEvent GetAdviseurIdFromUitnodigingIdCompleted(Me, New GetAdviseurIdFromUitnodigingIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The operation name, the SOAPAction and the emailAddress parameter name all travel on the
        ''' wire, so none of them can be renamed on this side alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetUitnodigingAdviseurIdFromEmailadress", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUitnodigingAdviseurIdFromEmailadress(ByVal emailAddress As String) As String
            ' The emailAddress value is sent as given, with no format check on this side.
            Dim results() As Object = Me.Invoke("GetUitnodigingAdviseurIdFromEmailadress", New Object() {emailAddress})
            ' The string returned at index 0 is passed straight back to the caller.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetUitnodigingAdviseurIdFromEmailadressAsync(ByVal emailAddress As String)
            Me.GetUitnodigingAdviseurIdFromEmailadressAsync(emailAddress, Nothing)
        End Sub
        
        Public Overloads Sub GetUitnodigingAdviseurIdFromEmailadressAsync(ByVal emailAddress As String, ByVal userState As Object)
            If (Me.GetUitnodigingAdviseurIdFromEmailadressOperationCompleted Is Nothing) Then
                Me.GetUitnodigingAdviseurIdFromEmailadressOperationCompleted = AddressOf Me.OnGetUitnodigingAdviseurIdFromEmailadressOperationCompleted
            End If
            ' This uses its own completion delegate, so its completions are never mixed with those
            ' of other operations.
            Me.InvokeAsync("GetUitnodigingAdviseurIdFromEmailadress", New Object() {emailAddress}, Me.GetUitnodigingAdviseurIdFromEmailadressOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUitnodigingAdviseurIdFromEmailadressOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetUitnodigingAdviseurIdFromEmailadressCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This is raised only when a handler is attached at the moment the callback runs.
                RaiseEvent GetUitnodigingAdviseurIdFromEmailadressCompleted(Me, New GetUitnodigingAdviseurIdFromEmailadressCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends one adviseurId element and returns no value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/VerstuurUitnodigingVoorbeeld", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub VerstuurUitnodigingVoorbeeld(ByVal adviseurId As String)
            ' The operation returns no value, so the result array from Invoke is not read.
            Me.Invoke("VerstuurUitnodigingVoorbeeld", New Object() {adviseurId})
        End Sub
        
        Public Overloads Sub VerstuurUitnodigingVoorbeeldAsync(ByVal adviseurId As String)
            Me.VerstuurUitnodigingVoorbeeldAsync(adviseurId, Nothing)
        End Sub
        
        Public Overloads Sub VerstuurUitnodigingVoorbeeldAsync(ByVal adviseurId As String, ByVal userState As Object)
            If (Me.VerstuurUitnodigingVoorbeeldOperationCompleted Is Nothing) Then
                Me.VerstuurUitnodigingVoorbeeldOperationCompleted = AddressOf Me.OnVerstuurUitnodigingVoorbeeldOperationCompleted
            End If
            ' This returns at once. A fault shows up only as Error in
            ' VerstuurUitnodigingVoorbeeldCompleted.
            Me.InvokeAsync("VerstuurUitnodigingVoorbeeld", New Object() {adviseurId}, Me.VerstuurUitnodigingVoorbeeldOperationCompleted, userState)
        End Sub
        
        Private Sub OnVerstuurUitnodigingVoorbeeldOperationCompleted(ByVal arg As Object)
            If (Not (Me.VerstuurUitnodigingVoorbeeldCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event arguments hold no result, because VerstuurUitnodigingVoorbeeld is a
                ' Sub.
                RaiseEvent VerstuurUitnodigingVoorbeeldCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' VerwerkUitnoding and VerwerkUitnodiging below are separate operations, each with its own
        ''' SOAPAction and name string. Each must keep its spelling as it stands to reach its own
        ''' server operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/VerwerkUitnoding", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VerwerkUitnoding(ByVal uitnodiging As String) As String
            ' The name string here is VerwerkUitnoding, which matches this method and its
            ' SOAPAction.
            Dim results() As Object = Me.Invoke("VerwerkUitnoding", New Object() {uitnodiging})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub VerwerkUitnodingAsync(ByVal uitnodiging As String)
            Me.VerwerkUitnodingAsync(uitnodiging, Nothing)
        End Sub
        
        Public Overloads Sub VerwerkUitnodingAsync(ByVal uitnodiging As String, ByVal userState As Object)
            If (Me.VerwerkUitnodingOperationCompleted Is Nothing) Then
                Me.VerwerkUitnodingOperationCompleted = AddressOf Me.OnVerwerkUitnodingOperationCompleted
            End If
            ' This uses the VerwerkUitnoding completion delegate and name string, not those of
            ' VerwerkUitnodiging.
            Me.InvokeAsync("VerwerkUitnoding", New Object() {uitnodiging}, Me.VerwerkUitnodingOperationCompleted, userState)
        End Sub
        
        Private Sub OnVerwerkUitnodingOperationCompleted(ByVal arg As Object)
            If (Not (Me.VerwerkUitnodingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This raises VerwerkUitnodingCompleted only.
                RaiseEvent VerwerkUitnodingCompleted(Me, New VerwerkUitnodingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends an uitnodiging element to the VerwerkUitnodiging operation and reads back a
        ''' string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/VerwerkUitnodiging", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VerwerkUitnodiging(ByVal uitnodiging As String) As String
            ' The name string VerwerkUitnodiging must stay equal to this method's name.
            Dim results() As Object = Me.Invoke("VerwerkUitnodiging", New Object() {uitnodiging})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub VerwerkUitnodigingAsync(ByVal uitnodiging As String)
            Me.VerwerkUitnodigingAsync(uitnodiging, Nothing)
        End Sub
        
        Public Overloads Sub VerwerkUitnodigingAsync(ByVal uitnodiging As String, ByVal userState As Object)
            If (Me.VerwerkUitnodigingOperationCompleted Is Nothing) Then
                Me.VerwerkUitnodigingOperationCompleted = AddressOf Me.OnVerwerkUitnodigingOperationCompleted
            End If
            ' This returns at once, and the result reaches VerwerkUitnodigingCompleted handlers.
            Me.InvokeAsync("VerwerkUitnodiging", New Object() {uitnodiging}, Me.VerwerkUitnodigingOperationCompleted, userState)
        End Sub
        
        Private Sub OnVerwerkUitnodigingOperationCompleted(ByVal arg As Object)
            If (Not (Me.VerwerkUitnodigingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The result array is forwarded as received, together with the error and the
                ' state.
                RaiseEvent VerwerkUitnodigingCompleted(Me, New VerwerkUitnodigingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends an uitnodigingID element and reads back a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/GetDocumentenOverzicht", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDocumentenOverzicht(ByVal uitnodigingID As String) As String
            Dim results() As Object = Me.Invoke("GetDocumentenOverzicht", New Object() {uitnodigingID})
            ' A fault from the server throws from Invoke before this line is reached.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetDocumentenOverzichtAsync(ByVal uitnodigingID As String)
            Me.GetDocumentenOverzichtAsync(uitnodigingID, Nothing)
        End Sub
        
        Public Overloads Sub GetDocumentenOverzichtAsync(ByVal uitnodigingID As String, ByVal userState As Object)
            If (Me.GetDocumentenOverzichtOperationCompleted Is Nothing) Then
                Me.GetDocumentenOverzichtOperationCompleted = AddressOf Me.OnGetDocumentenOverzichtOperationCompleted
            End If
            ' The userState comes back unchanged in GetDocumentenOverzichtCompleted.
            Me.InvokeAsync("GetDocumentenOverzicht", New Object() {uitnodigingID}, Me.GetDocumentenOverzichtOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDocumentenOverzichtOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDocumentenOverzichtCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This is raised only when a handler is attached at the time the callback runs.
                RaiseEvent GetDocumentenOverzichtCompleted(Me, New GetDocumentenOverzichtCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This takes no arguments and reads back a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.cyrilia.nl/briraliaws/UseHeader", RequestNamespace:="http://www.cyrilia.nl/briraliaws", ResponseNamespace:="http://www.cyrilia.nl/briraliaws", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UseHeader() As String
            ' This takes no parameters, so the empty array sends a body that holds only the
            ' operation element.
            Dim results() As Object = Me.Invoke("UseHeader", New Object(-1) {})
            ' The single return value sits at index 0, as for the other string-returning
            ' operations.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub UseHeaderAsync()
            Me.UseHeaderAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Like GetVersionAsync, this sends an empty argument array.
        ''' </summary>
        Public Overloads Sub UseHeaderAsync(ByVal userState As Object)
            If (Me.UseHeaderOperationCompleted Is Nothing) Then
                Me.UseHeaderOperationCompleted = AddressOf Me.OnUseHeaderOperationCompleted
            End If
            ' This returns at once, and the result reaches UseHeaderCompleted handlers.
            Me.InvokeAsync("UseHeader", New Object(-1) {}, Me.UseHeaderOperationCompleted, userState)
        End Sub
        
        Private Sub OnUseHeaderOperationCompleted(ByVal arg As Object)
            If (Not (Me.UseHeaderCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The result array, error, cancellation flag and state are forwarded together.
                RaiseEvent UseHeaderCompleted(Me, New UseHeaderCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This exposes the protected base CancelAsync to callers. It selects the call that was
        ''' started with the same userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Only calls started through an Async method can be cancelled this way, because a
            ' blocking call has no userState to match.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' The result decides, in the constructor and in the Url setter, whether default
        ''' credentials are switched on or may be switched off automatically.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing gives false without any parsing, so an unset address never counts as local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' This early exit keeps a missing address from reaching the System.Uri constructor
                ' below.
                Return false
            End If
            ' System.Uri throws UriFormatException for a relative or malformed address. In the Url
            ' setter the new value is parsed only when the old address was local and not set
            ' explicitly, so a bad value may otherwise pass unnoticed until the first call.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must hold. The host is compared by name only, so other names for the same
            ' machine do not match.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Worked examples: localhost on port 8080 gives true, and localhost on port 1024
                ' gives true at the boundary. A plain http address on localhost uses port 80 and
                ' gives false.
                Return true
            End If
            ' Every other host, and any port below 1024, leaves the default credential setting
            ' untouched.
            Return false
        End Function
    End Class
    
End Namespace
