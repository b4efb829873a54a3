Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Stubs

' Both service stand-ins on free ports, and the registry values that point the Wrapper at them.
Public Class StandIns
    Implements IDisposable

    ''' <summary>
    ''' Both servers live for the whole test class through IClassFixture, so they keep the
    ''' invitations and files of every test; each test tells its own apart by its Klantcode.
    ''' </summary>
    Public ReadOnly Online As New BriraliaWsServer
    Public ReadOnly Files As New AllaDexServer

    Public Sub New()
        ' Comes before the registry write below, so that the values go to a fresh Mono registry
        ' folder.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "draleriotests" & Guid.NewGuid().ToString("N")))
        ' Started with port 0; Url then holds the address the server actually listens on, and that
        ' is what goes into the registry.
        Online.Start(0)
        Files.Start(0)
        ' A 64-bit process writes under the WOW6432NODE key and a 32-bit one under the plain key.
        Dim key = Registry.LocalMachine.CreateSubKey(If(IntPtr.Size = 8, "Software\WOW6432NODE\Welrivia", "Software\Welrivia"))
        key.SetValue("BriraliaOnlineWS", Online.Url)
        key.SetValue("AllaDex", Files.Url)
        key.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Online.Stop()
        Files.Stop()
    End Sub

End Class

Public Class WrapperTests
    Implements IClassFixture(Of StandIns)

    Private Const Uitnodiging = "<uitnodiging><klant><naam>Jansen</naam></klant><document id=""D3"" naam=""loonstrook.pdf"" /></uitnodiging>"
    Private ReadOnly StandIns As StandIns
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "draleriotest" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' A random klantcode per test instance keeps this test's records on the shared server apart
    ''' from those of the others.
    ''' </summary>
    Private ReadOnly Klantcode As String = "K" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly Wrapper As Object
    ''' <summary>
    ''' Receives the error text of each call; it stays empty when no error was reported.
    ''' </summary>
    Private Errors As String = ""

    Public Sub New(standIns As StandIns)
        Me.StandIns = standIns
        Directory.CreateDirectory(Dir)
        Wrapper = CreateObject("Cyrilia.DraleRio.Wrapper")
        Wrapper.Klantcode = Klantcode
    End Sub

    ' Sends the invitation and returns the id the service keeps it under.
    Private Function Send() As String
        Assert.True(Wrapper.SendUitnodiging(Uitnodiging, Errors), Errors)
        ' Single fails if the server holds none or more than one invitation under this test's
        ' klantcode.
        Return StandIns.Online.Invitations.Single(Function(i) i.Value.Klantcode = Klantcode).Key
    End Function

    <Fact>
    Public Sub SendUitnodiging_StoresTheInvitationUnderTheKlantcode()
        Dim id = Send()
        Assert.Equal(Uitnodiging, StandIns.Online.Invitations(id).Xml)
        ' The server records the klantcode of each request in order, so the last one is this
        ' test's.
        Assert.Equal(Klantcode, StandIns.Online.Klantcodes.Last())
    End Sub

    <Fact>
    Public Sub Statussen_AreReadSetAndRemoved()
        Dim id = Send(), statussen As String = ""
        Assert.True(Wrapper.GetStatussen("<uitnodigingen><id>" & id & "</id></uitnodigingen>", statussen, Errors), Errors)
        ' A freshly sent invitation reports status 1.
        Assert.Equal("<resultaat><uitnodiging id=""" & id & """ status=""1"" /></resultaat>", statussen)
        Assert.True(Wrapper.SetStatus(id, Cyrilia.DraleRio.ENUM_StatusUitnodiging.E_stuGeimporteerd, Errors), Errors)
        ' After SetStatus with E_stuGeimporteerd the invitation reports status 4, even though the
        ' list passed here is empty.
        Assert.True(Wrapper.GetStatussen("<uitnodigingen />", statussen, Errors), Errors)
        Assert.Contains("status=""4""", statussen)
        ' Removing an existing invitation leaves Errors empty and drops it from the server.
        Assert.True(Wrapper.RemoveUitnodiging(id, Errors), Errors)
        Assert.Equal("", Errors)
        Assert.False(StandIns.Online.Invitations.ContainsKey(id))
    End Sub

    <Fact>
    Public Sub GetAdviesAdviseur_GivesTheAdviceOfTheInvitation()
        Dim id = Send(), advies As String = ""
        Assert.True(Wrapper.GetAdviesAdviseur("<advies><uitnodigingId>" & id & "</uitnodigingId></advies>", advies, Errors), Errors)
        ' The advice comes back wrapped with status 1 and holds the sent invitation XML unchanged.
        Assert.Equal("<resultaat><advies status=""1"">" & Uitnodiging & "</advies></resultaat>", advies)
    End Sub

    <Fact>
    Public Sub OverzichtenAndDocumenten_AreFetchedForTheInvitation()
        Dim id = Send(), adviseur As String = "", klant As String = "", documenten As String = ""
        Assert.True(Wrapper.DownloadOverzichtAdviseur(id, adviseur, Errors), Errors)
        Assert.True(Wrapper.DownloadOverzichtKlant(id, klant, Errors), Errors)
        Assert.True(Wrapper.GetDocumentenOverzicht(id, documenten, Errors), Errors)
        Assert.StartsWith("<resultaat><overzicht voor=""adviseur""", adviseur)
        Assert.StartsWith("<resultaat><overzicht voor=""klant""", klant)
        ' The document list repeats the document element of the invitation as it was sent.
        Assert.Equal("<documenten><document id=""D3"" naam=""loonstrook.pdf"" /></documenten>", documenten)
    End Sub

    <Fact>
    Public Sub SessionKey_DecryptsWithTheKantoorKeySet()
        Dim keySet As String = "", sessionKey As String = ""
        Assert.True(Wrapper.GetKantoorKeySet(Klantcode, keySet, Errors), Errors)
        Assert.True(Wrapper.GetSessionKey(Klantcode, sessionKey, Errors), Errors)
        Dim rsa As New RSACryptoServiceProvider
        rsa.FromXmlString(keySet)
        ' PublicOnly False proves that the key set holds the private key, which Decrypt needs.
        Assert.False(rsa.PublicOnly)
        ' Decrypt with False uses PKCS#1 v1.5 padding; the session key decrypts to 24 bytes.
        Assert.Equal(24, rsa.Decrypt(Convert.FromBase64String(sessionKey), False).Length)
    End Sub

    <Fact>
    Public Sub DownloadedDocument_DecryptsToTheStoredFile()
        ' Store keeps the bytes under a path built from the klantcode, U7, D3 and the file name,
        ' the same values DownloadDocument is given, and returns the key that DecryptFile needs.
        Dim key = StandIns.Files.Store(Klantcode & "\U7\D3\document.zip", Text.Encoding.UTF8.GetBytes("Beste klant"))
        Dim keySet As String = "", sessionKey As String = "", resultaat As String = ""
        Assert.True(Wrapper.GetKantoorKeySet(Klantcode, keySet, Errors), Errors)
        Assert.True(Wrapper.GetSessionKey(Klantcode, sessionKey, Errors), Errors)
        Assert.True(Wrapper.DownloadDocument(sessionKey, keySet, Klantcode, "U7", "D3", "document.zip", Dir, resultaat, Errors), Errors)
        ' The download is saved in Dir under the document id with the file's extension, and
        ' DecryptFile replaces it in place.
        Dim file = Path.Combine(Dir, "D3.zip")
        Assert.True(Wrapper.DecryptFile(file, keySet, key, Errors), Errors)
        Assert.Equal("Beste klant", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub ErrorCode_GivesItsDutchText()
        ' Input that is not XML fails and gives the Dutch text for a faulty input XML, with no
        ' code in front of it.
        Assert.False(Wrapper.SendUitnodiging("geen xml", Errors))
        Assert.Equal("Er is een fout in de 'invoer-xml' aanwezig. Neem a.u.b. contact op met de Helpdesk.", Errors)
    End Sub

    <Fact>
    Public Sub RemoveUitnodiging_NotFoundCountsAsRemoved()
        ' A random id is never on the server; removal still returns True, while Errors carries
        ' code 1009 and its text.
        Assert.True(Wrapper.RemoveUitnodiging(Guid.NewGuid().ToString(), Errors))
        Assert.Equal("1009:Het advies kon niet gevonden worden. Neem a.u.b. contact op met de Helpdesk.", Errors)
    End Sub

    <Fact>
    Public Sub FileServiceError_GivesItsMessage()
        Dim keySet As String = Nothing
        ' An empty klantcode makes the file service refuse; the message starts with the step that
        ' failed and then the server's description.
        Assert.False(Wrapper.GetKantoorKeySet("", keySet, Errors))
        Assert.StartsWith("Bij het ophalen van de beveiligingssleutel is een fout opgetreden." & vbNewLine & "Omschrijving: Applicatie of licentiecode ontbreekt.", Errors)
    End Sub

    <Fact>
    Public Sub DecryptFile_WithAnotherKeySet_NamesTheStep()
        Dim key = StandIns.Files.Store(Klantcode & "\U7\D3\document.zip", {1, 2, 3})
        Dim otherKeySet = New RSACryptoServiceProvider(1024).ToXmlString(True)
        ' A fresh 1024-bit key set, not the one that encrypted the key.
        Assert.False(Wrapper.DecryptFile(Path.Combine(Dir, "D3.zip"), otherKeySet, key, Errors))
        ' Mono's PKCS#1 unpadding lets some wrong plaintexts through, which then fail as XML.
        Assert.Matches("^Fout in DecryptFile\. Stap: (Decrypt data to AesKeyBytes|LoadXML AesKeyDocument) start\. ", Errors)
    End Sub

End Class
