' Calls CommonLibrary as its COM client does (CreateObject, late binding, an ErrorClass handed ByRef) against the
' stand-ins: weslycln in a fresh HDN client folder, the WMI locator, the mail endpoint and the BX service.
Public Class CommonLibraryTests

    ''' <summary>
    ''' Registry path of the service that the lookup checks; SWbemServices.Get answers Nothing while
    ''' this key is missing, which IsWeslyAvailable_ServiceNotFound relies on.
    ''' </summary>
    Private Const ServiceKey = "SYSTEM\CurrentControlSet\Services\CSE Scheduler"
    ' HDNCommunicator.Finalize moves the process-wide current directory, in which the HDN stand-in works:
    ' the instances stay referenced so that no finalizer runs during another test.
    Private Shared ReadOnly Created As New List(Of Object)
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "cl" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Client As String = Path.Combine(Dir, "HDN")
    Private ReadOnly Hdn As Object = CreateObject("CommonLibrary.HDNCommunicator")
    ''' <summary>
    ''' A fresh error object per test instance; the calls fill its Number and Description, which the
    ''' error-path tests read back.
    ''' </summary>
    Private ReadOnly ErrorObject As Object = CreateObject("CommonLibrary.ErrorClass")

    Shared Sub New()
        ' Runs once for the class, before any instance, so the registry writes of all these tests
        ' go to one fresh Mono registry folder.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "clreg" & Guid.NewGuid().ToString("N")))
    End Sub

    ' An installed client: bin\weslycln.dll, node number 123456, a certificate valid 30 more days, its service registered.
    Public Sub New()
        Created.Add(Hdn)
        Directory.CreateDirectory(Path.Combine(Client, "bin"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libweslycln.so"), Path.Combine(Client, "bin", "weslycln.dll"))
        WriteSettings(30)
        ' Creating the key is enough for the lookup to find the service; its state is kept apart
        ' in a dictionary shared by the whole process, so tests that need it running start it
        ' themselves rather than rely on test order.
        Registry.LocalMachine.CreateSubKey(ServiceKey).Close()
        ' Set last, once bin and the ini exist: setting a folder that does not exist throws, as
        ' IsWeslyAvailable_ClientPathMissing shows.
        Hdn.WeslyClientPath = Client
    End Sub

    Private Sub WriteSettings(certificateDays As Integer)
        ' Two lines ended by a bare line feed; certdays gives the days the certificate stays
        ' valid, and a negative value such as -3 makes it expired.
        File.WriteAllText(Path.Combine(Client, "weslycln.ini"), "node=123456" & vbLf & "certdays=" & certificateDays & vbLf)
    End Sub

    Private Shared Function FreePort() As Integer
        ' Binding to port 0 lets the system pick an unused loopback port; its number is read from
        ' LocalEndpoint and the listener is stopped again, so that a server can take that port.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    <Fact>
    Public Sub IsWeslyAvailable_ClientReadyOnceServiceRuns()
        Assert.True(Hdn.SetWeslyServiceState(ErrorObject, CommonLibrary.IHDNCommunicator.ServiceStatus.ServiceStart))
        Assert.True(Hdn.IsWeslyAvailable(ErrorObject))
    End Sub

    <Fact>
    Public Sub ServiceState_StartsAndStops()
        Dim state As String = ""
        Assert.True(Hdn.SetWeslyServiceState(ErrorObject, CommonLibrary.IHDNCommunicator.ServiceStatus.ServiceStart))
        ' The state comes back through the ByRef argument as the State text of the service,
        ' "Running" or "Stopped".
        Assert.True(Hdn.GetWeslyServiceState(ErrorObject, state))
        Assert.Equal("Running", state)
        Assert.True(Hdn.SetWeslyServiceState(ErrorObject, CommonLibrary.IHDNCommunicator.ServiceStatus.ServiceStop))
        Assert.True(Hdn.GetWeslyServiceState(ErrorObject, state))
        Assert.Equal("Stopped", state)
    End Sub

    <Fact>
    Public Sub HdnFiles_ValidateSendAndReceive()
        Dim message = Path.Combine(Dir, "bericht.xml"), received = Path.Combine(Dir, "ontvangen.xml"), count As Long = 0
        File.WriteAllText(message, "<Bericht><Tekst>uit</Tekst></Bericht>")
        ' Messages waiting for this client from node 654321 sit in inbox\654321, one file each.
        Dim inbox = Directory.CreateDirectory(Path.Combine(Client, "inbox", "654321")).FullName
        File.WriteAllText(Path.Combine(inbox, "1.xml"), "<Bericht>in 1</Bericht>")
        File.WriteAllText(Path.Combine(inbox, "2.xml"), "<Bericht>in 2</Bericht>")

        Assert.True(Hdn.WeslyHDNValidate(ErrorObject, message))
        Assert.True(Hdn.WeslyHDNSend(ErrorObject, message))
        Assert.Equal(File.ReadAllText(message), File.ReadAllText(Path.Combine(Client, "outbox", "bericht.xml")))
        ' Of the two waiting files only 1.xml is taken: the received file holds its text and count
        ' comes back as 1.
        Assert.True(Hdn.WeslyHDNReceiveFrom(ErrorObject, 654321, received, count))
        Assert.Equal("<Bericht>in 1</Bericht>", File.ReadAllText(received))
        Assert.Equal(1L, count)
    End Sub

    <Fact>
    Public Sub MakeHDNFile_WritesXmlWithAndWithoutSbf()
        Dim data = "<Aanvraag><Leeg></Leeg><Ref IDREF=""ref1""></Ref></Aanvraag>"
        ' False writes only the .xml file; True also writes a .sbf file that names it.
        Assert.True(Hdn.MakeHDNFile(ErrorObject, Dir, "zonder", data, False))
        Assert.True(Hdn.MakeHDNFile(ErrorObject, Dir, "met", data, True))
        ' The written XML has its empty elements in short form, "<Leeg />" and "<Ref
        ' IDREF=""ref1""/>", whatever form they were given in.
        Assert.Equal("<Aanvraag><Leeg /><Ref IDREF=""ref1""/></Aanvraag>", File.ReadAllText(Path.Combine(Dir, "met.xml")))
        Assert.True(File.Exists(Path.Combine(Dir, "zonder.xml")))
        Assert.False(File.Exists(Path.Combine(Dir, "zonder.sbf")))
        ' The .sbf path is joined with a backslash whatever the platform's separator, and TrimEnd
        ' drops any line end after it.
        Assert.Equal("NAME=" & Dir & "\met.xml", File.ReadAllText(Path.Combine(Dir, "met.sbf")).TrimEnd())
    End Sub

    <Fact>
    Public Sub SendBXBericht_PostsMessageAndReturnsReply()
        Dim message = Path.Combine(Dir, "bx.xml"), response As String = "", port = FreePort()
        File.WriteAllText(message, "<BX_Aanvraag><Naam>Jansén</Naam></BX_Aanvraag>")
        Dim service As New CommonLibraryServers.BxServer(port, Path.Combine(Dir, "bx"))
        service.Start()
        ' Stopping in Finally frees the port even when SendBXBericht throws or fails.
        Try
            Assert.True(Hdn.SendBXBericht(ErrorObject, message, "http://127.0.0.1:" & port & "/", "LIC-1", response))
        Finally
            service.Stop()
        End Try
        ' The server numbers what it stores from 1, so the first message here is 1.xml, and the
        ' reply names the root element BX_Aanvraag.
        Assert.Contains("<BankGarantieResult>BX bericht BX_Aanvraag ontvangen en opgeslagen als 1.xml</BankGarantieResult>", response)
        Assert.Equal(File.ReadAllText(message), File.ReadAllText(Path.Combine(Dir, "bx", "1.xml")))
    End Sub

    <Fact>
    Public Sub Mail_SentInCharSetAndMeldingRead()
        ' The non-ASCII é checks that the body reaches the server in a character set that keeps
        ' it: the stored file must equal the sent text.
        Dim web = PostMail("<email><onderwerp>Offerte café</onderwerp></email>")
        Assert.Equal("Bericht email opgeslagen als 1.xml", web.ReadMailResponse(ErrorObject))
        Assert.Equal("<email><onderwerp>Offerte café</onderwerp></email>", File.ReadAllText(Path.Combine(Dir, "mail", "1.xml")))
    End Sub

    ''' <summary>
    ''' URL and RequestXML are set before Send; the server runs only around Send, and the
    ''' communicator is returned so that ReadMailResponse can read the reply afterwards.
    ''' </summary>
    Private Function PostMail(request As String) As Object
        Dim port = FreePort(), service As New CommonLibraryServers.MailServer(port, Path.Combine(Dir, "mail"))
        Dim web = CreateObject("CommonLibrary.WebCommunicator")
        web.URL = "http://127.0.0.1:" & port & "/"
        web.RequestXML = request
        service.Start()
        Try
            Assert.True(web.Send(ErrorObject))
        Finally
            service.Stop()
        End Try
        Return web
    End Function

    ' The error paths the code maps.

    <Fact>
    Public Sub Mail_AnswerWithoutMelding_IsNietOk()
        Dim web = PostMail("geen xml")
        Assert.Equal("Niet ok", web.ReadMailResponse(ErrorObject))
        ' Visual Basic reads &H80040003 as a negative Integer, so Number is converted with CInt
        ' before comparing.
        Assert.Equal(&H80040003, CInt(ErrorObject.Number))
    End Sub

    <Fact>
    Public Sub IsWeslyAvailable_ClientPathMissing()
        ' After the rejected setter IsWeslyAvailable reports False and leaves its own error
        ' number.
        Assert.ThrowsAny(Of Exception)(Sub() Hdn.WeslyClientPath = Path.Combine(Dir, "geen"))
        Assert.False(Hdn.IsWeslyAvailable(ErrorObject))
        Assert.Equal(&H80040002, CInt(ErrorObject.Number))
    End Sub

    <Fact>
    Public Sub IsWeslyAvailable_CertificateExpired()
        WriteSettings(-3)
        ' The service runs, so only the certificate, expired 3 days ago, can make availability
        ' fail.
        Assert.True(Hdn.SetWeslyServiceState(ErrorObject, CommonLibrary.IHDNCommunicator.ServiceStatus.ServiceStart))
        Assert.False(Hdn.IsWeslyAvailable(ErrorObject))
        Assert.Equal(&H80040005, CInt(ErrorObject.Number))
    End Sub

    <Fact>
    Public Sub IsWeslyAvailable_ServiceNotFound()
        Dim state As String = ""
        ' Deleting the key makes the lookup find no service; GetWeslyServiceState still returns
        ' True and reports this in the state text instead.
        Registry.LocalMachine.DeleteSubKey(ServiceKey)
        Assert.True(Hdn.GetWeslyServiceState(ErrorObject, state))
        Assert.Equal("Service 'CSE Scheduler' niet gevonden", state)
        Assert.False(Hdn.IsWeslyAvailable(ErrorObject))
        Assert.Equal(&H80040006, CInt(ErrorObject.Number))
    End Sub

    <Fact>
    Public Sub ReceiveFrom_NoMessageWaiting()
        ' Count starts at 7 to show that a failed receive resets it to 0.
        Dim count As Long = 7
        Assert.False(Hdn.WeslyHDNReceiveFrom(ErrorObject, 654321, Path.Combine(Dir, "ontvangen.xml"), count))
        Assert.Equal(&H1F7, CInt(ErrorObject.Number))
        Assert.Equal("Er staat geen bericht klaar bij de opgegeven node.", CStr(ErrorObject.Description))
        Assert.Equal(0L, count)
    End Sub

End Class
