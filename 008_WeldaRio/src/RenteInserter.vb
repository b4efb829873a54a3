' Imports a rate XML file into a Jet database, with one set of tables per company code.
' InsertRenteXml checks the file name and catches every error. InsertRbRente opens the shared
' _RenteConnection field and walks each maatschappij element. A chain of Read methods (labels,
' hypotheek, rente, renteperiode, executie or marktwaarde) passes the codes collected so far down
' the tree until the Insert methods write rows. A company whose stored version string matches the
' file is skipped; otherwise its five tables are dropped and rebuilt first. Several private fields
' carry values between sibling XML elements, so the methods must be called in this nesting order
' and child elements must appear in the document order the loops expect.
Option Explicit On
Option Strict Off

Imports System.Data.OleDb
Imports System.Globalization
Imports System.Xml

''' <summary>
''' One instance holds the connection and the running values of a single import in fields, so two
''' imports must not run on the same instance at the same time.
''' </summary>
Public Class RenteInserter

#Region "Member declarations"

    ''' <summary>
    ''' Opened by InsertRbRente and closed and cleared in its Finally; every query method here uses
    ''' it, so they only work during that call.
    ''' </summary>
    Private _RenteConnection As OleDbConnection

    ''' <summary>
    ''' Start date for the arrangement being read: ReadLabels resets it to Date.MinValue,
    ''' ReadExecutieMarktwaarde raises it to the latest dt_ingang seen, and InsertArrangement stores
    ''' it.
    ''' </summary>
    Private _Dt_Label As Date
    ''' <summary>
    ''' Upper bound of the previous non-NHG marktwaarde block within the current renteperiode, used
    ''' as the lower bound of the next block that gives none; reset to 0 for each renteperiode.
    ''' </summary>
    Private _Pc_MwVanaf As Single
    ''' <summary>
    ''' NHG market-value bound for the current rente; -1 means not looked up yet, which
    ''' ReadRentePeriode replaces by 0 or by the value it finds.
    ''' </summary>
    Private _Pc_NhgVanaf As Single
    ''' <summary>
    ''' Folder as passed to InsertRenteXml, without the added backslash; the log files are written
    ''' there.
    ''' </summary>
    Private _databasePath As String

    ''' <summary>
    ''' Parallel arrays built by GetExecutiePc: index i holds the range from _Pc_ExecVan(i) up to
    ''' and including _Pc_ExecTot(i), and index 0 is a fixed 0 entry.
    ''' </summary>
    Private _Pc_ExecVan As Double()
    Private _Pc_ExecTot As Double()

    ''' <summary>
    ''' Both logging fields are read by WriteToLog; while _enableLogging is False, its default,
    ''' nothing is written.
    ''' </summary>
    Private _enableLogging As Boolean
    Private _logLevel As ENUM_LogLevel

#End Region

#Region "Eigenschappen"

    ''' <summary>
    ''' Write-only switch read by WriteToLog; set it before the import to capture its messages.
    ''' </summary>
    Public WriteOnly Property EnableLogging() As Boolean
        Set(ByVal Value As Boolean)
            _enableLogging = Value
        End Set
    End Property

    ''' <summary>
    ''' Minimum level written: WriteToLog writes a message only when this value is less than or
    ''' equal to the message level, so a lower setting writes more lines.
    ''' </summary>
    Public WriteOnly Property LogLevel() As ENUM_LogLevel
        Set(ByVal Value As ENUM_LogLevel)
            _logLevel = Value
        End Set
    End Property

#End Region

