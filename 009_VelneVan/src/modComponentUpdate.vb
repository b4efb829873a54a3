' Works out which program files and databases an installation must fetch from a server.
' UpdateComponenten runs the steps in a fixed order. It turns the server's XML component list into
' m_colServerFiles, then scans the program folder and the Download\Bin folder into
' m_colClientFiles and m_colClientDownloadFiles. It adds the version of each known database from
' both places, and finally compares every server entry with its local counterparts to fill
' m_colDownloadFiles. All three lists share one key form, the lowercased relative folder, a bar
' and the file name, which is how a server entry finds its local twin. The write-only properties
' supply paths and database settings before the run, and the read-only ones expose the result
' afterwards.
Imports System.IO
Imports System.Math
Imports System.Xml

Public Class modComponentUpdate

    ' -------------------------------------------------------------------
    ' Constantes
    ' -------------------------------------------------------------------
    ' Constante met databasewachtwoord
    Private Const DB_DATBASEPW As String = "<DATABASE_PASSWORD>"

    ' -------------------------------------------------------------------------------------
    ' Globale classvariabelen
    ' -------------------------------------------------------------------------------------
    Private m_XmlMaatschappijen As XmlDocument          ' xml-document met maatschappijen-data
    ''' <summary>
    ''' Server components keyed by lowercased "relative folder|name"; rebuilt from scratch each time
    ''' Add_ResponseToCollection runs.
    ''' </summary>
    Private m_colServerFiles As Collection      ' collection met serverfiles
    ''' <summary>
    ''' Installed files and databases under the same key form; only the scan of the program folder
    ''' creates it, so the database step that adds to it must come after that scan.
    ''' </summary>
    Private m_colClientFiles As Collection      ' collection met clientfiles
    ''' <summary>
    ''' Same content for the Download\Bin and Download\Data folders; during comparison a match here
    ''' overrides the result found in m_colClientFiles.
    ''' </summary>
    Private m_colClientDownloadFiles As Collection      ' collection met clientfiles in de downloadmap
    ''' <summary>
    ''' Result of Build_CollectionToDownload; Nothing until that method has run, and holding only
    ''' VelneVan.exe when that file needs updating.
    ''' </summary>
    Private m_colDownloadFiles As Collection    ' collection met te downloaden files
    ''' <summary>
    ''' Reused by every Get_Versie call, which replaces it with a fresh connection and closes it
    ''' again before returning.
    ''' </summary>
    Private m_DbTabel As OleDb.OleDbConnection
    ''' <summary>
    ''' Raised by the Size of each file queued in Build_CollectionToDownload, except VelneVan.exe,
    ''' which ends the build before its size is added.
    ''' </summary>
    Private m_TotalDownloadsize As Integer
    ''' <summary>
    ''' Only the exact value "MSACC" makes the Adviezen version come from the Access file; any other
    ''' value reads it from SQL Server.
    ''' </summary>
    Private m_DatabaseProvider As String        'naam van provider; MSACC, SQLOLEDB
    Private m_SqlServerName As String           'naam van SQL server
    Private m_DatabaseName As String            'naam van de database
    ''' <summary>
    ''' Chooses in Get_SqlVersie between SSPI (Windows) sign-in and the fixed SQL login.
    ''' </summary>
    Private m_In_WindowsAuthenticatie As Boolean     'SQL security type
    ''' <summary>
    ''' Cutting its last four characters must yield the program's parent folder, because the
    ''' download and data paths are built that way, e.g. "C:\App\Bin\" gives "C:\App\".
    ''' </summary>
    Private m_ExePath As String
    ''' <summary>
    ''' Consulted only for server components whose directory is exactly "\bin", to skip files
    ''' already present there.
    ''' </summary>
    Private m_SystemDir As String
    Private m_DataDir As String
    Private m_AdviezenDataDir As String
    ''' <summary>
    ''' Written by Build_CollectionToDownload and read through In_VelneVan.
    ''' </summary>
    Private m_In_VelneVan As Boolean

    Public Event Om_Error(ByVal Melding As String)

    ''' <summary>
    ''' Selects which database file and which version table GetDatabaseVersie reads; E_dnSqlAdviezen
    ''' reads the SQL Server copy of Adviezen, and E_dnOnbekend matches no case, so its version
    ''' comes back empty.
    ''' </summary>
    Private Enum ENUM_Databasenaam
        ' Soort databases
        E_dnOnbekend = 0
        E_dnAdviezen = 1
        E_dnTarieven = 2
        E_dnTabellen = 3
        E_dnRente = 4
        E_dnRentekorting = 5
        E_dnSqlAdviezen = 6
        E_dnVoorwaardenbox = 7
        E_dnKredietrentes = 8
        E_dnRentebox = 9
    End Enum

    ' -------------------------------------------------------------------------------------
    ' Structuur met Fileinfo
    ' -------------------------------------------------------------------------------------
    Public Structure TFileInfo
        ''' <summary>
        ''' One component as seen on the server or on disk. The four version parts are strings and
        ''' become integers only in CompareFiles through CInt, so each must hold digits for a
        ''' comparison to succeed.
        ''' </summary>
        Dim Name As String
        Dim Size As Long
        Dim VersionMajor As String
        Dim VersionMinor As String
        Dim VersionRevision As String
        Dim VersionBuild As String
        Dim Code As String
        ''' <summary>
        ''' On the server the "code" node, used to look up MijDescr; on disk the first folder below
        ''' the scan base, empty for files directly in it.
        ''' </summary>
        Dim Cd_Module As String
        Dim MijDescr As String
        ''' <summary>
        ''' Relative folder below Bin without leading or trailing backslash, empty for Bin itself;
        ''' it forms the first half of every collection key.
        ''' </summary>
        Dim MijDir As String
    End Structure


    ''' <summary>
    ''' Runs the whole comparison and stops at the first failing step, returning False with Melding
    ''' holding that step's error text behind a prefix naming the step. The two file scans create
    ''' the client collections that the database steps then add to, so those steps can't be swapped.
    ''' Build_CollectionToDownload needs the server list and both client lists, hence it runs last.
    ''' On True, CollectionToDownload and In_VelneVan hold the outcome.
    ''' </summary>
    Public Function UpdateComponenten(ByRef ComponentenNodeList As XmlNodeList, ByRef Melding As String) As Boolean
        '-------------------------------------------------------------------------------------
        'Haal componenten op
        '-------------------------------------------------------------------------------------
        If Add_ResponseToCollection(ComponentenNodeList, Melding) = False Then
            Melding = "Fout in UpdateComponenten: " & Melding
            Return False
        End If
        '-------------------------------------------------------------------------------------
        'Lees componenten in de Bin-map
        '-------------------------------------------------------------------------------------
        If Add_ClientFilesToCollection(Melding) = False Then
            Melding = "Fout in Add_ClientFilesToCollection: " & Melding
            Return False
        End If
        '-------------------------------------------------------------------------------------
        'Lees componenten in de Download\Bin-map
        '-------------------------------------------------------------------------------------
        If Add_ClientFilesToCollection(Melding, "Download\") = False Then
            Melding = "Fout in Add_ClientFilesToCollection: " & Melding
            Return False
        End If
        '-------------------------------------------------------------------------------------
        'Lees databases in de Bin-map
        '-------------------------------------------------------------------------------------
        If Add_ClientDatabasesToCollection(Melding) = False Then
            Melding = "Fout in Add_ClientDatabasesToCollection: " & Melding
            Return False
        End If
        '-------------------------------------------------------------------------------------
        'Lees databases in de Download\Bin-map
        '-------------------------------------------------------------------------------------
        If Add_ClientDatabasesToCollection(Melding, "Download\") = False Then
            Melding = "Fout in Add_ClientDatabasesToCollection: " & Melding
            Return False
        End If
        '-------------------------------------------------------------------------------------
        'Bereken welke componenten over moeten
        '-------------------------------------------------------------------------------------
        If Build_CollectionToDownload(Melding) = False Then
            Melding = "Fout in Build_CollectionToDownload: " & Melding
            Return False
        End If
        Return True
    End Function

    ' -------------------------------------------------------------------------------------
    ' Maak collection met te downloaden files
    ' -------------------------------------------------------------------------------------
    Private Function Add_ResponseToCollection(ByVal ComponentenNodeList As XmlNodeList, ByRef Melding As String) As Boolean
        ' Reads every component node into a TFileInfo and stores it under "relative folder|name".
        ' The result is False with a message when the list is Nothing or empty, when a node isn't
        ' an XmlElement, when "grootte" can't convert to Long, or when two nodes give the same
        ' key, since Collection.Add refuses a duplicate key.
        Dim FileInfo As New TFileInfo
        Dim Directory As String = ""
        Dim Key As String = ""
        Dim BaseDir As String = ""

        Try
            ' Kijk of antwoord wel componenten bevat
            If ComponentenNodeList Is Nothing Then
                Melding = "Antwoord server bevat geen te downloaden componenten (ComponentenNodeList Is Nothing)"
                Exit Try
            End If

            If ComponentenNodeList.Count = 0 Then
                Melding = "Antwoord server bevat geen te downloaden componenten (ComponentenNodeList.Count = 0)"
                Exit Try
            End If

            ' Basismap is de systeemmap
            BaseDir = m_SystemDir

            ' Maak collection van componenten, van lokaal opgehaalde componenten-lijst
            m_colServerFiles = New Collection
            ' The loop variable is typed XmlElement, so each node is cast; a comment or text node
            ' in the list raises a cast error that ends in the Catch.
            For Each xmlComponent As XmlElement In ComponentenNodeList
                ClearFileInfo(FileInfo)
                FileInfo.MijDir = ""

                FileInfo.Cd_Module = GetNodeValue(xmlComponent, "code")
                FileInfo.Name = GetNodeValue(xmlComponent, "naam")
                FileInfo.Code = GetNodeValue(xmlComponent, "soort")
                ' GetNodeValue's result is converted implicitly to Long; a non-numeric size throws
                ' and fails the whole step.
                FileInfo.Size = GetNodeValue(xmlComponent, "grootte")
                Directory = (GetNodeValue(xmlComponent, "directory"))
                ' Drops the first five characters, the "\bin\" prefix, so a server directory
                ' "\bin\M01" gives MijDir "M01", matching the relative folder the local scan
                ' builds for ...\Bin\M01\. A directory of five characters or fewer, such as
                ' "\bin", leaves MijDir empty, meaning Bin itself.
                If Len(Directory) > 5 Then
                    FileInfo.MijDir = Mid(Directory, 6)
                End If

                ' Versieinformatie
                Dim xmlVersion As XmlElement
                xmlVersion = xmlComponent.SelectSingleNode("versie")
                FileInfo.VersionMajor = GetNodeValue(xmlVersion, "major")
                FileInfo.VersionMinor = GetNodeValue(xmlVersion, "minor")
                FileInfo.VersionRevision = GetNodeValue(xmlVersion, "revision")
                FileInfo.VersionBuild = GetNodeValue(xmlVersion, "build")

                ' Description comes from the XmlMaatschappijen document; it stays empty when no
                ' document was set or the code isn't found there.
                FileInfo.MijDescr = Get_MijOmschrijving(FileInfo.Cd_Module)

                ' Bestand toevoegen, tenzij het al in de systeemmap staat en directory \bin is
                If Not (File.Exists(BaseDir & FileInfo.Name) And LCase(Directory) = "\bin") Then
                    Key = LCase(FileInfo.MijDir & "|" & FileInfo.Name)
                    ' Key example: MijDir "M01" and name "Calc.DLL" give "m01|calc.dll", the same
                    ' key the local scan produces for ...\Bin\M01\calc.dll.
                    m_colServerFiles.Add(FileInfo, LCase(FileInfo.MijDir & "|" & FileInfo.Name))
                End If
                ' Lets the user interface handle pending messages while long lists are processed.
                Application.DoEvents()
            Next

            Add_ResponseToCollection = True
        Catch ex As Exception
            ' Err.Description carries the text of the exception just caught, which
            ' UpdateComponenten prefixes.
            Melding = Err.Description
        End Try
    End Function

    ' -------------------------------------------------------------------------------------
    ' Maak collection met lokale componenten
    '   -  We gaan uit van een directory-structuur als op de Synchroservercomputer
    '   -  De lokale componenten hebben de timestamp en niet het versienummer om gewist
    '      te kunnen worden als anderzijds de versie-info ontstaat.
    ' -------------------------------------------------------------------------------------
    Private Function Add_ClientFilesToCollection(ByRef Melding As String, Optional ByRef DownloadMap As String = "") As Boolean

        ' Scans BaseDir and all subfolders breadth-first: colFolders acts as a queue whose head is
        ' listed, whose subfolders are appended and which is then removed. Every file gets a
        ' four-part version by rules depending on its kind and is stored in m_colClientFiles, or
        ' in m_colClientDownloadFiles when DownloadMap is given. Any error, such as an unreadable
        ' file, returns False with its description.
        Dim colFolders As New Collection
        Dim strFolder As String
        Dim strRelFolder As String
        Dim strDir As String
        Dim strVersion As String
        ' Schema files whose version comes from GetSchemaVersie and whose Code becomes SCHEMA;
        ' names are uppercased before matching against this list.
        Dim serverFiles() As String = {"AX.XML", "AX.XSD", "DX.XML", "DX.XSD", "KX.XML", "KX.XSD", "LX.XML", "LX.XSD", "OX.XML", "OX.XSD", "RX.XML", "RX.XSD", "SX.XML", "SX.XSD", "TX.XML", "TX.XSD"}
        Dim strVersDate As DateTime
        Dim strVersArray As String()
        Dim In_Base As Boolean
        ' Supplies a checksum-based version through GetCrcFileVersion when a file has no usable
        ' file version.
        Dim Dir_strVersion As CRC32
        Dim FileInfo As New TFileInfo
        Dim BaseDir As String

        Dir_strVersion = New CRC32

        Try
            ' Als de Downloadmap = "" dan is de verzamelmap lokaal anders de map \download\bin
            If DownloadMap = "" Then
                BaseDir = m_ExePath
            Else
                ' Example: ExePath "C:\App\Bin\" and DownloadMap "Download\" give
                ' "C:\App\Download\Bin\".
                BaseDir = Left(m_ExePath, Len(m_ExePath) - 4) & DownloadMap & "Bin\"
            End If

            ' Directorynaam van executable toevoegen aan collection
            colFolders.Add(BaseDir)

            ' loop door alle folders
            In_Base = True
            Dim Folder As String
            Dim RelFolder As String
            ' Only the collection for the current mode is recreated, so scanning the download
            ' folder leaves the list of installed files intact.
            If DownloadMap = "" Then
                m_colClientFiles = New Collection                   ' Maak nieuwe collection aan
            Else
                m_colClientDownloadFiles = New Collection                   ' Maak nieuwe collection aan
            End If
            Do While colFolders.Count > 0
                Folder = colFolders.Item(1)
                ' Kijk eerst of er laatste teken van map een \ is!!!!
                If Right(Folder, 1) <> "\" And Right(Folder, 1) <> "/" Then
                    Folder = Folder & "\"
                End If
                ' Dir$ with vbDirectory lists folders as well as files; the bare Dir$ at the end
                ' of the inner loop continues this same listing.
                strDir = Dir$(Folder & "*.*", vbDirectory)
                Do While strDir <> ""                               ' Scan de subdir
                    ' Entries named "download" in any case are skipped, so the scan never walks
                    ' into a download tree below BaseDir.
                    If strDir <> "." And strDir <> ".." And LCase(strDir) <> "download" Then
                        ' Kijk of we met een directry te maken hebben
                        If (GetAttr(Folder & strDir) And vbDirectory) = vbDirectory Then
                            colFolders.Add(Folder & strDir & "\")       ' ...also to a subfolder collection
                        Else
                            If UCase(Right(strDir, 3)) = "DLL" Or UCase(Right(strDir, 3)) = "OCX" Or UCase(Right(strDir, 3)) = "EXE" Then
                                strVersion = GetFileVersion(Folder & strDir)
                                If strVersion = "0.0.0.0" Then
                                    strVersion = Dir_strVersion.GetCrcFileVersion(Folder & strDir)
                                End If
                                ' Als er geen versiestring is, datum en tijd van het bestand gebruiken
                                If strVersion = "0.0.0.0" Then
                                    ' Timestamp fallback: year, two-digit month, two-digit day,
                                    ' and hour and minute joined, e.g. a file written at 9:05 gets
                                    ' build "0905", which CInt later reads as 905.
                                    ReDim strVersArray(3)
                                    strVersDate = FileDateTime(Folder & strDir)
                                    strVersArray(0) = Year(strVersDate)
                                    strVersArray(1) = Format(Month(strVersDate), "0#")
                                    strVersArray(2) = Format(DateAndTime.Day(strVersDate), "0#")
                                    strVersArray(3) = Format(Hour(strVersDate), "0#") & Format(Minute(strVersDate), "0#")
                                Else
                                    ' Split versionstring into version array
                                    strVersArray = Split(strVersion, ".")
                                End If
                            ElseIf In_Array(UCase(strDir), serverFiles) = True Then
                                strVersArray = Split(GetSchemaVersie(Folder, strDir), ".")
                            ElseIf UCase(Left(strDir, 6)) = "RENTE_" And UCase(Right(strDir, 4)) = ".XML" Then
                                strVersArray = Split(GetRenteboxVersie(Folder, strDir), ".")
                            Else
                                '.net bestandsversienummer is niet te gebruiken!!!
                                '---------------------------------------------------
                                strVersion = Dir_strVersion.GetCrcFileVersion(Folder & strDir)
                                ' If the not going to have a versionstring...
                                If strVersion = "0.0.0.0" Then
                                    ReDim strVersArray(3)
                                    strVersDate = FileDateTime(Folder & strDir)
                                    strVersArray(0) = Year(strVersDate)
                                    strVersArray(1) = Format(Month(strVersDate), "0#")
                                    strVersArray(2) = Format(DateAndTime.Day(strVersDate), "0#")
                                    strVersArray(3) = Format(Hour(strVersDate), "0#") & Format(Minute(strVersDate), "0#")
                                Else
                                    ' Split versionstring into version array
                                    strVersArray = Split(strVersion, ".")
                                End If
                            End If

                            ' Relative folder, compared without regard to case: BaseDir
                            ' "C:\App\Bin\" with Folder "C:\App\Bin\M01\Sub\" gives "M01\Sub";
                            ' files in BaseDir itself give "".
                            If LCase(Left(Folder, Len(BaseDir))) = LCase(BaseDir) Then
                                strRelFolder = Right(Folder, Len(Folder) - Len(BaseDir))
                                If Right(strRelFolder, 1) = "\" Then strRelFolder = Left(strRelFolder, Len(strRelFolder) - 1)
                            Else
                                strRelFolder = ""
                            End If

                            ' Voeg fileinformatie toe aan collection
                            FileInfo.Name = strDir
                            ' Missing version parts become "0": a version "3.1" gives major 3,
                            ' minor 1, revision 0 and build 0.
                            If UBound(strVersArray) > -1 Then FileInfo.VersionMajor = strVersArray(0) Else FileInfo.VersionMajor = "0"
                            If UBound(strVersArray) > 0 Then FileInfo.VersionMinor = strVersArray(1) Else FileInfo.VersionMinor = "0"
                            If UBound(strVersArray) > 1 Then FileInfo.VersionRevision = strVersArray(2) Else FileInfo.VersionRevision = "0"
                            If UBound(strVersArray) > 2 Then FileInfo.VersionBuild = strVersArray(3) Else FileInfo.VersionBuild = "0"

                            FileInfo.Size = FileLen(Folder & strDir)
                            ' info van DLL is vlgs de serveronderdelen!!
                            If In_Array(UCase(strDir), serverFiles) Then
                                FileInfo.Code = "SCHEMA"
                            Else
                                FileInfo.Code = "CONTROL"
                            End If
                            FileInfo.MijDir = strRelFolder
                            ' Keeps only the first folder below BaseDir: "M01\Sub\" gives "M01",
                            ' while files in BaseDir get an empty module code.
                            FileInfo.Cd_Module = Right(Folder, Len(Folder) - Len(BaseDir))
                            If FileInfo.Cd_Module <> "" Then
                                FileInfo.Cd_Module = Left(FileInfo.Cd_Module, InStr(FileInfo.Cd_Module, "\") - 1)
                            Else
                                FileInfo.Cd_Module = ""
                            End If
                            If DownloadMap = "" Then
                                ' Key form "relative folder|name", lowercased, e.g.
                                ' "m01\sub|calc.dll".
                                m_colClientFiles.Add(FileInfo, LCase(FileInfo.MijDir & "|" & strDir))           ' Voeg bestand toe aan filelist
                            Else
                                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.MijDir & "|" & strDir))   ' Voeg bestand toe aan filelist
                            End If
                        End If
                    End If
                    strDir = Dir$                                   ' Volgende bestand
                    Application.DoEvents()
                Loop
                ' Dequeues the folder just listed; the outer loop ends once no queued subfolder
                ' remains.
                colFolders.Remove(1)                                ' Verwijder basedirectory van te scannen directories
                In_Base = False
            Loop
            Add_ClientFilesToCollection = True
        Catch ex As Exception
            Melding = Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Adds one DATABASE entry for each of eight fixed database files, keyed "|name.mdb" with an
    ''' empty folder, the same key Build_CollectionToDownload derives for server .md_ files. Locally
    ''' every database is added, even when its version can't be read. In download mode a database is
    ''' added only if its file exists. Each block ends at a label where the next begins, so a
    ''' missing file skips only its own entry. Add_ClientFilesToCollection must have run for the
    ''' same mode first, since it creates the target collection.
    ''' </summary>
    Private Function Add_ClientDatabasesToCollection(ByRef Melding As String, Optional ByRef DownloadMap As String = "") As Boolean
        Dim FileInfo As New TFileInfo
        Dim DataDir As String
        Dim Versie() As String

        ' Parent of ExePath, then DownloadMap, then "Data": "C:\App\Bin\" gives "C:\App\Data"
        ' locally or "C:\App\Download\Data"; without a trailing backslash three characters are cut
        ' instead of four.
        If Right(m_ExePath, 1) = "\" Then
            DataDir = Left(m_ExePath, Len(m_ExePath) - 4) & DownloadMap & "Data"
        Else
            DataDir = Left(m_ExePath, Len(m_ExePath) - 3) & DownloadMap & "Data"
        End If

        Try
            ' Adviezen
            '----------------------
            ClearFileInfo(FileInfo)
            FileInfo.Code = "DATABASE"
            FileInfo.Name = "Adviezen.mdb"
            FileInfo.Size = 0
            If DownloadMap = "" Then
                ' Only provider "MSACC" reads the Access file; anything else reads the version
                ' from the SQL Server database.
                If m_DatabaseProvider = "MSACC" Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnAdviezen), ".")
                Else
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnSqlAdviezen), ".")
                End If
            Else
                ' In the download folder Adviezen and Rentekorting are looked for with the .md_
                ' extension and the others as .mdb; GetDatabaseVersie opens the same names.
                If File.Exists(DataDir & "\Adviezen.md_") Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnAdviezen, DownloadMap), ".")
                Else
                    GoTo Adviezen_klaar
                End If
            End If
            If UBound(Versie) > -1 Then FileInfo.VersionMajor = Versie(0) Else FileInfo.VersionMajor = "0"
            If UBound(Versie) > 0 Then FileInfo.VersionMinor = Versie(1) Else FileInfo.VersionMinor = "0"
            If UBound(Versie) > 1 Then FileInfo.VersionRevision = Versie(2) Else FileInfo.VersionRevision = "0"
            If UBound(Versie) > 2 Then FileInfo.VersionBuild = Versie(3) Else FileInfo.VersionBuild = "0"
            FileInfo.Cd_Module = ""
            If DownloadMap = "" Then
                ' Key "|adviezen.mdb", whatever the provider or folder.
                m_colClientFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Adviezen.mdb"))           ' Voeg bestand toe aan filelist
            Else
                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Adviezen.mdb"))   ' Voeg bestand toe aan filelist
            End If


Adviezen_klaar:
            ' Tabellen
            '--------------
            ClearFileInfo(FileInfo)
            FileInfo.Code = "DATABASE"
            FileInfo.Name = "Tabellen.mdb"
            FileInfo.Size = 0
            If DownloadMap = "" Then
                Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnTabellen), ".")
            Else
                If File.Exists(DataDir & "\Tabellen.mdb") Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnTabellen, DownloadMap), ".")
                Else
                    GoTo Tabellen_klaar
                End If
            End If
            '--------------
            If UBound(Versie) > -1 Then FileInfo.VersionMajor = Versie(0) Else FileInfo.VersionMajor = "0"
            If UBound(Versie) > 0 Then FileInfo.VersionMinor = Versie(1) Else FileInfo.VersionMinor = "0"
            If UBound(Versie) > 1 Then FileInfo.VersionRevision = Versie(2) Else FileInfo.VersionRevision = "0"
            If UBound(Versie) > 2 Then FileInfo.VersionBuild = Versie(3) Else FileInfo.VersionBuild = "0"
            FileInfo.Cd_Module = ""
            If DownloadMap = "" Then
                m_colClientFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Tabellen.mdb"))           ' Voeg bestand toe aan filelist
            Else
                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Tabellen.mdb"))   ' Voeg bestand toe aan filelist
            End If

Tabellen_klaar:
            ' Tarieven
            '----------------------
            ClearFileInfo(FileInfo)
            FileInfo.Code = "DATABASE"
            FileInfo.Name = "Tarieven.mdb"
            FileInfo.Size = 0
            If DownloadMap = "" Then
                Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnTarieven), ".")
            Else
                If File.Exists(DataDir & "\Tarieven.mdb") Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnTarieven, DownloadMap), ".")
                Else
                    GoTo Tarieven_klaar
                End If
            End If
            If UBound(Versie) > -1 Then FileInfo.VersionMajor = Versie(0) Else FileInfo.VersionMajor = "0"
            If UBound(Versie) > 0 Then FileInfo.VersionMinor = Versie(1) Else FileInfo.VersionMinor = "0"
            If UBound(Versie) > 1 Then FileInfo.VersionRevision = Versie(2) Else FileInfo.VersionRevision = "0"
            If UBound(Versie) > 2 Then FileInfo.VersionBuild = Versie(3) Else FileInfo.VersionBuild = "0"
            FileInfo.Cd_Module = ""
            If DownloadMap = "" Then
                m_colClientFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Tarieven.mdb"))           ' Voeg bestand toe aan filelist
            Else
                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Tarieven.mdb"))   ' Voeg bestand toe aan filelist
            End If

Tarieven_klaar:
            ' Rente
            '----------------------
            ClearFileInfo(FileInfo)
            FileInfo.Code = "DATABASE"
            FileInfo.Name = "Rente.mdb"
            FileInfo.Size = 0
            If DownloadMap = "" Then
                Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnRente), ".")
            Else
                If File.Exists(DataDir & "\Rente.mdb") Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnRente, DownloadMap), ".")
                Else
                    GoTo Rente_klaar
                End If
            End If
            If UBound(Versie) > -1 Then FileInfo.VersionMajor = Versie(0) Else FileInfo.VersionMajor = "0"
            If UBound(Versie) > 0 Then FileInfo.VersionMinor = Versie(1) Else FileInfo.VersionMinor = "0"
            If UBound(Versie) > 1 Then FileInfo.VersionRevision = Versie(2) Else FileInfo.VersionRevision = "0"
            If UBound(Versie) > 2 Then FileInfo.VersionBuild = Versie(3) Else FileInfo.VersionBuild = "0"
            FileInfo.Cd_Module = ""
            If DownloadMap = "" Then
                m_colClientFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Rente.mdb"))           ' Voeg bestand toe aan filelist
            Else
                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Rente.mdb"))   ' Voeg bestand toe aan filelist
            End If

Rente_klaar:
            ' Rentekorting
            '----------------------
            ClearFileInfo(FileInfo)
            FileInfo.Code = "DATABASE"
            FileInfo.Name = "Rentekorting.mdb"
            FileInfo.Size = 0
            If DownloadMap = "" Then
                Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnRentekorting), ".")
            Else

                If File.Exists(DataDir & "\Rentekorting.md_") Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnRentekorting, DownloadMap), ".")
                Else
                    GoTo Rentekorting_klaar
                End If
            End If
            If UBound(Versie) > -1 Then FileInfo.VersionMajor = Versie(0) Else FileInfo.VersionMajor = "0"
            If UBound(Versie) > 0 Then FileInfo.VersionMinor = Versie(1) Else FileInfo.VersionMinor = "0"
            If UBound(Versie) > 1 Then FileInfo.VersionRevision = Versie(2) Else FileInfo.VersionRevision = "0"
            If UBound(Versie) > 2 Then FileInfo.VersionBuild = Versie(3) Else FileInfo.VersionBuild = "0"
            FileInfo.Cd_Module = ""
            If DownloadMap = "" Then
                m_colClientFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Rentekorting.mdb"))           ' Voeg bestand toe aan filelist
            Else
                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Rentekorting.mdb"))   ' Voeg bestand toe aan filelist
            End If


Rentekorting_klaar:
            ' Voorwaardenbox
            '----------------------
            ClearFileInfo(FileInfo)
            FileInfo.Code = "DATABASE"
            FileInfo.Name = "Voorwaardenbox.mdb"
            FileInfo.Size = 0
            If DownloadMap = "" Then
                Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnVoorwaardenbox), ".")
            Else

                If File.Exists(DataDir & "\Voorwaardenbox.mdb") Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnVoorwaardenbox, DownloadMap), ".")
                Else
                    GoTo Voorwaardenbox_klaar
                End If
            End If
            If UBound(Versie) > -1 Then FileInfo.VersionMajor = Versie(0) Else FileInfo.VersionMajor = "0"
            If UBound(Versie) > 0 Then FileInfo.VersionMinor = Versie(1) Else FileInfo.VersionMinor = "0"
            If UBound(Versie) > 1 Then FileInfo.VersionRevision = Versie(2) Else FileInfo.VersionRevision = "0"
            If UBound(Versie) > 2 Then FileInfo.VersionBuild = Versie(3) Else FileInfo.VersionBuild = "0"
            FileInfo.Cd_Module = ""
            If DownloadMap = "" Then
                m_colClientFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Voorwaardenbox.mdb"))           ' Voeg bestand toe aan filelist
            Else
                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Voorwaardenbox.mdb"))   ' Voeg bestand toe aan filelist
            End If

Voorwaardenbox_klaar:
            ' Kredietrentes
            '----------------------
            ClearFileInfo(FileInfo)
            FileInfo.Code = "DATABASE"
            FileInfo.Name = "Kredietrentes.mdb"
            FileInfo.Size = 0
            If DownloadMap = "" Then
                Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnKredietrentes), ".")
            Else

                If File.Exists(DataDir & "\Kredietrentes.mdb") Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnKredietrentes, DownloadMap), ".")
                Else
                    GoTo Kredietrentes_klaar
                End If
            End If
            If UBound(Versie) > -1 Then FileInfo.VersionMajor = Versie(0) Else FileInfo.VersionMajor = "0"
            If UBound(Versie) > 0 Then FileInfo.VersionMinor = Versie(1) Else FileInfo.VersionMinor = "0"
            If UBound(Versie) > 1 Then FileInfo.VersionRevision = Versie(2) Else FileInfo.VersionRevision = "0"
            If UBound(Versie) > 2 Then FileInfo.VersionBuild = Versie(3) Else FileInfo.VersionBuild = "0"
            FileInfo.Cd_Module = ""
            If DownloadMap = "" Then
                m_colClientFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Kredietrentes.mdb"))           ' Voeg bestand toe aan filelist
            Else
                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Kredietrentes.mdb"))   ' Voeg bestand toe aan filelist
            End If

Kredietrentes_klaar:
            ' Rentebox
            '----------------------
            ClearFileInfo(FileInfo)
            FileInfo.Code = "DATABASE"
            FileInfo.Name = "Rentebox.mdb"
            FileInfo.Size = 0
            If DownloadMap = "" Then
                Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnRentebox), ".")
            Else

                If File.Exists(DataDir & "\Rentebox.mdb") Then
                    Versie = Split(GetDatabaseVersie(ENUM_Databasenaam.E_dnRentebox, DownloadMap), ".")
                Else
                    GoTo Rentebox_klaar
                End If
            End If
            If UBound(Versie) > -1 Then FileInfo.VersionMajor = Versie(0) Else FileInfo.VersionMajor = "0"
            If UBound(Versie) > 0 Then FileInfo.VersionMinor = Versie(1) Else FileInfo.VersionMinor = "0"
            If UBound(Versie) > 1 Then FileInfo.VersionRevision = Versie(2) Else FileInfo.VersionRevision = "0"
            If UBound(Versie) > 2 Then FileInfo.VersionBuild = Versie(3) Else FileInfo.VersionBuild = "0"
            FileInfo.Cd_Module = ""
            If DownloadMap = "" Then
                m_colClientFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Rentebox.mdb"))           ' Voeg bestand toe aan filelist
            Else
                m_colClientDownloadFiles.Add(FileInfo, LCase(FileInfo.Cd_Module & "|Rentebox.mdb"))   ' Voeg bestand toe aan filelist
            End If

Rentebox_klaar:
            ' Reached after the last block whether or not the download folder held any of the
            ' databases.
            Add_ClientDatabasesToCollection = True

        Catch ex As Exception
            Melding = Err.Description
        End Try

    End Function

    ' -------------------------------------------------------------------------------------
    ' Vergelijk collection met te downloaden files met Lokale files
    ' -------------------------------------------------------------------------------------
    Private Function Build_CollectionToDownload(ByRef Om_Melding As String) As Boolean
        ' Marks each server file for download and clears that mark only when CompareFiles finds an
        ' equal local copy. When both the installed folder and the download folder hold the file,
        ' the download folder's result decides, so an already downloaded current copy isn't
        ' fetched again. If VelneVan.exe needs downloading, the list is emptied to hold only that
        ' file and the method returns at once with In_VelneVan True.
        Dim Download As Boolean
        Dim Key As String
        Dim ServerFile As TFileInfo
        Dim ClientFile As TFileInfo

        Try
            ' Structuur bouwen voor de te downloaden files
            m_colDownloadFiles = New Collection
            m_In_VelneVan = False

            For Each ServerFile In m_colServerFiles
                System.Windows.Forms.Application.DoEvents()
                ' Stel standaard in dat een bestand gedownload moet worden
                Download = True

                ' Bepaal de sleutel; een .md_-bestand wordt vergeleken met de .mdb
                If LCase(Right(ServerFile.Name, 4)) = ".md_" Then
                    ' Example: "Adviezen.md_" gives "|adviezen.mdb", the key of the database
                    ' entry, whatever MijDir the server sent.
                    Key = "|" & Replace(LCase(ServerFile.Name), ".md_", ".mdb", 1, -1, vbBinaryCompare)
                Else
                    Key = LCase(ServerFile.MijDir & "|" & ServerFile.Name)
                End If

                ' Vergelijk "buildnr" met file op lokale schijf
                If m_colClientFiles.Contains(Key) Then
                    ' CompareFiles returns True when the versions count as equal; on an exception
                    ' it returns False, so a failed comparison leads to a download.
                    Download = Not CompareFiles(ServerFile, m_colClientFiles.Item(Key), False, Om_Melding)
                End If
                If m_colClientDownloadFiles.Contains(Key) Then
                    Download = Not CompareFiles(ServerFile, m_colClientDownloadFiles.Item(Key), True, Om_Melding)
                End If

                If Download = True Then
                    ' Reset for every file to download, so the flag is True only when the loop
                    ' stops at VelneVan.exe.
                    m_In_VelneVan = False
                    ' Compared without regard to case.
                    If UCase(ServerFile.Name) = UCase("VelneVan.exe") Then
                        ' Alleen VelneVan.exe downloaden, zodat eerst de updater zelf bijgewerkt wordt
                        m_colDownloadFiles.Clear()
                        m_colDownloadFiles.Add(ServerFile, Key)
                        m_In_VelneVan = True
                        Build_CollectionToDownload = True
                        Exit Try
                    End If

                    m_colDownloadFiles.Add(ServerFile, Key)
                    ' Only files actually queued add their server-reported size.
                    m_TotalDownloadsize += ServerFile.Size
                End If
            Next
            Build_CollectionToDownload = True
        Catch ex As Exception
            Om_Melding = Err.Description
        End Try

    End Function

    ' --------------------------------------------------------------------------------
    ' Vergelijk client-versie met server-versie
    ' --------------------------------------------------------------------------------
    Private Function CompareFiles(ByRef ServerFile As TFileInfo, ByRef ClientFile As TFileInfo, ByRef In_DownloadMap As Boolean, ByRef Om_Melding As String) As Boolean
        ' Returns True when server and client entries count as the same version. Names must match
        ' case-insensitively, except for server .md_ files whose client twin is .mdb; major, minor
        ' and revision must be equal as integers. The build must be equal for .dll, .ocx, .exe and
        ' .md_ files, schema files, rente_*.xml and rentebox.mdb, while other files tolerate a
        ' difference of one. A conversion error, e.g. CInt of an empty or non-numeric part, is
        ' appended to Om_Melding as a "- " line and yields False.
        Dim crcFileVersion As String
        Dim Folder As String
        Dim Verschil As Boolean

        Dim Dir_strVersion As CRC32
        Dim ProcessArray() As String = {".dll", ".ocx", ".exe", ".md_"}
        Dim serverFiles() As String = {"AX.XML", "AX.XSD", "DX.XML", "DX.XSD", "KX.XML", "KX.XSD", "LX.XML", "LX.XSD", "OX.XML", "OX.XSD", "RX.XML", "RX.XSD", "SX.XML", "SX.XSD", "TX.XML", "TX.XSD"}
        Dir_strVersion = New CRC32

        Try
            '
            ' Vergelijken
            '-------------
            If In_DownloadMap = True Then
                ' Same path rule as the download scan: "C:\App\Bin\" gives "C:\App\Download\Bin\".
                Folder = Left(m_ExePath, Len(m_ExePath) - 4) & "Download\Bin\"
            Else
                Folder = m_ExePath
            End If
            If ClientFile.MijDir Is Nothing = False Then
                crcFileVersion = GetFileVersion(Folder & ClientFile.MijDir & "\" & ClientFile.Name)
                If crcFileVersion = "0.0.0.0" Then
                    crcFileVersion = Dir_strVersion.GetCrcFileVersion(Folder & ClientFile.MijDir & "\" & ClientFile.Name)
                End If


                ' When builds differ by exactly 100, the client build is shifted to match: server
                ' 250 against client 150 (client above 102) raises it to 250, and server 150
                ' against client 250 lowers it to 150. When server and client builds add up to
                ' 101, the client build is raised by 101.
                If CInt(ServerFile.VersionBuild) <> CInt(ClientFile.VersionBuild) Then
                    ' Buildnummers kunnen per 100 verschillen.
                    ' Als de clientversie kleiner is dan een versie van de cd
                    ' Dan moet dit een update doorgevoerd worden
                    If ((CInt(ServerFile.VersionBuild) - CInt(ClientFile.VersionBuild)) = 100) And (CDbl(ClientFile.VersionBuild) > 102) And (crcFileVersion = "0.0.0.0") Then
                        ClientFile.VersionBuild = CType(CDbl(ClientFile.VersionBuild) + 100, String)
                    ElseIf (CInt(ServerFile.VersionBuild) + CInt(ClientFile.VersionBuild) = 101) And (crcFileVersion = "0.0.0.0") Then
                        ClientFile.VersionBuild = CType(CDbl(ClientFile.VersionBuild) + 101, String)
                    'Transferred the 100's both ways
                    ElseIf (CInt(ServerFile.VersionBuild) - CInt(ClientFile.VersionBuild) = -100) And (crcFileVersion = "0.0.0.0") Then
                        ClientFile.VersionBuild = CType(CDbl(ClientFile.VersionBuild) - 100, String)
                    End If
                End If

            End If

            Verschil = False
            ' Meervoudige vergelijking
            '-------------------------------
            If Verschil = False Then Verschil = (LCase(ServerFile.Name) <> LCase(ClientFile.Name)) And (LCase(Right(ServerFile.Name, 4)) <> ".md_")
            If Verschil = False Then Verschil = CInt(ServerFile.VersionMajor) <> CInt(ClientFile.VersionMajor)
            If Verschil = False Then Verschil = CInt(ServerFile.VersionMinor) <> CInt(ClientFile.VersionMinor)
            If Verschil = False Then Verschil = CInt(ServerFile.VersionRevision) <> CInt(ClientFile.VersionRevision)
            If Verschil = False Then
                ' These kinds need an exact build match; file names are lowercased or uppercased
                ' to match the lists.
                If In_Array(LCase(Right(ServerFile.Name, 4)), ProcessArray) Or In_Array(UCase(ServerFile.Name), serverFiles) Or (LCase(Left(ServerFile.Name, 6)) = "rente_" And LCase(Right(ServerFile.Name, 4)) = ".xml") Or LCase(ServerFile.Name) = "rentebox.mdb" Then
                    Verschil = CInt(ServerFile.VersionBuild) <> CInt(ClientFile.VersionBuild)
                Else
                    ' Other files allow a build difference of one: server 12 against client 13
                    ' gives Abs(-1) = 1, no difference, while 12 against 14 is one.
                    Verschil = Abs(CInt(ServerFile.VersionBuild) - CInt(ClientFile.VersionBuild)) > 1
                End If
            End If

            ' Resultaat
            CompareFiles = Not Verschil
        Catch ex As Exception
            ' Collects errors over several calls, one "- " line each, instead of replacing earlier
            ' text.
            Om_Melding += "- " & Err.Description & vbCrLf
        End Try

    End Function

    ' -------------------------------------------------------------------------------------
    ' Geef de versie van de component
    ' -------------------------------------------------------------------------------------
    Private Function GetDatabaseVersie(ByVal Databasenaam As ENUM_Databasenaam, Optional ByVal Downloadmap As String = "") As String
        ' Returns one database's version string. Locally Adviezen comes from AdviezenDataDir (or
        ' SQL Server) and the rest from DataDir; in download mode all come from the download data
        ' folder built by the same rule as in Add_ClientDatabasesToCollection. Rente keeps its
        ' version in table Versie_DB, the others in Versie. The result is "" for E_dnOnbekend, and
        ' in download mode also for E_dnSqlAdviezen.
        Dim DataDir As String = ""
        GetDatabaseVersie = ""
        If Downloadmap = "" Then
            ' Haal huidige databaseversie op.
            Select Case Databasenaam
                Case ENUM_Databasenaam.E_dnAdviezen
                    GetDatabaseVersie = Get_Versie("Versie", "Adviezen.mdb", m_AdviezenDataDir)
                Case ENUM_Databasenaam.E_dnTabellen
                    GetDatabaseVersie = Get_Versie("Versie", "Tabellen.mdb", m_DataDir)
                Case ENUM_Databasenaam.E_dnTarieven
                    GetDatabaseVersie = Get_Versie("Versie", "Tarieven.mdb", m_DataDir)
                Case ENUM_Databasenaam.E_dnRente
                    GetDatabaseVersie = Get_Versie("Versie_DB", "Rente.mdb", m_DataDir)
                Case ENUM_Databasenaam.E_dnRentekorting
                    GetDatabaseVersie = Get_Versie("Versie", "Rentekorting.mdb", m_DataDir)
                Case ENUM_Databasenaam.E_dnVoorwaardenbox
                    GetDatabaseVersie = Get_Versie("Versie", "Voorwaardenbox.mdb", m_DataDir)
                Case ENUM_Databasenaam.E_dnKredietrentes
                    GetDatabaseVersie = Get_Versie("Versie", "Kredietrentes.mdb", m_DataDir)
                Case ENUM_Databasenaam.E_dnRentebox
                    GetDatabaseVersie = Get_Versie("Versie", "Rentebox.mdb", m_DataDir)
                Case ENUM_Databasenaam.E_dnSqlAdviezen
                    ' Get_SqlVersie has no Catch, so its connection or query errors reach the
                    ' calling Try.
                    GetDatabaseVersie = Get_SqlVersie()
            End Select
        Else
            If Right(m_ExePath, 1) = "\" Then
                ' "C:\App\Bin\" with "Download\" gives "C:\App\Download\Data"; Get_Versie adds the
                ' backslash before the file name.
                DataDir = Left(m_ExePath, Len(m_ExePath) - 4) & Downloadmap & "Data"
            Else
                DataDir = Left(m_ExePath, Len(m_ExePath) - 3) & Downloadmap & "Data"
            End If
            Select Case Databasenaam
                Case ENUM_Databasenaam.E_dnAdviezen
                    GetDatabaseVersie = Get_Versie("Versie", "Adviezen.md_", DataDir)
                Case ENUM_Databasenaam.E_dnTabellen
                    GetDatabaseVersie = Get_Versie("Versie", "Tabellen.mdb", DataDir)
                Case ENUM_Databasenaam.E_dnTarieven
                    GetDatabaseVersie = Get_Versie("Versie", "Tarieven.mdb", DataDir)
                Case ENUM_Databasenaam.E_dnRente
                    GetDatabaseVersie = Get_Versie("Versie_DB", "Rente.mdb", DataDir)
                Case ENUM_Databasenaam.E_dnRentekorting
                    GetDatabaseVersie = Get_Versie("Versie", "Rentekorting.md_", DataDir)
                Case ENUM_Databasenaam.E_dnVoorwaardenbox
                    GetDatabaseVersie = Get_Versie("Versie", "Voorwaardenbox.mdb", DataDir)
                Case ENUM_Databasenaam.E_dnKredietrentes
                    GetDatabaseVersie = Get_Versie("Versie", "Kredietrentes.mdb", DataDir)
                Case ENUM_Databasenaam.E_dnRentebox
                    GetDatabaseVersie = Get_Versie("Versie", "Rentebox.mdb", DataDir)
            End Select
        End If

    End Function

    Private Function Get_Versie(ByVal Table As String, ByVal DataName As String, ByVal DataDir As String) As String
        Dim Reader As Data.OleDb.OleDbDataReader
        Dim DbCommand As Data.OleDb.OleDbCommand
        Dim Sql As String

        Try
            Get_Versie = "0.0.0.0"

            ' Open database (per tabel??)
            ' Tabel ontkoppelen, databse openen, versie ophalen, database sluiten
            ' Haal huidige versie op
            m_DbTabel = New OleDb.OleDbConnection
            m_DbTabel.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DataDir & "\" & DataName & ";Jet OLEDB:Database Password=" & DB_DATBASEPW
            m_DbTabel.Open()
            Sql = "SELECT Ver_Nr FROM " & Table
            DbCommand = New OleDb.OleDbCommand(Sql, m_DbTabel)
            Reader = DbCommand.ExecuteReader
            While Reader.Read
                ' The field is converted implicitly to String; with several rows the last one
                ' wins.
                Get_Versie = Reader.Item("Ver_Nr")
            End While
            DbCommand.Connection.Close()
            m_DbTabel.Close()

        Catch ex As Exception
            Get_Versie = "0.0.0.0"
            If m_DbTabel IsNot Nothing Then m_DbTabel.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads Ver_Nr from table VERSIE in the SQL Server database named by DatabaseName on
    ''' SqlServerName. It returns "" when the table has no rows, and the last row's value otherwise.
    ''' There is no Catch, so errors reach the caller, while Finally still closes the connection.
    ''' </summary>
    Private Function Get_SqlVersie() As String
        Dim Reader As Data.SqlClient.SqlDataReader
        Dim DbCommand As Data.SqlClient.SqlCommand
        Dim Sql As String
        Dim SqlConnection As New Data.SqlClient.SqlConnection

        Get_SqlVersie = ""
        ' IIf picks the credentials part by In_WindowsAuthenticatie; catalog and server names
        ' follow from the properties.
        SqlConnection.ConnectionString = IIf(m_In_WindowsAuthenticatie, "Integrated Security=SSPI;", "Persist Security Info=True;Password=<SQL_PASSWORD>;User ID=welrivia_sql;") & "Initial Catalog=" & m_DatabaseName & ";Data Source=" & m_SqlServerName
        Try
            SqlConnection.Open()

            Sql = "SELECT * FROM VERSIE"
            DbCommand = New Data.SqlClient.SqlCommand(Sql, SqlConnection)
            Reader = DbCommand.ExecuteReader

            While Reader.Read()
                Get_SqlVersie = Reader.Item("Ver_Nr")
            End While
        Finally
            ' Sluiten database
            SqlConnection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Assigns an empty string to each text field and 0 to Size of the TFileInfo it receives by
    ''' value.
    ''' </summary>
    Private Sub ClearFileInfo(ByVal FileInfo As TFileInfo)
        '----------------------------------------------
        ' Init FileInfo
        ' ---------------------------------------------
        FileInfo.Code = ""
        FileInfo.Cd_Module = ""
        FileInfo.Name = ""
        FileInfo.Size = 0
        FileInfo.VersionMajor = ""
        FileInfo.VersionMinor = ""
        FileInfo.VersionRevision = ""
        FileInfo.VersionBuild = ""
        FileInfo.MijDir = ""
        FileInfo.MijDescr = ""
    End Sub

    ''' <summary>
    ''' Returns the "naam" child of the module element whose code attribute equals Cd_Mij. The
    ''' document's root must be "modules", and the // path then searches the whole document. The
    ''' result is "" when the code is empty, no document was set, the root differs, or no module
    ''' matches.
    ''' </summary>
    Private Function Get_MijOmschrijving(ByVal Cd_Mij As String) As String
        '-----------------------------------------------------------------------------
        ' Leest mijomschrijving uit configuratie
        '-----------------------------------------------------------------------------
        Dim xmlMaatschappij As XmlElement
        Dim xmlMaatschappijen As XmlElement

        Get_MijOmschrijving = ""
        If Cd_Mij <> "" And m_XmlMaatschappijen Is Nothing = False Then
            xmlMaatschappijen = m_XmlMaatschappijen.SelectSingleNode("modules")
            If xmlMaatschappijen Is Nothing = False Then
                ' Als gevonden, dan omschrijving ophalen
                xmlMaatschappij = xmlMaatschappijen.SelectSingleNode("//module[@code='" & Cd_Mij & "']")
                If xmlMaatschappij Is Nothing = False Then Get_MijOmschrijving = GetNodeValue(xmlMaatschappij, "naam")
            End If
        End If
    End Function

