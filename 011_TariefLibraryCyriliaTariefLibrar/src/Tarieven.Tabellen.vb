' Loads tariff tables from an OLE DB database into the class's fields and exposes them through
' read-only ITarieven properties, some of which also compute amounts from those tables.
' ReadNhgTarieven settles the norm year and month in _Jr_Norm and _Mnd_Norm first, then
' ReadFinLast, ReadStudielening and the main rate row are all queried for that same pair;
' ReadGhfTarieven reuses the pair if it is already set. The loaded arrays use 1-based entries with
' slot 0 left empty, and Get_ArrangementIndex uses 0 to mean "not found". Bd_Belasting and
' Bd_BelastingBox2 add up per-bracket slices taken from Bd_BelastingSchijf and
' Bd_BelastingSchijfBox2, which take 1-based bracket numbers.
Partial Public Class Tarieven
    Implements ITarieven

    ''' <summary>
    ''' Returns the index of the first _Arrangementen entry whose Cd_Mij and Cd_Arrangement both
    ''' match, or 0 when there is none; slot 0 is never searched, so 0 can safely mean "absent".
    ''' With CreateIfNotPresent the array grows by one and the new slot gets both keys, e.g. a
    ''' length-3 array (slots 0..2) gets slot 3 and 3 is returned.
    ''' </summary>
    Private Function Get_ArrangementIndex(ByVal Cd_Mij As String, ByVal Cd_Arrangement As Int16, Optional ByVal CreateIfNotPresent As Boolean = False) As Int32
        'in 2012 wordt het arrangement gescheiden van het ministerie ("mij")
        Dim ind As Int32 = 0
        For i As Int16 = 1 To CShort(_Arrangementen.Length - 1)

            If _Arrangementen(i).Cd_Mij = Cd_Mij And _Arrangementen(i).Cd_Arrangement = Cd_Arrangement Then
                ind = i
                Exit For
            End If
        Next i

        ' Only a miss (ind still 0) can create an entry, so asking twice for the same pair never
        ' adds a duplicate.
        If ind = 0 And CreateIfNotPresent = True Then ' nieuwe aanmaken
            ind = _Arrangementen.Length
            ' Preserve keeps the existing entries; the new upper bound equals the old length, so
            ' the new slot is the last one.
            ReDim Preserve _Arrangementen(ind)
            _Arrangementen(ind).Cd_Mij = Cd_Mij
            _Arrangementen(ind).Cd_Arrangement = Cd_Arrangement
        End If

        Return ind
    End Function
    ''' <summary>
    ''' Fills _NhgTarieven for the norm year and month: the income/rate tables are loaded first,
    ''' then one row of Tbl_Nhg_Tarieven supplies the scalar amounts and percentages. A row for the
    ''' chosen year and month must exist, because its columns are read right after Read without
    ''' checking its result.
    ''' </summary>
    Private Sub ReadNhgTarieven(ByRef connection As System.Data.OleDb.OleDbConnection)

        Dim tarieven_Commando As System.Data.OleDb.OleDbCommand
        Dim tarieven_Reader As System.Data.OleDb.OleDbDataReader

        Dim sel_Tarieven As String = ""

        ' A norm year of 0 means "not chosen" and falls back to the current year; a value set
        ' earlier is kept.
        If _Jr_Norm = 0 Then _Jr_Norm = Now.Year
        ' Month 0 defaults to 7 only for norm years from 2015 on when the current month is July or
        ' later, otherwise to 1; e.g. a norm year of 2015 or later in September gives 7, in March
        ' gives 1.
        If _Mnd_Norm = 0 Then _Mnd_Norm = CByte(IIf(_Jr_Norm >= 2015 And Now.Month >= 7, 7, 1))
        ' Falls back to month 1 when HasNormmaand reports no month-7 norm for that year, so the
        ' queries below look for a period that exists.
        If _Mnd_Norm = 7 AndAlso Not HasNormmaand(_Jr_Norm, _Mnd_Norm) Then _Mnd_Norm = 1

        ' The same FinLast tables are loaded for box 1 twice: the False flag reads
        ' Tbl_Nhg_FinLast, the True flag reads Tbl_Nhg_FinLast65.
        ReadFinLast(connection, False, 1, _NhgTarieven.FinLast)
        ReadFinLast(connection, True, 1, _NhgTarieven.FinLast65)

        ' And binds tighter than Or, so this reads as (2015 with month 7) or any later year. For
        ' earlier norms the box-3 arrays are not reloaded and keep whatever they held.
        If _Jr_Norm = 2015 And _Mnd_Norm = 7 Or _Jr_Norm > 2015 Then
            ReadFinLast(connection, False, 3, _NhgTarieven.FinLastBox3)
            ReadFinLast(connection, True, 3, _NhgTarieven.FinLastBox365)
        End If

        ReadStudielening(connection, _NhgTarieven.Studielening)

        ' The ? placeholders are positional in OLE DB, so the parameters must be added in the same
        ' order as they appear here; the names given to AddWithValue are not used for matching.
        sel_Tarieven = "SELECT * FROM Tbl_Nhg_Tarieven WHERE [Jr_Norm] = ? AND [Mnd_Norm] = ? "
        tarieven_Commando = New System.Data.OleDb.OleDbCommand(sel_Tarieven, connection)
        tarieven_Commando.Parameters.AddWithValue("@Jr_Norm", _Jr_Norm)
        tarieven_Commando.Parameters.AddWithValue("@Mnd_Norm", _Mnd_Norm)
        tarieven_Reader = tarieven_Commando.ExecuteReader
        tarieven_Reader.Read()

        '-----begin----- Bedragen -----
        _NhgTarieven.Bd_MaxKosten = CDbl(tarieven_Reader("Bd_MaxKosten"))
        _NhgTarieven.Bd_MaxKostenEBV = CDbl(tarieven_Reader("Bd_MaxKostenEBV"))
        _NhgTarieven.Bd_Provisie = CDbl(tarieven_Reader("Bd_Provisie"))
        _NhgTarieven.Pc_Provisie = CSng(tarieven_Reader("Pc_Provisie"))
        _NhgTarieven.Pc_BijtelBestaand = CSng(tarieven_Reader("Pc_BijtelBestaand"))
        _NhgTarieven.Pc_BijtelBestaandEBV = CSng(tarieven_Reader("Pc_BijtelBestaandEBV"))
        _NhgTarieven.Pc_BijtelNieuw = CSng(tarieven_Reader("Pc_BijtelNieuw"))
        _NhgTarieven.Pc_BijtelNieuwEBV = CSng(tarieven_Reader("Pc_BijtelNieuwEBV"))
        _NhgTarieven.Pc_MaxAflosvrij = CSng(tarieven_Reader("Pc_MaxAflosvrij"))
        _NhgTarieven.Pc_Bijleenregeling = CSng(tarieven_Reader("Pc_BijleenRegeling"))
        _NhgTarieven.Bd_VrijstellingEBV = CDbl(tarieven_Reader("Bd_VrijstellingEBV"))
        _NhgTarieven.Bd_VrijstellingEnergieNeutraal = CDbl(tarieven_Reader("Bd_VrijstellingEnergieNeutraal"))
        _NhgTarieven.Bd_VrijstellingNulOpDeMeter = CDbl(tarieven_Reader("Bd_VrijstellingNulOpDeMeter"))
        _NhgTarieven.Bd_MaxKostenOversluiten = CDbl(tarieven_Reader("Bd_MaxKostenOversluiten"))
        _NhgTarieven.Pc_OpslagWoonquote = CSng(tarieven_Reader("Pc_OpslagWoonquote"))
        _NhgTarieven.Bd_OpslagInkomenMin = CDbl(tarieven_Reader("Bd_OpslagInkomenMin"))
        _NhgTarieven.Bd_OpslagInkomenMax = CDbl(tarieven_Reader("Bd_OpslagInkomenMax"))
        _NhgTarieven.Bd_EbvInkomenMin = CDbl(tarieven_Reader("Bd_EbvInkomenMin"))
        _NhgTarieven.Bd_MaxInkomenSRR = CDbl(tarieven_Reader("Bd_MaxInkomenSRR"))
        ' CBool turns the stored flag into a Boolean.
        _NhgTarieven.In_AlimentatieAchteraf = CBool(tarieven_Reader("In_AlimentatieAchteraf"))
        _NhgTarieven.Pc_BijkomendeKosten = CSng(tarieven_Reader("Pc_BijkomendeKosten"))
        _NhgTarieven.Pc_Studielening15jr = CSng(tarieven_Reader("Pc_Studielening15jr"))
        _NhgTarieven.Pc_Studielening35jr = CSng(tarieven_Reader("Pc_Studielening35jr"))
        ' The reader is closed before the next command can use the same connection.
        tarieven_Reader.Close()

    End Sub
    ''' <summary>
    ''' Loads one FinLast table as a jagged structure: one entry per distinct Pc_Rente, each holding
    ''' parallel Bd_Inkomen and Pc_FinLast arrays. Because FinLast is ByRef, the ReDim below
    ''' replaces the caller's field itself. Example rows (3.0, 20000), (3.0, 30000), (3.5, 20000)
    ''' give FinLast(1) with rate 3.0 and two income points, and FinLast(2) with rate 3.5 and one
    ''' point.
    ''' </summary>
    Private Sub ReadFinLast(ByRef connection As System.Data.OleDb.OleDbConnection, ByVal in_65 As Boolean, ByVal cd_Box As Byte, ByRef FinLast As NhgTarieven.FinLastStructure())
        Dim nhg_Commando As System.Data.OleDb.OleDbCommand
        Dim nhg_Reader As System.Data.OleDb.OleDbDataReader

        Dim sel_nhg As String = ""
        Dim fl As Int32 = 0
        ' -1 serves as the "no group yet" rate, so the first row always opens group 1.
        Dim pcent As Single = -1
        Dim fv As Int32 = 0
        Dim tbl As String = CStr(IIf(in_65, "Tbl_Nhg_FinLast65", "Tbl_Nhg_FinLast"))

        ' Resetting to a single empty slot 0 drops earlier contents; with no matching rows the
        ' result is just that slot.
        ReDim FinLast(0)
        ' Sorting by Pc_Rente keeps equal rates together, which the grouping below relies on;
        ' without it one rate could open several groups. The secondary sort puts each group's
        ' incomes in ascending order.
        sel_nhg = "SELECT * FROM " & tbl & " WHERE [Jr_Norm] = ? AND [Mnd_Norm] = ? AND [Cd_BelastingBox] = ? ORDER BY Pc_Rente, Bd_Inkomen"
        nhg_Commando = New System.Data.OleDb.OleDbCommand(sel_nhg, connection)
        nhg_Commando.Parameters.AddWithValue("@Jr_Norm", _Jr_Norm)
        nhg_Commando.Parameters.AddWithValue("@Mnd_Norm", _Mnd_Norm)
        nhg_Commando.Parameters.AddWithValue("@Cd_BelastingBox", cd_Box)
        nhg_Reader = nhg_Commando.ExecuteReader
        fl = 0
        While nhg_Reader.Read
            ' A change of rate starts a new group and restarts the inner counter, so both levels
            ' are 1-based with slot 0 unused.
            If nhg_Reader("Pc_Rente") <> pcent Then
                fl += 1
                ReDim Preserve FinLast(fl)
                FinLast(fl).Pc_Rente = CSng(nhg_Reader("Pc_Rente"))
                fv = 0
                pcent = CSng(nhg_Reader("Pc_Rente"))
            End If
            fv += 1
            ' Both inner arrays grow together, so Bd_Inkomen(fv) and Pc_FinLast(fv) always
            ' describe the same row.
            ReDim Preserve FinLast(fl).Bd_Inkomen(fv)
            ReDim Preserve FinLast(fl).Pc_FinLast(fv)
            FinLast(fl).Bd_Inkomen(fv) = CDbl(nhg_Reader("Bd_Inkomen"))
            FinLast(fl).Pc_FinLast(fv) = CSng(nhg_Reader("Pc_FinLast"))
        End While
        nhg_Reader.Close()

    End Sub
    ''' <summary>
    ''' Loads the study-loan bands for the norm year and month into a 1-based array sorted by
    ''' Pc_RenteVanaf; slot 0 stays empty, and with no rows only that slot remains.
    ''' </summary>
    Private Sub ReadStudielening(ByRef connection As System.Data.OleDb.OleDbConnection, ByRef studielening As NhgTarieven.StudieleningStructure())
        Dim nhg_Commando As System.Data.OleDb.OleDbCommand
        Dim nhg_Reader As System.Data.OleDb.OleDbDataReader

        Dim sel_nhg As String = ""
        Dim fl As Int32 = 0

        ReDim studielening(0)
        sel_nhg = "SELECT * FROM Tbl_Nhg_Studielening WHERE [Jr_Norm] = ? AND [Mnd_Norm] = ? ORDER BY Pc_RenteVanaf"
        nhg_Commando = New System.Data.OleDb.OleDbCommand(sel_nhg, connection)
        nhg_Commando.Parameters.AddWithValue("@Jr_Norm", _Jr_Norm)
        nhg_Commando.Parameters.AddWithValue("@Mnd_Norm", _Mnd_Norm)
        nhg_Reader = nhg_Commando.ExecuteReader
        fl = 0
        While nhg_Reader.Read
            fl = fl + 1
            ReDim Preserve studielening(fl)
            studielening(fl).Pc_RenteVanaf = CSng(nhg_Reader("Pc_RenteVanaf"))
            studielening(fl).Pc_RenteTot = CSng(nhg_Reader("Pc_RenteTot"))
            studielening(fl).Pc_Studielening15jr = CSng(nhg_Reader("Pc_Studielening15jr"))
            studielening(fl).Pc_Studielening35jr = CSng(nhg_Reader("Pc_Studielening35jr"))
        End While
        nhg_Reader.Close()
    End Sub

    ''' <summary>
    ''' Fills _GhfTarieven from one Tbl_GhfTarieven row for the norm year and month, which must
    ''' exist. It applies the same year and month defaults as ReadNhgTarieven but has no
    ''' HasNormmaand fallback of its own. If ReadNhgTarieven already ran, the values it chose are
    ''' reused.
    ''' </summary>
    Private Sub ReadGhfTarieven(ByRef connection As System.Data.OleDb.OleDbConnection)

        Dim tarieven_Commando As System.Data.OleDb.OleDbCommand
        Dim tarieven_Reader As System.Data.OleDb.OleDbDataReader

        Dim sel_Tarieven As String = ""

        If _Jr_Norm = 0 Then _Jr_Norm = Now.Year
        If _Mnd_Norm = 0 Then _Mnd_Norm = CByte(IIf(_Jr_Norm >= 2015 And Now.Month >= 7, 7, 1))

        '-----begin----- Bedragen -----
        sel_Tarieven = "SELECT * FROM Tbl_GhfTarieven WHERE [Jr_Norm] = ? AND [Mnd_Norm] = ? "
        tarieven_Commando = New System.Data.OleDb.OleDbCommand(sel_Tarieven, connection)
        tarieven_Commando.Parameters.AddWithValue("@Jr_Norm", _Jr_Norm)
        tarieven_Commando.Parameters.AddWithValue("@Mnd_Norm", _Mnd_Norm)
        tarieven_Reader = tarieven_Commando.ExecuteReader
        tarieven_Reader.Read()
        _GhfTarieven.Pc_MaxOnderpand = CSng(tarieven_Reader("Pc_MaxOnderpand"))
        _GhfTarieven.Pc_MaxOnderpandEBV = CSng(tarieven_Reader("Pc_MaxOnderpandEBV"))
        _GhfTarieven.Bd_VrijstellingEBV = CDbl(tarieven_Reader("Bd_VrijstellingEBV"))
        _GhfTarieven.Bd_VrijstellingEnergieNeutraal = CDbl(tarieven_Reader("Bd_VrijstellingEnergieNeutraal"))
        _GhfTarieven.Bd_EbvInkomenMin = CDbl(tarieven_Reader("Bd_EbvInkomenMin"))
        _GhfTarieven.Pc_OpslagWoonquoteTweeverdieners = CSng(tarieven_Reader("Pc_OpslagWoonquoteTweeverdieners"))
        tarieven_Reader.Close()

    End Sub
    ''' <summary>
    ''' Reads the two Jaarruimte percentages from the Tbl_Jaarruimte row for the given fiscal year.
    ''' This year is passed in and is independent of _Jr_Norm; one matching row is expected.
    ''' </summary>
    Private Sub ReadJaarruimte(ByRef connection As System.Data.OleDb.OleDbConnection, ByVal Jr_Fiscaal As Int32)
        Dim tarieven_Commando As System.Data.OleDb.OleDbCommand
        Dim tarieven_Reader As System.Data.OleDb.OleDbDataReader
        Dim sel_Tarieven As String = ""

        sel_Tarieven = "SELECT * FROM Tbl_Jaarruimte WHERE [Tar_Jr_Fiscaal] = ?"
        tarieven_Commando = New System.Data.OleDb.OleDbCommand(sel_Tarieven, connection)
        tarieven_Commando.Parameters.AddWithValue("@Tar_Jr_Fiscaal", Jr_Fiscaal)
        tarieven_Reader = tarieven_Commando.ExecuteReader
        tarieven_Reader.Read()
        _Jaarruimte.Pc_Premiegrondslag = CSng(tarieven_Reader("Tar_Pc_Premiegrondslag"))
        _Jaarruimte.Pc_Pensioenaangroei = CSng(tarieven_Reader("Tar_Pc_Pensioenaangroei"))
        tarieven_Reader.Close()
    End Sub

    ''' <summary>
    ''' Returns the structure last filled by ReadNhgTarieven.
    ''' </summary>
    Public ReadOnly Property Nhg() As NhgTarieven Implements ITarieven.Nhg
        Get
            Return _NhgTarieven
        End Get
    End Property
    Public ReadOnly Property Ghf() As GhfTarieven Implements ITarieven.Ghf
        Get
            Return _GhfTarieven
        End Get
    End Property
    Public ReadOnly Property Jaarruimte As Jaarruimte Implements ITarieven.Jaarruimte
        Get
            Return _Jaarruimte
        End Get
    End Property

    ''' <summary>
    ''' This is the array length, not the upper bound, so any unused slot 0 is included in the
    ''' count.
    ''' </summary>
    Public ReadOnly Property An_ReiskostenTabel As Int32 Implements ITarieven.An_ReiskostenTabel
        Get
            Return _Reiskosten.Length
        End Get
    End Property
    Public ReadOnly Property An_SvwDagen As Int32 Implements ITarieven.An_SvwDagen
        Get
            Return _An_SVW_Dagen
        End Get
    End Property
    Public ReadOnly Property An_Tariefgroep As Int32 Implements ITarieven.An_Tariefgroep
        Get
            ' Also a length, with the same meaning as An_ReiskostenTabel.
            Return _Tariefgroep.Length
        End Get
    End Property
    Public ReadOnly Property Bd_AanvCombinatieKorting As Double Implements ITarieven.Bd_AanvCombinatieKorting
        Get
            Return _Bd_AanvCombinatieKorting
        End Get
    End Property
    Public ReadOnly Property Bd_AanvCombinatieKortingNa65 As Double Implements ITarieven.Bd_AanvCombinatieKortingNa65
        Get
            Return _Bd_AanvCombinatieKortingNa65
        End Get
    End Property
    Public ReadOnly Property Bd_AanvCombinatieKortingMax As Double Implements ITarieven.Bd_AanvCombinatieKortingMax
        Get
            Return _Bd_AanvCombinatieKortingMax
        End Get
    End Property
    Public ReadOnly Property Bd_AanvCombinatieKortingMaxNa65 As Double Implements ITarieven.Bd_AanvCombinatieKortingMaxNa65
        Get
            Return _Bd_AanvCombinatieKortingMaxNa65
        End Get
    End Property
    Public ReadOnly Property Pc_AanvCombinatieKorting As Single Implements ITarieven.Pc_AanvCombinatieKorting
        Get
            Return _Pc_AanvCombinatieKorting
        End Get
    End Property
    Public ReadOnly Property Pc_AanvCombinatieKortingNa65 As Single Implements ITarieven.Pc_AanvCombinatieKortingNa65
        Get
            Return _Pc_AanvCombinatieKortingNa65
        End Get
    End Property
    ''' <summary>
    ''' Non-zero only when both flags are True. Income below _Bd_OuderenAftrek_Loongrens selects
    ''' element 0, and income at or above it selects element 1; e.g. with a limit of 36000, an
    ''' income of 36000 gets element 1.
    ''' </summary>
    Public ReadOnly Property Bd_AanvOuderenAftrek(bd_Inkomen As Double, in_65Jaar As Boolean, in_Alleenstaand As Boolean) As Double Implements ITarieven.Bd_AanvOuderenAftrek
        Get
            If in_65Jaar = True And in_Alleenstaand = True Then
                If bd_Inkomen < _Bd_OuderenAftrek_Loongrens Then
                    Return _Bd_AanvOuderenAftrek(0)
                Else
                    Return _Bd_AanvOuderenAftrek(1)
                End If
            End If
            Return 0
        End Get
    End Property
    Public ReadOnly Property Bd_AanvOuderKorting As Double Implements ITarieven.Bd_AanvOuderKorting
        Get
            Return _Bd_AanvOuderKorting
        End Get
    End Property
    Public ReadOnly Property Bd_AanvOuderKortingNa65 As Double Implements ITarieven.Bd_AanvOuderKortingNa65
        Get
            Return _Bd_AanvOuderKortingNa65
        End Get
    End Property
    Public ReadOnly Property Bd_Aidskeuring As Double Implements ITarieven.Bd_Aidskeuring
        Get
            Return _Bd_Aidskeuring
        End Get
    End Property
    Public ReadOnly Property Bd_AlgemeneVermogensvrijeVoet As Double Implements ITarieven.Bd_AlgemeneVermogensvrijeVoet
        Get
            Return _Bd_AlgemeneVermogensvrijeVoet
        End Get
    End Property
    Public ReadOnly Property Bd_AlleenstaandeOuderenKorting As Double Implements ITarieven.Bd_AlleenstaandeOuderenKorting
        Get
            Return _Bd_AlleenstaandeOuderenKorting
        End Get
    End Property
    Public ReadOnly Property Bd_Anw As Double Implements ITarieven.Bd_Anw
        Get
            Return _Bd_Anw
        End Get
    End Property
    Public ReadOnly Property Bd_AnwKind As Double Implements ITarieven.Bd_AnwKind
        Get
            Return _Bd_AnwKind
        End Get
    End Property
    Public ReadOnly Property Bd_Anw_Wezen As Double Implements ITarieven.Bd_Anw_Wezen
        Get
            Return _Bd_Anw_Wezen
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_Franchise_Gehuwd As Double Implements ITarieven.Bd_AOW_Franchise_Gehuwd
        Get
            Return _Bd_AOW_Franchise_Gehuwd
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_Franchise_Ongehuwd As Double Implements ITarieven.Bd_AOW_Franchise_Ongehuwd
        Get
            Return _Bd_AOW_Franchise_Ongehuwd
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_Franchise_Gehuwd_Eindloon As Double Implements ITarieven.Bd_AOW_Franchise_Gehuwd_Eindloon
        Get
            Return _Bd_AOW_Franchise_Gehuwd_Eindloon
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_Franchise_Ongehuwd_Eindloon As Double Implements ITarieven.Bd_AOW_Franchise_Ongehuwd_Eindloon
        Get
            Return _Bd_AOW_Franchise_Ongehuwd_Eindloon
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_Gehuwd As Double Implements ITarieven.Bd_AOW_Gehuwd
        Get
            Return _Bd_AOW_Gehuwd
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_GehuwdVakantieToeslag As Double Implements ITarieven.Bd_AOW_GehuwdVakantieToeslag
        Get
            Return _Bd_AOW_GehuwdVakantieToeslag
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_KortingGrens As Double Implements ITarieven.Bd_AOW_KortingGrens
        Get
            Return _Bd_AOW_KortingGrens
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_Ongehuwd As Double Implements ITarieven.Bd_AOW_Ongehuwd
        Get
            Return _Bd_AOW_Ongehuwd
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_OngehuwdKind As Double Implements ITarieven.Bd_AOW_OngehuwdKind
        Get
            Return _Bd_AOW_OngehuwdKind
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_OngehuwdKindVakantieToeslag As Double Implements ITarieven.Bd_AOW_OngehuwdKindVakantieToeslag
        Get
            Return _Bd_AOW_OngehuwdKindVakantieToeslag
        End Get
    End Property
    Public ReadOnly Property Bd_AOW_OngehuwdVakantieToeslag As Double Implements ITarieven.Bd_AOW_OngehuwdVakantieToeslag
        Get
            Return _Bd_AOW_OngehuwdVakantieToeslag
        End Get
    End Property
    Public ReadOnly Property Bd_Arbeidskorting As Double Implements ITarieven.Bd_Arbeidskorting
        Get
            Return _Bd_Arbeidskorting
        End Get
    End Property
    Public ReadOnly Property Bd_Arbeidskorting57_59 As Double Implements ITarieven.Bd_Arbeidskorting57_59
        Get
            Return _Bd_Arbeidskorting57_59
        End Get
    End Property
    Public ReadOnly Property Bd_Arbeidskorting60_61 As Double Implements ITarieven.Bd_Arbeidskorting60_61
        Get
            Return _Bd_Arbeidskorting60_61
        End Get
    End Property
    Public ReadOnly Property Bd_Arbeidskorting62_64 As Double Implements ITarieven.Bd_Arbeidskorting62_64
        Get
            Return _Bd_Arbeidskorting62_64
        End Get
    End Property
    Public ReadOnly Property Bd_ArbeidskortingGrens As Double Implements ITarieven.Bd_ArbeidskortingGrens
        Get
            Return _Bd_ArbeidskortingGrens
        End Get
    End Property
    Public ReadOnly Property Bd_ArbeidskortingMaxMindering As Double Implements ITarieven.Bd_ArbeidskortingMaxMindering
        Get
            Return _Bd_ArbeidskortingMaxMindering
        End Get
    End Property
    Public ReadOnly Property Bd_ArbeidskortingMaxMinderingNa65 As Double Implements ITarieven.Bd_ArbeidskortingMaxMinderingNa65
        Get
            Return _Bd_ArbeidskortingMaxMinderingNa65
        End Get
    End Property
    Public ReadOnly Property Bd_ArbeidskortingNa65 As Double Implements ITarieven.Bd_ArbeidskortingNa65
        Get
            Return _Bd_ArbeidskortingNa65
        End Get
    End Property
    Public ReadOnly Property Bd_Arbeidskosten(bd_Inkomen As Double, ByVal in_InkomenUitArbeid As Boolean) As Double Implements ITarieven.Bd_Arbeidskosten
        Get
            If in_InkomenUitArbeid Then
                Return _Bd_ArbeidskostenInAktief
            Else
                ' Takes _Pc_Arbeidskosten percent of income and clamps it between the minimum and
                ' maximum; e.g. 40000 at 5% gives 2000, which becomes the minimum if 2000 is below
                ' it and the maximum if above it.
                Return Math.Min(Math.Max(bd_Inkomen * _Pc_Arbeidskosten / 100.0, _Bd_ArbeidskostenMin), _Bd_ArbeidskostenMax)
            End If
        End Get
    End Property
    Public ReadOnly Property Bd_Basiskorting As Double Implements ITarieven.Bd_Basiskorting
        Get
            Return _Bd_Basiskorting
        End Get
    End Property
    '! %{group="Aliassen" key="1108200" :kw="Bd_BasiskortingNa65"}
    Public ReadOnly Property Bd_BasisKortingNa65 As Double Implements ITarieven.Bd_BasisKortingNa65
        Get
            Return _Bd_BasisKortingNa65
        End Get
    End Property
    Public ReadOnly Property Dt_BasiskortingAfbouw As Date Implements ITarieven.Dt_BasiskortingAfbouw
        Get
            Return _Dt_BasiskortingAfbouw
        End Get
    End Property
    Public ReadOnly Property An_BasiskortingAfbouw As Int32 Implements ITarieven.An_BasiskortingAfbouw
        Get
            Return _An_BasiskortingAfbouw
        End Get
    End Property
    Public ReadOnly Property Dt_BasiskortingAfbouwVanaf As Date Implements ITarieven.Dt_BasiskortingAfbouwVanaf
        Get
            Return _Dt_BasiskortingAfbouwVanaf
        End Get
    End Property
    Public ReadOnly Property Dt_BasiskortingAfbouwPeil As Date Implements ITarieven.Dt_BasiskortingAfbouwPeil
        Get
            Return _Dt_BasiskortingAfbouwPeil
        End Get
    End Property
    Public ReadOnly Property Dt_BasiskortingAfbouwKind As Date Implements ITarieven.Dt_BasiskortingAfbouwKind
        Get
            Return _Dt_BasiskortingAfbouwKind
        End Get
    End Property
    Public ReadOnly Property Bd_BasiskortingInkAfbouwVanaf As Double Implements ITarieven.Bd_BasiskortingInkAfbouwVanaf
        Get
            Return _Bd_BasiskortingInkAfbouwVanaf
        End Get
    End Property
    Public ReadOnly Property Bd_BasiskortingInkAfbouwMax As Double Implements ITarieven.Bd_BasiskortingInkAfbouwMax
        Get
            Return _Bd_BasiskortingInkAfbouwMax
        End Get
    End Property
    Public ReadOnly Property Pc_BasiskortingInkAfbouw As Single Implements ITarieven.Pc_BasiskortingInkAfbouw
        Get
            Return _Pc_BasiskortingInkAfbouw
        End Get
    End Property
    Public ReadOnly Property Bd_BasiskortingInkAfbouwVanafNa65 As Double Implements ITarieven.Bd_BasiskortingInkAfbouwVanafNa65
        Get
            Return _Bd_BasiskortingInkAfbouwVanafNa65
        End Get
    End Property
    Public ReadOnly Property Bd_BasiskortingInkAfbouwMaxNa65 As Double Implements ITarieven.Bd_BasiskortingInkAfbouwMaxNa65
        Get
            Return _Bd_BasiskortingInkAfbouwMaxNa65
        End Get
    End Property
    Public ReadOnly Property Pc_BasiskortingInkAfbouwNa65 As Single Implements ITarieven.Pc_BasiskortingInkAfbouwNa65
        Get
            Return _Pc_BasiskortingInkAfbouwNa65
        End Get
    End Property
    ''' <summary>
    ''' Adds, for each bracket, the slice of the taxable sum in that bracket times its rate from
    ''' Pc_BelastingSchijf. Each product is truncated with Int before it is added, and the total is
    ''' rounded at the end. Example: brackets 0-20000 at 35% and 20000-open at 40% with a sum of
    ''' 30000 give 7000 + 4000 = 11000.
    ''' </summary>
    Public ReadOnly Property Bd_Belasting(bd_BelastbareSom As Double, ByVal in_InkomenUitArbeid As Boolean) As Double Implements ITarieven.Bd_Belasting
        Get
            Dim bd_totaal As Double = 0
            For i As Byte = LBound(_Belastingschijf) To UBound(_Belastingschijf)
                ' The loop index is 0-based but the bracket properties take 1-based numbers, hence
                ' i + 1.
                bd_totaal += Int((Me.Bd_BelastingSchijf(CByte(i + 1), bd_BelastbareSom) * Me.Pc_BelastingSchijf(CByte(i + 1), in_InkomenUitArbeid)) / 100)
            Next
            ' Math.Round uses banker's rounding by default, so a total ending in exactly .5 goes
            ' to the even neighbour.
            Return Math.Round(bd_totaal)
        End Get
    End Property
    ''' <summary>
    ''' Same slice-and-rate summation as Bd_Belasting, using the box-2 brackets and a rate that does
    ''' not depend on income from work.
    ''' </summary>
    Public ReadOnly Property Bd_BelastingBox2(bd_BelastbareSom As Double) As Double Implements ITarieven.Bd_BelastingBox2
        Get
            Dim bd_belasting As Double = 0
            For i As Byte = LBound(_BelastingschijfBox2) To UBound(_BelastingschijfBox2)
                bd_belasting += Int((Me.Bd_BelastingSchijfBox2(CByte(i + 1), bd_BelastbareSom) * Me.Pc_BelastingSchijfBox2(CByte(i + 1))) / 100)
            Next
            Return Math.Round(bd_belasting)
        End Get
    End Property
    ''' <summary>
    ''' Same calculation as Bd_BelastingSchijf, applied to _BelastingschijfBox2.
    ''' </summary>
    Public ReadOnly Property Bd_BelastingSchijfBox2(schijf As Byte, bd_BelastbareSom As Double) As Double Implements ITarieven.Bd_BelastingSchijfBox2
        Get
            Dim bd_belasting As Double = 0
            ' The bracket number must be at least 1: for 0, CByte(-1) throws an OverflowException.
            schijf = CByte(schijf - 1) '' dH, schijf start bij 1

            If schijf >= LBound(_BelastingschijfBox2) And schijf <= UBound(_BelastingschijfBox2) Then
                If _BelastingschijfBox2(schijf).Bd_Tot = 0 Or _BelastingschijfBox2(schijf).Bd_Tot > bd_BelastbareSom Then
                    bd_belasting = bd_BelastbareSom
                Else
                    bd_belasting = _BelastingschijfBox2(schijf).Bd_Tot
                End If
                bd_belasting = Math.Max(bd_belasting - _BelastingschijfBox2(schijf).Bd_Van, 0)
            End If
            Return bd_belasting

        End Get
    End Property
    ''' <summary>
    ''' Returns the part of the taxable sum that falls inside bracket schijf (1-based), or 0 when
    ''' the bracket does not exist. Example with Van 20000 and Tot 35000: a sum of 30000 gives
    ''' 10000, 50000 gives 15000 and 10000 gives 0.
    ''' </summary>
    Public ReadOnly Property Bd_BelastingSchijf(schijf As Byte, bd_BelastbareSom As Double) As Double Implements ITarieven.Bd_BelastingSchijf
        Get
            Dim bd_belasting As Double = 0
            schijf = CByte(schijf - 1) '' dH, schijf start bij 1

            If schijf >= LBound(_Belastingschijf) And schijf <= UBound(_Belastingschijf) Then
                ' A Tot of 0 marks an open-ended top bracket, so the whole sum counts up to it;
                ' otherwise the sum is capped at Tot.
                If _Belastingschijf(schijf).Bd_Tot = 0 Or _Belastingschijf(schijf).Bd_Tot > bd_BelastbareSom Then
                    bd_belasting = bd_BelastbareSom
                Else
                    bd_belasting = _Belastingschijf(schijf).Bd_Tot
                End If
                ' Clamping at 0 makes sums below the bracket's lower bound add nothing.
                bd_belasting = Math.Max(bd_belasting - _Belastingschijf(schijf).Bd_Van, 0)
            End If
            Return bd_belasting
        End Get
    End Property
    Public ReadOnly Property Bd_ForfaitairRendementSchijf(schijf As Byte, bd_Vermogen As Double, ByVal in_FiscaalPartner As Boolean) As Double Implements ITarieven.Bd_ForfaitairRendementSchijf
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property Bd_CombinatieKorting As Double Implements ITarieven.Bd_CombinatieKorting
        Get
            Return _Bd_CombinatieKorting
        End Get
    End Property
    Public ReadOnly Property Bd_CombinatieKortingNa65 As Double Implements ITarieven.Bd_CombinatieKortingNa65
        Get
            Return _Bd_CombinatieKortingNa65
        End Get
    End Property
    ''' <summary>
    ''' Walks the courtage tiers from the highest index down and uses the first tier whose Bd_VanAf
    ''' is at or below the purchase sum, so the tiers must be sorted by ascending Bd_VanAf. The fee
    ''' is the percentage of the amount above the franchise plus the fixed part, raised to at least
    ''' Bd_Min, then increased by _Pc_BtwHoog and rounded. Example: franchise 100000, 1%, fixed
    ''' 2000, VAT 21, sum 200000 gives 3000 times 1.21, so 3630.
    ''' </summary>
    Public ReadOnly Property Bd_Courtage(bd_Koopsom As Double) As Double Implements ITarieven.Bd_Courtage
        Get
            Dim bd_result As Double = 0 ' van negatieve courtage 2015 houden we een nul
            Dim ind As Int32 = UBound(_Courtage)
            ' A sum below every tier's Bd_VanAf runs out of tiers and returns 0.
            Do While bd_result = 0 And ind >= LBound(_Courtage)
                If bd_Koopsom >= _Courtage(ind).Bd_VanAf Then
                    bd_result = Math.Round(Math.Max(((bd_Koopsom - _Courtage(ind).Bd_Franchise) * _Courtage(ind).Pc) / 100 + _Courtage(ind).Bd_Vast, _Courtage(ind).Bd_Min) * (1 + _Pc_BtwHoog / 100))
                    ' Exit Do ends the search even when the computed fee is 0, so a lower tier is
                    ' never tried after a match.
                    Exit Do
                Else
                    ind -= 1
                End If
            Loop
            Return bd_result
        End Get
    End Property
    ''' <summary>
    ''' Takes income capped at _Bd_DoorwerkMax, minus _Bd_DoorwerkDrempel and floored at 0, then
    ''' applies the percentage for the age. Example: income 50000, max 40000, threshold 10000 gives
    ''' 30000; at age 63 with 2% the result is 600.
    ''' </summary>
    Public ReadOnly Property Bd_Doorwerkbonuskorting(bd_Inkomen As Double, an_LeeftijdInJaren As Int32) As Double Implements ITarieven.Bd_Doorwerkbonuskorting
        Get
            Dim bd_korting As Double = Math.Max(Math.Min(bd_Inkomen, _Bd_DoorwerkMax) - _Bd_DoorwerkDrempel, 0)
            Select Case an_LeeftijdInJaren
                ' Ages under 62 get nothing; every age of 67 or over falls through to the 67
                ' percentage.
                Case Is < 62
                    bd_korting = 0
                Case 62
                    bd_korting = (bd_korting * _Pc_Doorwerk62) / 100.0
                Case 63
                    bd_korting = (bd_korting * _Pc_Doorwerk63) / 100.0
                Case 64
                    bd_korting = (bd_korting * _Pc_Doorwerk64) / 100.0
                Case 65
                    bd_korting = (bd_korting * _Pc_Doorwerk65) / 100.0
                Case 66
                    bd_korting = (bd_korting * _Pc_Doorwerk66) / 100.0
                Case Else
                    bd_korting = (bd_korting * _Pc_Doorwerk67) / 100.0
            End Select
            Return Math.Round(bd_korting)
        End Get
    End Property
    Public ReadOnly Property Bd_Drempel As Double Implements ITarieven.Bd_Drempel
        Get
            Return _Bd_Drempel
        End Get
    End Property
    ''' <summary>
    ''' Returned as a String even though the Bd_ prefix is used elsewhere for numeric amounts.
    ''' </summary>
    Public ReadOnly Property Bd_EenheidDekking As String Implements ITarieven.Bd_EenheidDekking
        Get
            Return _Bd_EenheidDekking
        End Get
    End Property
    Public ReadOnly Property Bd_FiscEffectGrens As Double Implements ITarieven.Bd_FiscEffectGrens
        Get
            Return _Bd_FiscEffectGrens
        End Get
    End Property

End Class
