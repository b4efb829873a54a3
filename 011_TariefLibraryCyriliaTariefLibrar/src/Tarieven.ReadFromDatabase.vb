' Loads the tariff tables and scalar rates of the Tarieven class from one OLE DB database, in a
' single pass over one open connection. The fiscal year is read first from the Versie table and
' passed as the positional parameter of each year-filtered query, while the other tables are read
' in full. List-like tables fill arrays of structures that grow by one element per row, and
' single-row tables set scalar fields. Several company tables are merged into the shared
' _Arrangementen array, keyed by Cd_Mij and Cd_Arrangement. Order matters: the later GHF blocks
' extend the arrangements created by the Toetsinkomen block, and the Kredietgrens rows attach to
' Kredietnorm objects looked up per company after the Kredietnorm table has been loaded.
Imports System.Data.OleDb

Partial Public Class Tarieven
    Implements ITarieven

    ''' <summary>
    ''' Fields are overwritten block by block, in the order below. If any query or conversion
    ''' throws, the exception leaves the method and the Using block disposes the connection. Fields
    ''' set by earlier blocks then keep their new values, while fields of later blocks keep whatever
    ''' they held before the call.
    ''' </summary>
    Public Sub ReadFromDatabase() Implements ITarieven.ReadFromDatabase

        ' An empty connection string ends the call before any field is touched. VB string equality
        ' treats Nothing as equal to "", so a Nothing connection string also exits here.
        If _Om_Connectionstring = "" Then Exit Sub
        Dim Sqltext As String = ""

        Dim SqlCmd As OleDbCommand
        Dim Tdb As OleDb.OleDbConnection
        Dim SqlRd As OleDb.OleDbDataReader
        ' Indx is reused as the row counter of each table block. IndxKrediet and IndxToets count
        ' the entries of the nested arrays built by the Chf_Factor block and the arrangement
        ' blocks.
        Dim Indx, IndxKrediet, IndxToets As Integer


        'read once from database
        Tdb = New OleDb.OleDbConnection(_Om_Connectionstring)

        ' This local year is the value bound to each query that filters on Tar_Jr_Fiscaal or
        ' Jr_Fiscaal, and it is also passed to ReadJaarruimte. It comes from Versie and is kept
        ' apart from the _Jr_Fiscaal field, which is taken later from the selected Tbl_Tarieven
        ' row; the two need not be equal.
        Dim Jr_Fiscaal As Integer = 0

        'eerst fiscaal jaar bepalen
        Using Tdb
            ' The connection opened here serves every query in this method and the helper reads
            ' called further down. Each block creates a new SqlCmd and a new SqlRd instead of
            ' reusing the previous objects.
            Tdb.Open()
            Sqltext = "SELECT [Ver_Jr_Fiscaal] FROM Versie"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            ' Only the first row of Versie is used. If the table is empty, the column access on
            ' the next line throws, and the load stops before any field has been written.
            SqlRd.Read()
            Jr_Fiscaal = CInt(SqlRd("Ver_Jr_Fiscaal"))

            'read rendement portfolio
            Sqltext = "SELECT * FROM Tbl_Portfoliopunten ORDER BY Vraagnr, Company"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            ' This pattern is shared by the list blocks. Indx restarts at 0, and ReDim Preserve
            ' sizes the array to exactly Indx + 1 on each row. With three rows the array ends as
            ' elements 0 to 2, even if an earlier call left it longer, because the first ReDim
            ' Preserve to 0 drops the rest. With no rows the loop body never runs, so the array
            ' keeps its previous contents, or stays Nothing on a first call.
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Portfolio(Indx)
                With _Portfolio(Indx)
                    .Nr_Portfolio_ID = CInt(SqlRd("Id"))
                    .Om_Company = CStr(SqlRd("company"))
                    .Nr_Vraag = CInt(SqlRd("vraagnr"))
                    .Nr_Antwoord = CInt(SqlRd("antwoordnr"))
                    .Nr_Punten = CInt(SqlRd("punten"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'read portfoliodata rendement portfolio
            Sqltext = "SELECT * FROM Tbl_Portfoliodata"
            ' This query has no ORDER BY, so _Horizon follows the row order the provider returns.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Horizon(Indx)
                With _Horizon(Indx)
                    .Nr_Horizon_Id = CInt(SqlRd("Id"))
                    .Om_PortOmschrijving = CStr(SqlRd("Naam"))
                    ' Both percentages are stored as Double, while most other percentage fields in
                    ' this method are converted to Single.
                    .Pc_GemiddeldRendement = CDbl(SqlRd("GemRend"))
                    .Pc_StandaardDev = CDbl(SqlRd("StdDev"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Belastingschijf ophalen
            'ophalen arbeidsinkomen tbv belastingschijf
            Sqltext = "SELECT * FROM Tbl_Belastingschijf WHERE [Tar_Jr_Fiscaal] = ? ORDER BY Bls_Bd_Van"
            ' _Belastingschijf ends up in ascending Bls_Bd_Van order, so index 0 is the bracket
            ' with the lowest lower bound.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            ' OLE DB text commands bind parameters by position, not by name, so "@Jr_Fiscaal" is
            ' only a label and the single ? receives Jr_Fiscaal. The same holds for every
            ' AddWithValue call below.
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Belastingschijf(Indx)
                With _Belastingschijf(Indx)
                    .Bd_Van = CDbl(SqlRd("Bls_Bd_Van"))
                    .Bd_Tot = CDbl(SqlRd("Bls_Bd_Tot"))
                    .Pc_Aktief = CSng(SqlRd("Bls_Pc_Aktief"))
                    .Pc_InAktief = CSng(SqlRd("Bls_Pc_InAktief"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Tariefgroep ophalen (arbeidsinkomen)
            Sqltext = "SELECT * FROM Tbl_Tariefgroep ORDER BY Tgp_Id"
            ' Tbl_Tariefgroep is not filtered by fiscal year. All rows are loaded, ordered by
            ' Tgp_Id.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Tariefgroep(Indx)
                With _Tariefgroep(Indx)
                    .Bd_Min = CDbl(SqlRd("Tgp_Bd_Min"))
                    .Bd_Max = CDbl(SqlRd("Tgp_Bd_Max"))
                    .Pc_Inkomen = CSng(SqlRd("Tgp_Pc_ArbeidsInkomen"))
                    .Om = CStr(SqlRd("Tgp_Om"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Arbeidskorting ophalen
            Sqltext = "SELECT * FROM Tbl_Arbeidskorting WHERE [Jr_Fiscaal] = ? ORDER BY In_Aow ASC, Bd_InkomenVan"
            ' Sorting on In_Aow first keeps the rows that share an In_Aow value together, each
            ' group in ascending Bd_InkomenVan order. Because In_Aow is converted to Boolean,
            ' _Arbeidskorting holds at most two consecutive income ladders rather than an
            ' interleaved list.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Arbeidskorting(Indx)
                With _Arbeidskorting(Indx)
                    .In_Aow = CBool(SqlRd("In_Aow"))
                    .Bd_InkomenVan = CDbl(SqlRd("Bd_InkomenVan"))
                    .Bd_InkomenTot = CDbl(SqlRd("Bd_InkomenTot"))
                    .Bd_Basis = CDbl(SqlRd("Bd_Basis"))
                    .Pc_Korting = CSng(SqlRd("Pc_Korting"))
                    .Bd_Afslag = CDbl(SqlRd("Bd_Afslag"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Reiskosten ophalen
            Sqltext = "SELECT * FROM Tbl_Reiskosten WHERE [Tar_Jr_Fiscaal] = ? ORDER BY Rkn_In_OvVerkl ASC, Rkn_An_KmVan"
            ' As with Arbeidskorting, rows are grouped by Rkn_In_OvVerkl and ascend by
            ' Rkn_An_KmVan within each group.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Reiskosten(Indx)
                With _Reiskosten(Indx)
                    .In_Ov = CBool(SqlRd("Rkn_In_OvVerkl"))
                    ' CByte requires a value that rounds into 0..255. A larger or negative
                    ' Rkn_An_KmVan raises an OverflowException and aborts the rest of the load.
                    .An_KmVan = CByte(SqlRd("Rkn_An_KmVan"))
                    .Bd = CDbl(SqlRd("Rkn_Bd"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Ouderen aftrek in de arbeidsinkomen-tabel ophalen
            Sqltext = "SELECT * FROM Tbl_OuderenToeslag ORDER BY Tar_An_Inkomens, Tar_Bd_Inkomen1Box1Vanaf, Tar_Bd_Inkomen2Box1Vanaf"
            ' Tbl_OuderenToeslag is not filtered by year. Rows that share Tar_An_Inkomens form one
            ' run, ordered by the first and then the second income lower bound.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _OuderenToeslag(Indx)
                With _OuderenToeslag(Indx)
                    .An_Inkomens = CInt(SqlRd("Tar_An_Inkomens"))
                    .Bd_Inkomen1Box1Vanaf = CDbl(SqlRd("Tar_Bd_Inkomen1Box1Vanaf"))
                    .Bd_Inkomen1Box1Tot = CDbl(SqlRd("Tar_Bd_Inkomen1Box1Tot"))
                    .Bd_Inkomen2Box1Vanaf = CDbl(SqlRd("Tar_Bd_Inkomen2Box1Vanaf"))
                    .Bd_Inkomen2Box1Tot = CDbl(SqlRd("Tar_Bd_Inkomen2Box1Tot"))
                    .Pc_Toeslag = CSng(SqlRd("Tar_Pc_Toeslag"))
                    .Bd_MaxToeslag = CDbl(SqlRd("Tar_Bd_MaxToeslag"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Huurwaarde ophalen
            Sqltext = "SELECT * FROM Tbl_Huurwaarde WHERE [Tar_Jr_Fiscaal] = ? ORDER BY Hwd_Bd_VanAf ASC"
            ' _Huurwaarde is filled in ascending Hwd_Bd_VanAf order for the fiscal year, so each
            ' row starts where its lower bound lies above the previous row's.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Huurwaarde(Indx)
                With _Huurwaarde(Indx)
                    .Bd_VanAf = CDbl(SqlRd("Hwd_Bd_VanAf"))
                    .Pc = CSng(SqlRd("Hwd_Pc"))
                    .Bd_Max = CDbl(SqlRd("Hwd_Bd_Max"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Courtage ophalen
            Sqltext = "SELECT * FROM Tbl_Courtage ORDER BY Fce_Bd_VanAf"
            ' Tbl_Courtage, Tbl_Taxatie and Tbl_Notarisakte are read without a year filter. Each
            ' table fills its own array in ascending order of its VanAf column.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Courtage(Indx)
                With _Courtage(Indx)
                    .Bd_VanAf = CDbl(SqlRd("Fce_Bd_VanAf"))
                    .Bd_Franchise = CDbl(SqlRd("Fce_Bd_Franchise"))
                    .Bd_Vast = CDbl(SqlRd("Fce_Bd_Vast"))
                    .Pc = CSng(SqlRd("Fce_Pc"))
                    .Bd_Min = CDbl(SqlRd("Fce_Bd_Min"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Taxatie ophalen
            Sqltext = "SELECT * FROM Tbl_Taxatie ORDER BY Txi_Bd_VanAf"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Taxatie(Indx)
                With _Taxatie(Indx)
                    .Bd_VanAf = CDbl(SqlRd("Txi_Bd_VanAf"))
                    .Bd_Franchise = CDbl(SqlRd("Txi_Bd_Franchise"))
                    .Bd_Vast = CDbl(SqlRd("Txi_Bd_Vast"))
                    .Pc = CSng(SqlRd("Txi_Pc"))
                    .Bd_Min = CDbl(SqlRd("Txi_Bd_Min"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Notarisakte ophalen
            Sqltext = "SELECT * FROM Tbl_Notarisakte ORDER BY Nak_Bd_VanAf"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Notarisakte(Indx)
                With _Notarisakte(Indx)
                    .Bd_VanAf = CDbl(SqlRd("Nak_Bd_VanAf"))
                    ' The Notarisakte columns Nak_Bd_Minimum, Nak_Bd_Maximum and
                    ' Nak_Bd_HypInschrijving are mapped onto the shorter field names Bd_Min,
                    ' Bd_Max and Bd_Inschrijving.
                    .Bd_Min = CDbl(SqlRd("Nak_Bd_Minimum"))
                    .Bd_Max = CDbl(SqlRd("Nak_Bd_Maximum"))
                    .Bd_Inschrijving = CDbl(SqlRd("Nak_Bd_HypInschrijving"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Fondsrendement ophalen
            Sqltext = "SELECT * FROM Tbl_FondsRendement ORDER BY MijId, Hypotheekvorm, FondsId"
            ' All fund rows are loaded without a filter, ordered by MijId, Hypotheekvorm and
            ' FondsId, so the funds of one MijId sit together in the array.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _FondsRendement(Indx)
                With _FondsRendement(Indx)
                    .Maatschappij = CStr(SqlRd("MijId"))
                    .Hypotheekvorm = CInt(SqlRd("Hypotheekvorm"))
                    .Omschrijving = CStr(SqlRd("Omschrijving"))
                    .Om_Id = CStr(SqlRd("FondsId"))
                    .Om_Code = CStr(SqlRd("Code"))
                    .Pc_Voorbeeld = CSng(SqlRd("Voorbeeld_Rendement"))
                    .Pc_Historisch = CSng(SqlRd("Historisch_Rendement"))
                    .Pc_HistAfslag = CSng(SqlRd("HistAfslag_Rendement"))
                    .Pc_Aankoopkosten = CSng(SqlRd("Aankoopkosten"))
                    .Pc_Verkoopkosten = CSng(SqlRd("Verkoopkosten"))
                    .Pc_Beheerskosten = CSng(SqlRd("Beheerskosten"))
                    .Pc_BeheerskostenMij = CSng(SqlRd("BeheerskostenMij"))
                    .Pc_BeheerskostenBeheerder = CSng(SqlRd("BeheerskostenBeheerder"))
                    .Pc_BeheerskostenGarantie = CSng(SqlRd("BeheerskostenGarantie"))
                    .Pc_BeleggingDeposito = CSng(SqlRd("BeleggingDeposito"))
                    .Pc_ValutaRisicoDeposito = CSng(SqlRd("ValutaRisicoDeposito"))
                    .Pc_BeleggingObligatie = CSng(SqlRd("BeleggingObligatie"))
                    .Pc_ValutaRisicoObligatie = CSng(SqlRd("ValutaRisicoObligatie"))
                    .Pc_BeleggingVastgoed = CSng(SqlRd("BeleggingVastgoed"))
                    .Pc_ValutaRisicoVastgoed = CSng(SqlRd("ValutaRisicoVastgoed"))
                    .Pc_BeleggingMix = CSng(SqlRd("BeleggingMix"))
                    .Pc_ValutaRisicoMix = CSng(SqlRd("ValutaRisicoMix"))
                    .Pc_BeleggingAandelen = CSng(SqlRd("BeleggingAandelen"))
                    .Pc_ValutaRisicoAandelen = CSng(SqlRd("ValutaRisicoAandelen"))
                    .Pc_BeleggingEmerging = CSng(SqlRd("BeleggingEmerging"))
                    .Pc_ValutaRisicoEmerging = CSng(SqlRd("ValutaRisicoEmerging"))
                    .In_Bonusfonds = CBool(SqlRd("BonusFonds"))
                    ' Only profiel, Cd_HDN_CodeFondsMij and Cd_HDN_LX_CodeFondsMij may be DBNull;
                    ' they then default to 0 or an empty string. Every other column in this block
                    ' is converted directly, so a null in any of them throws an
                    ' InvalidCastException.
                    If Not IsDBNull(SqlRd("profiel")) Then .Cd_Categorie = CInt(SqlRd("profiel")) Else .Cd_Categorie = 0
                    If Not IsDBNull(SqlRd("Cd_HDN_CodeFondsMij")) Then .Cd_HDN_CodeFondsMij = CStr(SqlRd("Cd_HDN_CodeFondsMij")) Else .Cd_HDN_CodeFondsMij = ""
                    .Jr_EigenHistorie = CInt(SqlRd("Jr_EigenHistorie"))
                    If Not IsDBNull(SqlRd("Cd_HDN_LX_CodeFondsMij")) Then .Cd_HDN_LX_CodeFondsMij = CStr(SqlRd("Cd_HDN_LX_CodeFondsMij")) Else .Cd_HDN_LX_CodeFondsMij = ""
                    .Pc_InlegDefault = CSng(SqlRd("Pc_InlegDefault"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Kinderbijslag Ophalen, per nummer van kind
            Sqltext = "SELECT * FROM Tbl_Kinderbijslag WHERE [Tar_Jr_Fiscaal] = ?"
            ' This query has no ORDER BY, so _Kinderbijslag follows the provider's row order. Each
            ' row carries its own An_Kinderen, and the array index is not tied to that value.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _Kinderbijslag(Indx)
                With _Kinderbijslag(Indx)
                    .An_Kinderen = CLng(SqlRd("Kbs_An_Kinderen"))
                    .Bd_Tm5 = CSng(SqlRd("Kbs_Bd_Tm5"))
                    .Bd_Tm11 = CSng(SqlRd("Kbs_Bd_Tm11"))
                    .Bd_Tm17 = CSng(SqlRd("Kbs_Bd_Tm17"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Zelfstandigenaftrek ophalen
            Sqltext = "SELECT * FROM Tbl_ZelfstandigenAftrek"
            ' Tbl_ZelfstandigenAftrek is not filtered by year. Every row is kept, and each is
            ' tagged with its Tar_Jr_Fiscaal in Jr_Aftrek, so the array can hold several years
            ' side by side.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _ZelfstandigenAftrek(Indx)
                With _ZelfstandigenAftrek(Indx)
                    .Jr_Aftrek = CInt(SqlRd("Tar_Jr_Fiscaal"))
                    .Bd_Aftrek = CDbl(SqlRd("Bd_Aftrek"))
                    .Bd_Winst_Van = CDbl(SqlRd("Bd_Winst_Van"))
                    .Bd_AfbouwPerJaar = CDbl(SqlRd("Bd_AfbouwPerJaar"))
                    .Jr_AfbouwVanaf = CInt(SqlRd("Jr_AfbouwVanaf"))
                    .Jr_AfbouwTot = CInt(SqlRd("Jr_AfbouwTot"))
                    .Bd_AfbouwTot = CDbl(SqlRd("Bd_AfbouwTot"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Meewerkaftrek ophalen
            Sqltext = "SELECT * FROM Tbl_MeewerkAftrek WHERE [Tar_Jr_Fiscaal] = ? ORDER BY An_Uren_Van"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _MeewerkAftrek(Indx)
                With _MeewerkAftrek(Indx)
                    ' Only the lower bound An_Uren_Van is read into An_Uren, and the rows ascend
                    ' on it.
                    .An_Uren = CInt(SqlRd("An_Uren_Van"))
                    .Pc_Aftrek = CSng(SqlRd("Pc_WinstAftrek"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'Jaar en Datumingang van tarieven ophalen
            Sqltext = "SELECT DISTINCT Tar_Dt_Ingang FROM Tbl_Tarieven ORDER BY Tar_Dt_Ingang DESC"
            ' DISTINCT with descending order puts the latest Tar_Dt_Ingang first, and only that
            ' row is read. The tariff set is therefore chosen by the latest start date, not by the
            ' year read from Versie. An empty Tbl_Tarieven makes the next line throw.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            SqlRd.Read()
            Dim DtIngang As Date = CDate(SqlRd("Tar_Dt_Ingang"))
            SqlRd.Close()

            'Tarieven ophalen
            Sqltext = "SELECT * FROM Tbl_Tarieven WHERE [Tar_Dt_Ingang] = ?"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            ' The date parameter is given an explicit OleDbType.Date, unlike the year parameters
            ' added through AddWithValue, so the ? is compared as a date value.
            SqlCmd.Parameters.Add("@Dt_Ingang", OleDbType.Date).Value = DtIngang
            SqlRd = SqlCmd.ExecuteReader
            ' If several rows share that Tar_Dt_Ingang, only the first one returned sets the
            ' fields below.
            SqlRd.Read()

            'write from Database
            _Jr_Fiscaal = CInt(SqlRd("Tar_Jr_Fiscaal"))
            _An_SVW_Dagen = CInt(SqlRd("Tar_An_SVW_Dagen"))
            _Bd_AOW_Gehuwd = CDbl(SqlRd("Tar_Bd_AOW_Gehuwd"))
            _Bd_AOW_Ongehuwd = CDbl(SqlRd("Tar_Bd_AOW_Ongehuwd"))
            _Bd_AOW_OngehuwdKind = CDbl(SqlRd("Tar_Bd_AOW_OngehuwdKind"))
            _Pc_AOW_Toeslag = CSng(SqlRd("Tar_Pc_AOW_Toeslag"))
            _Dt_AOW_Toeslag = CDate(SqlRd("Tar_Dt_AOW_Toeslag"))
            _Bd_AOW_KortingGrens = CDbl(SqlRd("Tar_Bd_AOW_KortingGrens"))
            _Bd_Anw = CDbl(SqlRd("Tar_Bd_Anw"))
            _Bd_AnwKind = CDbl(SqlRd("Tar_Bd_AnwKind"))
            _Bd_Anw_Wezen = CDbl(SqlRd("Tar_Bd_Anw_Wezen"))
            _Pc_Wia = CSng(SqlRd("Tar_Pc_Wia"))
            _Bd_MinimumLoon = CDbl(SqlRd("Tar_Bd_MinimumLoon"))
            _Pc_WW_Werkgever = CSng(SqlRd("Tar_Pc_WW_Werkgever"))
            _Pc_WW_Werknemer = CSng(SqlRd("Tar_Pc_WW_Werknemer"))
            _Bd_WW_MaxDagInkomen = CDbl(SqlRd("Tar_Bd_WW_MaxDagInkomen"))
            _Bd_WW_DagFranchise = CDbl(SqlRd("Tar_Bd_WW_DagFranchise"))
            _Pc_ZFW_Werkgever = CSng(SqlRd("Tar_Pc_ZFW_Werkgever"))
            _Pc_ZFW_Werknemer = CSng(SqlRd("Tar_Pc_ZFW_Werknemer"))
            _Bd_ZFW_Nominaal = CDbl(SqlRd("Tar_Bd_ZFW_Nominaal"))
            _Pc_Overheveling = CSng(SqlRd("Tar_Pc_Overheveling"))
            _Bd_OverhevelingMaxInk = CDbl(SqlRd("Tar_Bd_OverhevelingMaxInk"))
            _Pc_Arbeidskosten = CSng(SqlRd("Tar_Pc_Arbeidskosten"))
            _Bd_ArbeidskostenMin = CDbl(SqlRd("Tar_Bd_ArbeidskostenMin"))
            _Bd_ArbeidskostenMax = CDbl(SqlRd("Tar_Bd_ArbeidskostenMax"))
            _Bd_ArbeidskostenInAktief = CDbl(SqlRd("Tar_Bd_ArbeidskostenInAktief"))
            _Bd_OuderenAftrek_Loongrens = CDbl(SqlRd("Tar_Bd_OuderenAftrek_Loongrens"))
            ' Indexes 0 and 1 are written without a ReDim. _Bd_OuderenAftrek and
            ' _Bd_AanvOuderenAftrek must therefore already have at least two elements when this
            ' runs, or the assignment throws.
            _Bd_OuderenAftrek(0) = CDbl(SqlRd("Tar_Bd_OuderenAftrek1"))
            _Bd_OuderenAftrek(1) = CDbl(SqlRd("Tar_Bd_OuderenAftrek2"))
            _Bd_AanvOuderenAftrek(0) = CDbl(SqlRd("Tar_Bd_AanvOuderenAftrek1"))
            _Bd_AanvOuderenAftrek(1) = CDbl(SqlRd("Tar_Bd_AanvOuderenAftrek2"))
            _Bd_MaxAftrek_Consumtief = CDbl(SqlRd("Tar_Bd_MaxAftrek_Consumtief"))
            _Bd_MaxAftrek_Lijfrente = CDbl(SqlRd("Tar_Bd_MaxAftrek_Lijfrente"))
            _Bd_MaxPremieSpaar = CDbl(SqlRd("Tar_Bd_MaxPremieSpaar"))
            _Bd_MaxSpaarloon = CDbl(SqlRd("Tar_Bd_MaxSpaarloon"))
            _Pc_VB = CSng(SqlRd("Tar_Pc_VB"))
            _Bd_VB_Franchise_Ongehuwd = CDbl(SqlRd("Tar_Bd_VB_Franchise_Ongehuwd"))
            _Bd_VB_Franchise_Gehuwd = CDbl(SqlRd("Tar_Bd_VB_Franchise_Gehuwd"))
            _Pc_BtwHoog = CSng(SqlRd("Tar_Pc_BtwHoog"))
            _Pc_BtwLaag = CSng(SqlRd("Tar_Pc_BtwLaag"))
            _Pc_Overdrachtsbelasting = CSng(SqlRd("Tar_Pc_Overdrachtsbelasting"))
            _Pc_OverdrachtsbelastingStarters = CSng(SqlRd("Tar_Pc_OverdrachtsbelastingStarters"))
            _Pc_OverdrachtsbelastingBeleggers = CSng(SqlRd("Tar_Pc_OverdrachtsbelastingBeleggers"))
            _Bd_KadastraalRechtMet = CDbl(SqlRd("Tar_Bd_KadastraalRechtMet"))
            _Bd_KadastraalRechtZonder = CDbl(SqlRd("Tar_Bd_KadastraalRechtZonder"))
            _Bd_GeheelPerceel = CDbl(SqlRd("Tar_Bd_GeheelPerceel"))
            _Bd_GedeeldPerceel = CDbl(SqlRd("Tar_Bd_GedeeldPerceel"))
            _Bd_Registratierecht = CDbl(SqlRd("Tar_Bd_Registratierecht"))
            _Pc_KortingHypAkte = CSng(SqlRd("Tar_Pc_KortingHypAkte"))
            _Bd_AOW_Franchise_Gehuwd = CDbl(SqlRd("Tar_Bd_AOW_Franchise_Gehuwd"))
            _Bd_AOW_Franchise_Ongehuwd = CDbl(SqlRd("Tar_Bd_AOW_Franchise_Ongehuwd"))
            _Pc_ForDotatie = CSng(SqlRd("Tar_Pc_ForDotatie"))
            _Bd_ForDotatieMax = CDbl(SqlRd("Tar_Bd_ForDotatieMax"))
            _Bd_ZFW_MaxGrondslag = CDbl(SqlRd("Tar_Bd_ZFW_MaxGrondslag"))
            _Pc_MaxLevensloop = CSng(SqlRd("Tar_Pc_MaxLevensloop"))
            _Lft_LevensloopUitzonderingVan = CInt(SqlRd("Tar_Lft_LevensloopUitzonderingVan"))
            _Lft_LevensloopUitzonderingTot = CInt(SqlRd("Tar_Lft_LevensloopUitzonderingTot"))
            _Dt_LevensloopPeildatum = CDate(SqlRd("Tar_Dt_LevensloopPeildatum"))
            _Pc_StaatsRente = CSng(SqlRd("Tar_Pc_StaatsRente"))
            _Bd_ModaalInkomen = CDbl(SqlRd("Tar_Bd_ModaalInkomen"))
            _Bd_JRU_Franchise = CDbl(SqlRd("Tar_Bd_JRU_Franchise"))
            _Bd_JRU_MaxPremiegrondslag = CDbl(SqlRd("Tar_Bd_JRU_MaxPremiegrondslag"))
            _Pc_WGA_2Mnd = CSng(SqlRd("Tar_Pc_WGA_2Mnd"))
            _Pc_WGA_Na2Mnd = CSng(SqlRd("Tar_Pc_WGA_Na2Mnd"))
            _Pc_ProvisieStarterslening = CSng(SqlRd("Tar_Pc_ProvisieStarterslening"))
            _Pc_MkbWinstvrijstelling = CSng(SqlRd("Tar_Pc_MkbWinstvrijstelling"))
            _Bd_AOW_GehuwdVakantieToeslag = CDbl(SqlRd("Tar_Bd_AOW_GehuwdVakantieToeslag"))
            _Bd_AOW_OngehuwdVakantieToeslag = CDbl(SqlRd("Tar_Bd_AOW_OngehuwdVakantieToeslag"))
            _Bd_AOW_OngehuwdKindVakantieToeslag = CDbl(SqlRd("Tar_Bd_AOW_OngehuwdKindVakantieToeslag"))
            _An_SVW_DagenUitkering = CInt(SqlRd("Tar_An_SVW_DagenUitkering"))
            ' The field _An_Loondienstvak_Dagen is filled from the column
            ' Tar_An_Loontijdvak_Dagen. The two names differ, which matters when searching for
            ' either one.
            _An_Loondienstvak_Dagen = CInt(SqlRd("Tar_An_Loontijdvak_Dagen"))
            _Bd_AOW_Franchise_Gehuwd_Eindloon = CDbl(SqlRd("Tar_Bd_AOW_Franchise_Gehuwd_Eindloon"))
            _Bd_AOW_Franchise_Ongehuwd_Eindloon = CDbl(SqlRd("Tar_Bd_AOW_Franchise_Ongehuwd_Eindloon"))
            _Pc_MaandlastStudielening15jr = CSng(SqlRd("Tar_Pc_MaandlastStudielening15jr"))
            _Pc_MaandlastStudielening35jr = CSng(SqlRd("Tar_Pc_MaandlastStudielening35jr"))
            _Pc_EindloonOpbouwMax = CSng(SqlRd("Tar_Pc_EindloonOpbouwMax"))
            _Pc_MiddelloonOpbouwMax = CSng(SqlRd("Tar_Pc_MiddelloonOpbouwMax"))
            _Bd_OverdrachtsbelastingStartersVrijstelling = CDbl(SqlRd("Tar_Bd_OverdrachtsbelastingStartersVrijstelling"))
            SqlRd.Close()


            'Heffingskortingen ophalen
            Sqltext = "SELECT * FROM Tbl_Heffingskorting WHERE [Tar_Jr_Fiscaal] = ?"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            ' Only the first Tbl_Heffingskorting row for the fiscal year is read. A year without a
            ' row makes the first column access below throw.
            SqlRd.Read()

            _Bd_Basiskorting = CDbl(SqlRd("Tar_Bd_Basiskorting"))
            _Bd_BasisKortingNa65 = CDbl(SqlRd("Tar_Bd_BasisKortingNa65"))
            _Dt_BasiskortingAfbouw = CDate(SqlRd("Tar_Dt_BasiskortingAfbouw"))
            _An_BasiskortingAfbouw = CInt(SqlRd("Tar_An_BasiskortingAfbouw"))
            _Dt_BasiskortingAfbouwVanaf = CDate(SqlRd("Tar_Dt_BasiskortingAfbouwVanaf"))
            _Dt_BasiskortingAfbouwPeil = CDate(SqlRd("Tar_Dt_BasiskortingAfbouwPeil"))
            _Dt_BasiskortingAfbouwKind = CDate(SqlRd("Tar_Dt_BasiskortingAfbouwKind"))
            _Bd_BasiskortingInkAfbouwVanaf = CDbl(SqlRd("Tar_Bd_BasiskortingInkAfbouwVanaf"))
            _Bd_BasiskortingInkAfbouwMax = CDbl(SqlRd("Tar_Bd_BasiskortingInkAfbouwMax"))
            _Pc_BasiskortingInkAfbouw = CSng(SqlRd("Tar_Pc_BasiskortingInkAfbouw"))
            _Bd_BasiskortingInkAfbouwVanafNa65 = CDbl(SqlRd("Tar_Bd_BasiskortingInkAfbouwVanafNa65"))
            _Bd_BasiskortingInkAfbouwMaxNa65 = CDbl(SqlRd("Tar_Bd_BasiskortingInkAfbouwMaxNa65"))
            _Pc_BasiskortingInkAfbouwNa65 = CSng(SqlRd("Tar_Pc_BasiskortingInkAfbouwNa65"))

            ' These are separate scalar fields taken from Tbl_Heffingskorting. They are distinct
            ' from the _Arbeidskorting array loaded earlier from Tbl_Arbeidskorting.
            _Bd_Arbeidskorting = CDbl(SqlRd("Tar_Bd_Arbeidskorting"))
            _Bd_Arbeidskorting57_59 = CDbl(SqlRd("Tar_Bd_Arbeidskorting57_59"))
            _Bd_Arbeidskorting60_61 = CDbl(SqlRd("Tar_Bd_Arbeidskorting60_61"))
            _Bd_Arbeidskorting62_64 = CDbl(SqlRd("Tar_Bd_Arbeidskorting62_64"))
            _Bd_ArbeidskortingNa65 = CDbl(SqlRd("Tar_Bd_ArbeidskortingNa65"))

            _Pc_ArbeidsKortingLaag = CSng(SqlRd("Tar_Pc_ArbeidsKortingLaag"))
            ' _Pc_ArbeidskortingLaagNa65 is filled from the column Tar_Pc_VerlagingArbeidNa65,
            ' whose name does not follow the field name.
            _Pc_ArbeidskortingLaagNa65 = CSng(SqlRd("Tar_Pc_VerlagingArbeidNa65"))
            _Pc_ArbeidsKortingHoog = CSng(SqlRd("Tar_Pc_ArbeidsKortingHoog"))
            _Pc_ArbeidsKortingHoog57_59 = CSng(SqlRd("Tar_Pc_ArbeidsKortingHoog57_59"))
            _Pc_ArbeidsKortingHoog60_61 = CSng(SqlRd("Tar_Pc_ArbeidsKortingHoog60_61"))
            _Pc_ArbeidsKortingHoog62_64 = CSng(SqlRd("Tar_Pc_ArbeidsKortingHoog62_64"))
            _Pc_ArbeidsKortingHoogNa65 = CSng(SqlRd("Tar_Pc_ArbeidsKortingHoogNa65"))

            _Bd_MaxArbeidsKortingLaag = CDbl(SqlRd("Tar_Bd_MaxArbeidsKortingLaag"))
            _Bd_ArbeidskortingGrens = CDbl(SqlRd("Tar_Bd_ArbeidskortingGrens"))
            _Pc_ArbeidskortingGrens = CSng(SqlRd("Tar_Pc_ArbeidskortingGrens"))
            _Bd_ArbeidskortingMaxMindering = CDbl(SqlRd("Tar_Bd_ArbeidskortingMaxMindering"))
            _Pc_ArbeidskortingGrensNa65 = CSng(SqlRd("Tar_Pc_ArbeidskortingGrensNa65"))
            _Bd_ArbeidskortingMaxMinderingNa65 = CDbl(SqlRd("Tar_Bd_ArbeidskortingMaxMinderingNa65"))

            _Bd_MinInkomen = CDbl(SqlRd("Tar_Bd_MinInkomen"))
            _Bd_KinderKorting = CDbl(SqlRd("Tar_Bd_KinderKorting"))
            _Bd_KinderKortingNa65 = CDbl(SqlRd("Tar_Bd_KinderKortingNa65"))
            _Bd_MaxInkomenKinderKorting = CDbl(SqlRd("Tar_Bd_MaxInkomenKinderKorting"))
            _Bd_CombinatieKorting = CDbl(SqlRd("Tar_Bd_CombinatieKorting"))
            _Bd_CombinatieKortingNa65 = CDbl(SqlRd("Tar_Bd_CombinatieKortingNa65"))
            _Bd_MinInkomenCombinatieKorting = CDbl(SqlRd("Tar_Bd_MinInkomenCombinatieKorting"))
            _Bd_AanvCombinatieKorting = CDbl(SqlRd("Tar_Bd_AanvCombinatieKorting"))
            _Bd_AanvCombinatieKortingNa65 = CDbl(SqlRd("Tar_Bd_AanvCombinatieKortingNa65"))
            _Bd_AanvCombinatieKortingMax = CDbl(SqlRd("Tar_Bd_AanvCombinatieKortingMax"))
            _Bd_AanvCombinatieKortingMaxNa65 = CDbl(SqlRd("Tar_Bd_AanvCombinatieKortingMaxNa65"))
            _Pc_AanvCombinatieKorting = CSng(SqlRd("Tar_Pc_AanvCombinatieKorting"))
            _Pc_AanvCombinatieKortingNa65 = CSng(SqlRd("Tar_Pc_AanvCombinatieKortingNa65"))

            _Bd_OuderKorting = CDbl(SqlRd("Tar_Bd_OuderKorting"))
            _Bd_OuderKortingNa65 = CDbl(SqlRd("Tar_Bd_OuderKortingNa65"))
            _Bd_AanvOuderKorting = CDbl(SqlRd("Tar_Bd_AanvOuderKorting"))
            _Bd_AanvOuderKortingNa65 = CDbl(SqlRd("Tar_Bd_AanvOuderKortingNa65"))
            _Pc_AanvOuderKorting = CSng(SqlRd("Tar_Pc_AanvOuderKorting"))
            _Pc_AanvOuderKortingNa65 = CSng(SqlRd("Tar_Pc_AanvOuderKortingNa65"))
            _Bd_OuderenKorting = CDbl(SqlRd("Tar_Bd_OuderenKorting"))

            _Bd_MaxInkomenOuderenKorting = CDbl(SqlRd("Tar_Bd_MaxInkomenOuderenKorting"))
            _Pc_AfbouwOuderenKorting = CSng(SqlRd("Tar_Pc_AfbouwOuderenKorting"))
            _Pc_MaxKinderKorting = CSng(SqlRd("Tar_Pc_MaxKinderKorting"))
            _Pc_MaxKinderKortingNa65 = CSng(SqlRd("Tar_Pc_MaxKinderKortingNa65"))
            _Bd_LaagInkomenKinderKorting = CDbl(SqlRd("Tar_Bd_LaagInkomenKinderKorting"))
            _Bd_AlleenstaandeOuderenKorting = CDbl(SqlRd("Tar_Bd_AlleenstaandeOuderenKorting"))

            _Bd_KinderToeslag_Box1 = CDbl(SqlRd("Tar_Bd_KinderToeslag_Box1"))
            _Pc_KinderToeslag_Box1 = CSng(SqlRd("Tar_Pc_KinderToeslag_Box1"))

            _Bd_KindBudgetGrens = CDbl(SqlRd("Tar_Bd_KindBudgetGrens"))
            _Pc_KindBudgetGrens = CSng(SqlRd("Tar_Pc_KindBudgetGrens"))

            ' The child budget amounts are held as six fixed fields plus the 1215, 1617 and
            ' Ouderkop amounts, not as an array.
            _Bd_KindBudget1Kind = CDbl(SqlRd("Tar_Bd_KindBudget1Kind"))
            _Bd_KindBudget2Kind = CDbl(SqlRd("Tar_Bd_KindBudget2Kind"))
            _Bd_KindBudget3Kind = CDbl(SqlRd("Tar_Bd_KindBudget3Kind"))
            _Bd_KindBudget4Kind = CDbl(SqlRd("Tar_Bd_KindBudget4Kind"))
            _Bd_KindBudget5Kind = CDbl(SqlRd("Tar_Bd_KindBudget5Kind"))
            _Bd_KindBudget6Kind = CDbl(SqlRd("Tar_Bd_KindBudget6Kind"))
            _Bd_KindBudget1215 = CDbl(SqlRd("Tar_Bd_KindBudget1215"))
            _Bd_KindBudget1617 = CDbl(SqlRd("Tar_Bd_KindBudget1617"))
            _Bd_KindBudgetOuderkop = CDbl(SqlRd("Tar_Bd_KindBudgetOuderkop"))

            _Bd_DoorwerkDrempel = CDbl(SqlRd("Tar_Bd_DoorwerkDrempel"))
            _Bd_DoorwerkMax = CDbl(SqlRd("Tar_Bd_DoorwerkMax"))
            _Pc_Doorwerk62 = CSng(SqlRd("Tar_Pc_Doorwerk62"))
            _Pc_Doorwerk63 = CSng(SqlRd("Tar_Pc_Doorwerk63"))
            _Pc_Doorwerk64 = CSng(SqlRd("Tar_Pc_Doorwerk64"))
            _Pc_Doorwerk65 = CSng(SqlRd("Tar_Pc_Doorwerk65"))
            _Pc_Doorwerk66 = CSng(SqlRd("Tar_Pc_Doorwerk66"))
            _Pc_Doorwerk67 = CSng(SqlRd("Tar_Pc_Doorwerk67"))
            ' From here on, values go through ReadFromDatareader, which receives the reader, the
            ' column name and the target, instead of being converted with a direct cast.
            ReadFromDatareader(SqlRd, "Tar_Bd_OuderenKortingMaxInkomen", _Bd_OuderenKortingMaxInkomen)
            ReadFromDatareader(SqlRd, "Tar_Bd_Werkbonus", _Bd_Werkbonus)

            ' ReDim without Preserve gives _Bd_WerkbonusGrens, and likewise _Pc_WerkbonusGrens, a
            ' new two-element array on every call. Any slot not written by the helper therefore
            ' reads as 0, not as a value from an earlier call.
            ReDim _Bd_WerkbonusGrens(1)
            ReadFromDatareader(SqlRd, "Tar_Bd_WerkbonusGrens1", _Bd_WerkbonusGrens(0))
            ReadFromDatareader(SqlRd, "Tar_Bd_WerkbonusGrens2", _Bd_WerkbonusGrens(1))
            ReDim _Pc_WerkbonusGrens(1)
            ReadFromDatareader(SqlRd, "Tar_Pc_WerkbonusGrens1", _Pc_WerkbonusGrens(0))
            ReadFromDatareader(SqlRd, "Tar_Pc_WerkbonusGrens2", _Pc_WerkbonusGrens(1))

            SqlRd.Close()


            ' VrijstellingKapitaal Box1 en jaren EBV en andere dingen ophalen
            Sqltext = "SELECT * FROM Tbl_Box1 WHERE [Tar_Jr_Fiscaal] = ?"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            SqlRd.Read()
            ' Tbl_Box1 and Tbl_Box3 both have a Tar_Bd_VrijstellingKapitaal column. This one goes
            ' to _Bd_VrijstellingKapitaalBox1 and the Box3 value to _Bd_VrijstellingKapitaalBox3,
            ' so the two do not overwrite each other.
            _Bd_VrijstellingKapitaalBox1 = CDbl(SqlRd("Tar_Bd_VrijstellingKapitaal"))
            _Bd_VrijstellingKapitaal_15jaar = CDbl(SqlRd("Tar_Bd_VrijstellingKapitaal_15jaar"))
            _Jr_AfbouwHypRenteAftrek = CInt(SqlRd("Tar_Jr_AfbouwHypRenteAftrek"))
            _Pc_AfbouwHypRenteAftrek = CSng(SqlRd("Tar_Pc_AfbouwHypRenteAftrek"))
            _Pc_AfbouwHypRenteAftrekTot = CSng(SqlRd("Tar_Pc_AfbouwHypRenteAftrekTot"))
            _Pc_AfbouwHypRenteAftrekVanaf = CSng(SqlRd("Tar_Pc_AfbouwHypRenteAftrekVanaf"))
            _Jr_AfbouwNihilSchuldAftrek = CInt(SqlRd("Tar_Jr_AfbouwNihilSchuldAftrek"))
            _Pc_AfbouwNihilSchuldAftrek = CSng(SqlRd("Tar_Pc_AfbouwNihilSchuldAftrek"))
            _Jr_AfbouwVersneldHypRenteAftrek = CInt(SqlRd("Tar_Jr_AfbouwVersneldHypRenteAftrek"))
            _Pc_AfbouwVersneldHypRenteAftrek = CSng(SqlRd("Tar_Pc_AfbouwVersneldHypRenteAftrek"))
            _Jr_AfbouwEinde = CInt(SqlRd("Tar_Jr_AfbouwEinde"))

            SqlRd.Close()

            'Belastingschijf Box2 ophalen 
            Sqltext = "SELECT * FROM Tbl_BelastingschijfBox2 WHERE [Tar_Jr_Fiscaal] = ?"
            ' The Box2 brackets reuse the Belastingschijf structure, and this query has no ORDER
            ' BY, so the brackets keep the provider's row order rather than ascending Bd_Van.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _BelastingschijfBox2(Indx)
                With _BelastingschijfBox2(Indx)
                    .Bd_Van = CDbl(SqlRd("Bls_Bd_Van"))
                    .Bd_Tot = CDbl(SqlRd("Bls_Bd_Tot"))
                    .Pc_Aktief = CSng(SqlRd("Bls_Pc_Aktief"))
                    ' No column is read for Pc_InAktief in Box2, so each bracket gets 0.
                    .Pc_InAktief = 0
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            ' Box3 ophalen
            Sqltext = "SELECT * FROM Tbl_Box3 WHERE [Tar_Jr_Fiscaal] = ?"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            ' Tbl_Box3 contributes a single row per fiscal year; only the first matching row is
            ' read, and a missing year throws on the next column access.
            SqlRd.Read()

            _Bd_Drempel = CDbl(SqlRd("Tar_Bd_Drempel"))
            _Bd_AlgemeneVermogensvrijeVoet = CDbl(SqlRd("Tar_Bd_AlgemeneVermogensvrijeVoet"))
            _Bd_KinderToeslag = CDbl(SqlRd("Tar_Bd_KinderToeslag"))
            _Bd_MaxGrondslag = CDbl(SqlRd("Tar_Bd_MaxGrondslag"))
            _Bd_VrijstellingKapitaalBox3 = CDbl(SqlRd("Tar_Bd_VrijstellingKapitaal"))
            _Pc_Belastingheffing = CSng(SqlRd("Tar_Pc_Belastingheffing"))
            _Pc_ForfaitairRendementSpaar = CSng(SqlRd("Tar_Pc_ForfaitairRendementSpaar"))
            _Pc_ForfaitairRendementBelegging = CSng(SqlRd("Tar_Pc_ForfaitairRendementBelegging"))
            _Pc_ForfaitairRendementSchulden = CSng(SqlRd("Tar_Pc_ForfaitairRendementSchulden"))


            SqlRd.Close()

            ' Constants ophalen
            Sqltext = "SELECT * FROM Tbl_Constants WHERE [Tar_Jr_Fiscaal] = ?"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlCmd.Parameters.AddWithValue("@Jr_Fiscaal", Jr_Fiscaal)
            SqlRd = SqlCmd.ExecuteReader
            ' Tbl_Constants is also a single row per fiscal year. As above, only the first row
            ' counts, and a missing year throws.
            SqlRd.Read()

            _Bd_SchenkingsVrijstelling = CDbl(SqlRd("Tar_Bd_SchenkingsVrijstelling"))
            _Bd_Kosten_Fortuin = CDbl(SqlRd("Tar_Bd_Kosten_Fortuin"))
            _Bd_Kosten_Fortuin_Personeel = CDbl(SqlRd("Tar_Bd_Kosten_Fortuin_Personeel"))
            _Bd_Min_HLV_Maand = CDbl(SqlRd("Tar_Bd_Min_HLV_Maand"))
            _Bd_Max_HLV_Maand = CDbl(SqlRd("Tar_Bd_Max_HLV_Maand"))
            _Bd_Kosten_Overbrugging = CDbl(SqlRd("Tar_Bd_Kosten_Overbrugging"))
            _Bd_Max_Provisie = CDbl(SqlRd("Tar_Bd_Max_Provisie"))
            _Bd_Min_Verzekerd_Bedrag = CDbl(SqlRd("Tar_Bd_Min_Verzekerd_Bedrag"))
            _Bd_Kosten_ExtraRuimte_Laag = CDbl(SqlRd("Tar_Bd_Kosten_ExtraRuimte_Laag"))
            _Bd_Kosten_ExtraRuimte_Hoog = CDbl(SqlRd("Tar_Bd_Kosten_ExtraRuimte_Hoog"))
            _Bd_Min_Limiet_ExtraRuimte = CDbl(SqlRd("Tar_Bd_Min_Limiet_ExtraRuimte"))
            _Bd_Omslagpunt_ExtraRuimte = CDbl(SqlRd("Tar_Bd_Omslagpunt_ExtraRuimte"))
            _Bd_Max_Premie_GemengdeVerzekering = CDbl(SqlRd("Tar_Bd_Max_Premie_GemengdeVerzekering"))
            _Bd_Min_Doelvermogen_PVP = CDbl(SqlRd("Tar_Bd_Min_Doelvermogen_PVP"))

            _Bd_Min_Poliskosten = CDbl(SqlRd("Tar_Bd_Min_Poliskosten"))
            _Bd_Max_Poliskosten = CDbl(SqlRd("Tar_Bd_Max_Poliskosten"))
            _Bd_Poliskosten_Spaar1Leven = CDbl(SqlRd("Tar_Bd_Poliskosten_Spaar1Leven"))
            _Bd_Poliskosten_Spaar2Leven = CDbl(SqlRd("Tar_Bd_Poliskosten_Spaar2Leven"))

            _Bd_Max_VoorlopigeUitkering = CDbl(SqlRd("Tar_Bd_Max_VoorlopigeUitkering"))
            _Bd_Max_VoorlopigeDekking = CDbl(SqlRd("Tar_Bd_Max_VoorlopigeDekking"))
            _Bd_Max_VoorlopigOverlijdensRisico = CDbl(SqlRd("Tar_Bd_Max_VoorlopigOverlijdensRisico"))

            _Bd_Min_Artsenkeuring = CDbl(SqlRd("Tar_Bd_Min_Artsenkeuring"))
            _Bd_Max_Artsenkeuring = CDbl(SqlRd("Tar_Bd_Max_Artsenkeuring"))
            _Bd_Min_Internistenkeuring = CDbl(SqlRd("Tar_Bd_Min_Internistenkeuring"))
            _Bd_Max_Internistenkeuring = CDbl(SqlRd("Tar_Bd_Max_Internistenkeuring"))
            _Bd_Min_InternistenUitgebreid = CDbl(SqlRd("Tar_Bd_Min_InternistenUitgebreid"))
            _Bd_Aidskeuring = CDbl(SqlRd("Tar_Bd_Aidskeuring"))
            _Bd_VerzekerdBedragOpstal = CDbl(SqlRd("Tar_Bd_VerzekerdBedragOpstal"))
            _Bd_Min_EigenRisico = CDbl(SqlRd("Tar_Bd_Min_EigenRisico"))
            _Bd_Max_EigenRisico = CDbl(SqlRd("Tar_Bd_Max_EigenRisico"))
            ' _Bd_EenheidDekking is read with CStr and so holds text, unlike the other Bd_ fields
            ' here, which are converted to Double.
            _Bd_EenheidDekking = CStr(SqlRd("Tar_Bd_EenheidDekking"))

            _Bd_LaagPremie_Hout = CDbl(SqlRd("Tar_Bd_LaagPremie_Hout"))
            _Bd_LaagPremie_Beton = CDbl(SqlRd("Tar_Bd_LaagPremie_Beton"))
            _Bd_LaagPremie_Nieuwbouw = CDbl(SqlRd("Tar_Bd_LaagPremie_Nieuwbouw"))
            _Bd_HoogPremie_Hout = CDbl(SqlRd("Tar_Bd_HoogPremie_Hout"))
            _Bd_HoogPremie_Beton = CDbl(SqlRd("Tar_Bd_HoogPremie_Beton"))
            _Bd_HoogPremie_Nieuwbouw = CDbl(SqlRd("Tar_Bd_HoogPremie_Nieuwbouw"))
            _Bd_Max_MeeFinancieren_HLV = CDbl(SqlRd("Tar_Bd_Max_MeeFinancieren_HLV"))
            _Bd_Min_PremiePVP = CDbl(SqlRd("Tar_Bd_Min_PremiePVP"))
            _Bd_PremieOpslagPVP = CDbl(SqlRd("Tar_Bd_PremieOpslagPVP"))

            _Cd_Valuta = CInt(SqlRd("Tar_Cd_Valuta"))
            SqlRd.Close()

            ' Koopsubsidie ophalen
            Sqltext = "SELECT * FROM Tbl_Koopsubsidie"
            ' Tbl_Koopsubsidie has no year filter. Only its first row is read.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            SqlRd.Read()

            _Bd_KoopsubsidieMaxVermogen = CDbl(SqlRd("Tar_Bd_MaxVermogen"))
            _Bd_KoopsubsidieMaxKoopsom = CDbl(SqlRd("Tar_Bd_MaxKoopsom"))
            _Bd_KoopsubsidieMaxHypotheek = CDbl(SqlRd("Tar_Bd_MaxHypotheek"))
            _Pc_Fisc65Boven = CSng(SqlRd("Tar_Pc_Fisc65Boven"))
            _Pc_Fisc65Onder = CSng(SqlRd("Tar_Pc_Fisc65Onder"))
            _Pc_FiscBoven = CSng(SqlRd("Tar_Pc_FiscBoven"))
            _Pc_FiscOnder = CSng(SqlRd("Tar_Pc_FiscOnder"))
            _Bd_FiscEffectGrens = CDbl(SqlRd("Tar_Bd_FiscEffectGrens"))
            SqlRd.Close()

            'Versienummer tarieven ophalen
            Sqltext = "SELECT Ver_Nr FROM Versie"
            ' Versie is queried a second time, now for Ver_Nr. As with the year, only the first
            ' row counts.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            SqlRd.Read()

            _Cd_Versie = CStr(SqlRd("Ver_Nr"))
            SqlRd.Close()

            'standaardtarief voor overdrachtsvergoeding bij erfpacht
            Sqltext = "SELECT * FROM Tbl_OverdrachtErfpacht ORDER BY Van"
            ' _OverdrachtErfpacht is filled in ascending Van order, each row giving a year range
            ' An_Jr_Van to An_Jr_Tot with its factor.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Indx = 0
            Do While SqlRd.Read
                ReDim Preserve _OverdrachtErfpacht(Indx)
                With _OverdrachtErfpacht(Indx)
                    .An_Jr_Van = CInt(SqlRd("Van"))
                    .An_Jr_Tot = CInt(SqlRd("Tot"))
                    .Pc_Factor = CSng(SqlRd("Factor"))
                End With
                Indx += 1
            Loop
            SqlRd.Close()

            'NhgTarieven ophalen: 2 tabellen (indx en bouwdeel)
            ReadNhgTarieven(Tdb)

            'GhfTarieven ophalen: 2 tabellen (indx en bouwdeel)
            ReadGhfTarieven(Tdb)

            'Jaarruimte ophalen 
            ReadJaarruimte(Tdb, Jr_Fiscaal)

            'Chf factoren ophalen
            Sqltext = "SELECT * FROM Tbl_Chf_Factor ORDER BY Lft, Pc_Rente, Bd_Inkomen"
            ' Runs after ReadNhgTarieven, ReadGhfTarieven and ReadJaarruimte have used the same
            ' open connection. Rows arrive sorted on Lft, Pc_Rente and Bd_Inkomen, so all rows of
            ' one Lft and Pc_Rente pair come together. A pair that reappeared later in the result
            ' would open a second group.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            ' These start values make the first row open group 1, unless that row has exactly Lft
            ' 255 and Pc_Rente -1.
            Dim Lft As Integer = 255
            Dim Pc_Rente As Single = -1
            IndxKrediet = 0
            ' Groups start at index 1, and the income steps inside a group also start at 1, so
            ' element 0 of _Chf_Factor and of each Bd_Inkomen and Pc_Factor array stays at its
            ' default. For example, rows (40, 4.5, 20000), (40, 4.5, 30000) and (40, 5.0, 20000)
            ' give _Chf_Factor(1) with Bd_Inkomen(1)=20000 and Bd_Inkomen(2)=30000, and
            ' _Chf_Factor(2) with Bd_Inkomen(1)=20000.
            Indx = 0
            Do While SqlRd.Read
                ' A new group opens when either Lft or Pc_Rente differs from the previous row's
                ' value. A change of rate within the same age therefore also starts a group.
                If SqlRd("Lft") <> Lft Or SqlRd("Pc_Rente") <> Pc_Rente Then
                    Indx += 1
                    ReDim Preserve _Chf_Factor(Indx)
                    ' CByte limits Lft to 0..255; a larger value raises an OverflowException.
                    _Chf_Factor(Indx).Lft = CByte(SqlRd("Lft"))
                    _Chf_Factor(Indx).Pc_Rente = CSng(SqlRd("Pc_Rente"))
                    IndxKrediet = 0
                    Lft = CInt(SqlRd("Lft"))
                    Pc_Rente = CSng(SqlRd("Pc_Rente"))
                End If
                IndxKrediet += 1
                ' Bd_Inkomen and Pc_Factor are resized together to the same upper bound, so within
                ' a group they have equal length and their indexes match step for step.
                ReDim Preserve _Chf_Factor(Indx).Bd_Inkomen(IndxKrediet)
                ReDim Preserve _Chf_Factor(Indx).Pc_Factor(IndxKrediet)
                _Chf_Factor(Indx).Bd_Inkomen(IndxKrediet) = CDbl(SqlRd("Bd_Inkomen"))
                _Chf_Factor(Indx).Pc_Factor(IndxKrediet) = CSng(SqlRd("Pc_Factor"))
            Loop
            SqlRd.Close()

            'GHF tabellen ophalen
            'Toetsinkomen
            'Er wordt nu gewerkt met het Arrangement
            Sqltext = "SELECT Tbl_Mij_GhfToetsinkomen.*, Tbl_GhfInkomensvorm.Om_Inkomensvorm FROM Tbl_Mij_GhfToetsinkomen INNER JOIN Tbl_GhfInkomensvorm ON Tbl_GhfInkomensvorm.Cd_Inkomensvorm=Tbl_Mij_GhfToetsinkomen.Cd_Inkomensvorm ORDER BY Cd_Mij, Cd_Arrangement DESC, Tbl_Mij_GhfToetsinkomen.Cd_Inkomensvorm, Cd_InkomenSpec"
            ' Ordering by Cd_Mij and then Cd_Arrangement descending keeps each company and
            ' arrangement pair contiguous, which the change detection below depends on. Because of
            ' the INNER JOIN, only rows whose Cd_Inkomensvorm exists in Tbl_GhfInkomensvorm are
            ' returned, each with its Om_Inkomensvorm text.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            ' This block creates the _Arrangementen entries. Indx starts at 0 and is increased
            ' before use, so the first arrangement lands at index 1 and slot 0 is never filled.
            ' The later blocks rely on this by treating index 0 as "not found".
            Indx = 0

            ' These hold the pair of the previous row; each row is compared with them to detect
            ' where a new company and arrangement pair begins.
            Dim Cd_Mij As String = ""
            Dim Cd_Arrangement As Integer = 0

            Do While SqlRd.Read()
                If SqlRd("Cd_Mij") <> Cd_Mij _
                        Or SqlRd("Cd_Arrangement") <> Cd_Arrangement Then
                    Indx += 1
                    ReDim Preserve _Arrangementen(Indx)
                    _Arrangementen(Indx).Cd_Mij = CStr(SqlRd("Cd_Mij"))
                    _Arrangementen(Indx).Cd_Arrangement = CShort(SqlRd("Cd_Arrangement"))
                    ' IndxToets restarts for each arrangement and is increased before use, so
                    ' ToetsinkomenMeetellen is also filled from index 1.
                    IndxToets = 0
                    Cd_Mij = CStr(SqlRd("Cd_Mij"))
                    Cd_Arrangement = CInt(SqlRd("Cd_Arrangement"))
                End If
                IndxToets += 1
                ' ToetsinkomenMeetellen of the current arrangement grows by one element per row.
                ' The rows of one pair therefore accumulate in Cd_Inkomensvorm and then
                ' Cd_InkomenSpec order.
                ReDim Preserve _Arrangementen(Indx).ToetsinkomenMeetellen(IndxToets)

                With _Arrangementen(Indx).ToetsinkomenMeetellen(IndxToets)
                    .Cd_Inkomensvorm = CInt(SqlRd("Cd_Inkomensvorm"))
                    .Om_Inkomensvorm = CStr(SqlRd("Om_Inkomensvorm"))
                    .Cd_InkomenSpec = CShort(SqlRd("Cd_InkomenSpec"))
                    .Pc_Meetellen = CSng(SqlRd("Pc_Meetellen"))
                End With
            Loop
            SqlRd.Close()

            'GHF tabellen ophalen
            'Inkomendelen
            'Er wordt nu gewerkt met het Arrangement
            Sqltext = "SELECT Tbl_Mij_GhfBeperkingInkomen.*, Tbl_GhfInkomensonderdeel.Om_InkomenOnderdeel FROM Tbl_Mij_GhfBeperkingInkomen INNER JOIN Tbl_GhfInkomensonderdeel ON Tbl_GhfInkomensonderdeel.Cd_InkomenOnderdeel=Tbl_Mij_GhfBeperkingInkomen.Cd_InkomenOnderdeel ORDER BY Cd_Mij, Cd_Arrangement DESC, Tbl_Mij_GhfBeperkingInkomen.Cd_InkomenOnderdeel"
            ' BeperkingInkomen rows are attached to arrangements by searching, not by change
            ' detection, so they can be matched to entries created above, or create new ones, in
            ' any order.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader

            Do While SqlRd.Read()
                ' I1 stays 0 when no match is found. This works as a not-found marker only because
                ' index 0 of _Arrangementen never holds a real arrangement.
                Dim I1 As Integer = 0
                ' Zoek of dit arrangement al bekend is.
                For IndxArr As Short = 1 To _Arrangementen.Length - 1
                    ' The search is linear over indexes 1 to Length - 1. _Arrangementen must
                    ' already exist here, which it does when the Toetsinkomen query returned rows
                    ' on this or an earlier call; if it is Nothing, Length throws.
                    If (_Arrangementen(IndxArr).Cd_Mij = SqlRd("Cd_Mij")) _
                            And (_Arrangementen(IndxArr).Cd_Arrangement = SqlRd("Cd_Arrangement")) Then
                        I1 = IndxArr
                        Exit For
                    End If
                Next

                If I1 = 0 Then
                    ' Arrangement is nog niet bekend. Maak een nieuwe iteratie aan
                    I1 = _Arrangementen.Length
                    ReDim Preserve _Arrangementen(I1)
                    _Arrangementen(I1).Cd_Mij = CStr(SqlRd("Cd_Mij"))
                    _Arrangementen(I1).Cd_Arrangement = CShort(SqlRd("Cd_Arrangement"))
                End If

                ' Creer een nieuwe iteratie voor het inkomensdeel
                Dim I2 As Integer
                ' The first BeperkingInkomen entry goes to index 1, and later entries go to the
                ' current Length, which appends. For example, when the array is Nothing, I2 is 1
                ' and the array gets two slots; the next row sees Length 2, so I2 is 2.
                If _Arrangementen(I1).BeperkingInkomen Is Nothing Then
                    I2 = 1
                Else
                    I2 = _Arrangementen(I1).BeperkingInkomen.Length
                End If
                ReDim Preserve _Arrangementen(I1).BeperkingInkomen(I2)
                With _Arrangementen(I1).BeperkingInkomen(I2)
                    .Cd_InkomenOnderdeel = CInt(SqlRd("Cd_InkomenOnderdeel"))
                    .Om_InkomenOnderdeel = CStr(SqlRd("Om_InkomenOnderdeel"))
                    .Cd_Beperking = CInt(SqlRd("Cd_Beperking"))
                    .Pc_MaxMeetellen = CSng(SqlRd("Pc_MaxMeetellen"))
                    .Pc_Meetellen = CSng(SqlRd("Pc_Meetellen"))
                End With
            Loop
            SqlRd.Close()

            'Criteria voor toetsing
            'Er wordt nu gewerkt met het Arrangement
            Sqltext = "SELECT * FROM Tbl_Mij_GhfToetsInfo ORDER BY Cd_Mij, Cd_Arrangement DESC"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader

            Do While SqlRd.Read()
                ' Uses the same lookup-or-append as the BeperkingInkomen block, so ToetsInfo rows
                ' can also create arrangements.
                Dim I1 As Integer = 0

                ' Zoek of dit arrangement al bekend is.
                For IndxArr As Short = 1 To _Arrangementen.Length - 1
                    If (_Arrangementen(IndxArr).Cd_Mij = SqlRd("Cd_Mij")) _
                            And (_Arrangementen(IndxArr).Cd_Arrangement = SqlRd("Cd_Arrangement")) Then
                        I1 = IndxArr
                        Exit For
                    End If
                Next

                If I1 = 0 Then
                    ' Arrangement is nog niet bekend. Maak een nieuwe iteratie aan
                    I1 = _Arrangementen.Length
                    ReDim Preserve _Arrangementen(I1)
                    _Arrangementen(I1).Cd_Mij = CStr(SqlRd("Cd_Mij"))
                    _Arrangementen(I1).Cd_Arrangement = CShort(SqlRd("Cd_Arrangement"))
                End If

                ' One ToetsInfo is built per row and assigned to its arrangement. When several
                ' rows share a company and arrangement, the last one read is the one kept.
                Dim ToetsInfo As GhfToetsInfoStructure
                With ToetsInfo
                    .In_ErfpachtAchteraf = CBool(SqlRd("In_ErfpachtAchteraf"))
                    .In_AlimentatieAchteraf = CBool(SqlRd("In_AlimentatieAchteraf"))
                    .In_VermogenAchteraf = CBool(SqlRd("In_VermogenAchteraf"))
                    .Pc_VermogenMeetellen = CSng(SqlRd("Pc_VermogenMeetellen"))
                    .Bd_MinKredietsom = CDbl(SqlRd("Bd_MinKredietsom"))
                    .In_WoonquoteTweeverdieners = CBool(SqlRd("In_WoonquoteTweeverdieners"))
                    .Bd_OndergrensWoonquoteTweeverdieners = CDbl(SqlRd("Bd_OndergrensWoonquoteTweeverdieners"))
                    .Bd_Administratiekosten = CDbl(SqlRd("Bd_Administratiekosten"))
                    .In_Aanvangsstorting = CBool(SqlRd("In_Aanvangsstorting"))
                    .In_VrijstellingEBV = CBool(SqlRd("In_VrijstellingEBV"))
                    .In_WerkelijkeLooptijd = CBool(SqlRd("In_WerkelijkeLooptijd"))
                    .In_GemiddeldeLooptijd = CBool(SqlRd("In_GemiddeldeLooptijd"))
                    .In_OpslagWoonquote = CBool(SqlRd("In_OpslagWoonquote"))
                    .In_OpgebouwdeWaarde = CBool(SqlRd("In_OpgebouwdeWaarde"))
                    .In_Box3Oversluiten = CBool(SqlRd("In_Box3Oversluiten"))
                    .Cd_GemiddeldResultaat = CInt(SqlRd("Cd_GemiddeldResultaat"))
                    .In_ToetsinkomenUwv = CBool(SqlRd("In_ToetsinkomenUwv"))
                    .In_Perspectiefverklaring = CBool(SqlRd("In_Perspectiefverklaring"))
                    .In_Werkgeversverklaring = CBool(SqlRd("In_Werkgeversverklaring"))
                    ' The Accountantverklaring fields are filled from the
                    ' InkomensverklaringOndernemer columns, so field and column names differ here.
                    .In_AccountantverklaringNHG = CBool(SqlRd("In_InkomensverklaringOndernemerNHG"))
                    .In_AccountantverklaringGHF = CBool(SqlRd("In_InkomensverklaringOndernemerGHF"))
                    .In_ArbeidsmarktscanGHF = CBool(SqlRd("In_ArbeidsmarktscanGHF"))
                    .In_ArbeidsmarktscanNHG = CBool(SqlRd("In_ArbeidsmarktscanNHG"))
                    .In_ToetsingAflossingsvrijBox3 = CBool(SqlRd("In_ToetsingAflossingsvrijBox3"))
                    .In_EBV = CBool(SqlRd("In_EBV"))
                    .In_EBB = CBool(SqlRd("In_EBB"))
                End With
                _Arrangementen(I1).GhfToetsInfo = ToetsInfo
            Loop
            SqlRd.Close()

            'NHG Norm per Maatschappij
            Sqltext = "SELECT * FROM Tbl_Mij_GhfNormOnderpand ORDER BY Cd_Mij, Cd_Arrangement DESC"
            ' Each arrangement holds a single OnderpandNorm. As with ToetsInfo, a later row for
            ' the same pair replaces the earlier one.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader

            Do While SqlRd.Read()
                ' Uses the same search-then-append logic as the two blocks above, including index
                ' 0 meaning "not found".
                Dim I1 As Integer = 0

                ' Zoek of dit arrangement al bekend is.
                For IndxArr As Short = 1 To _Arrangementen.Length - 1
                    If (_Arrangementen(IndxArr).Cd_Mij = SqlRd("Cd_Mij")) _
                            And (_Arrangementen(IndxArr).Cd_Arrangement = SqlRd("Cd_Arrangement")) Then
                        I1 = IndxArr
                        Exit For
                    End If
                Next

                If I1 = 0 Then
                    ' Arrangement is nog niet bekend. Maak een nieuwe iteratie aan
                    I1 = _Arrangementen.Length
                    ReDim Preserve _Arrangementen(I1)
                    _Arrangementen(I1).Cd_Mij = CStr(SqlRd("Cd_Mij"))
                    _Arrangementen(I1).Cd_Arrangement = CShort(SqlRd("Cd_Arrangement"))
                End If


                Dim NormOnderpand As OnderpandNormStructure
                With NormOnderpand
                    .Cd_Norm = CInt(SqlRd("Cd_Norm"))
                    .Pc_Norm = CSng(SqlRd("Pc_Norm"))
                    .Pc_NormAlternatief = CSng(SqlRd("Pc_NormAlternatief"))
                    .Cd_MwNieuwbouw = CShort(SqlRd("Cd_MwNieuwbouw"))
                    .Pc_NormRestschuld = CSng(SqlRd("Pc_NormRestschuld"))
                    .In_NhgVolgend = CBool(SqlRd("In_NhgVolgend"))
                    .Pc_NormRestschuldAlternatief = CSng(SqlRd("Pc_NormRestschuldAlternatief"))
                    .Pc_MaxRenteverlies = CSng(SqlRd("Pc_MaxRenteverlies"))
                End With
                _Arrangementen(I1).OnderpandNorm = NormOnderpand
            Loop
            SqlRd.Close()

            'Kredietnorm per Maatschappij
            Sqltext = "SELECT * FROM Tbl_Mij_Kredietnorm ORDER BY Cd_Mij"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader

            ' -1 marks that no row has been stored yet during this call. The first row writes
            ' index 0, which shrinks any array left from a previous call to one element, and later
            ' rows append at Length. _Kredietnormen is therefore 0-based, unlike _Arrangementen.
            ' With no rows, the array is left as it was.
            Dim I As Integer = -1

            Do While SqlRd.Read()
                If I = -1 Then
                    I = 0
                Else
                    I = _Kredietnormen.Length
                End If
                ReDim Preserve _Kredietnormen(I)
                ' Each row gets a new Kredietnorm object, so a company listed twice produces two
                ' separate entries.
                _Kredietnormen(I) = New Kredietnorm
                With _Kredietnormen(I)
                    .Cd_Mij = CStr(SqlRd("Cd_Mij"))
                    .Pc_OverwerkMeetellen = CSng(SqlRd("Pc_OverwerkMeetellen"))
                    .Cd_TijdelijkDienstverband = CInt(SqlRd("Cd_TijdelijkDienstverband"))
                    .In_OndernemingMeetellen = CBool(SqlRd("In_OndernemingMeetellen"))
                    .Cd_WiaUitkering = CInt(SqlRd("Cd_WiaUitkering"))
                    .Pc_WiaUitkering = CSng(SqlRd("Pc_WiaUitkering"))
                    .In_KoopwoningMinimaalBasishuur = CBool(SqlRd("In_KoopwoningMinimaalBasishuur"))
                    .Bd_HuurlastMinimaal = CDbl(SqlRd("Bd_HuurlastMinimaal"))
                    .Cd_AfrondingLeefnorm = CInt(SqlRd("Cd_AfrondingLeefnorm"))
                    .Pc_WgaUitkering = CSng(SqlRd("Pc_WgaUitkering"))
                    .Pc_IvaUitkering = CSng(SqlRd("Pc_IvaUitkering"))
                    .Pc_WazUitkering = CSng(SqlRd("Pc_WazUitkering"))
                End With
            Loop
            SqlRd.Close()

            ' Toegestane bouwkosten en financierbaare aankoopprijs woning
            Dim KrdMij As Kredietnorm = Nothing
            ' Rows ordered by Cd_Mij let the current company's norm be reused across consecutive
            ' rows in KrdMij. GetKredietNorm is called only when KrdMij is Nothing or its Cd_Mij
            ' differs from the row's.
            Sqltext = "SELECT * FROM Tbl_Mij_Kredietgrens ORDER BY Cd_Mij, Cd_Product"
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader
            Do While SqlRd.Read()
                ' Zoek eerst de kredietnorm als deze nog niet bekend is.
                If KrdMij Is Nothing Then
                    KrdMij = GetKredietNorm(CStr(SqlRd("Cd_Mij")))
                ElseIf KrdMij.Cd_Mij <> SqlRd("Cd_Mij") Then
                    KrdMij = GetKredietNorm(CStr(SqlRd("Cd_Mij")))
                End If

                ' Rows for a company without a Kredietnorm of its own are skipped. KrdMij then holds
                ' the "XX" norm or Nothing, so the lookup is repeated for the next row.
                If Not KrdMij Is Nothing AndAlso KrdMij.Cd_Mij = CStr(SqlRd("Cd_Mij")) Then
                    ' The product code and the row's minimum and maximum amounts are handed to the
                    ' Kredietnorm object itself through Add_Kredietgrens.
                    Call KrdMij.Add_Kredietgrens(CInt(SqlRd("Cd_Product")), CDbl(SqlRd("Bd_Minimum")), CDbl(SqlRd("Bd_Maximum")))
                End If
            Loop
            SqlRd.Close()

            'Gegevens ophalen voor krediettoetsing
            Sqltext = "SELECT * FROM Tbl_Mij_GhfKrediettoetsing ORDER BY Cd_Mij, Cd_Arrangement DESC, Cd_Kredietvorm"
            ' Rows are grouped by company and arrangement, and within a pair they come in
            ' Cd_Kredietvorm order, which is the order they are appended in.
            SqlCmd = New OleDbCommand(Sqltext, Tdb)
            SqlRd = SqlCmd.ExecuteReader

            Indx = 0
            Cd_Mij = ""
            Cd_Arrangement = Nothing
            Do While SqlRd.Read()

                ' Get_ArrangementIndex is called with the row's company and arrangement, and its
                ' result is used directly as the index into _Arrangementen on the next lines.
                Indx = Get_ArrangementIndex(CStr(SqlRd("Cd_Mij")), CShort(SqlRd("Cd_Arrangement")), True)

                ' A missing Krediettoetsing array is first made one element long, so Max(Length,
                ' 1) yields 1 and the first entry lands at index 1. After that, Length points one
                ' past the last entry, so each row appends. For example, Nothing becomes length 1,
                ' giving IndxToets 1; the next row sees Length 2, giving IndxToets 2.
                If _Arrangementen(Indx).Krediettoetsing Is Nothing Then ReDim _Arrangementen(Indx).Krediettoetsing(0)
                IndxToets = System.Math.Max(_Arrangementen(Indx).Krediettoetsing.Length, 1)
                ReDim Preserve _Arrangementen(Indx).Krediettoetsing(IndxToets)
                _Arrangementen(Indx).Krediettoetsing(IndxToets).Cd_Kredietvorm = CInt(SqlRd("Cd_Kredietvorm"))
                _Arrangementen(Indx).Krediettoetsing(IndxToets).Cd_Toetsmethode = CInt(SqlRd("Cd_Toetsmethode"))
            Loop
            SqlRd.Close()
        'Einde Using Tdb OleDb.OleDbConnection(_Om_Connectionstring)
        End Using

        'tdb sluiten
        If Tdb.State = ConnectionState.Open Then Tdb.Close()

    End Sub


End Class