#Region "Properties....."

    ''' <summary>
    ''' Optional; without it every server component gets an empty MijDescr.
    ''' </summary>
    WriteOnly Property XmlMaatschappijen() As XmlDocument
        ' -------------------------------------------------------------------------------------
        ' XML document met actuele maatschappijen
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As XmlDocument)
            m_XmlMaatschappijen = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing before the first build; after UpdateComponenten it holds TFileInfo values keyed like
    ''' the server list.
    ''' </summary>
    ReadOnly Property CollectionToDownload() As Collection
        ' -------------------------------------------------------------------------------------
        ' Collection met te downloaden bestanden
        ' -------------------------------------------------------------------------------------
        Get
            Return m_colDownloadFiles
        End Get
    End Property

    ''' <summary>
    ''' Each read rescans the download Bin and Data folders and rebuilds the download list against
    ''' the server and client lists already loaded, so UpdateComponenten must have run first. Error
    ''' texts are dropped because an empty string goes in as message. The result lists what still
    ''' differs after downloading, and it also replaces what CollectionToDownload returns, since
    ''' both use m_colDownloadFiles.
    ''' </summary>
    ReadOnly Property DownloadedFiles() As Collection
        ' -------------------------------------------------------------------------------------
        ' Collection met te downloaden bestanden
        ' -------------------------------------------------------------------------------------
        Get
            Add_ClientFilesToCollection("", "Download\")      ' Alle bestanden die gedownload worden 
            Add_ClientDatabasesToCollection("", "Download\")      ' Alle bestanden die gedownload worden 
            Build_CollectionToDownload("")
            Return m_colDownloadFiles
        End Get
    End Property

    ''' <summary>
    ''' Used with a trailing backslash and a four-character last segment, e.g. "C:\App\Bin\"; parent
    ''' paths are formed by cutting four characters.
    ''' </summary>
    WriteOnly Property ExePath() As String
        ' -------------------------------------------------------------------------------------
        ' Executabledir van de applicatie
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As String)
            m_ExePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Joined directly with file names, so it needs a trailing backslash.
    ''' </summary>
    WriteOnly Property SystemDir() As String
        ' -------------------------------------------------------------------------------------
        ' Systeemmap
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As String)
            m_SystemDir = Value
        End Set
    End Property

    ''' <summary>
    ''' Get_Versie adds the backslash before the file name, so it's given without one.
    ''' </summary>
    WriteOnly Property DataDir() As String
        ' -------------------------------------------------------------------------------------
        ' Datamap van de applicatie
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As String)
            m_DataDir = Value
        End Set
    End Property

    ''' <summary>
    ''' Used only for the local Adviezen.mdb when the provider is "MSACC".
    ''' </summary>
    WriteOnly Property AdviezenDataDir() As String
        ' -------------------------------------------------------------------------------------
        ' Datamap van de adviezen-database
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As String)
            m_AdviezenDataDir = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the exact value "MSACC" selects the Access file for Adviezen.
    ''' </summary>
    WriteOnly Property DatabaseProvider() As String
        ' -------------------------------------------------------------------------------------
        ' Provider van de databases (MSACC of SQLOLEDB)
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As String)
            m_DatabaseProvider = Value
        End Set
    End Property

    ''' <summary>
    ''' Used only by Get_SqlVersie as the data source.
    ''' </summary>
    WriteOnly Property SqlServerName() As String
        ' -------------------------------------------------------------------------------------
        ' Naam van SQL server
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As String)
            m_SqlServerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Used only by Get_SqlVersie as the initial catalog.
    ''' </summary>
    WriteOnly Property DatabaseName() As String
        ' -------------------------------------------------------------------------------------
        ' Naam van de database
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As String)
            m_DatabaseName = Value
        End Set
    End Property

    ''' <summary>
    ''' True selects SSPI sign-in in Get_SqlVersie, False the fixed SQL login.
    ''' </summary>
    WriteOnly Property In_WindowsAuthenticatie() As Boolean
        ' -------------------------------------------------------------------------------------
        ' Type SQL security, True = Windows, False = SQL server
        ' -------------------------------------------------------------------------------------
        Set(ByVal Value As Boolean)
            m_In_WindowsAuthenticatie = Value
        End Set
    End Property

    ''' <summary>
    ''' True only when the last build stopped at VelneVan.exe, whose single entry is then the whole
    ''' download list.
    ''' </summary>
    ReadOnly Property In_VelneVan() As Boolean
        ' -------------------------------------------------------------------------------------
        ' Geeft aan of we de VelneVan moeten gaan updaten
        ' -------------------------------------------------------------------------------------
        Get
            Return m_In_VelneVan
        End Get
    End Property

#End Region

End Class
