Imports System.Reflection
Imports Mono.Data.Sqlite
Imports VelneVan
Imports VelneVanServers

' The jobs that lie behind the licence check (which the refusing update server never lets a run pass), called
' directly in this process: the component comparison and the usage registration; and the customer-code dialog's
' format check.
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own folder, named with a GUID in "N" form (32 hex digits, no dashes),
    ''' so tests never see each other's files; Dispose removes the whole tree at once.
    ''' </summary>
    Private ReadOnly Temp As String = Path.Combine(Path.GetTempPath(), "velnevanjob" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Root As String = Path.Combine(Temp, "welrivia")
    Private ReadOnly Data As String = Path.Combine(Temp, "welrivia", "data")
    Private ReadOnly Received As String = Path.Combine(Temp, "server")

    Public Sub New()
        ' Creating Data also creates Temp and Root on the way; Received is left for RegHypoServer
        ' to use.
        Directory.CreateDirectory(Data)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Temp, True)
    End Sub

    ''' <summary>
    ''' Without source the file holds its own relative path as text, so it exists and is non-empty
    ''' but carries no file version; with source it is a byte copy. File.Copy fails if the target
    ''' already exists, so each path is put once and rewritten afterwards with WriteAllText where
    ''' other content is needed.
    ''' </summary>
    Private Sub Put(relative As String, Optional source As String = Nothing)
        Dim file = Path.Combine(Root, relative)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        If source Is Nothing Then IO.File.WriteAllText(file, relative) Else IO.File.Copy(source, file)
    End Sub

    ''' <summary>
    ''' The tests call this on database files that don't exist yet, and opening the connection
    ''' creates them. A batch of statements runs as one command; the result is the first column of
    ''' the first row, or Nothing when the statements return no rows.
    ''' </summary>
    Private Shared Function Sql(database As String, command As String) As Object
        Using connection As New SqliteConnection("Data Source=" & database)
            connection.Open()
            Using sqlCommand As New SqliteCommand(command, connection)
                Return sqlCommand.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function Component(naam As String, soort As String, directory As String, versie As String) As XElement
        Dim parts = versie.Split("."c)
        Return <component><code>XX</code><naam><%= naam %></naam><soort><%= soort %></soort><grootte>10</grootte><directory><%= directory %></directory>
                   <versie><major><%= parts(0) %></major><minor><%= parts(1) %></minor><revision><%= parts(2) %></revision><build><%= parts(3) %></build></versie></component>
    End Function

    <Fact>
    Public Sub CustomerCodeCheck_TakesOnlyHexDigitsInTheGuidPattern()
        Using dialog As New frmKlantcode
            ' Accepted: braces around 8-4-4-4-12 hex digits, upper case included; rejected in
            ' turn: a comma, a non-hex G, groups of 5 and 3 digits, and a last group of only 10
            ' digits.
            Assert.True(dialog.CheckGUID("{0a1b2c3d-1111-2222-3333-44445555666F}"))
            Assert.False(dialog.CheckGUID("{0a1b2c3d-1111-2222-3333-44445555666,}"))
            Assert.False(dialog.CheckGUID("{0a1b2c3d-1111-2222-3333-44445555666G}"))
            Assert.False(dialog.CheckGUID("{0a1b2c3d-11112-222-3333-444455556666}"))
            Assert.False(dialog.CheckGUID("{0a1b2c3d-1111-2222-3333-4444555566}"))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateComponenten_QueuesNewerAndMissingFilesAndSkipsWhatBinOrDownloadHolds()
        ' welriviaa.dll and the copy under Download/Bin are real assemblies with a file version,
        ' unlike the text files Put writes otherwise.
        Dim versioned = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Crc32.NET.dll")
        Put("bin/welriviaa.dll", versioned)
        Put("bin/welriviab.dll")
        Put("Download/Bin/welriviab.dll", versioned)
        Put("bin/XX/brief.dot")
        Put("bin/XX/AX.XSD")
        IO.File.WriteAllText(Path.Combine(Root, "bin/XX/AX.XSD"), "<xs:schema version=""3.1.0.7"" xmlns:xs=""http://www.w3.org/2001/XMLSchema"" />")
        Put("bin/rente_AB.xml")
        IO.File.WriteAllText(Path.Combine(Root, "bin/rente_AB.xml"), "<rentes><maatschappij><versienummer><a>2026</a><b>12</b><c>1</c><d>4</d></versienummer></maatschappij></rentes>")
        Sql(Path.Combine(Data, "Tabellen.mdb"), "CREATE TABLE Versie (Ver_Nr TEXT); INSERT INTO Versie VALUES ('1.0.0.5')")
        Sql(Path.Combine(Data, "Rentebox.mdb"), "CREATE TABLE Versie (Ver_Nr TEXT); INSERT INTO Versie VALUES ('2.0.0.3')")
        Dim answer = <velnevan>
                         <%= Component("welriviaa.dll", "CONTROL", "\bin", "1.2.0.5") %>
                         <%= Component("welriviab.dll", "CONTROL", "\bin", "1.2.0.5") %>
                         <%= Component("brief.dot", "TEMPLATE", "\bin\XX", "1.0.0.0") %>
                         <%= Component("nieuw.dot", "TEMPLATE", "\bin\XX", "1.0.0.0") %>
                         <%= Component("AX.XSD", "SCHEMA", "\bin\XX", "3.1.0.7") %>
                         <%= Component("rente_AB.xml", "CONTROL", "\bin", "2026.12.1.4") %>
                         <%= Component("Tabellen.mdb", "DATABASE", "\data", "1.0.1.0") %>
                         <%= Component("Rentebox.mdb", "DATABASE", "\data", "2.0.0.3") %>
                     </velnevan>
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(answer.ToString())
        Dim update As New modComponentUpdate With {.ExePath = Root & "/bin\", .SystemDir = Temp & "/system\", .DataDir = Data, .AdviezenDataDir = Data, .DatabaseProvider = "MSACC"}
        Dim melding = ""

        Assert.True(update.UpdateComponenten(doc.SelectNodes("velnevan/component"), melding), melding)

        ' The expected queue, in the answer's order: brief.dot although present, nieuw.dot because
        ' missing, Tabellen.mdb because older; welriviab.dll is skipped because Download/Bin
        ' already holds it, and welriviaa.dll because its bin copy counts as current.
        Assert.Equal({"brief.dot", "nieuw.dot", "Tabellen.mdb"}, update.CollectionToDownload.Cast(Of modComponentUpdate.TFileInfo)().Select(Function(f) f.Name))
        Assert.False(update.In_VelneVan)
    End Sub

    <Fact>
    Public Sub UsageRegistration_SendsTheUsageRowsAndDeletesThemOnceAccepted()
        Dim port = StartTests.FreePort()
        Dim service As New RegHypoServer(port, Received)
        service.Start()
        ' The settings object is reached by type name through reflection and its shared Default
        ' instance; pointing the web service setting at the local port sends the registration to
        ' the server started above.
        Dim settings = CType(Type.GetType("VelneVan.My.MySettings, VelneVan").GetProperty("Default").GetValue(Nothing), System.Configuration.SettingsBase)
        settings("VelneVan_RegWelrivia_RegHypo") = "http://127.0.0.1:" & port & "/RegHypo.asmx"
        Dim adviezen = Path.Combine(Data, "Adviezen.mdb")
        ' Two usage rows; after an accepted send the table must be empty, checked with COUNT(*),
        ' which SQLite returns as a Long, hence 0L.
        Sql(adviezen, "CREATE TABLE GebruiksInfo (Nr INTEGER, Module TEXT, Aantal INTEGER); INSERT INTO GebruiksInfo VALUES (1, 'HB', 3), (2, 'XX', 1)")

        Using form As New frmUpdate
            ' The private fields naming the database provider and folder are set by reflection,
            ' since the form is never shown, before the private method is invoked.
            For Each field In {({"m_Om_AdviezenDatabaseProvider", "MSACC"}), ({"m_Om_AdviezenDatabasePath", Data})}
                GetType(frmUpdate).GetField(field(0), BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, field(1))
            Next
            Assert.True(GetType(frmUpdate).GetMethod("MakeGebruiksInfoXml", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing))
        End Using
        ' The form is disposed before the server stops; by then the request has been answered and
        ' stored as 1.xml, the first number the server gives.
        service.Stop()

        Dim stored = XDocument.Load(Path.Combine(Received, "1.xml")).Root
        ' Each row becomes an Nr element with the number as attribute and Module and Aantal as
        ' children, in row order.
        Assert.Equal({"1 HB 3", "2 XX 1"}, stored.Elements("Nr").Select(Function(r) r.@Nr & " " & r.<Module>.Value & " " & r.<Aantal>.Value))
        Assert.Equal(0L, Sql(adviezen, "SELECT COUNT(*) FROM GebruiksInfo"))
    End Sub

End Class
