Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports VelneVanServers

' Each test lays out an install tree in its own temporary folder (<root>\bin as ExecutableDir, <root>\data), seeds
' Mono's registry for it with URLServer pointing at the refusing update-server stand-in on a free port, and starts
' VelneVan.exe with its switches on an X display of its own, where xdotool types and presses keys as the user does.
Public Class StartTests
    Implements IDisposable

    ''' <summary>
    ''' Entered in lower case; requests carry it upper-cased when it is typed into the dialog, but
    ''' unchanged when passed on the command line with /new.
    ''' </summary>
    Private Const Klantcode As String = "0a1b2c3d-1111-2222-3333-444455556666"
    Private ReadOnly Temp As String = Path.Combine(Path.GetTempPath(), "velnevan" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Bin As String = Path.Combine(Temp, "welrivia", "bin")
    Private ReadOnly Data As String = Path.Combine(Temp, "welrivia", "data")
    Private ReadOnly Received As String = Path.Combine(Temp, "server")
    ''' <summary>
    ''' Field initialisers run before the constructor body, so the port is chosen before the server
    ''' is created with it.
    ''' </summary>
    Private ReadOnly Port As Integer = FreePort()
    Private ReadOnly Server As UpdateServer
    Private ReadOnly Xvfb As Process
    Private ReadOnly Display As String
    Private VelneVan As Process
    Private ProxyAddress As String

    Public Sub New()
        Directory.CreateDirectory(Bin)
        Directory.CreateDirectory(Data)
        Server = New UpdateServer(Port, Received)
        Server.Start()
        Seed("http://127.0.0.1:" & Port)
        ' With -displayfd 1 Xvfb picks a free display number and writes it to its standard output
        ' once it accepts connections, so reading that line both waits for the X server and gives
        ' the display, e.g. "1" becomes ":1".
        Xvfb = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1024x768x24") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Display = ":" & Xvfb.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Order: the program, then the X server (waited for), then the update server, and the
        ' folder last, once no process started here still writes into it.
        If VelneVan IsNot Nothing AndAlso Not VelneVan.HasExited Then VelneVan.Kill()
        Xvfb.Kill()
        Xvfb.WaitForExit()
        Server.Stop()
        Directory.Delete(Temp, True)
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the system choose a free port; the listener is stopped at once so the
    ''' server can bind it. Shared and Friend because JobTests uses it too.
    ''' </summary>
    Friend Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private ReadOnly Property MachineKey As String
        Get
            ' Mono keeps each registry key as a folder with a values.xml; under MONO_REGISTRY_PATH
            ' this is the LocalMachine key holding the install folders and URLServer.
            Return Path.Combine(Temp, "reg/LocalMachine/software/wow6432node/welrivia/values.xml")
        End Get
    End Property

    ''' <summary>
    ''' The file is rewritten whole, so a second call, as in the proxy test, replaces URLServer and
    ''' writes the same two folders again.
    ''' </summary>
    Private Sub Seed(urlServer As String)
        Dim values As New XElement("values")
        For Each pair In {({"ExecutableDir", Bin}), ({"DatabaseDir", Data}), ({"URLServer", urlServer})}
            values.Add(<value name=<%= pair(0) %> type="string"><%= pair(1) %></value>)
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(MachineKey))
        values.Save(MachineKey)
    End Sub

    Private Sub Start(ParamArray switches As String())
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VelneVan.exe") & """ " & String.Join(" ", switches)) With {.UseShellExecute = False}
        ' MONO_REGISTRY_PATH moves the LocalMachine hive into Temp, and HOME moves the CurrentUser
        ' hive to Temp/.mono/registry, where User reads it.
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Temp, "reg")
        info.EnvironmentVariables("HOME") = Temp
        ' MONO_IOMAP=all lets Mono resolve paths written with backslashes or in another letter
        ' case.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("DISPLAY") = Display
        ' Event log entries go to files under Temp/eventlog, which Logged reads.
        info.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(Temp, "eventlog")
        ' Only the proxy test sets ProxyAddress, so only it starts the program with http_proxy.
        If ProxyAddress IsNot Nothing Then info.EnvironmentVariables("http_proxy") = ProxyAddress
        VelneVan = Process.Start(info)
    End Sub

    Private Function Xdo(ParamArray args As String()) As String
        ' Each argument is quoted so a title or text with spaces stays one argument; stdout is
        ' read to the end before waiting, so a full pipe can't block xdotool.
        Dim info As New ProcessStartInfo("xdotool", String.Join(" ", args.Select(Function(a) """" & a & """"))) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("DISPLAY") = Display
        Using p = Process.Start(info)
            Xdo = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
        End Using
    End Function

    Private Function Shown(title As String) As Boolean
        ' The name is anchored with ^ and $ so only an exact title matches; search prints one
        ' window id per line and nothing when none is visible.
        Return Xdo("search", "--onlyvisible", "--name", "^" & title & "$") <> ""
    End Function

    ''' <summary>Waits until a window with this title (or a control with this text) is shown and gives its id.</summary>
    Private Function WaitFor(title As String) As String
        Dim wait = Stopwatch.StartNew()
        Do Until Shown(title)
            ' Fails after 90 seconds, or as soon as the program has ended, with the title in the
            ' message.
            Assert.True(wait.Elapsed.TotalSeconds < 90 AndAlso Not VelneVan.HasExited, "no window " & title)
            Threading.Thread.Sleep(200)
        Loop
        ' Half a second more lets the window take input; several matches give several lines, and
        ' the first id is used.
        Threading.Thread.Sleep(500)
        Return Xdo("search", "--onlyvisible", "--name", "^" & title & "$").Split(CChar(vbLf))(0)
    End Function

    ''' <summary>Presses Enter in the window with this title (a message box: OK) and waits a moment for it to go.</summary>
    Private Sub Confirm(title As String)
        ' Without a window manager nothing gives the focus back once a message box has gone.
        Xdo("windowfocus", WaitFor(title))
        Xdo("key", "Return")
        ' Waits up to 3 seconds for the box to go, without failing if it stays; callers then wait
        ' for whatever window comes next.
        Dim wait = Stopwatch.StartNew()
        Do While Shown(title) AndAlso wait.Elapsed.TotalSeconds < 3
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>Types the code into the field of the customer-code dialog (at 100,48 in it) and presses Enter.</summary>
    Private Sub EnterCode(code As String)
        ' Clicks into the code field; End and 40 BackSpaces then clear any earlier text, 40 being
        ' more than the 36 characters of the code.
        Xdo("mousemove", "--window", WaitFor("Stap 2: Briralia activeren"), "120", "58", "click", "1")
        Xdo("key", "End")
        Xdo("key", "--repeat", "40", "BackSpace")
        Xdo("type", code)
        ' Enter in the dialog submits the code.
        Confirm("Stap 2: Briralia activeren")
    End Sub

    Private Function Request(number As Integer) As XElement
        ' The server stores each request as <number>.xml, starting at 1.
        Dim file = Path.Combine(Received, number & ".xml")
        Return XDocument.Load(file).Root
    End Function

    ''' <summary>A registry value; Mono writes the registry a few seconds after a change, so a missing one is awaited.</summary>
    Private Function Value(values As String, name As String) As String
        ' 25 tries 200 ms apart, about 5 seconds; if the value never appears the function returns
        ' Nothing, which the /refresh test checks, so each of its Null checks takes those 5
        ' seconds. SingleOrDefault throws if the name appears twice.
        For wait = 1 To 25
            If File.Exists(values) Then
                Value = XDocument.Load(values).Root.Elements("value").Where(Function(v) v.@name = name).Select(Function(v) v.Value).SingleOrDefault()
                If Value IsNot Nothing Then Return Value
            End If
            Threading.Thread.Sleep(200)
        Next
    End Function

    Private Function User(name As String) As String
        ' HOME is Temp in Start, so the CurrentUser hive lies under Temp/.mono/registry.
        Return Value(Path.Combine(Temp, ".mono/registry/CurrentUser/software/wow6432node/welrivia/values.xml"), name)
    End Function

    ''' <summary>The messages of the event log entries (Mono's local event log) with this event id.</summary>
    Private Function Logged(id As Integer) As String()
        Dim folder = Path.Combine(Temp, "eventlog", "Application")
        If Not Directory.Exists(folder) Then Return {}
        ' Each entry is one file whose first line is "InstanceID: <id>"; the message is every line
        ' after the ReplacementStrings line, joined with line feeds and stripped of NUL characters
        ' at both ends. A missing folder means nothing was logged.
        Return Directory.GetFiles(folder).Select(Function(f) File.ReadAllLines(f)).Where(Function(lines) lines(0) = "InstanceID: " & id).
            Select(Function(lines) String.Join(vbLf, lines.SkipWhile(Function(l) Not l.StartsWith("ReplacementStrings")).Skip(1)).Trim(ChrW(0))).ToArray()
    End Function

    <Fact>
    Public Sub Start_ChecksTheCodeFormatSendsTheCodeWithMachineDataAndShowsTheRefusal()
        Start()

        ' A code of only two groups fails the format check, and its error box comes before
        ' anything is sent, as the empty Received folder shows.
        EnterCode("0a1b2c3d-1111")
        Confirm("Foutieve invoer")
        Assert.Empty(Directory.GetFiles(Received))
        EnterCode(Klantcode)
        Confirm("Briralia Update Manager")
        ' Refused: the dialog asks again, now with the contact button.
        WaitFor("Neem contact met mij op")

        Dim sent = Request(1)
        Assert.Equal(UCase(Klantcode), sent.Element("afzender").@code)
        Assert.Equal({UCase(Klantcode)}, sent.Elements("gebruiker").Select(Function(g) g.@code))
        ' The MAC address goes as 12 upper-case hex digits with no separators.
        Assert.Matches("^[0-9A-F]{12}$", sent.Element("afzender").Element("macadres").Value)
        Assert.Equal("0.0.0.0", String.Join(".", sent.Element("welriviaversie").Elements().Select(Function(e) e.Value)))
        ' The date is sent as d, M and yyyy elements without leading zeros, while the registry
        ' stores LastUpdate as dd-MM-yyyy with them.
        Assert.Equal(Today.ToString("d-M-yyyy"), String.Join("-", sent.Element("datum").Elements().Select(Function(e) e.Value)))
        Assert.Single(Directory.GetFiles(Received))
        ' The machine key gets UpdateStatus 5, today's LastUpdate and LicenseCurrentUser False;
        ' the user key gets the advice database settings, pointing at Data.
        Assert.Equal({"5", Today.ToString("dd-MM-yyyy"), "False"}, {"UpdateStatus", "LastUpdate", "LicenseCurrentUser"}.Select(Function(n) Value(MachineKey, n)))
        Assert.Equal({Data, "MSACC", "", "Adviezen.mdb"}, {"AdviezenDatabaseMap", "AdviezenDatabaseProvider", "AdviezenDatabaseSource", "AdviezenDatabaseName"}.Select(Function(n) User(n)))
        ' Refused, so no licence file is written.
        Assert.False(File.Exists(Path.Combine(Bin, "license")))
        Assert.Equal({"Briralia is bezig met het zoeken naar updates."}, Logged(8001))
    End Sub

    <Fact>
    Public Sub Start_BehindAProxyThatWantsAnAccountAsksItAndSendsThroughTheProxy()
        Dim accounts As New List(Of String)
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' The proxy's address reaches the program through http_proxy in Start, so it must be set
        ' before Start.
        ProxyAddress = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "/"
        ' A background thread doesn't keep the test process alive; it ends when listener.Stop
        ' makes AcceptTcpClient throw.
        Call New Threading.Thread(Sub() Proxy(listener, accounts)) With {.IsBackground = True}.Start()
        ' A host name instead of the loopback address makes the program go through the proxy,
        ' which loopback addresses bypass; the proxy maps the name back.
        Seed("http://updateserver.test:" & Port)

        Start()
        EnterCode(Klantcode)
        ' After the 407 the program asks for an account: user name, Tab, password, then a click on
        ' the button whose text is &OK.
        Xdo("windowfocus", WaitFor("Verbinding via proxyserver"))
        Xdo("type", "jan")
        Xdo("key", "Tab")
        Xdo("type", "geheim")
        Xdo("mousemove", "--window", WaitFor("&OK"), "10", "10", "click", "1")
        Confirm("Briralia Update Manager")
        WaitFor("Neem contact met mij op")
        listener.Stop()

        ' Exactly one account: only requests carrying Proxy-Authorization are recorded, so just
        ' the retry after the 407 had it.
        Assert.Equal({"jan:geheim"}, accounts)
        Assert.Equal(UCase(Klantcode), Request(1).Element("afzender").@code)
    End Sub

    <Fact>
    Public Sub StartSilentForRateUpdates_DoesNotShowTheRefusalAndAsksTheCodeAgain()
        ' With -s and -ru the refusal box never shows, yet the code is still asked for and sent;
        ' only the logged 8001 message differs.
        Start("-s", "-ru")

        EnterCode(Klantcode)
        WaitFor("Neem contact met mij op")

        Assert.False(Shown("Briralia Update Manager"))
        Assert.Equal(UCase(Klantcode), Request(1).Element("afzender").@code)
        Assert.Equal({"Briralia is bezig met het zoeken naar rente-updates."}, Logged(8001))
        Assert.False(File.Exists(Path.Combine(Bin, "license")))
    End Sub

    <Fact>
    Public Sub New_SendsTheCodeOfTheCommandLineWithoutAskingAndAsksOneAfterTheRefusal()
        ' With /new the code comes from the command line, so no dialog precedes the request, and
        ' it is sent unchanged, not upper-cased.
        Start("/new", Klantcode)

        Confirm("Briralia Update Manager")
        WaitFor("Neem contact met mij op")

        Assert.Equal({Klantcode, Klantcode}, {Request(1).Element("afzender").@code, Request(1).Element("gebruiker").@code})
        Assert.Equal("5", Value(MachineKey, "UpdateStatus"))
        Assert.False(File.Exists(Path.Combine(Bin, "license")))
    End Sub

    <Fact>
    Public Sub Refresh_WithoutLicenceFileAsksTheCodeSendsItAndLeavesTheRegistryAlone()
        ' With /refresh and no licence file the code is asked for and sent, but no registry value
        ' is written; each Null check waits out Value's polling.
        Start("/refresh")

        EnterCode(Klantcode)
        Confirm("Briralia Update Manager")
        WaitFor("Neem contact met mij op")

        Assert.Equal(UCase(Klantcode), Request(1).Element("afzender").@code)
        Assert.Null(Value(MachineKey, "UpdateStatus"))
        Assert.Null(Value(MachineKey, "LastUpdate"))
        Assert.Null(User("AdviezenDatabaseMap"))
        Assert.False(File.Exists(Path.Combine(Bin, "license")))
    End Sub

    <Fact>
    Public Sub Delete_WithADamagedLicenceFileShowsTheCriticalErrorAndStops()
        ' A licence file whose content is plain text.
        File.WriteAllText(Path.Combine(Bin, "license"), "geen licentie")

        Start("/delete", Klantcode)
        Confirm("Kritieke fout")

        ' The program must end on its own within 30 seconds after the critical error box, having
        ' sent nothing and left the file as it was.
        Assert.True(VelneVan.WaitForExit(30000))
        Assert.Empty(Directory.GetFiles(Received))
        Assert.Equal("geen licentie", File.ReadAllText(Path.Combine(Bin, "license")))
        Assert.Single(Logged(2003))
        ' Both event 2003 and event 9001 are logged once, the latter with Cd_ErrorNiveau=1 in its
        ' message.
        Assert.Contains("Cd_ErrorNiveau=1", Logged(9001).Single())
    End Sub

    ''' <summary>
    ''' A proxy server that wants an account: without Proxy-Authorization it answers 407, with one it records the
    ''' account and hands the request on to the server that the request line names (updateserver.test is this
    ''' machine: no proxy is used for a loopback address).
    ''' </summary>
    Private Shared Sub Proxy(listener As TcpListener, accounts As List(Of String))
        ' Any exception ends the loop silently, including the one AcceptTcpClient throws once the
        ' test stops the listener.
        Try
            Do
                ' One request per connection: the reply says Connection: close, and Using closes
                ' the socket after it.
                Using client = listener.AcceptTcpClient(), stream = client.GetStream(), reader As New StreamReader(stream)
                    Dim target = reader.ReadLine().Split(" "c)(1), headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    Dim line = reader.ReadLine()
                    Do While line <> ""
                        ' Each header line is split at its first colon, so values holding colons
                        ' stay whole.
                        headers(line.Substring(0, line.IndexOf(":"c))) = line.Substring(line.IndexOf(":"c) + 1).Trim()
                        line = reader.ReadLine()
                    Loop
                    Dim status = "407 Proxy Authentication Required", header = "Proxy-Authenticate: Basic realm=""proxy""", content = ""
                    If headers.ContainsKey("Proxy-Authorization") Then
                        ' VB array bounds are inclusive, hence the minus one: the array gets
                        ' Content-Length characters, read in full before forwarding.
                        Dim body(CInt(headers("Content-Length")) - 1) As Char
                        reader.ReadBlock(body, 0, body.Length)
                        ' Substring(6) drops "Basic ", and the Base64 rest decodes to
                        ' "user:password", which is recorded.
                        accounts.Add(Text.Encoding.UTF8.GetString(Convert.FromBase64String(headers("Proxy-Authorization").Substring(6))))
                        ' Forwarded without a proxy to the same URL with the host name replaced by
                        ' the loopback address; the server's answer becomes the reply body.
                        content = New WebClient With {.Proxy = Nothing}.UploadString(target.Replace("updateserver.test", "127.0.0.1"), New String(body))
                        status = "200 OK"
                        header = "Content-Type: text/xml"
                    End If
                    ' Content-Length counts UTF-8 bytes, not characters; the 407 reply has an
                    ' empty body and length 0.
                    Dim bytes = Text.Encoding.UTF8.GetBytes("HTTP/1.1 " & status & vbCrLf & header & vbCrLf & "Connection: close" & vbCrLf &
                                                            "Content-Length: " & Text.Encoding.UTF8.GetByteCount(content) & vbCrLf & vbCrLf & content)
                    stream.Write(bytes, 0, bytes.Length)
                End Using
            Loop
        Catch ex As Exception
        End Try
    End Sub

End Class
