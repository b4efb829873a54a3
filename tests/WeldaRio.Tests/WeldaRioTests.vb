Imports System.Diagnostics
Imports Mono.Data.Sqlite

' Each test lays out an install tree with lower-case names in its own temporary folder: <root>\bin with the
' stand-ins for Regsvr32, RegAsm and the main program, <root>\data (Databasedir), <root>\adviezen with the
' advice database, and <root>\download with the update. It seeds Mono's registry for that tree and starts
' WeldaRio.exe from bin with its switches, as the updater does, under the test run's X display.
Public Class WeldaRioTests
    Implements IDisposable

    ''' <summary>
    ''' Lower-case folder names; with MONO_IOMAP=all the program still finds them when it names them
    ''' in another case.
    ''' </summary>
    Private ReadOnly Temp As String = Path.Combine(Path.GetTempPath(), "weldario" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Root As String = Path.Combine(Temp, "welrivia")
    Private ReadOnly Bin As String = Path.Combine(Root, "bin")
    Private ReadOnly Data As String = Path.Combine(Root, "data")
    Private ReadOnly Adviezen As String = Path.Combine(Root, "adviezen")
    Private ReadOnly Download As String = Path.Combine(Root, "download")
    ''' <summary>
    ''' Processes that hold files open; Dispose ends and waits for each before the folder is
    ''' deleted.
    ''' </summary>
    Private ReadOnly Held As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(Data)
        Directory.CreateDirectory(Adviezen)
        Dim here = AppDomain.CurrentDomain.BaseDirectory
        ' The same recording program serves as both Regsvr32.exe and RegAsm.exe; each records into
        ' a .txt named after itself in bin, which Recorded reads.
        Put("bin/Regsvr32.exe", Path.Combine(here, "Regsvr32.exe"))
        Put("bin/RegAsm.exe", Path.Combine(here, "Regsvr32.exe"))
        Put("bin/Welriviamain.exe", Path.Combine(here, "Welriviamain.exe"))
        Put("bin/Logo/logo.png")
        ' One settings row with a NULL logo location; an install must fill it with the file name
        ' found under bin/Logo.
        Sql(Path.Combine(Adviezen, "Adviezen.mdb"), "CREATE TABLE Instellingen (Om_LogoFileLocation TEXT); INSERT INTO Instellingen VALUES (NULL)")
        ' The machine key gets the install folders, the user key the advice folder where
        ' Adviezen.mdb lies.
        Seed("reg/LocalMachine/software/wow6432node/welrivia", "ExecutableDir", Bin, "Databasedir", Data)
        Seed(".mono/registry/CurrentUser/software/wow6432node/welrivia", "AdviezenDatabaseMap", Adviezen)
        ' Each ProgID gets a key with an empty clsid subkey in the ClassesRoot hive, so lookups of
        ' these keys find them.
        For Each progId In {"welriviatarief.ttarieven", "welriviatype.tadvies", "welriviaapplication.tapplication", "welriviaado.tdatabase"}
            Directory.CreateDirectory(Path.Combine(Temp, "reg/ClassesRoot", progId, "clsid"))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Held
            If Not p.HasExited Then p.Kill()
            ' Waiting makes sure the running files are released before Delete.
            p.WaitForExit()
        Next
        Directory.Delete(Temp, True)
    End Sub

    ''' <summary>Writes a file of the tree (a copy of source, or a line of text).</summary>
    Private Sub Put(relative As String, Optional source As String = Nothing)
        Dim file = Path.Combine(Root, relative)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        If source Is Nothing Then IO.File.WriteAllText(file, relative) Else IO.File.Copy(source, file)
    End Sub

    ''' <summary>
    ''' Arguments come in name, value pairs; an odd count throws on the missing value. The key's
    ''' values.xml is replaced whole.
    ''' </summary>
    Private Sub Seed(key As String, ParamArray nameValues As String())
        Dim values As New XElement("values")
        For i = 0 To nameValues.Length - 1 Step 2
            values.Add(<value name=<%= nameValues(i) %> type="string"><%= nameValues(i + 1) %></value>)
        Next
        Directory.CreateDirectory(Path.Combine(Temp, key))
        values.Save(Path.Combine(Temp, key, "values.xml"))
    End Sub

    Private Function Machine(name As String) As String
        ' Single throws when the value is missing, so a test fails if the program never wrote it.
        Return XDocument.Load(Path.Combine(Temp, "reg/LocalMachine/software/wow6432node/welrivia/values.xml")).Root.Elements("value").Single(Function(v) v.@name = name).Value
    End Function

    Private Shared Function Sql(database As String, command As String) As Object
        Using connection As New SqliteConnection("Data Source=" & database)
            connection.Open()
            Using sqlCommand As New SqliteCommand(command, connection)
                Return sqlCommand.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Linux refuses to open the file of a running program for writing, so a running copy of sleep stands for
    ''' a file that another program holds open (a report in Word, the advice database in use).
    ''' </summary>
    Private Sub Hold(relative As String)
        ' Runs for 60 seconds; Dispose ends it if it is still running.
        Put(relative, "/bin/sleep")
        Held.Add(Process.Start(Path.Combine(Root, relative), "60"))
    End Sub

    Private Sub RunWeldaRio(ParamArray switches As String())
        ' bin is the working directory; DISPLAY is not set, so the test run's display is
        ' inherited.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeldaRio.exe") & """ " & String.Join(" ", switches)) With {
            .UseShellExecute = False, .WorkingDirectory = Bin}
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Temp, "reg")
        info.EnvironmentVariables("HOME") = Temp
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(info)
            ' Up to 90 seconds, then killed, and the assertion fails with its message.
            If Not p.WaitForExit(90000) Then p.Kill()
            Assert.True(p.HasExited, "WeldaRio did not end")
        End Using
    End Sub

    ''' <summary>The registered files (or the starts) that a stand-in in bin recorded, sorted.</summary>
    Private Function Recorded(standIn As String) As String()
        Dim list = Path.Combine(Bin, standIn & ".txt")
        ' The ordinal sort makes the order independent of call order and culture; no file means
        ' nothing recorded.
        Return If(File.Exists(list), File.ReadAllLines(list).OrderBy(Function(line) line, StringComparer.Ordinal).ToArray(), {})
    End Function

    ''' <summary>The arguments of each start of a program stand-in, waiting a while for the first one.</summary>
    Private Function Starts(program As String) As String()
        ' Up to 50 tries 200 ms apart, about 10 seconds, since the started program may record
        ' after WeldaRio has ended.
        For wait = 1 To 50
            If Recorded(program).Length > 0 Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Return Recorded(program)
    End Function

    Private Function InBin(ParamArray relatives As String()) As String()
        ' Full paths, as the recording programs write them.
        Return relatives.Select(Function(relative) Path.Combine(Bin, relative)).ToArray()
    End Function

    <Fact>
    Public Sub Install_CopiesRoutesDatabasesRegistersCleansUpAndStartsTheMainProgram()
        Put("download/bin/welriviaa.dll")
        Put("download/bin/sub/welriviab.ocx")
        ' The test assembly itself is a .NET assembly, so it goes to RegAsm rather than Regsvr32.
        Put("download/bin/welriviarente.dll", GetType(WeldaRioTests).Assembly.Location)
        Put("download/bin/WeldaRio.exe")
        ' adviezen.md_ must end up in the advice folder, tabellen.mdb in data.
        Put("download/data/adviezen.md_")
        Put("download/data/tabellen.mdb")

        RunWeldaRio()

        Assert.True(File.Exists(Path.Combine(Bin, "sub/welriviab.ocx")))
        ' WeldaRio.exe from the download is not copied into bin.
        Assert.False(File.Exists(Path.Combine(Bin, "WeldaRio.exe")))
        Assert.True(File.Exists(Path.Combine(Adviezen, "adviezen.md_")))
        Assert.True(File.Exists(Path.Combine(Data, "tabellen.mdb")))
        ' Sorted ordinally, "sub/..." comes before "welriviaa.dll" because s precedes w.
        Assert.Equal(InBin("sub/welriviab.ocx", "welriviaa.dll"), Recorded("Regsvr32"))
        Assert.Equal(InBin("welriviarente.dll"), Recorded("RegAsm"))
        Assert.Equal("logo.png", Sql(Path.Combine(Adviezen, "Adviezen.mdb"), "SELECT Om_LogoFileLocation FROM Instellingen"))
        Assert.Empty(Directory.GetFileSystemEntries(Download))
        ' A complete install leaves UpdateStatus 50 and DownloadComplete False, with the download
        ' folder emptied.
        Assert.Equal({"50", "False"}, {Machine("UpdateStatus"), Machine("DownloadComplete")})
        ' One start with no arguments records one empty line.
        Assert.Equal({""}, Starts("Welriviamain"))
    End Sub

    <Fact>
    Public Sub InstallSilent_CopiesButDoesNotRegisterTheExcludedFilesAndFolders()
        ' Only welriviaer.dll and welriviajet.dll are expected registered; acfpdf.dll, eol3.dll
        ' and xkrn.dll are not, though copied.
        For Each file In {"acfpdf.dll", "bbx/er/eol3.dll", "bbx/er/welriviaer.dll", "bbx/az/jet rt/xkrn.dll", "bbx/az/jet rt/sub/welriviajet.dll"}
            Put("download/bin/" & file)
        Next

        RunWeldaRio("-s")

        Assert.True(File.Exists(Path.Combine(Bin, "acfpdf.dll")))
        Assert.True(File.Exists(Path.Combine(Bin, "bbx/az/jet rt/xkrn.dll")))
        ' "bbx/az/..." sorts before "bbx/er/..." because a precedes e.
        Assert.Equal(InBin("bbx/az/jet rt/sub/welriviajet.dll", "bbx/er/welriviaer.dll"), Recorded("Regsvr32"))
        Assert.Equal("50", Machine("UpdateStatus"))
        ' -s starts no main program.
        Assert.Empty(Recorded("Welriviamain"))
    End Sub

    <Fact>
    Public Sub InstallForced_ClosesTheRunningMainProgramFirst()
        Put("download/bin/welriviaa.dll")
        ' A running process named WelriviaMain, a copy of sleep for 60 seconds, which -f must end
        ' before installing.
        File.Copy("/bin/sleep", Path.Combine(Temp, "WelriviaMain"))
        Dim main = Process.Start(Path.Combine(Temp, "WelriviaMain"), "60")
        Held.Add(main)

        RunWeldaRio("-f")

        Assert.True(main.HasExited)
        Assert.Equal(InBin("welriviaa.dll"), Recorded("Regsvr32"))
        Assert.Equal({""}, Starts("Welriviamain"))
    End Sub

    <Fact>
    Public Sub InstallForTheUpdater_LeavesTheTemplatesOfAnOpenReportAndStartsTheUpdater()
        ' VelneVan.exe in bin is a copy of the recording main program, so its start lands in
        ' VelneVan.txt.
        Put("bin/VelneVan.exe", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Welriviamain.exe"))
        Hold("bin/XX/FinancieelPlan.dot")
        Put("download/bin/XX/FinancieelPlan.dot")
        Put("download/bin/welriviah.dll")

        RunWeldaRio("-h")

        Assert.Equal(InBin("welriviah.dll"), Recorded("Regsvr32"))
        ' The template held open can't be replaced, so it stays in the download as the only file
        ' left, while the rest is installed.
        Assert.Equal({Path.Combine(Download, "bin/XX/FinancieelPlan.dot")}, Directory.GetFiles(Download, "*", SearchOption.AllDirectories))
        ' -h starts VelneVan.exe with -a instead of the main program.
        Assert.Equal({"-a"}, Starts("VelneVan"))
        Assert.Empty(Recorded("Welriviamain"))
        Assert.Equal({"50", "False"}, {Machine("UpdateStatus"), Machine("DownloadComplete")})
    End Sub

    <Fact>
    Public Sub Install_StopsWhenTheAdviceDatabaseIsInUse()
        Put("download/bin/welriviaa.dll")
        Put("download/data/adviezen.md_")
        ' With Adviezen.ldb held, nothing is copied, the download stays, UpdateStatus is 20 and
        ' DownloadComplete stays True.
        Hold("adviezen/Adviezen.ldb")

        RunWeldaRio("-s")

        Assert.False(File.Exists(Path.Combine(Bin, "welriviaa.dll")))
        Assert.True(File.Exists(Path.Combine(Download, "data/adviezen.md_")))
        Assert.Equal({"20", "True"}, {Machine("UpdateStatus"), Machine("DownloadComplete")})
    End Sub

    <Fact>
    Public Sub RegisterAll_RegistersTheComponentsUnderBinWithoutCopying()
        ' Re-seeding replaces the machine key whole, adding Register=True to the two folders.
        Seed("reg/LocalMachine/software/wow6432node/welrivia", "ExecutableDir", Bin, "Databasedir", Data, "Register", "True")
        Put("bin/welriviaa.dll")
        Put("bin/sub/welriviab.ocx")
        ' briraliaziplibrary.dll lies in bin but is not expected among the registrations, and
        ' download/bin/welrivian.dll must stay uncopied.
        Put("bin/briraliaziplibrary.dll")
        Put("download/bin/welrivian.dll")

        RunWeldaRio("-r")

        Assert.Equal(InBin("sub/welriviab.ocx", "welriviaa.dll"), Recorded("Regsvr32"))
        Assert.True(File.Exists(Path.Combine(Download, "bin/welrivian.dll")))
        ' Register is reset to False after registering.
        Assert.Equal({"50", "False"}, {Machine("UpdateStatus"), Machine("Register")})
        Assert.Equal({""}, Starts("Welriviamain"))
    End Sub

    <Fact>
    Public Sub InsertRenteXml_WritesRatesThatRenteboxReadsBack()
        Dim rentes = Path.Combine(Data, "rente_AB.xml")
        ' Decimal values use commas, e.g. 3,35; there are two market-value bands, up to 80 and up
        ' to 90, and two execution bands, up to 40 and up to 62,3.
        File.WriteAllText(rentes,
            "<rentebox><maatschappij><versienummer><jaar>2024</jaar><week>11</week></versienummer><om_naam>AB Bank</om_naam><cd_hdn>AB</cd_hdn>" &
            "<labels><om_naam>Standaard</om_naam><cd_box>1</cd_box><hypotheek><om_naam>Annuiteit</om_naam><cd_box>10</cd_box>" &
            "<aflosvorm><om_naam>Annuitair</om_naam><cd_hdn>2</cd_hdn></aflosvorm><rente><om_naam>Rentevast</om_naam><cd_hdn>RV</cd_hdn><cd_box>1</cd_box>" &
            "<rentesoort><om_naam>Vast</om_naam><cd_hdn>1</cd_hdn></rentesoort><renteperiode><an_mnd_vast>120</an_mnd_vast><an_mnd_bedenk>0</an_mnd_bedenk>" &
            "<marktwaarde><dt_ingang>2024-03-15</dt_ingang><pc_rente>3,35</pc_rente><pc_renteplafond>0,1</pc_renteplafond><pc_rentebodem>0,05</pc_rentebodem><pc_marktwaarde_tot_en_met>80</pc_marktwaarde_tot_en_met><in_nhg>nee</in_nhg></marktwaarde>" &
            "<marktwaarde><dt_ingang>2024-03-15</dt_ingang><pc_rente>3,5</pc_rente><pc_renteplafond>0,2</pc_renteplafond><pc_rentebodem>0,1</pc_rentebodem><pc_marktwaarde_tot_en_met>90</pc_marktwaarde_tot_en_met><in_nhg>nee</in_nhg></marktwaarde>" &
            "<executie><dt_ingang>2024-03-15</dt_ingang><pc_rente>3,6</pc_rente><pc_executie>40</pc_executie></executie><executie><dt_ingang>2024-03-15</dt_ingang><pc_rente>3,7</pc_rente><pc_executie>62,3</pc_executie></executie>" &
            "</renteperiode></rente></hypotheek></labels></maatschappij></rentebox>")
        ' A file of zero bytes for the insert to fill.
        File.WriteAllBytes(Path.Combine(Data, "Rentebox.mdb"), {})
        Dim melding = ""

        ' InsertRenteXml returns True on success; melding serves as the assertion message
        ' otherwise.
        Assert.True(New WeldaRio.RenteInserter().InsertRenteXml(rentes, Data, melding), melding)

        ' Created late-bound by ProgID, so each call is resolved at run time.
        Dim rentebox = CreateObject("Cyrilia.RenteLibrary.Rentebox")
        rentebox.Initialize("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(Data, "Rentebox.mdb"))
        Dim boven, onder, rente As Single
        ' 85 lies above the band up to 80 and inside the band up to 90, so that band's 3,5 comes
        ' back with ceiling 0,2 and floor 0,1.
        rentebox.GetRentePc("AB", 1, 10, 1, 0, 0, 1, 120, 0, 0, boven, onder, rente, -32767, 85, 0)
        Assert.Equal({3.5F, 0.2F, 0.1F}, {rente, boven, onder})
        ' 80 is the upper bound of the first band and still falls in it, giving 3,35.
        rentebox.GetRentePc("AB", 1, 10, 1, 0, 0, 1, 120, 0, 0, boven, onder, rente, -32767, 80, 0)
        Assert.Equal(3.35F, rente)
        ' The arrangement's start date is the dt_ingang of the XML.
        Assert.Equal(#3/15/2024#, rentebox.GetDt_IngangArrangement("AB", 1))
        ' The execution band up to 62.3 starts where the band up to 40 ends.
        Dim lijst As New Xml.XmlDocument
        lijst.LoadXml(rentebox.GetRentes({"AB"}, 0, 1, 120, 0, 0))
        ' The 62,3 of the XML is matched as 62.3, so the values come back as numbers with a
        ' decimal point.
        Assert.Equal("40", lijst.SelectSingleNode("/rentes/rente[pc_maxexecutie='62.3']/pc_minexecutie").InnerText)
    End Sub

End Class
