' CommonLibrary: starts the HDN service, checks the HDN client, writes the message file given as an HDN file,
' validates and sends it, receives what waits from a node, posts the message to the mail endpoint and as a BX
' message to the BX service, and stops the service, printing each result and the ErrorClass number and text.
' Examples CommonLibrary <HDN client folder> <message file> <from node> <mail URL> <BX URL> <licence code>
Module CommonLibrary

    Public Sub Run(args As String())
        Dim hdn = CreateObject("CommonLibrary.HDNCommunicator"), state As String = "", node As String = ""
        Dim message = IO.Path.GetFullPath(args(1)), folder = IO.Path.GetDirectoryName(message)
        Dim title = IO.Path.GetFileNameWithoutExtension(message) & "_hdn", hdnFile = IO.Path.Combine(folder, title & ".xml")
        hdn.WeslyClientPath = args(0)
        Dim err = NewError()
        Show(hdn.SetWeslyServiceState(err, 0), err, "Start service")
        Show(hdn.GetWeslyServiceState(err, state), err, "Service state " & state)
        Show(hdn.IsWeslyAvailable(err), err, "Client ready")
        Show(hdn.WeslyHDNGetNodeNumber(err, node), err, "Node number " & node)
        Show(hdn.MakeHDNFile(err, folder, title, IO.File.ReadAllText(message), True), err, "Write " & hdnFile & " and .sbf")
        Show(hdn.WeslyHDNValidate(err, hdnFile), err, "Validate")
        Show(hdn.WeslyHDNSend(err, hdnFile), err, "Send")
        Dim received = IO.Path.Combine(folder, "ontvangen.xml"), waiting As Long = 0
        Show(hdn.WeslyHDNReceiveFrom(err, CLng(args(2)), received, waiting), err, "Receive into " & received)
        Console.WriteLine("  still waiting: " & waiting)

        Dim web = CreateObject("CommonLibrary.WebCommunicator")
        web.URL = args(3)
        web.RequestXML = IO.File.ReadAllText(message)
        Show(web.Send(err), err, "Mail send")
        Console.WriteLine("  melding: " & web.ReadMailResponse(err) & " | " & Hex(err.Number) & " " & err.Description)

        Dim response As String = ""
        Show(hdn.SendBXBericht(err, message, args(4), args(5), response), err, "BX send")
        Console.WriteLine("  response: " & response)
        Show(hdn.SetWeslyServiceState(err, 1), err, "Stop service")
        Show(hdn.GetWeslyServiceState(err, state), err, "Service state " & state)
    End Sub

    ' The COM client hands a fresh ErrorClass to each call; Show takes the job text last, after the call.
    Private Function NewError() As Object
        Return CreateObject("CommonLibrary.ErrorClass")
    End Function

    Private Sub Show(ok As Boolean, ByRef err As Object, job As String)
        Console.WriteLine(job & ": " & ok & " | " & Hex(err.Number) & " " & err.Description)
        err = NewError()
    End Sub

End Module
