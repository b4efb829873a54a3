' Works out the maximum mortgage for an NHG or GHF test. GetMaxHypotheek resets the shared state,
' stores the rounded test rate, and returns 0 when there are no applicants, no positive rate or no
' test years. Otherwise Calc_MaximaleHypotheekInkomen builds the monthly arrays for box 1, and for
' box 3 when needed. Fill_FictieveMaandlast adds the fictive charges of the existing loan parts
' read from XML, and Fill_RuimteToegestaneMaandlast turns the room that is left into an amount
' that can be borrowed extra. ApplyOpslagenMaximaleHypotheek then adds the surcharges and the
' caps; the werkelijke-maandlast path reuses it.
Imports System.Xml
Imports System.text

Imports Cyrilia.Shared
Imports TariefLibrary.Cyrilia.TariefLibrary

Partial Public Class Nhg
    Implements INhg


    ''' <summary>
    ''' Subtracts each month's fictive charge from the allowed charge and adds the discounted room
    ''' to bd_IndicatieMeerLenen. It relies on _Bd_FictieveMaandlast and _Mnd_LooptijdFictief, so
    ''' Fill_FictieveMaandlast must run first.
    ''' </summary>
    Private Sub Fill_RuimteToegestaneMaandlast(ByRef bd_ToegestaneMaandlast() As Double, ByRef bd_RuimteToegestaneMaandlast() As Double, ByRef bd_IndicatieMeerLenen As Double)

        ' Aangepast vanwege verschil NHG-toets en praktijk
        For i As Short = 1 To _LooptijdJrToets * 12
            ' The room can be negative when existing loans already use more than the allowed
            ' charge, and a negative room lowers the indication.
            bd_RuimteToegestaneMaandlast(i) = bd_ToegestaneMaandlast(i) - Me._Bd_FictieveMaandlast(i, 0)
            ' Outside WLT the room may never rise over time. Rooms of 500, 450 and 480 become 500,
            ' 450 and 450.
            If Not _In_Wlt Then
                If i > 1 Then
                    bd_RuimteToegestaneMaandlast(i) = Math.Min(bd_RuimteToegestaneMaandlast(i), bd_RuimteToegestaneMaandlast(i - 1))
                End If
            End If
        Next

        ' New Double arrays start at zero, so the addition below works as an assignment.
        Dim bd_MaandlastnaAow((_Mnd_LooptijdFictief)) As Double
        Dim int_AowJaren As Short = 0

        For int_Mnd As Short = 1 To _Mnd_LooptijdFictief
            If int_Mnd Mod 12 = 1 Then int_AowJaren = int_AowJaren + 1
            ' Months past the test period reuse the room of its last month. With 2 test years and
            ' a fictive term of 360 months, months 25 to 360 all take the room of month 24. Each
            ' month is weighted by the step in the monthly annuity factor between month n-1 and
            ' month n at the test rate.
            bd_MaandlastnaAow(int_Mnd) = bd_MaandlastnaAow(int_Mnd) + bd_RuimteToegestaneMaandlast(Math.Min(int_Mnd, _LooptijdJrToets * 12)) * (AnnuiteitsFactorMnd(int_Mnd, _Pc_Toetsrente) - AnnuiteitsFactorMnd(int_Mnd - 1, _Pc_Toetsrente))
            ' The indication is only added to and never reset here, so the caller must zero it
            ' first; GetMaxHypotheek does this.
            bd_IndicatieMeerLenen = bd_IndicatieMeerLenen + bd_MaandlastnaAow(int_Mnd)
        Next

    End Sub

    ''' <summary>
    ''' Every later calculation reads the stored rate, so the early-return check in GetMaxHypotheek
    ''' tests the value that RondAf returns and not the raw argument.
    ''' </summary>
    Private Sub SetToetsrente(pc_Toetsrente As Single)

        _Pc_Toetsrente = CSng(modNhgFunctions.RondAf(pc_Toetsrente, 3))
        ' In sneltoets mode the restschuld is tested at the same rate as the mortgage.
        If _In_Sneltoets Then _Pc_Restschuld = _Pc_Toetsrente

    End Sub

    ''' <summary>
    ''' Gives the extra room for energy-saving measures: what the EBV limits allow above the market
    ''' value without EBV, clamped between 0 and meerwerk plus the EBB budget. Example: value
    ''' without EBV 300000, Pc_MaxOnderpand 100, meerwerk 10000, no EBB, Bd_Marktwaarde 310000,
    ''' Pc_MaxOnderpandEBV 106. Then 310000 minus 300000 gives 10000, 328600 minus 300000 gives
    ''' 28600, and the result is 10000.
    ''' </summary>
    Private Function CalcOpslagEbv() As Double

        Dim bd_MarktwaardeZonderEbb As Double = CalcBd_MarktwaardeZonderEbv()

        Dim bd_HypotheekZonderEbb As Double = bd_MarktwaardeZonderEbb * _Tarieven.Ghf.Pc_MaxOnderpand / 100.0 + _Bd_MeerwerkEBV
        ' For GHF with lender VE, the mortgage before EBB can't exceed _Bd_VovNa.
        If _In_Ghf And _Cd_Geldgever = "VE" Then bd_HypotheekZonderEbb = Math.Min(_Bd_VovNa, bd_HypotheekZonderEbb)

        Dim bd_MaxHypotheek As Double = bd_HypotheekZonderEbb + IIf(Me.In_HasEbb, _Bd_EnergieBespaarBudget, 0)

        Dim bd_MaxOnderpand As Double = Bd_Marktwaarde * _Tarieven.Ghf.Pc_MaxOnderpandEBV / 100.0
        Dim bd_Result As Double = Math.Min(bd_MaxHypotheek - bd_MarktwaardeZonderEbb, bd_MaxOnderpand - bd_MarktwaardeZonderEbb)
        ' Outside GHF the room is also limited by the gap between the NHG EBV cost cap and the
        ' value without EBV, itself first capped at Bd_MaxKosten.
        If Not _In_Ghf Then bd_Result = Math.Min(bd_Result, _Tarieven.Nhg.Bd_MaxKostenEBV - Math.Min(_Tarieven.Nhg.Bd_MaxKosten, bd_MarktwaardeZonderEbb))

        ' The result is never negative and never exceeds the EBV meerwerk plus any EBB budget.
        bd_Result = Math.Max(Math.Min(bd_Result, _Bd_MeerwerkEBV + IIf(Me.In_HasEbb, _Bd_EnergieBespaarBudget, 0)), 0)

        Return bd_Result

    End Function

    ''' <summary>
    ''' Entry point: it clears the per-run state, computes the income-based maximum and applies the
    ''' surcharges and caps. The Ghf mode is set through the In_Ghf property before anything reads
    ''' it.
    ''' </summary>
    Public Function GetMaxHypotheek(ByVal pc_Toetsrente As Single, Optional ByVal in_Ghf As Boolean = False) As Double Implements INhg.GetMaxHypotheek

        GetMaxHypotheek = 0.0
        ' The yearly arrays are cleared here because Calc_MaximaleHypotheekInkomen adds into
        ' _Bd_FictieveJaarlast with +=, so a second run without this would double it.
        System.Array.Clear(_Bd_Toegestane_Jaarlast, 0, _Bd_Toegestane_Jaarlast.Length)
        System.Array.Clear(_Bd_FictieveJaarlast, 0, _Bd_FictieveJaarlast.Length)
        _Jr_Zwaarst = 1
        _Mnd_Zwaarst = 1
        _Pc_Woonquote = 0
        _Bd_Extra_Aflossing = 0.0
        _Jr_Extra_Aflossing = 0
        _In_OpslagWoonquote = 0
        _Bd_MaxHypotheekBox3 = 0.0

        _Bd_IndicatieMeerLenen = 0.0
        Me.In_Ghf = in_Ghf
        SetToetsrente(pc_Toetsrente)
        ' The state is already reset when this returns 0, so a zero result leaves no old figures
        ' behind.
        If _An_Aanvragers = 0 Or _Pc_Toetsrente <= 0 Or _LooptijdJrToets = 0 Then Return 0.0

        If Not _In_Ghf Then
            Dim arrCd_FinancieerdeKosten() As Integer = {3, 4, 9, 5, 6, 7, 8}
            Dim bd_Opslag As Double
            If Array.IndexOf(arrCd_FinancieerdeKosten, _Cd_Financiering) > -1 Then
                bd_Opslag = Math.Max(Me.Bd_MaxKostenOversluitenVerruimdeNorm, Me._Bd_BestaandNHG)
            Else
                bd_Opslag = Me._Tarieven.Nhg.Bd_MaxKosten
                If Me.In_HasEbv Then bd_Opslag += CalcOpslagEbv()
            End If
        End If

        ' The order matters here: ApplyStartersRenteregeling, called inside
        ' ApplyOpslagenMaximaleHypotheek, overwrites the _Bd_Toegestane_Jaarlast values that this
        ' call fills.
        Dim bd_Toetsinkomen As Double = Calc_MaximaleHypotheekInkomen()

        ApplyOpslagenMaximaleHypotheek(bd_Toetsinkomen)

        Return bd_Toetsinkomen

    End Function

    ''' <summary>
    ''' Shared by GetMaxHypotheek and Calc_MaximaleHypotheekWerkelijkeMaandlast. It changes the
    ''' amount in place: restschuld first, then the starters multiplier, then the extra-repayment
    ''' step, then the caps.
    ''' </summary>
    Private Sub ApplyOpslagenMaximaleHypotheek(ByRef Bd_Result As Double)

        Bd_Result += _Bd_Restschuld

        ' 20030801 Starterslening opslag
        If Not _In_Ghf And _In_StartersRenteregeling Then ApplyStartersRenteregeling(Bd_Result)

        ' This runs before the cap, so whatever it does to the amount is still limited by
        ' Bd_MaxKosten outside GHF.
        Fill_VerplichteExtraAflossing(Bd_Result)

        ' Outside GHF the result never exceeds the NHG cost limit, and in every mode it is floored
        ' at 0.
        If Not _In_Ghf Then Bd_Result = Math.Min(Bd_Result, Me.Bd_MaxKosten)
        Bd_Result = Math.Max(Bd_Result, 0)

    End Sub

    ''' <summary>
    ''' Multiplies the amount by a starters factor chosen from the norm year, each applicant's
    ''' yearly income and the test rate, then rebuilds the allowed yearly charges from the new
    ''' amount. Outside GHF it runs only when the starters rate scheme applies.
    ''' </summary>
    Private Sub ApplyStartersRenteregeling(ByRef bd_Result As Double)

        Dim pc_Opslagstarterslening As Single = 1
        ' The factor starts at 1 and every applicant can only raise it through Math.Max, so the
        ' highest factor among the applicants wins. Example: norm year 2020, one applicant earning
        ' 30000 a year and another 45000, rate 4.5. The first gives 1.19 and the second gives 1.0,
        ' so 1.19 remains.
        For i As Byte = 1 To _An_Aanvragers
            Select Case _Tarieven.GetNormjaar()
                ' Monthly income in the heaviest month times 12 is the yearly income. Above 41000
                ' the factor stays 1; exactly 41000 still falls into the 24000-or-more band,
                ' because this test uses a strict greater-than.
                Case Is >= 2016
                    If Fetch_Bd_Inkomen(i, _Mnd_Zwaarst, False) * 12 > 41000 Then
                        pc_Opslagstarterslening = Math.Max(1.0F, pc_Opslagstarterslening)
                    Else
                        If Fetch_Bd_Inkomen(i, _Mnd_Zwaarst, False) * 12 >= 24000 Then
                            If _Pc_Toetsrente > 7.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.32, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 7.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.305, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 6.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.295, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 6.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.275, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 5.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.26, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 5.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.235, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 4.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.215, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 4.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.19, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 3.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.165, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 3.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.145, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 2.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.12, pc_Opslagstarterslening), Single)
                            Else
                                pc_Opslagstarterslening = CType(Math.Max(1.095, pc_Opslagstarterslening), Single)
                            End If
                        Else
                            If _Pc_Toetsrente > 7.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.26, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 7.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.255, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 6.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.24, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 6.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.225, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 5.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.21, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 5.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.195, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 4.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.185, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 4.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.165, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 3.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.15, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 3.25 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.13, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 2.75 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.11, pc_Opslagstarterslening), Single)
                            Else
                                pc_Opslagstarterslening = CType(Math.Max(1.095, pc_Opslagstarterslening), Single)
                            End If
                        End If
                    End If
                ' Before 2016 the upper limit is 52000 inclusive, and the rate steps fall on whole
                ' and half percentages instead of quarters.
                Case Is < 2016
                    If Fetch_Bd_Inkomen(i, _Mnd_Zwaarst, False) * 12 >= 52000 Then
                        pc_Opslagstarterslening = Math.Max(1.0F, pc_Opslagstarterslening)
                    Else
                        If Fetch_Bd_Inkomen(i, _Mnd_Zwaarst, False) * 12 >= 24000 Then
                            If _Pc_Toetsrente > 7.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.325, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 7 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.31, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 6.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.29, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 6 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.27, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 5.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.25, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.23, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 4.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.205, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 4 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.18, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 3.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.155, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 3 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.135, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 2.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.115, pc_Opslagstarterslening), Single)
                            Else
                                pc_Opslagstarterslening = CType(Math.Max(1.095, pc_Opslagstarterslening), Single)
                            End If
                        Else
                            If _Pc_Toetsrente > 7.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.255, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 7 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.245, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 6.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.23, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 6 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.22, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 5.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.205, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.19, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 4.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.18, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 4 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.165, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 3.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.15, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 3 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.125, pc_Opslagstarterslening), Single)
                            ElseIf _Pc_Toetsrente > 2.5 Then
                                pc_Opslagstarterslening = CType(Math.Max(1.105, pc_Opslagstarterslening), Single)
                            Else
                                pc_Opslagstarterslening = CType(Math.Max(1.09, pc_Opslagstarterslening), Single)
                            End If
                        End If
                    End If
            End Select
        Next
        ' Example: 200000 with a factor of 1.19 becomes 238000.
        bd_Result *= pc_Opslagstarterslening
        ' Pmt returns a negative payment for a positive present value, hence the minus.
        ' Multiplying by 12 makes this a yearly amount despite the local's name.
        Dim Bd_ToegestaneMaandlast = -Microsoft.VisualBasic.Financial.Pmt(CType(_Pc_Toetsrente / 1200, Double), _LooptijdMnd, bd_Result, 0, DueDate.EndOfPeriod) * 12
        For Jr_Aow As Byte = 1 To _LooptijdJrToets
            ' Every test year gets the same yearly charge of the raised amount, replacing the
            ' yearly values that Calc_MaximaleHypotheekInkomen wrote.
            _Bd_Toegestane_Jaarlast(Jr_Aow) = Math.Max(Bd_ToegestaneMaandlast, 0)
        Next

    End Sub

    ''' <summary>
    ''' Builds every monthly array for the test period, computes the box 1 maximum and, when box 3
    ''' amounts exist, switches to the box 3 result if it binds. It also fills the yearly allowed
    ''' and fictive charges.
    ''' </summary>
    Private Function Calc_MaximaleHypotheekInkomen() As Double
        Dim bd_RestschuldLndDefinitief As Double
        Dim bd_Result As Double = 0.0
        Dim lst_ToegestaneMaandlast As New List(Of ToegestaneMaandlastStructure)
        Dim lst_ToegestaneMaandlastBox3 As New List(Of ToegestaneMaandlastStructure)
        ' Each array runs from 0 to years*12 and is used from index 1, so month m of the test sits
        ' at index m.
        Dim arrBd_OverigeMaandlasten() As Double = New Double(_LooptijdJrToets * 12) {}
        bd_RestschuldLndDefinitief = 0

        ReDim _Bd_ToegestaneMaandlast(_LooptijdJrToets * 12)
        ReDim _Bd_ToegestaneMaandlastBox1(_LooptijdJrToets * 12)
        ReDim _Bd_ToegestaneMaandlastBox3(_LooptijdJrToets * 12)
        ReDim _Bd_RuimteToegestaneMaandlast(_LooptijdJrToets * 12)
        ReDim _Bd_Toetsinkomen(_LooptijdJrToets * 12)
        ' Column 0 holds the total fictive charge, column 1 the repayment part of the deductible
        ' loan, and column 3 the charge of the non-deductible rest; column 2 isn't written in this
        ' file.
        ReDim _Bd_FictieveMaandlast(_LooptijdJrToets * 12, 3)
        ReDim _Pc_WoonquoteBox1(_LooptijdJrToets * 12)
        ReDim _Pc_WoonquoteBox3(_LooptijdJrToets * 12)

        _Cd_WoonquoteBoxNr = 1

        _MaandlastEnRuimteList = Nothing
        _WerkelijkeMaandlastEnRuimteList = Nothing

        _Bd_Lnd_FictieveMaandlast = 0

        _Bd_MaximaleHypotheekWerkelijkeMaandlast = 0

        If _In_Ghf Then Fill_InkomenGhf()

        ' The box 1 and box 3 quotes are both needed, because Fill_FictieveMaandlast scales
        ' non-deductible charges by the ratio box1/box3 each month.
        Fill_Woonquotes(_Pc_WoonquoteBox1, True)
        Fill_Woonquotes(_Pc_WoonquoteBox3, False)
        Fill_MaandlastKredieten()
        Fill_Toetsinkomen(_Pc_WoonquoteBox1, arrBd_OverigeMaandlasten)
        If Not _In_Ghf Then Get_ToetsinkomenComponenten()

        ' The last argument only receives a result that this method doesn't use afterwards.
        Fill_MaximaleHypotheekBox(_Pc_WoonquoteBox1, arrBd_OverigeMaandlasten, _Bd_ToegestaneMaandlastBox1, lst_ToegestaneMaandlast, bd_RestschuldLndDefinitief) ' uit laatste aow-periode

        ' This is read after the box 1 fill, so it reflects the heaviest month in _Mnd_Zwaarst at
        ' that point; GetMaxHypotheek starts that value at 1.
        _Pc_Woonquote = _Pc_WoonquoteBox1(_Mnd_Zwaarst)

        _LaagToegestaneMaandlastList = lst_ToegestaneMaandlast
        _Bd_ToegestaneMaandlast = _Bd_ToegestaneMaandlastBox1
        ' altijd uitgaan van de lening in box 1
        Fill_FictieveMaandlast(_Bd_Lnd_FictieveMaandlast, _Pc_WoonquoteBox1, _Pc_WoonquoteBox3)
        ' Must follow Fill_FictieveMaandlast, which fills _Bd_FictieveMaandlast,
        ' _Mnd_LooptijdFictief and _Bd_AftrekbaarVerlopen.
        Fill_RuimteToegestaneMaandlast(_Bd_ToegestaneMaandlastBox1, _Bd_RuimteToegestaneMaandlast, _Bd_IndicatieMeerLenen)

        ' The existing loan amounts that passed the checks plus the discounted room make up the
        ' income-based maximum.
        bd_Result = _Bd_Lnd_FictieveMaandlast + _Bd_IndicatieMeerLenen

        ' _Bd_AftrekbaarVerlopen comes from Fill_FictieveMaandlast, so this total counts
        ' deductible amounts whose deduction ends within the test period as box 3 as well.
        Dim bd_TotaalBox3 As Double = _Bd_LeningBox3 + _Bd_AftrekbaarVerlopen

        ' En nu alsof de voet in box 3 blijft staan
        If bd_TotaalBox3 > 0 Then
            Fill_MaximaleHypotheekBox(_Pc_WoonquoteBox3, arrBd_OverigeMaandlasten, _Bd_ToegestaneMaandlastBox3, lst_ToegestaneMaandlastBox3, _Bd_MaxHypotheekBox3)

            ' Als maximale hypotheek box 3 > dan maximale hypotheek dan pas aanpassen
            If bd_TotaalBox3 > _Bd_MaxHypotheekBox3 Then
                ' When the box 3 amounts exceed what box 3 can carry, the box 3 maximum replaces
                ' the box 1 result. The quote, the list and the allowed-charge array then all
                ' switch to box 3 together, so later readers see one consistent box.
                bd_Result = _Bd_MaxHypotheekBox3
                _Cd_WoonquoteBoxNr = 3
                _Pc_Woonquote = _Pc_WoonquoteBox3(_Mnd_Zwaarst)
                _LaagToegestaneMaandlastList = lst_ToegestaneMaandlastBox3
                _Bd_ToegestaneMaandlast = _Bd_ToegestaneMaandlastBox3
            End If
        End If

        ' Teruggehaald om ohw-verzekering goed te kunnen bepalen en vast te leggen
        For Jr_Aow As Integer = 1 To _LooptijdJrToets
            ' The yearly allowed charge is the charge of the year's last month times 12; year 2
            ' uses month 24. Negative values become 0.
            If bd_TotaalBox3 > _Bd_MaxHypotheekBox3 Then
                _Bd_Toegestane_Jaarlast(Jr_Aow) = Math.Max(_Bd_ToegestaneMaandlastBox3(Jr_Aow * 12) * 12, 0)
            Else
                _Bd_Toegestane_Jaarlast(Jr_Aow) = Math.Max(_Bd_ToegestaneMaandlastBox1(Jr_Aow * 12) * 12, 0)
            End If
            Dim begin As Integer = (Jr_Aow - 1) * 12 + 1
            For maand As Integer = begin To begin + 11
                ' Adds the twelve monthly totals of column 0, with negative months counted as 0.
                _Bd_FictieveJaarlast(Jr_Aow) += Math.Max(_Bd_FictieveMaandlast(maand, 0), 0)
            Next
        Next

        Return Math.Max(bd_Result, 0)

    End Function
    ''' <summary>
    ''' Relies on _Bd_Lnd_FictieveMaandlast from the last Fill_FictieveMaandlast run. Apart from
    ''' that, it swaps the income-based indication for the indication based on actual charges.
    ''' </summary>
    Private Function Calc_MaximaleHypotheekWerkelijkeMaandlast() As Double
        Dim bd_Result As Double
        bd_Result = _Bd_Lnd_FictieveMaandlast + Bd_IndicatieMeerLenenWerkelijkeMaandlasten
        ApplyOpslagenMaximaleHypotheek(bd_Result)
        ' The starters loan is added after the caps in ApplyOpslagenMaximaleHypotheek, so the
        ' Bd_MaxKosten limit doesn't restrict it.
        bd_Result += _Bd_Starterslening
        Return bd_Result
    End Function

    ''' <summary>
    ''' Sets _Bd_VrijstellingEbv from the energy label or the EBV amounts and returns it divided by
    ''' the 30-year annuity factor. It returns 0 when the income is below the minimum or the lender
    ''' or arrangement is excluded.
    ''' </summary>
    Private Function Calc_Bd_VerruimingEbv(bd_ToetsInkomen As Double) As Double

        _Bd_VrijstellingEbv = 0

        ' The minimum applies to the test income passed in. Lenders DL, MY and PP are excluded
        ' outright, and NI, HT and NN only with arrangements 3, 9 and 7.
        If bd_ToetsInkomen >= _Tarieven.Nhg.Bd_EbvInkomenMin And _Cd_Geldgever <> "DL" And _Cd_Geldgever <> "MY" And _Cd_Geldgever <> "PP" And Not (_Cd_Geldgever = "NI" And _Cd_Arrangement = 3) And Not (_Cd_Geldgever = "HT" And _Cd_Arrangement = 9) And Not (_Cd_Geldgever = "NN" And _Cd_Arrangement = 7) Then
            If _Cd_Energieklasse = ENUM_EnergieklasseType.E_eklEnergieNeutraal And _In_Aankoop Then
                _Bd_VrijstellingEbv = _Tarieven.Nhg.Bd_VrijstellingEnergieNeutraal
            ElseIf _Cd_Energieklasse = ENUM_EnergieklasseType.E_eklNulOpDeMeter And _In_Aankoop Then
                _Bd_VrijstellingEbv = _Tarieven.Nhg.Bd_VrijstellingNulOpDeMeter
            ElseIf ((_Cd_Energieklasse = ENUM_EnergieklasseType.E_eklA__ And _Dt_Energieklasse < CType("01-01-2021", Date)) _
                   Or _Cd_Energieklasse = ENUM_EnergieklasseType.E_eklA___ Or _Cd_Energieklasse = ENUM_EnergieklasseType.E_eklA____) _
                   And _In_Aankoop _
                   Or _Cd_Financiering = ENUM_TypeFinanciering.E_tfAankoopNieuwbouw _
                   And _Cd_Energieklasse = ENUM_EnergieklasseType.E_eklOnbekend Then
                ' VB's And binds tighter than Or, so this case covers a purchase with one of the
                ' listed A labels, or new-build financing with an unknown label. The unknown-label
                ' case doesn't require a purchase.
                _Bd_VrijstellingEbv = _Tarieven.Nhg.Bd_VrijstellingEBV
            ElseIf Me.In_HasEbv Then
                ' Otherwise only the actual EBV work plus any EBB budget is exempt, up to the
                ' standard EBV exemption.
                _Bd_VrijstellingEbv = Math.Min(_Bd_MeerwerkEBV + IIf(Me.In_HasEbb, _Bd_EnergieBespaarBudget, 0), _Tarieven.Nhg.Bd_VrijstellingEBV)
            End If
        End If

        ' With no exemption the result is 0.
        Return _Bd_VrijstellingEbv / AnnuiteitsFactor(30)
    End Function


    ''' <summary>
    ''' Walks the leningdeel nodes and adds each qualifying part's monthly fictive charge per test
    ''' month into _Bd_FictieveMaandlast. It also adds the part amounts into
    ''' bd_Lnd_FictieveMaandlast, which is only added to, so the caller must zero it first.
    ''' </summary>
    Private Function Fill_FictieveMaandlast(ByRef bd_Lnd_FictieveMaandlast As Double, _
                                            ByRef pc_QuoteBox1() As Single, _
                                            ByRef pc_QuoteBox3() As Single) As Double

        Dim i_ToetsJaar As Integer

        Dim dt_Ingang As Date
        Dim dt_eindeLening As Date

        Dim bd_Leningdeel As Double = 0.0
        Dim bd_Aftrekbaar As Double = 0.0

        ' algemene lening(gegevens)
        '-------------------------
        Dim dt_EindeLooptijd As Date
        Dim pc_Toetsrente As Single = 0.0

        Dim i_Aow As Integer = 0
        Dim cd_AflosVorm As Integer
        Dim An_Mnd As Integer = 0
        Dim an_mnd_oorspronkelijk As Integer
        Dim Mnd_Looptijd As Integer = 0
        Dim Mnd_Toetsperiode As Integer = 0
        Dim dt_AanvangOorspronkelijk As Date
        Dim in_AnnuiteitOfLineair As Boolean
        Dim Aof As Boolean

        ' Both totals are reset because they are rebuilt from the loan parts on every run.
        _Mnd_LooptijdFictief = 0
        ' gaan we niet gebruiken voor berekeningen in toets
        _Bd_AftrekbaarVerlopen = 0.0

        Dim lst_EnL As XmlNodeList = _LeningElement.SelectNodes("leningdeel")

        For Each x_EnL As XmlElement In lst_EnL

            ' Starters loans and restschuld-financing parts are left out unless the
            ' werkelijke-maandlast test runs. Each check only runs while Aof is still True.
            Aof = Not XmlFunctions.Read_NodeAsBoolean(x_EnL, "in_starterslening") Or _In_WerkelijkeMaandlastToets
            If Aof Then Aof = Not XmlFunctions.Read_NodeAsBoolean(x_EnL, "in_restschuldfinanciering") Or _In_WerkelijkeMaandlastToets
            If Aof Then

                bd_Leningdeel = XmlFunctions.Read_NodeAsDouble(x_EnL, "bd")
                bd_Aftrekbaar = XmlFunctions.Read_NodeAsDouble(x_EnL, "bd_aftrekbaar")
                dt_EindeLooptijd = XmlFunctions.Read_NodeAsDate(x_EnL, "dt_einderenteaftrek")
                pc_Toetsrente = Get_Pc_ToetsrenteLeningdeel(x_EnL)

                cd_AflosVorm = XmlFunctions.Read_NodeAsInteger(x_EnL, "cd_aflosvorm")
                An_Mnd = XmlFunctions.Read_NodeAsInteger(x_EnL, "an_mnd")
                an_mnd_oorspronkelijk = XmlFunctions.Read_NodeAsInteger(x_EnL, "an_mnd_oorspronkelijk")
                Mnd_Looptijd = Get_Mnd_LooptijdLeningdeel(cd_AflosVorm, An_Mnd, an_mnd_oorspronkelijk, _GhfToetsInfo.In_WerkelijkeLooptijd)
                dt_AanvangOorspronkelijk = XmlFunctions.Read_NodeAsDate(x_EnL, "dt_aanvangoorspronkelijk")

                ' A part also counts only with a positive amount, a positive test rate and a
                ' positive term.
                Aof = bd_Leningdeel > 0 And pc_Toetsrente > 0 And Mnd_Looptijd > 0
            End If

            ' VB evaluates And before Or, so a sneltoets without a desired mortgage also widens
            ' the fictive term. The fictive term is the longest term seen, capped at 360 months.
            If Aof Or _In_Sneltoets And _Bd_GewensteHypotheek = 0 Then _Mnd_LooptijdFictief = Math.Min(Math.Max(_Mnd_LooptijdFictief, Mnd_Looptijd), 360)

            If Aof Then
                Mnd_Toetsperiode = Get_Mnd_LooptijdLeningdeel(cd_AflosVorm, An_Mnd, an_mnd_oorspronkelijk, True)
                ' An interest-only part counts for 360 months.
                If cd_AflosVorm = TYPAFLOSVORMAFLOSVRIJ Then
                    i_Aow = 360
                Else

                    If XmlFunctions.Read_NodeAsBoolean(x_EnL, "in_huidig") And Not (XmlFunctions.Read_NodeAsBoolean(x_EnL, "in_uitverleden")) Then
                        ' A current part that isn't in the past counts for its remaining original
                        ' months. Example: 360 original months that started 120 months before the
                        ' test date leave 240 months.
                        i_Aow = Math.Max(an_mnd_oorspronkelijk - Math.Max(DateDiff(DateInterval.Month, dt_AanvangOorspronkelijk, _Dt_Toets), 0), 0)
                    Else
                        i_Aow = Mnd_Toetsperiode
                    End If

                End If
                ' A part with no months left is skipped.
                Aof = i_Aow > 0
            End If

            If Aof Then

                ' 20081110: Check van einddatum lening t.o.v. einde looptijd toetsperiode (LoopTijdToets)
                in_AnnuiteitOfLineair = Array.IndexOf({TYPAFLOSVORMANNUITEIT, TYPAFLOSVORMLINEAIR}, cd_AflosVorm) > -1
                If in_AnnuiteitOfLineair Then
                    dt_Ingang = XmlFunctions.Read_NodeAsDate(x_EnL, "dt_aanvang")
                    ' An annuity or linear part whose original end date is on or before the test
                    ' date is skipped.
                    If dt_Ingang <> Nothing Then
                        dt_eindeLening = DateAdd(DateInterval.Month, an_mnd_oorspronkelijk, dt_AanvangOorspronkelijk)
                        Aof = dt_eindeLening > _Dt_Toets
                    Else
                        ' alleen in flow van sneltoets gebeurtenissen
                        If _In_LosseSneltoets Then
                            ' Without a start date, only a separate sneltoets gets an end date,
                            ' counted from the test date.
                            dt_eindeLening = DateAdd(DateInterval.Month, an_mnd_oorspronkelijk, _Dt_Toets)
                        End If
                    End If
                End If

            End If


            If Aof Then

                ' Loan amounts are summed here, even though the parameter's name says charge.
                bd_Lnd_FictieveMaandlast = bd_Lnd_FictieveMaandlast + bd_Leningdeel
                Dim restschuldlening_fictieve_lening As Double
                Dim Maandlasten_na_AOW As Double = 0

                ' 20080702: Alleen rentebetalendeel bepalen in Box3
                Dim indFictieveAfloscomponent As Double
                Dim indEinderentebetaling As Boolean = False

                For i_ToetsJaar = 1 To _LooptijdJrToets
                    Dim startToetsJaar As Integer = (i_ToetsJaar - 1) * 12 + 1
                    ' A year's months stop at the part's term, so a 5-year part fills no month
                    ' after 60.
                    Dim eindToetsJaar As Integer = Math.Min((i_ToetsJaar - 1) * 12 + 12, Mnd_Looptijd)

                    For i_Fictief As Integer = startToetsJaar To eindToetsJaar
                        ' Each Exit For leaves only the month loop; every later year then exits at
                        ' its first month as well.
                        If i_Fictief > i_Aow Then Exit For

                        Dim cur_date As Date = DateAdd("m", i_Fictief - 1, _Dt_Toets)

                        ' Months after the end date of an annuity or linear part get no charge.
                        If in_AnnuiteitOfLineair AndAlso cur_date > dt_eindeLening Then
                            Exit For
                        End If

                        Dim ind_box As Byte = Get_Anv_Id_HoogsteInkomen(i_Fictief)
                        ' When the applicant with the highest income in this month has foreign
                        ' income, the whole part is treated as non-deductible.
                        Dim bd_asubtmp As Double = IIf(_In_BuitenlandsInkomen(ind_box), 0, bd_Aftrekbaar)

                        ' 20080702: Alleen rentebetalendeel bepalen in Box3
                        If cur_date > dt_EindeLooptijd Then
                            ' When interest deduction has ended, the deductible amount is added
                            ' once to _Bd_AftrekbaarVerlopen, and the whole part is then charged
                            ' as non-deductible.
                            If Not indEinderentebetaling Then
                                _Bd_AftrekbaarVerlopen += bd_asubtmp
                                indEinderentebetaling = True
                            End If
                            bd_asubtmp = 0
                        End If

                        indFictieveAfloscomponent = 0
                        If bd_asubtmp > 0 Then
                            ' The deductible amount is spread over the part's full term by the
                            ' monthly annuity factor at the part's test rate.
                            indFictieveAfloscomponent = bd_asubtmp / AnnuiteitsFactorMnd(Mnd_Looptijd, pc_Toetsrente)
                        End If
                        restschuldlening_fictieve_lening = Math.Max(bd_Leningdeel - bd_asubtmp, 0)

                        Maandlasten_na_AOW = 0
                        If restschuldlening_fictieve_lening > 0 Then
                            ' The non-deductible rest is spread over the same term and scaled by
                            ' the box1/box3 quote ratio of that month. Example: a part of 200000
                            ' with 150000 deductible leaves a rest of 50000.
                            Maandlasten_na_AOW = restschuldlening_fictieve_lening / AnnuiteitsFactorMnd(Mnd_Looptijd, pc_Toetsrente) * pc_QuoteBox1(i_Fictief) / pc_QuoteBox3(i_Fictief)
                        End If

                        ' All parts add into the same month cells, so each cell ends up as the sum
                        ' over all parts.
                        _Bd_FictieveMaandlast(i_Fictief, 0) += (indFictieveAfloscomponent + Maandlasten_na_AOW)
                        _Bd_FictieveMaandlast(i_Fictief, 1) += indFictieveAfloscomponent ' voor schadeverzekering

                        ' voor ebv-verzekering
                        _Bd_FictieveMaandlast(i_Fictief, 3) += Maandlasten_na_AOW

                    Next
                Next

            End If
        Next

        ' When no part set a term, the last term read is used, or 360 months if that term is 0.
        If _Mnd_LooptijdFictief = 0 Then _Mnd_LooptijdFictief = IIf(Mnd_Looptijd = 0, 360, Mnd_Looptijd)

    End Function


End Class