#Region "Publieke methoden"

    ''' <summary>
    ''' Returns True only when the file name passes the check and InsertRbRente finishes without an
    ''' exception. On failure om_ErrorMsg receives a user message plus the full exception text; on
    ''' success it is left unchanged.
    ''' </summary>
    Public Function InsertRenteXml(ByVal om_FilePath As String, ByVal om_DBPath As String, _
     ByRef om_ErrorMsg As String) As Boolean

        Dim om_FileName As String = ""
        Dim [Continue] As Integer = 0
        Dim ResultOk As Boolean = False

        'Haal de bestandsnaam uit het bestandspad
        om_FileName = IO.Path.GetFileName(om_FilePath)

        'Zet het database pad in een member variable
        _databasePath = om_DBPath

        ' WriteToLog builds its file name from _databasePath, so the path is stored before this
        ' first log call.
        WriteToLog("Start insert rentebestand: " & om_FileName, ENUM_LogLevel.E_llInformation)

        ' No transaction wraps the import: if an exception ends it, companies already handled keep
        ' their rebuilt tables and rows, while the result is still False.
        Try
            'Controleer de bestandsnaam 
            'Pas op, rentebestanden zijn gelocked, gedeletet worden ze dus niet
            If om_FileName.StartsWith("rente_") And (IO.Path.GetExtension(om_FileName) = ".xml") Then
                'Als de bestand- en padnaam kloppen dan
                If om_DBPath.EndsWith("\") = False Then
                    ' InsertRbRente appends Rentebox.mdb straight to this path, so it needs a
                    ' trailing separator; for example C:\data becomes C:\data\ and then
                    ' C:\data\Rentebox.mdb.
                    om_DBPath = om_DBPath & "\"
                End If

                'Verwerk de XML in de database
                InsertRbRente(om_DBPath, om_FilePath)

                'De inserts zijn gedaan, de ResultOK vlaggen wordt op True gezet
                ResultOk = True
            Else
                'Het databestand (of XML/XSL) bestand is niet het rente XML-bestand.
                om_ErrorMsg = "Het bestand '" & om_FilePath & "' is geen Rentebox-XML."
                ' A rejected file is never opened, and ResultOk stays False.
                WriteToLog("Fout bij inlezen rentebestand: " & om_FilePath & ", Fout: onjuiste opmaak", ENUM_LogLevel.E_llError)
            End If
        Catch ex As Exception
            'Bij fouten, maak een foutbericht
            om_ErrorMsg = "Er is een fout opgetreden bij het verwerken van " & om_FileName & ":" & vbCrLf & _
               "Omschrijving: " & ex.Message & vbCrLf & _
               "Bron: " & ex.Source & vbCrLf & vbCrLf & _
               "Ga naar www.helpdeskportaal.example en klik op 'Maak een melding' om deze foutmelding aan de helpdesk te rapporteren."

            ' ex.ToString adds the exception type, inner exceptions and stack trace after the
            ' readable part.
            om_ErrorMsg = om_ErrorMsg & vbCrLf & vbCrLf & "Technische informatie: " & vbCrLf & ex.ToString()

            WriteToLog("Fout bij inlezen rentebestand: " & om_FilePath & ", Fout: " & ex.Message, ENUM_LogLevel.E_llError)
        End Try

        WriteToLog("Einde insert rentebestand: " & om_FileName & ". Resultaat: " & IIf(ResultOk, "Ok", "Niet ok"), ENUM_LogLevel.E_llInformation)

        Return ResultOk
    End Function

#End Region

#Region "Private algemene methoden"

    ''' <summary>
    ''' Opens Rentebox.mdb in om_DBPath, loads om_XMLDoc and processes each maatschappij element in
    ''' document order. Exceptions are not caught here. They close the connection in the Finally and
    ''' pass to the caller, which is how InsertRenteXml turns them into an error message.
    ''' </summary>
    Public Sub InsertRbRente(ByVal om_DBPath As String, ByVal om_XMLDoc As String)

        Dim nl_maatschappijen As XmlNodeList
        Dim nd_XmlNode As XmlElement

        ' Jet 4.0 OLE DB connection to the Access file Rentebox.mdb; om_DBPath is used as a plain
        ' prefix and must end with a separator.
        _RenteConnection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;" + _
            "Data Source=" & om_DBPath & "Rentebox.mdb" + _
            ";Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;")
        ' Open is outside the Try, so if it throws, the Finally does not run and the exception
        ' goes straight to the caller.
        _RenteConnection.Open()
        Try
            WriteToLog("Connectie naar rentebox.mdb is open.", ENUM_LogLevel.E_llInformation)

            'Lees de xml-fil
            Dim XMLdoc As New Xml.XmlDocument
            ' Load throws on a missing file or malformed XML, which ends the import before any
            ' table is touched.
            XMLdoc.Load(om_XMLDoc)

            Dim cd_Mij As String
            Dim i As Integer
            Dim om_Mij As String
            Dim versie As String
            Dim om_VersieTag As String = ""

            If XMLdoc.DocumentElement Is Nothing Then
                Throw New Exception("Het opgegeven bestand heeft geen geldige XML-opmaak")
            End If

            'Selecteer alle maatschappijen
            nl_maatschappijen = XMLdoc.SelectNodes("//maatschappij")

            'Haal de maatschappijcode, de omschrijving en het versienummer op
            If Not nl_maatschappijen Is Nothing Then
                WriteToLog("Aantal maatschappijen in rentebestand: " & nl_maatschappijen.Count, ENUM_LogLevel.E_llVerbose)
                ' Each company starts with an empty code, name and version, so values from the
                ' previous company are not reused.
                For i = 0 To (nl_maatschappijen.Count - 1)
                    cd_Mij = ""
                    om_Mij = ""
                    versie = ""

                    'Verwerk alle maatschappij-tags
                    For Each nd_XmlNode In nl_maatschappijen(i).ChildNodes

                        ' Every child of maatschappij must be an element, since the loop variable
                        ' is an XmlElement; a text or comment child can't be converted and raises
                        ' an exception that ends the import.
                        om_VersieTag = nd_XmlNode.Name

                        ' Tags are handled in document order, so versienummer must come before
                        ' cd_hdn and cd_hdn before labels; a labels element read before cd_hdn
                        ' works on tables with an empty code suffix, such as Rente_.
                        Select Case om_VersieTag
                            Case "versienummer"
                                'Digitaal versienummer
                                versie = ReadVersie(nd_XmlNode)

                            Case "om_naam"
                                'Omschrijving huidige maatschappij
                                om_Mij = nd_XmlNode.InnerText

                            ' Only letters, digits and underscores are kept, so AB-12 x becomes
                            ' AB12x. If the database already holds the same version string, Exit
                            ' For leaves this company's child loop, so its later labels are
                            ' skipped and its tables stay as they are. Otherwise the tables are
                            ' dropped and rebuilt and the new version is stored before any labels
                            ' are read.
                            Case "cd_hdn"
                                'Maatschappijcode huidige maatschappij (alleen letters, cijfers en _ in tabelnamen)
                                cd_Mij = New String(nd_XmlNode.InnerText.Where(Function(ch) Char.IsLetterOrDigit(ch) OrElse ch = "_"c).ToArray())

                                'Controleer de versie
                                If CompareVersie(versie, cd_Mij) Then
                                    'Versie is gelijk, dan geen import voor deze maatschappij
                                    Exit For
                                End If

                                'Een nieuw versienummer, dup. de renteback-insert
                                'Maak de tabellen aan
                                Create_Tabellen(cd_Mij)

                                'Insert de versiedatum
                                Insert_Versie(versie, cd_Mij)

                            ' Each labels element is one arrangement; ReadLabels reads it and all
                            ' its hypotheken into the tables of cd_Mij.
                            Case "labels"
                                'Lees de labels in
                                ReadLabels(nd_XmlNode, cd_Mij)
                        End Select
                    Next
                Next
            End If

            nl_maatschappijen = Nothing
            XMLdoc = Nothing

        Finally
            ' Runs whether the loop succeeded or threw, so the Access file is released after every
            ' call that got past Open.
            _RenteConnection.Close()
            _RenteConnection = Nothing
        End Try
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Joins the text of each child element with dots in document order; for example, children
    ''' holding 3 and 12 give 3.12, and an element without children gives an empty string. Text
    ''' placed directly inside versienummer is a text node, which can't be converted to XmlElement
    ''' and raises an exception.
    ''' </summary>
    Private Function ReadVersie(ByRef versieElement As XmlElement) As String

        Dim rv_result As String = ""
        Dim nd_xmlElement As XmlElement

        For Each nd_xmlElement In versieElement.ChildNodes
            If rv_result <> "" Then
                rv_result = rv_result & "."
            End If
            rv_result = rv_result & nd_xmlElement.InnerText
        Next

        Return rv_result
    End Function

    ''' <summary>
    ''' Returns True only when Versie_cd_Mij exists and its first row's Ver_Nr equals om_Versie. An
    ''' empty table or any OleDbException, such as for a missing table, gives False, which makes the
    ''' caller rebuild the tables.
    ''' </summary>
    Private Function CompareVersie(ByVal om_Versie As String, ByVal cd_Mij As String) As Boolean
        Dim Versie_compare As Boolean = False
        Dim oleDbCommand As OleDbCommand
        Dim oleDbDataReader As OleDbDataReader

        Try
            Dim om_Sql As String = "SELECT [Ver_Nr] FROM Versie_" & cd_Mij
            oleDbCommand = New OleDbCommand(om_Sql, _RenteConnection)
            oleDbDataReader = oleDbCommand.ExecuteReader

            WriteToLog("Vergelijk rentedatum uit bestand met rentedatum uit database. Maatschappij: " & cd_Mij & _
                    ", Rentedatum bestand: " & om_Versie, ENUM_LogLevel.E_llInformation)

            ' No row means no version is stored yet, so Versie_compare stays False.
            If Not oleDbDataReader.Read Then
            Else
                WriteToLog("Vergelijk rentedatum uit bestand met rentedatum uit database. Maatschappij: " & cd_Mij & _
                        ", Rentedatum database: " & oleDbDataReader.Item("Ver_Nr"), ENUM_LogLevel.E_llInformation)

                'Als in de database een rentedatum voor deze maatschappij voorkomt ga, dan
                Versie_compare = (oleDbDataReader.Item("Ver_Nr") = om_Versie)
            End If

            oleDbDataReader.Close()
        Catch oleDbException As OleDbException
            'Het is gewoon mogelijk dat de rentetabel nog niet bestaat
            WriteToLog("Rentetabel voor maatschappij " & cd_Mij & " bestaat (nog) niet.", ENUM_LogLevel.E_llInformation)
            Return False
        End Try

        Return Versie_compare
    End Function

    ''' <summary>
    ''' Keeps exactly one row in Versie_cd_Mij: all rows are deleted, then om_Versie is inserted. A
    ''' version longer than the 15-character column makes the insert throw, which ends the import.
    ''' </summary>
    Private Sub Insert_Versie(ByVal om_Versie As String, ByVal cd_Mij As String)
        Dim oleDbCommand As OleDbCommand
        Dim om_Sql As String

        WriteToLog("Start Bijwerken versiedatum van maatschappij " & cd_Mij, ENUM_LogLevel.E_llVerbose)

        om_Sql = "DELETE * FROM Versie_" & cd_Mij
        oleDbCommand = New OleDbCommand(om_Sql, _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        om_Sql = "INSERT INTO Versie_" & cd_Mij & " (Ver_Nr) " & "VALUES (?)"
        oleDbCommand = New OleDbCommand(om_Sql, _RenteConnection)
        ' OleDb binds parameters by position to the ? marker; the name given here is not used for
        ' matching.
        oleDbCommand.Parameters.AddWithValue("@Ver_Nr", om_Versie)
        oleDbCommand.ExecuteNonQuery()

        WriteToLog("Einde Bijwerken versiedatum van maatschappij " & cd_Mij, ENUM_LogLevel.E_llVerbose)
    End Sub

    ''' <summary>
    ''' Drops the five tables of cd_Mij and creates them again empty, with their keys and indexes,
    ''' so a new version is imported from scratch.
    ''' </summary>
    Private Sub Create_Tabellen(ByVal cd_Mij As String)
        Dim oleDbCommand As OleDbCommand

        WriteToLog("Start aanmaken tabel voor maatschapij: " & cd_Mij, ENUM_LogLevel.E_llInformation)

        ' The drops share one Try. The first one that fails, for instance because the table does
        ' not exist yet, skips the rest, and its OleDbException is ignored. A table that is then
        ' still present makes its CREATE below throw, which ends the import.
        Try
            'Rente tabel
            oleDbCommand = New OleDbCommand("DROP TABLE Rente_" & cd_Mij, _RenteConnection)
            oleDbCommand.ExecuteNonQuery()

            'Arrangementen
            oleDbCommand = New OleDbCommand("DROP TABLE Arrangementen_" & cd_Mij, _RenteConnection)
            oleDbCommand.ExecuteNonQuery()

            'Hypotheken
            oleDbCommand = New OleDbCommand("DROP TABLE Hypotheken_" & cd_Mij, _RenteConnection)
            oleDbCommand.ExecuteNonQuery()

            'Rentesoorten
            oleDbCommand = New OleDbCommand("DROP TABLE Rentesoorten_" & cd_Mij, _RenteConnection)
            oleDbCommand.ExecuteNonQuery()

            'Versie
            oleDbCommand = New OleDbCommand("DROP TABLE Versie_" & cd_Mij, _RenteConnection)
            oleDbCommand.ExecuteNonQuery()

        Catch oleDbException As OleDbException

        End Try

        ' Rente_ has no primary key; ReadExecutieMarktwaarde avoids duplicate rows by selecting on
        ' all identifying columns before inserting. The five indexes below cover the code columns
        ' used in that select.
        WriteToLog("Aanmaken Rente_" & cd_Mij & " tabel", ENUM_LogLevel.E_llVerbose)
        oleDbCommand = New OleDbCommand(("CREATE TABLE Rente_" & cd_Mij & " (" & _
                "Ren_Cd_Arrangement INTEGER  NOT NULL," & _
                "Ren_Cd_HypVorm     INTEGER  NOT NULL," & _
                "Ren_Cd_Soort       BYTE     NOT NULL," & _
                "Ren_Cd_Rentevorm   INTEGER  NOT NULL," & _
                "Ren_Cd_Bouwtype    INTEGER  NOT NULL," & _
                "Ren_An_Vast        INTEGER  NOT NULL," & _
                "Ren_An_Bedenk      INTEGER  NOT NULL," & _
                "Ren_Pc_Bandbreedte SINGLE   NOT NULL," & _
                "Ren_Pc_MinExecutie SINGLE   NOT NULL," & _
                "Ren_Pc_MaxExecutie SINGLE   NOT NULL," & _
                "Ren_In_Marktwaarde YESNO    NOT NULL," & _
                "Ren_Pc_MwVanaf     SINGLE   NOT NULL," & _
                "Ren_Pc_MwTotMet    SINGLE   NOT NULL," & _
                "Ren_In_NHG         YESNO    NOT NULL," & _
                "Ren_Pc_Bovenmarge  SINGLE   NOT NULL," & _
                "Ren_Pc_Ondermarge  SINGLE   NOT NULL," & _
                "Ren_Pc             SINGLE   NOT NULL)"), _
                _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        oleDbCommand = New OleDbCommand("CREATE INDEX ID_Cd_Arrangement ON Rente_" & cd_Mij & "(Ren_Cd_Arrangement)", _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        oleDbCommand = New OleDbCommand("CREATE INDEX ID_Cd_HypVorm ON Rente_" & cd_Mij & "(Ren_Cd_HypVorm) ", _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        oleDbCommand = New OleDbCommand("CREATE INDEX ID_Cd_Soort ON Rente_" & cd_Mij & "(Ren_Cd_Soort) ", _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        oleDbCommand = New OleDbCommand("CREATE INDEX ID_Cd_Rentevorm ON Rente_" & cd_Mij & "(Ren_Cd_Rentevorm) ", _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        oleDbCommand = New OleDbCommand("CREATE INDEX ID_Cd_Bouwtype ON Rente_" & cd_Mij & "(Ren_Cd_Bouwtype) ", _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        WriteToLog("Aanmaken Rente_" & cd_Mij & " tabel gereed", ENUM_LogLevel.E_llVerbose)

        WriteToLog("Aanmaken Arrangementen_" & cd_Mij & " tabel", ENUM_LogLevel.E_llVerbose)
        ' Keyed on the arrangement code alone, so a second arrangement with the same code fails to
        ' insert and the first row stays.
        oleDbCommand = New OleDbCommand(("CREATE TABLE Arrangementen_" & cd_Mij & " (" & _
                "Arr_Cd_Arrangement INTEGER  NOT NULL," & _
                "Arr_Om_Arrangement STRING(50) NOT NULL," & _
                "Arr_Dt_Ingang      DATE     NOT NULL)"), _
                _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        oleDbCommand = New OleDbCommand("ALTER TABLE Arrangementen_" & cd_Mij & " ADD " & _
           "CONSTRAINT PK_arrangementen_ar PRIMARY KEY (Arr_Cd_Arrangement)", _
           _RenteConnection)
        oleDbCommand.ExecuteNonQuery()
        WriteToLog("Aanmaken Arrangementen_" & cd_Mij & " tabel gereed", ENUM_LogLevel.E_llVerbose)

        WriteToLog("Aanmaken Hypotheken_" & cd_Mij & " tabel", ENUM_LogLevel.E_llVerbose)
        ' The primary key is arrangement plus hypotheek form; the aflosvorm is not part of it.
        oleDbCommand = New OleDbCommand(("CREATE TABLE Hypotheken_" & cd_Mij & " (" & _
                "Hyp_Cd_Arrangement  INTEGER  NOT NULL," & _
                "Hyp_Cd_Hypvorm      INTEGER  NOT NULL," & _
                "Hyp_Om_Hypotheek    STRING(100) NOT NULL," & _
                "Hyp_Cd_Aflosvorm    INTEGER  NOT NULL)"), _
                _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        oleDbCommand = New OleDbCommand("ALTER TABLE Hypotheken_" & cd_Mij & " ADD " & _
           "CONSTRAINT PK_hypotheken_ar PRIMARY KEY (Hyp_Cd_Arrangement, Hyp_Cd_Hypvorm)", _
           _RenteConnection)
        oleDbCommand.ExecuteNonQuery()
        WriteToLog("Aanmaken Hypotheken_" & cd_Mij & " tabel gereed", ENUM_LogLevel.E_llVerbose)

        WriteToLog("Aanmaken Rentesoorten_" & cd_Mij & " tabel", ENUM_LogLevel.E_llVerbose)
        ' Keyed on rente form and rente code; Srt_Cd_RenteMij is the only nullable column and
        ' holds up to 6 characters.
        oleDbCommand = New OleDbCommand(("CREATE TABLE Rentesoorten_" & cd_Mij & " (" & _
                "Srt_Cd_Rentevorm    INTEGER  NOT NULL," & _
                "Srt_Cd_Rente        INTEGER  NOT NULL," & _
                "Srt_Om_Rente        STRING(50) NOT NULL," & _
                "Srt_Cd_Rentesoort   INTEGER  NOT NULL," & _
                "Srt_Cd_RenteMij     STRING(6))"), _
                _RenteConnection)
        oleDbCommand.ExecuteNonQuery()

        oleDbCommand = New OleDbCommand("ALTER TABLE Rentesoorten_" & cd_Mij & " ADD " & _
           "CONSTRAINT PK_rentesoorten_ar PRIMARY KEY (Srt_Cd_Rentevorm, Srt_Cd_Rente)", _
           _RenteConnection)
        oleDbCommand.ExecuteNonQuery()
        WriteToLog("Aanmaken Rentesoorten_" & cd_Mij & " tabel gereed", ENUM_LogLevel.E_llVerbose)

        WriteToLog("Aanmaken Versie_" & cd_Mij & " tabel", ENUM_LogLevel.E_llVerbose)
        ' Holds the single version string compared by CompareVersie, 15 characters at most.
        oleDbCommand = New OleDbCommand("CREATE TABLE Versie_" & cd_Mij & " (Ver_Nr STRING(15) NOT NULL)", _
                _RenteConnection)
        oleDbCommand.ExecuteNonQuery()
        WriteToLog("Aanmaken Versie_" & cd_Mij & " tabel gereed", ENUM_LogLevel.E_llVerbose)
        WriteToLog("Einde aanmaken tabel voor maatschapij: " & cd_Mij, ENUM_LogLevel.E_llInformation)
    End Sub

    ''' <summary>
    ''' Reads one labels element: om_naam and cd_box describe the arrangement, and each hypotheek
    ''' child is processed at once with the arrangement code read so far. The arrangement row is
    ''' inserted after all children, so its date is the latest dt_ingang found below it.
    ''' </summary>
    Private Sub ReadLabels(ByRef labelsElement As XmlElement, ByVal cd_Mij As String)
        Dim cd_Arrangement As Integer
        Dim om_Arrangement As String = ""
        Dim nd_XmlNode As XmlElement

        cd_Arrangement = 0
        WriteToLog("Start inlezen labels voor maatschapij: " & cd_Mij, ENUM_LogLevel.E_llInformation)
        ' Nothing for a Date is Date.MinValue, so any parsed dt_ingang replaces it.
        _Dt_Label = Nothing

        ' cd_box must come before the hypotheek elements; hypotheken listed before it are stored
        ' with arrangement code 0.
        For Each nd_XmlNode In labelsElement.ChildNodes
            ' Reset before each child, and ReadRente resets it again, so the NHG bound is looked
            ' up per rente.
            _Pc_NhgVanaf = -1
            Select Case nd_XmlNode.Name
                Case "om_naam"
                    'Lezen van omschrijving van een arrangement
                    om_Arrangement = nd_XmlNode.InnerText

                Case "cd_box"
                    'Lezen van code van een arrangement
                    cd_Arrangement = ReadXmlInteger(nd_XmlNode)

                Case "hypotheek"
                    'Lees de hypotheek data
                    ReadHypotheek(nd_XmlNode, cd_Arrangement, cd_Mij)

            End Select
        Next

        'Archieveer het arrangement
        WriteToLog("Einde inlezen labels voor maatschapij: " & cd_Mij & ", label:" & om_Arrangement, ENUM_LogLevel.E_llInformation)
        ' If no dt_ingang was parsed, the arrangement is stored with Date.MinValue.
        InsertArrangement(cd_Mij, cd_Arrangement, om_Arrangement, _Dt_Label)
    End Sub

    ''' <summary>
    ''' Collects the hypotheek codes and hands each rente child to ReadRente immediately, then
    ''' stores the hypotheek row once all children are read.
    ''' </summary>
    Private Sub ReadHypotheek(ByRef hypotheekElement As XmlElement, ByVal cd_Label As Integer, ByVal cd_Mij As String)
        Dim om_XmlTag As String
        Dim om_Hypotheek As String = ""
        Dim cd_Hypotheek As Integer = 0
        Dim cd_Bouwtype As Integer
        Dim om_Aflosvorm As String = ""
        Dim cd_Aflosvorm As Integer = 0
        Dim nd_XmlNode As XmlElement

        cd_Bouwtype = 0
        WriteToLog("Start inlezen hypotheekdata voor maatschapij: " & cd_Mij & ", label_id:" & cd_Label, ENUM_LogLevel.E_llInformation)

        For Each nd_XmlNode In hypotheekElement.ChildNodes
            ' Tag names are lowercased here, so CD_BOX matches as well; the labels and
            ' maatschappij loops do not lowercase names.
            om_XmlTag = LCase(nd_XmlNode.Name)

            Select Case om_XmlTag
                Case "om_naam"
                    'Lezen van omschrijving van een hypotheek
                    om_Hypotheek = nd_XmlNode.InnerText

                Case "cd_box"
                    'Lezen van code van een hypotheek
                    cd_Hypotheek = ReadXmlInteger(nd_XmlNode)

                Case "cd_bouwtype"
                    'Lezen van bouwtype
                    cd_Bouwtype = ReadXmlInteger(nd_XmlNode)

                Case "aflosvorm"
                    'Lezen van omschrijving en code van de aflosvorm
                    ReadAflosvorm(nd_XmlNode, om_Aflosvorm, cd_Aflosvorm)

                ' cd_box and cd_bouwtype must precede the rente elements, since their current
                ' values are passed along; aflosvorm may come anywhere because it is only used in
                ' the final insert.
                Case "rente"
                    'Lezen van de rente data.
                    ReadRente(nd_XmlNode, cd_Mij, cd_Label, cd_Hypotheek, cd_Bouwtype)
            End Select
        Next
        WriteToLog("Einde inlezen hypotheekdata voor maatschapij: " & cd_Mij & ", label_id:" & cd_Label, ENUM_LogLevel.E_llInformation)

        ' Stored after the rente children, so cd_Aflosvorm is the last aflosvorm code read, or 0.
        InsertHypotheek(cd_Mij, cd_Label, cd_Hypotheek, om_Hypotheek, cd_Aflosvorm)
    End Sub

    ''' <summary>
    ''' Fills the caller's variables through ByRef; a missing tag leaves the caller's value
    ''' unchanged, and a non-numeric cd_hdn gives 0.
    ''' </summary>
    Private Sub ReadAflosvorm(ByRef aflosvormElement As Xml.XmlElement, ByRef Om_Aflosvorm As String, ByRef Cd_Aflosvorm As Integer)
        Dim om_XmlTag As String
        Dim nd_XmlNode As XmlElement

        For Each nd_XmlNode In aflosvormElement.ChildNodes
            om_XmlTag = LCase(nd_XmlNode.Name)

            Select Case om_XmlTag
                Case "om_naam"
                    Om_Aflosvorm = nd_XmlNode.InnerText

                Case "cd_hdn"
                    Cd_Aflosvorm = ReadXmlInteger(nd_XmlNode)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Handles one rente element: the execution ranges for all its renteperiodes are built first,
    ''' then each renteperiode writes rate rows, and the rentesoort row is stored last with the
    ''' codes collected.
    ''' </summary>
    Private Sub ReadRente(ByRef renteElement As Xml.XmlElement, ByVal cd_Mij As String, ByVal cd_Label As Integer, ByVal cd_Hypvorm As Integer, ByVal cd_Bouwtype As Integer)
        Dim om_XmlTag As String
        Dim om_Rente As String = ""
        Dim cd_RenteMij As String = ""
        Dim cd_Rente As Integer = 0
        Dim cd_Rentesoort As Integer = 0
        Dim om_Rentesoort As String = ""
        Dim cd_Rentevorm As Integer = 0
        Dim nd_XmlNode As Xml.XmlElement

        WriteToLog("Start inlezen rente voor maatschapij: " & cd_Mij & ", label_id:" & cd_Label, ENUM_LogLevel.E_llInformation)
        ' Must run before the loop, because ReadExecutieMarktwaarde looks up the lower bound of
        ' each pc_executie in the arrays this fills.
        Call GetExecutiePc(renteElement)
        ' The rente form is set to 1 for each rente read here.
        cd_Rentevorm = 1
        _Pc_NhgVanaf = -1

        ' ReadXmlInteger gives 0 for unreadable text, so a negative bouwtype only comes from
        ' explicit negative text; it is stored as 0.
        If cd_Bouwtype < 0 Then
            cd_Bouwtype = 0
        End If

        For Each nd_XmlNode In renteElement.ChildNodes
            om_XmlTag = LCase(nd_XmlNode.Name)

            Select Case om_XmlTag
                Case "om_naam"
                    'Lezen van omschrijving van een rente
                    om_Rente = nd_XmlNode.InnerText

                ' Kept as raw text, not filtered like the company code; its quotes are doubled
                ' when it is inserted.
                Case "cd_hdn"
                    'Lezen van de maatschappijcode van een rente
                    cd_RenteMij = nd_XmlNode.InnerText

                Case "cd_box"
                    'Lezen van code van een rente
                    cd_Rente = ReadXmlInteger(nd_XmlNode)

                Case "rentesoort"
                    'Lezen van de rentesoort data.
                    ReadRenteSoort(nd_XmlNode, om_Rentesoort, cd_Rentesoort)

                ' The rate rows get cd_Rente as their Ren_Cd_Soort, not the rentesoort code, so
                ' cd_box must come before the renteperiode elements.
                Case "renteperiode"
                    'Lezen de rentewaarde voor deze sort/vorm/arrangement
                    ReadRentePeriode(nd_XmlNode, cd_Mij, cd_Label, cd_Hypvorm, cd_Rente, cd_Rentevorm, cd_Bouwtype)
            End Select
        Next
        ' The rentesoort row is written after the periods; if the same rente form and code is
        ' already stored, the earlier row is kept.
        WriteToLog("Einde inlezen rente voor maatschapij: " & cd_Mij & ", label_id:" & cd_Label, ENUM_LogLevel.E_llInformation)

        'Zet de rente en de rentesoort
        InsertRentesoort(cd_Mij, cd_Rente, om_Rente, cd_Rentesoort, cd_Rentevorm, cd_RenteMij)
    End Sub

    ''' <summary>
    ''' Collects the distinct pc_executie values under this rente, in order of appearance, into
    ''' _Pc_ExecTot starting at index 1, and sets each _Pc_ExecVan to the value before it. Example:
    ''' values 80, 100, 80, 125 give Tot {0, 80, 100, 125} and Van {0, 0, 80, 100}, so 100 covers
    ''' above 80 up to 100. Values are not sorted, so the ranges only follow each other when the
    ''' file lists them in rising order.
    ''' </summary>
    Private Sub GetExecutiePc(ByRef renteElement As XmlElement)
        Dim i As Integer
        Dim count As Integer
        Dim nl_XmlNodeList As XmlNodeList
        Dim Pc_Executie As Double
        Dim ExecuutieBestaat As Boolean
        ' One-element arrays whose slot 0 stays 0; the fields point to them before any ReDim.
        Dim Pc_ExecutieTot(0) As Double
        Dim Pc_ExecutieVan(0) As Double

        Dim rv_CountExecuties As Boolean = False
        _Pc_ExecTot = Pc_ExecutieTot
        _Pc_ExecVan = Pc_ExecutieVan

        ' Relative path: pc_executie elements at any depth under an executie at any depth below
        ' this rente's renteperiode children.
        nl_XmlNodeList = renteElement.SelectNodes("renteperiode//executie//pc_executie")
        For count = 0 To (nl_XmlNodeList.Count - 1)
            ExecuutieBestaat = False
            ' Parsed as in ReadXmlDouble: non-numeric text gives -1 and empty text gives 0.
            Pc_Executie = ReadXmlDouble(CType(nl_XmlNodeList(count), XmlElement))

            If rv_CountExecuties Then
                ' The duplicate check includes slot 0, so a 0 value after the first is treated as
                ' present. When the loop ends, i is one past the upper bound, which is the index
                ' the ReDim below appends at.
                For i = 0 To _Pc_ExecTot.GetUpperBound(0)
                    If Pc_Executie = _Pc_ExecTot(i) Then
                        ExecuutieBestaat = True
                    End If
                Next
            Else
                ' The first value goes to index 1, after the fixed 0 in slot 0, without a
                ' duplicate check.
                i = 1
            End If

            If Not ExecuutieBestaat Then
                ReDim Preserve _Pc_ExecTot(i)
                _Pc_ExecTot(i) = Pc_Executie
                rv_CountExecuties = True
            End If
        Next

        ' Van gets the same length as Tot; slot 0 stays 0.
        ReDim Preserve _Pc_ExecVan(UBound(_Pc_ExecTot))
        For i = 1 To _Pc_ExecTot.GetUpperBound(0)
            ' A 0 upper bound gets lower bound 0 as well, which ReadExecutieMarktwaarde reads as
            ' the NHG row; other entries start where the previously listed value ended.
            If _Pc_ExecTot(i) = 0 Then
                _Pc_ExecVan(i) = 0
            Else
                _Pc_ExecVan(i) = _Pc_ExecTot(i - 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the caller's name and code through ByRef, leaving them unchanged when a tag is absent;
    ''' a non-numeric cd_hdn gives 0.
    ''' </summary>
    Private Sub ReadRenteSoort(ByRef rentesoortElement As Xml.XmlElement, ByRef om_Rentesoort As String, ByRef cd_Rentesoort As Integer)
        Dim om_XmlTag As String
        Dim nd_XmlNode As XmlElement

        For Each nd_XmlNode In rentesoortElement.ChildNodes
            om_XmlTag = LCase(nd_XmlNode.Name)

            Select Case om_XmlTag
                Case "om_naam"
                    om_Rentesoort = nd_XmlNode.InnerText

                Case "cd_hdn"
                    cd_Rentesoort = ReadXmlInteger(nd_XmlNode)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reads one renteperiode: it finds the NHG bound once per rente, then reads the months and
    ''' bandwidth and passes them, with the codes from above, to ReadExecutieMarktwaarde for each
    ''' executie or marktwaarde child.
    ''' </summary>
    Private Sub ReadRentePeriode(ByRef renteperiodeElement As Xml.XmlElement, ByVal cd_Mij As String, ByVal cd_Label As Integer, ByVal cd_Hypvorm As Integer, ByVal cd_Soort As Integer, ByVal cd_Rentevorm As Integer, ByVal cd_Bouwtype As Integer)
        Dim mnd_Rentevast As Integer
        Dim mnd_Rentebedenk As Integer
        Dim pc_Bandbreedte As Single
        Dim NhgVanaf As Single
        Dim NhgEnKrediet As Xml.XmlElement
        Dim nd_XmlNode As Xml.XmlElement

        WriteToLog("Start lees renteperiode. Maatschappij: " & cd_Mij & ", Label: " & cd_Label & ", Hypotheekvorm: " & cd_Hypvorm & ", Soort: " & cd_Soort & ", Rentevorm: " & cd_Rentevorm & ", Bouwtype: " & cd_Bouwtype, ENUM_LogLevel.E_llVerbose)
        ' Each period starts its chain of market-value bounds at 0.
        _Pc_MwVanaf = 0

        ' Only the first renteperiode of a rente performs this scan; later ones reuse the stored
        ' value, even when it is 0.
        If _Pc_NhgVanaf = -1 Then
            'De waarde is nog niet opgezocht.
            _Pc_NhgVanaf = 0
            For Each nd_XmlNode In renteperiodeElement.ChildNodes
                If LCase(nd_XmlNode.Name) = "marktwaarde" Then
                    NhgEnKrediet = nd_XmlNode.SelectSingleNode("in_nhg")
                    If NhgEnKrediet Is Nothing Then
                        'Als het bestand van voor de huidige code is, dan is het "nhg"
                        NhgEnKrediet = nd_XmlNode.SelectSingleNode("nhg")
                    End If

                    If Not NhgEnKrediet Is Nothing Then
                        ' A marker containing ja takes the block's pc_marktwaarde_tot_en_met as
                        ' the NHG bound. The first positive one ends the scan, while 0 (also from
                        ' empty text) or -1 (unreadable text) lets the search go on.
                        If InStr(1, NhgEnKrediet.InnerText, "ja") > 0 Then
                            NhgEnKrediet = nd_XmlNode.SelectSingleNode("pc_marktwaarde_tot_en_met")
                            If Not NhgEnKrediet Is Nothing Then
                                NhgVanaf = ReadXmlDouble(NhgEnKrediet)
                                If NhgVanaf > 0 Then
                                    _Pc_NhgVanaf = NhgVanaf
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If

        'Voer de insert voor de executie-waarden uit
        For Each nd_XmlNode In renteperiodeElement.ChildNodes
            ' an_mnd_vast, an_mnd_bedenk and pc_bandbreedte must appear before the executie and
            ' marktwaarde children, because their values are passed when each of those is met;
            ' missing ones are 0.
            Select Case LCase(nd_XmlNode.Name)
                Case "an_mnd_vast"
                    'Maanden vast
                    mnd_Rentevast = ReadXmlInteger(nd_XmlNode)

                Case "an_mnd_bedenk"
                    'Maanden bedenktijd
                    mnd_Rentebedenk = ReadXmlInteger(nd_XmlNode)

                Case "pc_bandbreedte"
                    'Percentage bandbreedte
                    pc_Bandbreedte = ReadXmlDouble(nd_XmlNode)

                ' The fixed period is stored net of the bedenktijd: an_mnd_vast 120 and
                ' an_mnd_bedenk 24 give Ren_An_Vast 96 and Ren_An_Bedenk 24.
                Case "executie", "marktwaarde"
                    'Executie marktwaarde
                    ReadExecutieMarktwaarde(nd_XmlNode, cd_Mij, cd_Label, cd_Hypvorm, cd_Soort, cd_Rentevorm, cd_Bouwtype, _
                    mnd_Rentevast - mnd_Rentebedenk, mnd_Rentebedenk, pc_Bandbreedte)

            End Select
        Next

        WriteToLog("Einde lees renteperiode. Maatschappij: " & cd_Mij & ", Label: " & cd_Label & ", Hypotheekvorm: " & cd_Hypvorm & ", Soort: " & cd_Soort & ", Rentevorm: " & cd_Rentevorm & ", Bouwtype: " & cd_Bouwtype, ENUM_LogLevel.E_llVerbose)
    End Sub

    ''' <summary>
    ''' Writes one rate row for an executie or marktwaarde element, unless a row with the same
    ''' codes, months and bounds exists. For executie the lower bound comes from the ranges built by
    ''' GetExecutiePc; for marktwaarde the bounds come from the element or the running field values.
    ''' </summary>
    Private Sub ReadExecutieMarktwaarde(ByRef rvpElement As Xml.XmlElement, ByVal cd_Mij As String, ByVal cd_Label As String, _
     ByVal cd_Hypvorm As Integer, ByVal cd_Soort As Integer, ByVal cd_Rentevorm As Integer, ByVal cd_Bouwtype As Integer, _
      ByVal mnd_Rentevast As Integer, ByVal mnd_Rentebedenk As Integer, ByVal pc_Bandbreedte As Single)

        Dim dt_Ingang As Date
        Dim nd_XmlNode As Xml.XmlElement
        Dim Pc_Executie As Single
        Dim Pc_Executie_Van As Single
        Dim NHGTrue As Boolean
        Dim Pc_Rente As Single
        Dim Pc_MwVanaf As Single
        Dim Pc_MwTotMet As Single
        Dim marktwaarde_true As Boolean = False
        Dim Pc_Bovenmarge As Single
        Dim Pc_Ondermarge As Single
        Dim Sql_insert As String
        Dim oleDbCommand As OleDbCommand
        Dim oleDbException As OleDbException
        Dim oleDbDataReader As OleDbDataReader
        Dim Sql As String()

        WriteToLog("Start inlezen pc-executie marktwaarde voor maatschapij: " & cd_Mij & ", label_id:" & cd_Label, ENUM_LogLevel.E_llVerbose)
        ' The only other name ReadRentePeriode passes in is executie, which takes the
        ' execution-percentage branch.
        marktwaarde_true = (LCase(rvpElement.Name) = "marktwaarde")

        ' Tag names are matched as written here, not lowercased as in the callers.
        For Each nd_XmlNode In rvpElement.ChildNodes
            Select Case nd_XmlNode.Name
                Case "dt_ingang"
                    'Datum van ingangg
                    dt_Ingang = ReadXmlDate(nd_XmlNode)
                Case "pc_executie"
                    'Executiepercentage
                    Pc_Executie = ReadXmlDouble(nd_XmlNode)

                Case "pc_rente"
                    'Rentepercentage
                    Pc_Rente = ReadXmlDouble(nd_XmlNode)

                Case "pc_renteplafond"
                    'Bovenmarge
                    Pc_Bovenmarge = ReadXmlDouble(nd_XmlNode)

                Case "pc_rentebodem"
                    'Ondermarge
                    Pc_Ondermarge = ReadXmlDouble(nd_XmlNode)

                Case "pc_marktwaarde_vanaf"
                    'Marktwaarde vanaf
                    Pc_MwVanaf = ReadXmlDouble(nd_XmlNode)

                Case "pc_marktwaarde_tot_en_met"
                    'Marktwaarde tot en met
                    Pc_MwTotMet = ReadXmlDouble(nd_XmlNode)

                Case "in_nhg", "nhg"
                    NHGTrue = (InStr(1, nd_XmlNode.InnerText, "ja") > 0)

            End Select
        Next

        ' Keeps the latest start date for the arrangement; an unparsed date is Date.MinValue and
        ' never raises it.
        If dt_Ingang > _Dt_Label Then
            _Dt_Label = dt_Ingang
        End If

        ' Executie waarden moeten worden opgehaalt.
        If Not marktwaarde_true Then
            Pc_Executie_Van = GetExecutieVan(Pc_Executie)
            ' An execution row counts as NHG only when both bounds are 0, for example for a
            ' pc_executie of 0. An upper bound not found in the ranges also gets lower bound 0,
            ' but it stays non-NHG unless it is 0 itself.
            NHGTrue = (Pc_Executie_Van = 0 And Pc_Executie = 0)
        End If

        ' Seventeen pieces: with Option Strict Off the numeric codes convert to text when
        ' assigned, and String.Concat joins them into a SELECT ending in AND, which the branch
        ' below completes.
        Sql = New String(16) {}
        Sql(0) = "SELECT * FROM Rente_"
        Sql(1) = cd_Mij
        Sql(2) = " WHERE Ren_Cd_Arrangement = "
        Sql(3) = cd_Label
        Sql(4) = " AND Ren_Cd_HypVorm = "
        Sql(5) = cd_Hypvorm
        Sql(6) = " AND Ren_Cd_Soort = "
        Sql(7) = cd_Soort
        Sql(8) = " AND Ren_Cd_Rentevorm = "
        Sql(9) = cd_Rentevorm
        Sql(10) = " AND Ren_Cd_Bouwtype = "
        Sql(11) = cd_Bouwtype
        Sql(12) = " AND Ren_An_Vast = "
        Sql(13) = mnd_Rentevast
        Sql(14) = " AND Ren_An_Bedenk = "
        Sql(15) = mnd_Rentebedenk
        Sql(16) = " AND "

        Sql_insert = String.Concat(Sql)

        If marktwaarde_true Then
            ' Without its own vanaf, a non-NHG block starts where the previous one ended, and an
            ' NHG block with no bounds at all starts at the NHG bound. Example: three non-NHG
            ' blocks with tot_en_met 80, 90 and 100 become the ranges 0-80, 80-90 and 90-100.
            If Not NHGTrue And Pc_MwVanaf = 0 Then Pc_MwVanaf = _Pc_MwVanaf
            If NHGTrue And Pc_MwVanaf = 0 And Pc_MwTotMet = 0 Then Pc_MwVanaf = _Pc_NhgVanaf

            ' Single values turn into text under the current culture, so a decimal comma is
            ' changed to a point for the SQL literal; for example, 4,35 becomes 4.35.
            Sql_insert = Sql_insert & "Ren_Pc_MwVanaf= " & Replace(Pc_MwVanaf, ",", ".") & " AND " & _
                                      "Ren_Pc_MwTotMet = " & Replace(Pc_MwTotMet, ",", ".") & " AND " & _
                                      "Ren_In_NHG = " & IIf(NHGTrue, "TRUE", "FALSE")

            'Houd de laatste waarde bij (nodig voor uwort)
            If Not NHGTrue Then
                ' Only non-NHG blocks move the running bound, so an NHG block between them does
                ' not break the chain.
                _Pc_MwVanaf = Pc_MwTotMet
            End If
        Else
            ' Execution rows are matched on their lower and upper percentage instead of
            ' market-value bounds.
            Sql_insert = Sql_insert & "Ren_Pc_MinExecutie = " & Replace(CStr(Pc_Executie_Van), ",", ".") & " AND " & _
            "Ren_Pc_MaxExecutie = " & Replace(CStr(Pc_Executie), ",", ".")
        End If

        oleDbCommand = New OleDbCommand(Sql_insert, _RenteConnection)
        oleDbDataReader = oleDbCommand.ExecuteReader

        ' A matching row means this combination was already stored from an earlier element; that
        ' row is kept unchanged.
        If Not oleDbDataReader.Read() Then
            Sql_insert = "INSERT INTO Rente_" & cd_Mij & " (" & _
                "Ren_Cd_Arrangement, " & _
                "Ren_Cd_HypVorm, " & _
                "Ren_Cd_Soort, " & _
                "Ren_Cd_Rentevorm, " & _
                "Ren_Cd_Bouwtype, " & _
                "Ren_An_Vast, " & _
                "Ren_An_Bedenk, " & _
                "Ren_Pc_Bandbreedte, " & _
                "Ren_Pc_MinExecutie, " & _
                "Ren_Pc_MaxExecutie, " & _
                "Ren_In_Marktwaarde, " & _
                "Ren_Pc_MwVanaf, " & _
                "Ren_Pc_MwTotMet, " & _
                "Ren_In_NHG, " & _
                "Ren_Pc_Bovenmarge, " & _
                "Ren_Pc_Ondermarge, " & _
                "Ren_Pc) " & _
                "VALUES (" & cd_Label & "," & cd_Hypvorm & "," & cd_Soort & "," & cd_Rentevorm & "," & cd_Bouwtype _
                & "," & mnd_Rentevast & "," & mnd_Rentebedenk & "," & Replace(pc_Bandbreedte, ",", ".") & "," & Replace(CStr(Pc_Executie_Van), ",", ".") & "," & Replace(CStr(Pc_Executie), ",", ".") & "," & _
                IIf(marktwaarde_true, "TRUE", "FALSE") & "," & Replace(Pc_MwVanaf, ",", ".") & "," & Replace(Pc_MwTotMet, ",", ".") & "," & _
                IIf(NHGTrue, "TRUE", "FALSE") & "," & Replace(Pc_Bovenmarge, ",", ".") & "," & Replace(Pc_Ondermarge, ",", ".") & "," & Replace(Pc_Rente, ",", ".") & ")"

            ' An OleDbException from the insert is ignored, so that row is left out while the
            ' import goes on.
            Try
                oleDbCommand = New OleDbCommand(Sql_insert, _RenteConnection)
                oleDbCommand.ExecuteNonQuery()
            Catch oleDbException
            End Try
        End If

        oleDbCommand = Nothing
        ' The reader stays open during the insert and is closed only here.
        oleDbDataReader.Close()
        oleDbDataReader = Nothing

        WriteToLog("Einde inlezen pc-executie marktwaarde voor maatschapij: " & cd_Mij & ", label_id:" & cd_Label, ENUM_LogLevel.E_llVerbose)
    End Sub

    ''' <summary>
    ''' Returns the lower bound paired with pc_ExecutieTot in the GetExecutiePc arrays, taking the
    ''' first match; with no match the function ends without Return and yields 0. Example: Tot {0,
    ''' 80, 100} and Van {0, 0, 80} give 80 for 100 and 0 for 90.
    ''' </summary>
    Private Function GetExecutieVan(ByVal pc_ExecutieTot As Single) As Single
        Dim x As Integer

        For x = 0 To _Pc_ExecTot.GetUpperBound(0)
            ' Both sides are compared as Single, since the stored Double is narrowed first;
            ' otherwise a value such as 80.1 would differ between Double and Single and never
            ' match.
            If CSng(_Pc_ExecTot(x)) = pc_ExecutieTot Then
                'Retourneer het veld
                Return _Pc_ExecVan(x)
            End If
        Next
    End Function

    ''' <summary>
    ''' Inserts one arrangement row; the text has its single quotes doubled and is cut to the
    ''' 50-character column.
    ''' </summary>
    Private Sub InsertArrangement(ByVal cd_Mij As String, ByVal cd_Arrangement As Integer, ByVal om_Arrangement As String, ByVal dt_Ingang As System.DateTime)
        Dim oleDbCommand As OleDbCommand
        Dim om_SqlInsert As String
        Dim OleDbException As OleDbException

        WriteToLog("Start opslaan labels voor maatschapij: " & cd_Mij & ", label: " & om_Arrangement, ENUM_LogLevel.E_llInformation)
        ' The date goes in between # signs in month-day-year order, the form of a Jet date
        ' literal.
        om_SqlInsert = "INSERT INTO Arrangementen_" & cd_Mij & " (Arr_Cd_Arrangement, Arr_Om_Arrangement, Arr_Dt_Ingang)" & _
                       " VALUES (" & cd_Arrangement & ",'" & Left(Replace(om_Arrangement, "'", "''"), 50) & "',#" & Format(dt_Ingang, "MM-dd-yyyy") & "#)"

        ' A failing insert, such as a repeated arrangement code hitting the primary key, is
        ' ignored, and the first row stays.
        Try
            oleDbCommand = New OleDbCommand(om_SqlInsert, _RenteConnection)
            oleDbCommand.ExecuteNonQuery()
        Catch OleDbException
        End Try


        WriteToLog("Einde opslaan labels voor maatschapij: " & cd_Mij & ", label: " & om_Arrangement, ENUM_LogLevel.E_llInformation)
        oleDbCommand = Nothing
    End Sub

    ''' <summary>
    ''' Inserts the hypotheek row unless one with the same arrangement, form and aflosvorm exists.
    ''' </summary>
    Private Sub InsertHypotheek(ByVal cd_Mij As String, ByVal cd_Arrangement As Integer, ByVal cd_Hypvorm As Integer, ByVal om_Hypotheek As String, ByVal cd_Aflosvorm As Integer)
        Dim oleDbDataReader As OleDbDataReader
        Dim oleDbCommand As OleDbCommand
        Dim om_Sqlselect As String
        Dim om_SqlInsert As String
        Dim OleDbException As OleDbException

        WriteToLog("Start opslaan hypotheek voor maatschapij: " & cd_Mij & ", hypotheek: " & om_Hypotheek, ENUM_LogLevel.E_llInformation)
        ' The check includes the aflosvorm, but the key does not. A second row with the same
        ' arrangement and form but another aflosvorm passes the check, fails on the key in the
        ' insert, and that error is ignored, so the first row is kept.
        om_Sqlselect = "SELECT * FROM Hypotheken_" & cd_Mij & _
                       " WHERE [Hyp_Cd_Arrangement] = " & CStr(cd_Arrangement) & " AND [Hyp_Cd_Hypvorm] = " & _
                       CStr(cd_Hypvorm) & " AND [Hyp_Cd_Aflosvorm] = " & CStr(cd_Aflosvorm)

        oleDbCommand = New OleDbCommand(om_Sqlselect, _RenteConnection)
        oleDbDataReader = oleDbCommand.ExecuteReader

        If Not oleDbDataReader.Read() Then
            om_SqlInsert = "INSERT INTO Hypotheken_" & cd_Mij & " (Hyp_Cd_Arrangement, Hyp_Cd_Hypvorm, Hyp_Om_Hypotheek, Hyp_Cd_Aflosvorm)" & _
                               " VALUES (" & cd_Arrangement & "," & _
                                             cd_Hypvorm & ",'" & _
                                             Left(Replace(om_Hypotheek, "'", "''"), 100) & "'," & _
                                             CStr(cd_Aflosvorm) & ")"

            Try
                oleDbCommand = New OleDbCommand(om_SqlInsert, _RenteConnection)
                oleDbCommand.ExecuteNonQuery()
            Catch OleDbException
            End Try
        End If

        oleDbCommand = Nothing
        oleDbDataReader.Close()
        oleDbDataReader = Nothing

        WriteToLog("Einde opslaan hypotheek voor maatschapij: " & cd_Mij & ", hypotheek: " & om_Hypotheek, ENUM_LogLevel.E_llInformation)
    End Sub

    ''' <summary>
    ''' Inserts the rentesoort row once per rente form and rente code, the table's key; a repeat is
    ''' skipped by the select.
    ''' </summary>
    Private Sub InsertRentesoort(ByVal cd_Mij As String, ByVal cd_Rente As Integer, ByVal om_Rente As String, ByVal cd_Rentesoort As Integer, ByVal cd_Rentevorm As Integer, ByVal cd_RenteMij As String)
        Dim oleDbDataReader As OleDbDataReader
        Dim oleDbCommand As OleDbCommand
        Dim om_Sqlselect As String
        Dim om_SqlInsert As String
        Dim OleDbException As OleDbException

        WriteToLog("Start opslaan rentesoort voor maatschapij: " & cd_Mij & ", rentesoort: " & cd_Rentesoort, ENUM_LogLevel.E_llInformation)
        om_Sqlselect = "SELECT [Srt_Cd_Rentevorm] FROM Rentesoorten_" & cd_Mij & _
                       " WHERE [Srt_Cd_Rentevorm] = " & CStr(cd_Rentevorm) & " AND  [Srt_Cd_Rente] = " & _
                       CStr(cd_Rente)

        oleDbCommand = New OleDbCommand(om_Sqlselect, _RenteConnection)
        oleDbDataReader = oleDbCommand.ExecuteReader

        ' cd_RenteMij has its quotes doubled but is not shortened; text longer than the
        ' 6-character column makes the insert fail, and that failure is ignored.
        If Not oleDbDataReader.Read() Then
            'Rentesoort insert
            om_SqlInsert = "INSERT INTO Rentesoorten_" & cd_Mij & " (Srt_Cd_Rentevorm, Srt_Cd_Rente, Srt_Om_Rente, Srt_Cd_Rentesoort, Srt_Cd_RenteMij)" & _
                           " VALUES (" & cd_Rentevorm & "," & _
                                         cd_Rente & ",'" & _
                                         Left(Replace(om_Rente, "'", "''"), 50) & "'," & _
                                         CStr(cd_Rentesoort) & ",'" & _
                                         Replace(cd_RenteMij, "'", "''") & "')"
            Try
                oleDbCommand = New OleDbCommand(om_SqlInsert, _RenteConnection)
                oleDbCommand.ExecuteNonQuery()
            Catch OleDbException
            End Try
        End If

        oleDbCommand = Nothing
        oleDbDataReader.Close()
        oleDbDataReader = Nothing

        WriteToLog("Einde opslaan rentesoort voor maatschapij: " & cd_Mij & ", rentesoort: " & cd_Rentesoort, ENUM_LogLevel.E_llInformation)
    End Sub

    ''' <summary>
    ''' Parses the text as an Integer under the current culture; anything unreadable gives 0. For
    ''' example, 12 gives 12, while 1.5 or an empty element gives 0.
    ''' </summary>
    Private Function ReadXmlInteger(ByRef element As Xml.XmlElement) As Integer
        Dim Nr_Language As Integer = 0

        Integer.TryParse(element.InnerText, Nr_Language)

        Return Nr_Language
    End Function

    ''' <summary>
    ''' Commas become points, then text that IsNumeric accepts, or empty text, is parsed under en-US
    ''' so the point is the decimal sign. Example: 4,35 gives 4.35; empty text makes TryParse fail
    ''' and gives 0; text that IsNumeric rejects keeps -1.
    ''' </summary>
    Private Function ReadXmlDouble(ByRef element As Xml.XmlElement) As Double
        Dim cultureInfo_Current As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Dim Nr_Language As Double = -1
        Dim dataelement

        'Pas de cultier aan.
        dataelement = element.InnerText.Replace(",", ".")
        If IsNumeric(dataelement) Or dataelement = "" Then
            ' The thread culture is switched just around the parse and restored right after;
            ' TryParse does not throw, so the restore below is reached.
            Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("en-US")
            Double.TryParse(dataelement, Nr_Language)
            Threading.Thread.CurrentThread.CurrentCulture = cultureInfo_Current
        End If

        Return Nr_Language
    End Function

    ''' <summary>
    ''' Parses under the current culture; unreadable text gives Date.MinValue.
    ''' </summary>
    Private Function ReadXmlDate(ByRef element As Xml.XmlElement) As Date
        Dim dt_Result As Date = Nothing

        Date.TryParse(element.InnerText, dt_Result)
        Return dt_Result
    End Function

    ''' <summary>
    ''' Appends a timestamped line to a weekly log in _databasePath when logging is on and the level
    ''' passes; a file error is swallowed, so it does not stop the import.
    ''' </summary>
    Private Sub WriteToLog(ByVal message As String, ByVal loglevel As modCopy.ENUM_LogLevel)
        If _enableLogging And _logLevel <= loglevel Then
			Dim logfile As IO.StreamWriter = Nothing
			Dim ISOtime As String
			Dim filename
			Dim cal As New Globalization.GregorianCalendar(Globalization.GregorianCalendarTypes.Localized)
			' Weeks start on Monday, and week 1 is the first with four days in the new year, so a
			' new file begins each week; for example, week 7 writes to rentes wk7.log. The year is
			' not in the name, so the same week of another year appends to the same file.
			Dim weeknr As Short = cal.GetWeekOfYear(Now, Globalization.CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
			' The s format gives a sortable local timestamp in yyyy-MM-ddTHH:mm:ss form.
			ISOtime = Now.ToString("s", System.Globalization.DateTimeFormatInfo.InvariantInfo)
			filename = IO.Path.Combine(_databasePath, "rentes wk" & weeknr & ".log")
			Try
				' Opens in append mode, creating the file if needed.
				logfile = My.Computer.FileSystem.OpenTextFileWriter(filename, True)
				logfile.WriteLine(ISOtime & "> " & message)
			Catch ex As Exception

			Finally
				If Not IsNothing(logfile) Then
					logfile.Close()
				End If
			End Try
		End If
    End Sub

#End Region


End Class
