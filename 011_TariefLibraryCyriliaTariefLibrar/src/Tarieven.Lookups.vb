' Answers tariff lookup questions. Fund properties come from the in-memory _FondsRendement array,
' addressed by a 1-based fund number that callers get from GetFondsNr or GetFondsNrByCode. Tax
' brackets, travel-cost bands, tariff groups and portfolio scores each come from their own array.
' A few values (purchase subsidy surcharge, supplementary WGA percentage, housing quota, norm year
' and month checks) are instead queried through _Om_Connectionstring, opening a new OleDb
' connection on each call. Setting Jr_Norm or Mnd_Norm checks the value against Tbl_GhfTarieven
' and can reload the NHG and GHF tariffs, so the connection string has to be set first.
Option Strict Off
Option Explicit On

Imports TariefLibrary.Cyrilia.TariefLibrary.Tarieven

Partial Public Class Tarieven
    Implements ITarieven

    ''' <summary>
    ''' Returns the zero-based array position, not the 1-based fund number used by the indexed
    ''' properties below, of the first row whose company and code both match exactly
    ''' (case-sensitive), or -1 when no row matches.
    ''' </summary>
    Public Function GetFondsId(ByVal cd_Mij As String, ByVal cd As String) As Integer Implements ITarieven.GetFondsId
        Dim a As Short
        For a = LBound(_FondsRendement) To UBound(_FondsRendement)
            If _FondsRendement(a).Maatschappij = cd_Mij And _FondsRendement(a).Om_Code = cd Then
                Return a
            End If
        Next a
        Return -1
    End Function


    ''' <summary>
    ''' Returns a 1-based fund number for a company, mortgage form and search text, or 0 when
    ''' nothing matches. A row is a candidate when its description contains the text, ignoring case.
    ''' A candidate is returned at once if its description or its code equals the text; otherwise
    ''' the last candidate wins. Example: searching "MIX" over descriptions "Mix Defensief" at index
    ''' 2 and "Mix" at index 5 gives 6, but partial hits only at 2 and 4 give 5.
    ''' </summary>
    Public Function GetFondsNr(ByVal cd_Maatschappij As String, ByVal cd_Hypotheekvorm As Integer, ByVal Om_Fonds As String) As Integer Implements ITarieven.GetFondsNr
        Dim a As Integer
        Dim b As Integer
        ' Zero is the not-found result, because every real fund number is at least 1.
        b = 0

        ' InStr returns 1 when the search text is empty, so an empty Om_Fonds makes every row of
        ' that company and mortgage form a candidate.
        For a = LBound(_FondsRendement) To UBound(_FondsRendement)
            ' Exact dezelfde gezochte naam met de naam uit het array
            If cd_Maatschappij = _FondsRendement(a).Maatschappij And _
                cd_Hypotheekvorm = _FondsRendement(a).Hypotheekvorm And _
                    InStr(UCase(_FondsRendement(a).Omschrijving), UCase(Om_Fonds)) <> 0 Then

                If UCase(_FondsRendement(a).Omschrijving) = UCase(Om_Fonds) Then
                    Return a + 1
                End If

                ' The code comparison is reached only for rows whose description also contains the
                ' search text. A row whose code matches but whose description does not is never
                ' returned.
                If UCase(_FondsRendement(a).Om_Code) = UCase(Om_Fonds) Then
                    Return a + 1
                End If

                ' This remembers the most recent partial match and keeps scanning in case a later
                ' row matches exactly.
                b = a + 1
            End If
        Next
        Return b
    End Function

    ''' <summary>
    ''' Unlike GetFondsNr, this needs an exact code match (case-insensitive) and returns the first
    ''' one as a 1-based number, or 0 when no row matches.
    ''' </summary>
    Public Function GetFondsNrByCode(ByVal cd_Maatschappij As String, ByVal cd_Hypotheekvorm As Integer, ByVal Om_Code As String) As Integer Implements ITarieven.GetFondsNrByCode
        Dim a As Integer

        For a = LBound(_FondsRendement) To UBound(_FondsRendement)
            ' Exact dezelfde gezochte naam met de naam uit het array
            If cd_Maatschappij = _FondsRendement(a).Maatschappij And _
                cd_Hypotheekvorm = _FondsRendement(a).Hypotheekvorm And _
                    UCase(_FondsRendement(a).Om_Code) = UCase(Om_Code) Then

                Return a + 1
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Looks up a step table. It takes the surcharge of the row with the highest income threshold
    ''' not above bd_Inkomen, for exactly this age. Example: thresholds 0, 20000 and 30000 with an
    ''' income of 25000 select the 20000 row. It returns 0 when there is no connection string, no
    ''' row qualifies, or the column is null.
    ''' </summary>
    Public Function GetKoopsubsidieOpslag(ByVal bd_Inkomen As Double, ByVal Lft As Integer) As Single Implements ITarieven.GetKoopsubsidieOpslag
        If _Om_Connectionstring = "" Then
            Return 0
        End If
        Dim Cn As New OleDb.OleDbConnection(_Om_Connectionstring)
        Dim Cm As OleDb.OleDbCommand
        Dim Rs As OleDb.OleDbDataReader
        Dim strSQL As String
        Dim pc_Opslag As Single = 0
        Using Cn
            Cn.Open()
            ' The number is turned into a string under the current culture, so a decimal comma is
            ' swapped for a dot to give a valid SQL literal.
            strSQL = "SELECT TOP 1 [Pc_Opslag] FROM Tbl_KoopsubsidieOpslag" & _
            " WHERE [Bd_Inkomen] <= " & Replace(bd_Inkomen, ",", ".") & _
            " AND [Lft] = " & Lft & _
            " ORDER BY [Bd_Inkomen] DESC"
            Cm = New OleDb.OleDbCommand(strSQL, Cn)
            Rs = Cm.ExecuteReader()
            If Rs.Read Then
                If Not IsDBNull(Rs.Item("Pc_Opslag")) Then
                    pc_Opslag = Rs.Item("Pc_Opslag")
                Else
                    pc_Opslag = 0
                End If
            End If
            Rs.Close()
        End Using
        Return pc_Opslag
    End Function

    ''' <summary>
    ''' Works the same way as the surcharge lookup, keyed on the disability percentage. Example:
    ''' rows at 35, 50 and 80 with Pc_AO 65 select the 50 row. A Pc_AO below the lowest row, or a
    ''' missing connection string, returns 0.
    ''' </summary>
    Public Function GetPcWGAAanvullend(ByVal Pc_AO As Single) As Single Implements ITarieven.GetPcWGAAanvullend
        If _Om_Connectionstring = "" Then
            Return 0
        End If
        Dim Cn As New OleDb.OleDbConnection(_Om_Connectionstring)
        Dim Cm As OleDb.OleDbCommand
        Dim Rs As OleDb.OleDbDataReader
        Dim strSQL As String
        Dim pc_Uitkering As Single = 0
        Using Cn
            Cn.Open()
            strSQL = "SELECT TOP 1 [Pc_Uitkering] FROM Tbl_WGA_Aanvullend" & _
            " WHERE [Pc_AO] <= " & Replace(Pc_AO, ",", ".") & _
            " ORDER BY [Pc_AO] DESC"
            Cm = New OleDb.OleDbCommand(strSQL, Cn)
            Rs = Cm.ExecuteReader()
            If Rs.Read Then
                If Not IsDBNull(Rs.Item("Pc_Uitkering")) Then
                    pc_Uitkering = Rs.Item("Pc_Uitkering")
                Else
                    pc_Uitkering = 0
                End If
            End If
            Rs.Close()
        End Using
        Return pc_Uitkering
    End Function

    ''' <summary>
    ''' Scans the portfolio array for the first entry matching company, question number and answer
    ''' number, and returns its points. An unknown combination scores 0.
    ''' </summary>
    Public Function GetPunten(ByVal cd_Maatschappij As String, ByVal cd_VraagNr As Integer, ByVal cd_AntwoordNr As Integer) As Integer Implements ITarieven.GetPunten
        Dim a As Integer
        For a = LBound(_Portfolio) To UBound(_Portfolio)
            If cd_Maatschappij = _Portfolio(a).Om_Company And _
                cd_VraagNr = _Portfolio(a).Nr_Vraag And cd_AntwoordNr = _Portfolio(a).Nr_Antwoord Then
                Return _Portfolio(a).Nr_Punten
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Returns the housing-cost percentage for a company. It filters rows whose income floor and
    ''' interest rate are both at or below the inputs for this exact age. The sort takes the highest
    ''' income floor first, then the highest rate within that floor. Example: floors 30000 and
    ''' 40000, rates 4 and 5, income 45000 and test rate 4.5 select floor 40000 with rate 4.
    ''' </summary>
    Public Function GetWoonquote(ByVal cd_Mij As String, ByVal pc_Toetsrente As Single, ByVal bd_Inkomen As Double, ByVal an_LeeftijdInJaren As Integer) As Single Implements ITarieven.GetWoonquote
        If _Om_Connectionstring = "" Then
            Return 0
        End If
        Dim Cn As New OleDb.OleDbConnection(_Om_Connectionstring)
        Dim Cm As OleDb.OleDbCommand
        Dim Rs As OleDb.OleDbDataReader
        Dim strSQL As String = ""
        Dim pc_Woonquote As Single = 0
        Using Cn
            Cn.Open()
            strSQL = "SELECT TOP 1 [Pc_Woonlast] FROM Tbl_Mij_FinLast" & _
            " WHERE [Cd_Maatschappij] = ?" & _
            " AND [Bd_Van] <= " & Replace(bd_Inkomen, ",", ".") & _
            " AND [Pc_Rente] <= " & Replace(pc_Toetsrente, ",", ".") & _
            " AND [Lft] = " & an_LeeftijdInJaren & _
            " ORDER BY [Bd_Van] DESC, [Pc_Rente] DESC"
            Cm = New OleDb.OleDbCommand(strSQL, Cn)
            ' OleDb binds the "?" marker by position and ignores the parameter name. A Nothing
            ' company is sent as an empty string rather than as no value.
            Cm.Parameters.AddWithValue("@Cd_Maatschappij", If(cd_Mij, ""))
            Rs = Cm.ExecuteReader()
            If Rs.Read Then
                If Not IsDBNull(Rs.Item("Pc_Woonlast")) Then
                    pc_Woonquote = Rs.Item("Pc_Woonlast")
                Else
                    pc_Woonquote = 0
                End If
            End If
            Rs.Close()
        End Using
        Return pc_Woonquote
    End Function

    ''' <summary>
    ''' Fund-indexed properties take the 1-based number returned by GetFondsNr. cd_Fonds is passed
    ''' ByVal, so decrementing it changes only the local copy. A number of 0 (GetFondsNr's not-found
    ''' result) or anything past the array end returns the default value.
    ''' </summary>
    ReadOnly Property In_Bonusfonds(ByVal cd_Fonds As Integer) As Boolean Implements ITarieven.In_Bonusfonds
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).In_Bonusfonds
            End If
            Return False
        End Get
    End Property

    ReadOnly Property Jr_EigenHistorie(ByVal cd_Fonds As Integer) As Integer Implements ITarieven.Jr_EigenHistorie
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Jr_EigenHistorie
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Matches on fund code alone, case-sensitive and ignoring company. With shared codes the first
    ''' row in the array wins, and 0 means not found.
    ''' </summary>
    ReadOnly Property Jr_EigenHistorieByCode(ByVal Om_FondsCode As String) As Integer Implements ITarieven.Jr_EigenHistorieByCode
        Get
            Dim a As Short
            For a = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(a).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(a).Jr_EigenHistorie
                End If
            Next
            Return 0
        End Get
    End Property

    Public ReadOnly Property Jr_Fiscaal() As Integer Implements ITarieven.Jr_Fiscaal
        Get
            Return _Jr_Fiscaal
        End Get
    End Property


    ''' <summary>
    ''' Throws when Tbl_GhfTarieven has no rows for the year. An Integer compared with Nothing is
    ''' compared with 0, so reloading happens only when a nonzero year was already stored; the first
    ''' assignment from 0 just stores the value. Later changes reload the NHG and GHF tariffs for
    ''' the new year.
    ''' </summary>
    WriteOnly Property Jr_Norm() As Integer Implements ITarieven.Jr_Norm
        Set(ByVal Value As Integer)
            If Not HasNormjaar(Value) Then
                Throw New Exception("Er bestaan geen tarieven voor normjaar " & Value & ".")
            End If
            ' The refresh flag must be taken before the field is overwritten, because it depends
            ' on the previous value.
            Dim doRefresh As Boolean = _Jr_Norm <> Nothing
            _Jr_Norm = Value
            If doRefresh Then
                Using cn As New OleDb.OleDbConnection(_Om_Connectionstring)
                    cn.Open()
                    ReadNhgTarieven(cn)
                    ReadGhfTarieven(cn)
                    If cn.State = ConnectionState.Open Then
                        cn.Close()
                    End If
                End Using
            End If
        End Set
    End Property

    ''' <summary>
    ''' Validates the month against the year currently in _Jr_Norm, so the year should be assigned
    ''' before the month. As with Jr_Norm, reloading happens only when a nonzero month was already
    ''' stored.
    ''' </summary>
    Property Mnd_Norm() As Byte Implements ITarieven.Mnd_Norm
        Get
            Return _Mnd_Norm
        End Get
        Set(ByVal Value As Byte)
            If Not HasNormmaand(_Jr_Norm, Value) Then
                Throw New Exception("Er bestaan geen tarieven voor normmaand " & _Jr_Norm & "-" & Value & ".")
            End If
            Dim doRefresh As Boolean = _Mnd_Norm <> Nothing
            _Mnd_Norm = Value
            If doRefresh Then
                Using cn As New OleDb.OleDbConnection(_Om_Connectionstring)
                    cn.Open()
                    ReadNhgTarieven(cn)
                    ReadGhfTarieven(cn)
                    If cn.State = ConnectionState.Open Then
                        cn.Close()
                    End If
                End Using
            End If
        End Set
    End Property

    Public Function GetNormjaar() As Integer Implements ITarieven.GetNormjaar
        Return _Jr_Norm
    End Function

    ''' <summary>
    ''' Counts rows for the year in Tbl_GhfTarieven. There is no empty-connection-string check, so
    ''' Om_ConnectionString must be set before this or the Jr_Norm setter runs.
    ''' </summary>
    Public Function HasNormjaar(ByVal jr_Norm As Integer) As Boolean Implements ITarieven.HasNormjaar
        Dim strSQL As String = ""
        Dim hasRows As Boolean = False
        Using cn As New OleDb.OleDbConnection(_Om_Connectionstring)
            cn.Open()
            strSQL = "SELECT COUNT(*) FROM Tbl_GhfTarieven " & _
                "WHERE [Jr_Norm] = " & jr_Norm & " "
            Dim cm As New OleDb.OleDbCommand(strSQL, cn)
            Dim rs As OleDb.OleDbDataReader = cm.ExecuteReader
            rs.Read()
            ' COUNT(*) always returns exactly one row, so reading once is enough. Option Strict
            ' Off lets the Object value be compared with 0 directly.
            hasRows = rs.Item(0) > 0
            rs.Close()
            If cn.State = ConnectionState.Open Then
                cn.Close()
            End If
        End Using
        Return hasRows
    End Function

    ''' <summary>
    ''' Like HasNormjaar, but the match also requires the month.
    ''' </summary>
    Public Function HasNormmaand(ByVal jr_Norm As Integer, ByVal mnd_Norm As Byte) As Boolean Implements ITarieven.HasNormmaand
        Dim strSQL As String = ""
        Dim hasRows As Boolean = False
        Using cn As New OleDb.OleDbConnection(_Om_Connectionstring)
            cn.Open()
            strSQL = "SELECT COUNT(*) FROM Tbl_GhfTarieven " & _
                "WHERE [Jr_Norm] = " & jr_Norm & " " & _
                "AND [Mnd_Norm] = " & mnd_Norm & " "
            Dim cm As New OleDb.OleDbCommand(strSQL, cn)
            Dim rs As OleDb.OleDbDataReader = cm.ExecuteReader
            rs.Read()
            hasRows = rs.Item(0) > 0
            rs.Close()
            If cn.State = ConnectionState.Open Then
                cn.Close()
            End If
        End Using
        Return hasRows
    End Function

    Public ReadOnly Property Lft_LevensloopUitzonderingTot() As Integer Implements ITarieven.Lft_LevensloopUitzonderingTot
        Get
            Return _Lft_LevensloopUitzonderingTot
        End Get
    End Property

    Public ReadOnly Property Lft_LevensloopUitzonderingVan() As Integer Implements ITarieven.Lft_LevensloopUitzonderingVan
        Get
            Return _Lft_LevensloopUitzonderingVan
        End Get
    End Property

    ''' <summary>
    ''' An empty value makes GetKoopsubsidieOpslag, GetPcWGAAanvullend and GetWoonquote return 0
    ''' without touching the database.
    ''' </summary>
    WriteOnly Property Om_ConnectionString() As String Implements ITarieven.Om_ConnectionString
        Set(ByVal Val As String)
            _Om_Connectionstring = Val
        End Set
    End Property

    ReadOnly Property Om_Fonds(ByVal cd_Fonds As Integer) As String Implements ITarieven.Om_Fonds
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Omschrijving
            End If
            Return ""
        End Get
    End Property

    ReadOnly Property Om_FondsCode(ByVal cd_Fonds As Integer) As String Implements ITarieven.Om_FondsCode
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Om_Code
            End If
            Return ""
        End Get
    End Property

    ReadOnly Property Om_Id(ByVal cd_Fonds As Integer) As String Implements ITarieven.Om_Id
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Om_Id
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Builds a travel-cost band label for a 1-based index. A band's upper limit is one below the
    ''' next row's starting kilometre. The last row, or a row followed by a lower start, is
    ''' open-ended, and 255 marks that case. Example: starts 0, 11 and 21 give "0 - 10 km", "11 - 20
    ''' km" and "meer dan 21 km". An out-of-range index returns an empty string.
    ''' </summary>
    ReadOnly Property Om_ReiskostenTabel(ByVal index As Byte) As String Implements ITarieven.Om_ReiskostenTabel
        Get
            Dim an_frequentie As Byte
            Dim Om_Staffel As String = ""
            index = index - 1
            If index >= LBound(_Reiskosten) And index <= UBound(_Reiskosten) Then
                If index = UBound(_Reiskosten) Then
                    an_frequentie = 255
                Else
                    ' A next row that starts lower means a new sequence of bands begins there, so
                    ' the current band has no upper limit.
                    If _Reiskosten(index).An_KmVan > _Reiskosten(index + 1).An_KmVan Then
                        an_frequentie = 255
                    Else
                        an_frequentie = CByte((_Reiskosten(index + 1).An_KmVan - _Reiskosten(index).An_KmVan) - 1)
                    End If
                End If
                If an_frequentie = 255 Then
                    Om_Staffel = "meer dan " & _Reiskosten(index).An_KmVan & " km"
                Else
                    ' The + is evaluated before &, so the upper limit is added as a number before
                    ' it is joined into the text.
                    Om_Staffel = _Reiskosten(index).An_KmVan & " - " & _Reiskosten(index).An_KmVan + an_frequentie & " km"
                End If
                ' The OV suffix is added to both closed and open-ended bands.
                If _Reiskosten(index).In_Ov Then
                    Om_Staffel = Om_Staffel & " (OV verkl.)"
                End If
            End If
            Return Om_Staffel
        End Get
    End Property

    ''' <summary>
    ''' Converts the 1-based tariff group number to an array index and returns its description, or
    ''' an empty string when out of range.
    ''' </summary>
    ReadOnly Property Om_Tariefgroep(ByVal cd_Tariefgroep As Integer) As String Implements ITarieven.Om_Tariefgroep
        Get
            cd_Tariefgroep = cd_Tariefgroep - 1
            If cd_Tariefgroep >= LBound(_Tariefgroep) And cd_Tariefgroep <= UBound(_Tariefgroep) Then
                Return _Tariefgroep(cd_Tariefgroep).Om
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property Om_Versie() As String Implements ITarieven.Om_Versie
        Get
            Return _Cd_Versie
        End Get
    End Property

    ReadOnly Property Pc_Aankoopkosten(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_Aankoopkosten
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_Aankoopkosten
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property Pc_AanvOuderKorting() As Double Implements ITarieven.Pc_AanvOuderKorting
        Get
            Return _Pc_AanvOuderKorting
        End Get
    End Property

    Public ReadOnly Property Pc_AanvOuderKortingNa65() As Double Implements ITarieven.Pc_AanvOuderKortingNa65
        Get
            Return _Pc_AanvOuderKortingNa65
        End Get
    End Property

    Public ReadOnly Property Pc_AOW_Toeslag() As Single Implements ITarieven.Pc_AOW_Toeslag
        Get
            Return _Pc_AOW_Toeslag
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidskortingGrens() As Single Implements ITarieven.Pc_ArbeidskortingGrens
        Get
            Return _Pc_ArbeidskortingGrens
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidskortingGrensNa65() As Single Implements ITarieven.Pc_ArbeidskortingGrensNa65
        Get
            Return _Pc_ArbeidskortingGrensNa65
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidsKortingHoog() As Single Implements ITarieven.Pc_ArbeidsKortingHoog
        Get
            Return _Pc_ArbeidsKortingHoog
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidsKortingHoog57_59() As Single Implements ITarieven.Pc_ArbeidsKortingHoog57_59
        Get
            Return _Pc_ArbeidsKortingHoog57_59
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidsKortingHoog60_61() As Single Implements ITarieven.Pc_ArbeidsKortingHoog60_61
        Get
            Return _Pc_ArbeidsKortingHoog60_61
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidsKortingHoog62_64() As Single Implements ITarieven.Pc_ArbeidsKortingHoog62_64
        Get
            Return _Pc_ArbeidsKortingHoog62_64
        End Get
    End Property

    Public ReadOnly Property Pc_ArbeidsKortingLaag() As Single Implements ITarieven.Pc_ArbeidsKortingLaag
        Get
            Return _Pc_ArbeidsKortingLaag
        End Get
    End Property

    ReadOnly Property Pc_Beheerskosten(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_Beheerskosten
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_Beheerskosten
            End If
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeheerskostenBeheerder(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeheerskostenBeheerder
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeheerskostenBeheerder
            End If
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeheerskostenGarantie(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeheerskostenGarantie
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeheerskostenGarantie
            End If
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeheerskostenMij(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeheerskostenMij
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeheerskostenMij
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property Pc_Belastingheffing() As Single Implements ITarieven.Pc_Belastingheffing
        Get
            Return _Pc_Belastingheffing
        End Get
    End Property

    ''' <summary>
    ''' Brackets are numbered from 1. Labour income takes the bracket's Pc_Aktief rate and other
    ''' income takes Pc_InAktief. An unknown bracket returns 0.
    ''' </summary>
    ReadOnly Property Pc_BelastingSchijf( _
    ByVal schijf As Byte, _
    ByVal in_InkomenUitArbeid As Boolean) As Single Implements ITarieven.Pc_BelastingSchijf
        Get
            schijf = schijf - 1
            If schijf >= LBound(_Belastingschijf) And schijf <= UBound(_Belastingschijf) Then
                If in_InkomenUitArbeid Then
                    Return _Belastingschijf(schijf).Pc_Aktief
                Else
                    Return _Belastingschijf(schijf).Pc_InAktief
                End If
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Box 2 brackets always give Pc_Aktief; there is no split by income type.
    ''' </summary>
    ReadOnly Property Pc_BelastingSchijfBox2(ByVal schijf As Byte) As Single Implements ITarieven.Pc_BelastingSchijfBox2
        Get
            schijf = schijf - 1
            If schijf >= LBound(_BelastingschijfBox2) And schijf <= UBound(_BelastingschijfBox2) Then
                Return _BelastingschijfBox2(schijf).Pc_Aktief
            End If
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeleggingAandelen(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeleggingAandelen
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeleggingAandelen
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Like the other ByCode lookups, this takes the first row whose code matches exactly
    ''' (case-sensitive) regardless of company, and returns 0 when none does.
    ''' </summary>
    ReadOnly Property Pc_BeleggingAandelenByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_BeleggingAandelenByCode
        Get
            Dim a As Short
            For a = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(a).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(a).Pc_BeleggingAandelen
                End If
            Next
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeleggingDeposito(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeleggingDeposito
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeleggingDeposito
            End If
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeleggingDepositoByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_BeleggingDepositoByCode
        Get
            Dim a As Short
            For a = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(a).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(a).Pc_BeleggingDeposito
                End If
            Next
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeleggingEmerging(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeleggingEmerging
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeleggingEmerging
            End If
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeleggingEmergingByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Pc_BeleggingEmergingByCode
        Get
            Dim a As Short
            For a = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(a).Om_Code = Om_FondsCode Then
                    Return _FondsRendement(a).Pc_BeleggingEmerging
                End If
            Next
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Uses the same 1-based fund number and out-of-range default of 0 as the other fund-indexed
    ''' properties.
    ''' </summary>
    ReadOnly Property Pc_BeleggingMix(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeleggingMix
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeleggingMix
            End If
            Return 0
        End Get
    End Property

    ReadOnly Property Pc_BeleggingObligatie(ByVal cd_Fonds As Integer) As Single Implements ITarieven.Pc_BeleggingObligatie
        Get
            cd_Fonds = cd_Fonds - 1
            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Pc_BeleggingObligatie
            End If
            Return 0
        End Get
    End Property

End Class
