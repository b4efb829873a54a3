' Turns applicant income data into a permitted monthly housing cost for every month of the test
' term, and then into mortgage layers. ReadInkomenSpecificatie reads the XML income specifications
' into class arrays, indexed by applicant, income form, slot and month.
' ReCalc_GemiddeldResultaatOnderneming replaces business and other-work months with an averaged
' result. Fill_Woonquotes derives a percentage per month from the highest earner's income.
' Fill_ToegestaneMaandlast consumes that percentage array and sets _Mnd_Zwaarst and _Jr_Zwaarst.
' Fill_LagenToegestaneMaandlast turns the resulting monthly curve into layers, each with a term
' and a maximum loan.
Imports System.Math
Imports TariefLibrary.Cyrilia.TariefLibrary.Tarieven
Imports TariefLibrary.Cyrilia.TariefLibrary

Partial Public Class Nhg
    Implements INhg

    ''' <summary>
    ''' Each matching child element claims the first free slot (0 to 9) for this applicant and
    ''' income form, so repeated calls for the same form keep filling later slots rather than
    ''' overwriting.
    ''' </summary>
    Private Sub ReadInkomenSpecificatie(ByRef inkomenspecificatieElement As Xml.XmlElement, ByVal anv_Id As Int32, ByVal cd_Inkomensvorm As ENUM_InkomensvormType, ByVal om_Element As String)
        Dim bdElements As Xml.XmlNodeList, specificatieElement As Xml.XmlElement, bdElement As Xml.XmlElement
        Dim i As Int32, mnd_van As Int16, mnd_tm As Int16, mnd As Int16
        Dim dienstverbandElement, _
            bdVastinkomenElement, bdKaalinkomenElement, bdOverwerkElement, bdOnregelmatigheidstoeslagElement, bdInkomenstoeslagElement, bdProvisieElement, bdGratificatieElement, _
            loonVerklaringUwvElement, arbeidsmarktscanElement, _
            cdResultaatGemiddeldElement, jrBoekjaarElement, bdResultaatJaar1Element, bdResultaatJaar2Element, bdResultaatJaar3Element, _
            accountantsverklaringElement As Xml.XmlElement

        For Each specificatieElement In inkomenspecificatieElement.SelectNodes(om_Element)
            For i = 0 To 9 Step 1
                ' After this loop, i holds the first unused slot, or 10 when all ten are taken.
                If Not _In_Inkomensvorm(anv_Id, cd_Inkomensvorm, i) Then Exit For
            Next

            ' With all ten slots in use, Exit For leaves the outer loop, so this element and every
            ' later one is dropped.
            If i > 9 Then Exit For

            ' Marking the slot now makes the next element, or the next call, search past it.
            _In_Inkomensvorm(anv_Id, cd_Inkomensvorm, i) = True

            bdElements = specificatieElement.SelectNodes("bd")

            For Each bdElement In bdElements
                ' Val yields 0 for a missing or non-numeric attribute; if mnd_van ends up above
                ' mnd_tm, the inner loop writes nothing.
                mnd_van = Val(bdElement.GetAttribute("mnd_van"))
                mnd_tm = Val(bdElement.GetAttribute("mnd_tm"))

                For mnd = mnd_van To mnd_tm Step 1
                    ' Monthly amounts are stored exactly as read, and a later bd whose range
                    ' overlaps an earlier one overwrites those months.
                    _Bd_Inkomensvorm(anv_Id, cd_Inkomensvorm, i, mnd) = Val(bdElement.InnerText)
                Next
            Next

            If cd_Inkomensvorm = ENUM_InkomensvormType.E_ivInkomenUitArbeid Then
                dienstverbandElement = specificatieElement.SelectSingleNode("cd_dienstverband")
                If dienstverbandElement IsNot Nothing Then _Cd_Dienstverband(anv_Id, i) = Val(dienstverbandElement.InnerText)

                bdVastinkomenElement = specificatieElement.SelectSingleNode("bd_vastinkomen")
                ' Yearly amounts are divided by 12 to give monthly figures, e.g. bd_vastinkomen
                ' 36000 becomes 3000.
                If bdVastinkomenElement IsNot Nothing Then _Bd_VastInkomen(anv_Id, i) = Val(bdVastinkomenElement.InnerText) / 12#

                bdKaalinkomenElement = specificatieElement.SelectSingleNode("bd_kaalinkomen")
                If bdKaalinkomenElement IsNot Nothing Then _Bd_KaalInkomen(anv_Id, i) = Val(bdKaalinkomenElement.InnerText) / 12#

                bdOverwerkElement = specificatieElement.SelectSingleNode("bd_overwerk")
                If bdOverwerkElement IsNot Nothing Then _Bd_Overwerk(anv_Id, i) = Val(bdOverwerkElement.InnerText) / 12#

                bdOnregelmatigheidstoeslagElement = specificatieElement.SelectSingleNode("bd_onregelmatigheidstoeslag")
                If bdOnregelmatigheidstoeslagElement IsNot Nothing Then _Bd_Onregelmatigheidstoeslag(anv_Id, i) = Val(bdOnregelmatigheidstoeslagElement.InnerText) / 12#

                bdInkomenstoeslagElement = specificatieElement.SelectSingleNode("bd_inkomstentoeslag")
                If bdInkomenstoeslagElement IsNot Nothing Then _Bd_Inkomstentoeslag(anv_Id, i) = Val(bdInkomenstoeslagElement.InnerText) / 12#

                bdProvisieElement = specificatieElement.SelectSingleNode("bd_provisie")
                If bdProvisieElement IsNot Nothing Then _Bd_Provisie(anv_Id, i) = Val(bdProvisieElement.InnerText) / 12#

                bdGratificatieElement = specificatieElement.SelectSingleNode("bd_gratificatie")
                If bdGratificatieElement IsNot Nothing Then _Bd_Gratificatie(anv_Id, i) = Val(bdGratificatieElement.InnerText) / 12#

                loonVerklaringUwvElement = specificatieElement.SelectSingleNode("in_loonverklaringuwv")
                ' The flag is kept as the raw InnerText string, not passed through Val.
                If loonVerklaringUwvElement IsNot Nothing Then _In_LoonverklaringUWV(anv_Id, i) = loonVerklaringUwvElement.InnerText

                arbeidsmarktscanElement = specificatieElement.SelectSingleNode("in_arbeidsmarktscan")
                If arbeidsmarktscanElement IsNot Nothing Then _In_Arbeidsmarktscan(anv_Id, i) = arbeidsmarktscanElement.InnerText
            ElseIf cd_Inkomensvorm = ENUM_InkomensvormType.E_ivOverigeWerkzaamheden Then
                ' The same tag names as under winst go into separate Overig arrays, so the two
                ' income forms never share values.
                cdResultaatGemiddeldElement = specificatieElement.SelectSingleNode("cd_gemiddeldresultaat")
                If cdResultaatGemiddeldElement IsNot Nothing Then _Cd_ResultaatGemiddeldOverig(anv_Id, i) = Val(cdResultaatGemiddeldElement.InnerText)

                jrBoekjaarElement = specificatieElement.SelectSingleNode("jr_boekjaar")
                If jrBoekjaarElement IsNot Nothing Then _Jr_ResultaatOverigBoekjaar(anv_Id, i) = Val(jrBoekjaarElement.InnerText)

                bdResultaatJaar1Element = specificatieElement.SelectSingleNode("bd_resultaatjaar1")
                If bdResultaatJaar1Element IsNot Nothing Then _Bd_ResultaatOverigJaar1(anv_Id, i) = Val(bdResultaatJaar1Element.InnerText) / 12#

                bdResultaatJaar2Element = specificatieElement.SelectSingleNode("bd_resultaatjaar2")
                If bdResultaatJaar2Element IsNot Nothing Then _Bd_ResultaatOverigJaar2(anv_Id, i) = Val(bdResultaatJaar2Element.InnerText) / 12#

                bdResultaatJaar3Element = specificatieElement.SelectSingleNode("bd_resultaatjaar3")
                If bdResultaatJaar3Element IsNot Nothing Then _Bd_ResultaatOverigJaar3(anv_Id, i) = Val(bdResultaatJaar3Element.InnerText) / 12#
            ElseIf cd_Inkomensvorm = ENUM_InkomensvormType.E_ivWinstUitOnderneming Then
                accountantsverklaringElement = specificatieElement.SelectSingleNode("in_accountantsverklaring")
                If accountantsverklaringElement IsNot Nothing Then _In_Accountantsverklaring(anv_Id, i) = accountantsverklaringElement.InnerText

                cdResultaatGemiddeldElement = specificatieElement.SelectSingleNode("cd_gemiddeldresultaat")
                If cdResultaatGemiddeldElement IsNot Nothing Then _Cd_ResultaatGemiddeldWinst(anv_Id, i) = Val(cdResultaatGemiddeldElement.InnerText)

                jrBoekjaarElement = specificatieElement.SelectSingleNode("jr_boekjaar")
                If jrBoekjaarElement IsNot Nothing Then _Jr_ResultaatWinstBoekjaar(anv_Id, i) = Val(jrBoekjaarElement.InnerText)

                bdResultaatJaar1Element = specificatieElement.SelectSingleNode("bd_resultaatjaar1")
                If bdResultaatJaar1Element IsNot Nothing Then _Bd_ResultaatWinstJaar1(anv_Id, i) = Val(bdResultaatJaar1Element.InnerText) / 12#

                bdResultaatJaar2Element = specificatieElement.SelectSingleNode("bd_resultaatjaar2")
                If bdResultaatJaar2Element IsNot Nothing Then _Bd_ResultaatWinstJaar2(anv_Id, i) = Val(bdResultaatJaar2Element.InnerText) / 12#

                bdResultaatJaar3Element = specificatieElement.SelectSingleNode("bd_resultaatjaar3")
                If bdResultaatJaar3Element IsNot Nothing Then _Bd_ResultaatWinstJaar3(anv_Id, i) = Val(bdResultaatJaar3Element.InnerText) / 12#
            End If
        Next
    End Sub

    ''' <summary>
    ''' The averaging mode comes from the GHF test info only when _In_Ghf is set; otherwise, or when
    ''' the mode is 0, the plain three-year mean is used. Every mode is capped at Bd_Jaar1. For
    ''' example, 1000, 1500 and 2000 give a mean of 1500, which is capped to 1000. The same years
    ''' under 3-2-1 weighting give (3000+3000+2000)/6 ≈ 1333, also capped to 1000.
    ''' </summary>
    Private Function Calc_GemiddeldResultaatOnderneming(ByVal Bd_Jaar1 As Double, ByVal Bd_Jaar2 As Double, ByVal Bd_Jaar3 As Double, ByVal Jr_Boekjaar As Int32)
        Dim cd_GemiddeldResultaat As ENUM_GemiddeldResultaat = _GhfToetsInfo.Cd_GemiddeldResultaat

        If _In_Ghf = False Or cd_GemiddeldResultaat = 0 Then cd_GemiddeldResultaat = ENUM_GemiddeldResultaat.E_gr1xJaar1_1xJaar2_1xJaar3_div3

        Select Case cd_GemiddeldResultaat
            Case ENUM_GemiddeldResultaat.E_gr1xJaar1_1xJaar2_1xJaar3_div3 : Return Math.Min((Bd_Jaar1 + Bd_Jaar2 + Bd_Jaar3) / 3.0#, Bd_Jaar1)
            Case ENUM_GemiddeldResultaat.E_gr3xJaar1_2xJaar2_1xJaar3_div6 : Return Math.Min((Bd_Jaar1 * 3.0# + Bd_Jaar2 * 2.0# + Bd_Jaar3 * 1.0#) / 6.0#, Bd_Jaar1)
            ' This mode also takes 90% when the test date's year equals the given book year; any
            ' other year leaves the factor at 1.
            Case ENUM_GemiddeldResultaat.E_gr3xJaar1_2xJaar2_1xJaar3_div6_90pc : Return Math.Min((Bd_Jaar1 * 3.0# + Bd_Jaar2 * 2.0# + Bd_Jaar3 * 1.0#) / 6.0#, Bd_Jaar1) * IIf(Year(_Dt_Toets) = Jr_Boekjaar, 0.9, 1)
            ' An unrecognised mode yields 0.
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Each used winst and overige slot gets one averaged figure, which replaces every month
    ''' holding a positive amount. Months at zero or below stay unchanged, so the months an income
    ''' covers are kept.
    ''' </summary>
    Private Sub ReCalc_GemiddeldResultaatOnderneming()
        Dim anv As Int16, jr As Int32, mnd As Int16, GemiddigResultaat As Double

        For anv = 1 To _An_Aanvragers Step 1
            For jr = 0 To 9 Step 1
                If _In_Inkomensvorm(anv, ENUM_InkomensvormType.E_ivWinstUitOnderneming, jr) Then
                    GemiddigResultaat = Calc_GemiddeldResultaatOnderneming(_Bd_ResultaatWinstJaar1(anv, jr), _Bd_ResultaatWinstJaar2(anv, jr), _Bd_ResultaatWinstJaar3(anv, jr), _Jr_ResultaatWinstBoekjaar(anv, jr))

                    ' The month range is fixed at 120 (ten years), not tied to the test term.
                    For mnd = 1 To 10 * 12 Step 1
                        If _Bd_Inkomensvorm(anv, ENUM_InkomensvormType.E_ivWinstUitOnderneming, jr, mnd) > 0 Then _Bd_Inkomensvorm(anv, ENUM_InkomensvormType.E_ivWinstUitOnderneming, jr, mnd) = GemiddigResultaat
                    Next
                End If
            Next

            For jr = 0 To 9 Step 1
                If _In_Inkomensvorm(anv, ENUM_InkomensvormType.E_ivOverigeWerkzaamheden, jr) Then
                    GemiddigResultaat = Calc_GemiddeldResultaatOnderneming(_Bd_ResultaatOverigJaar1(anv, jr), _Bd_ResultaatOverigJaar2(anv, jr), _Bd_ResultaatOverigJaar3(anv, jr), _Jr_ResultaatOverigBoekjaar(anv, jr))

                    For mnd = 1 To 10 * 12 Step 1
                        If _Bd_Inkomensvorm(anv, ENUM_InkomensvormType.E_ivOverigeWerkzaamheden, jr, mnd) > 0 Then _Bd_Inkomensvorm(anv, ENUM_InkomensvormType.E_ivOverigeWerkzaamheden, jr, mnd) = GemiddigResultaat
                    Next
                End If
            Next
        Next
    End Sub

    Private Function Get_Anv_Id_HoogsteInkomen(ByVal mnd As Int32) As Int32
        Dim anv_Id As Int32 = 1

        If _An_Aanvragers = 2 Then
            ' Applicant 2 wins only on a strictly higher income; a tie, or a single applicant,
            ' returns 1.
            anv_Id = IIf(Fetch_Bd_Inkomen(2, mnd, False) > Fetch_Bd_Inkomen(1, mnd, False), 2, 1)
        End If

        Return anv_Id
    End Function

    ''' <summary>
    ''' For each month, the highest earner's yearly income forms the base, and a share of the
    ''' partner's yearly income is added when the two-earner rule applies. The result is looked up
    ''' as a percentage, and an optional surcharge is added for incomes inside a band. Pc_Quote must
    ''' have room for _LooptijdJrToets * 12 months.
    ''' </summary>
    Private Sub Fill_Woonquotes(ByRef Pc_Quote() As Single, ByVal In_CheckInkomenBuitenlands As Boolean)
        Dim hoogsteInkomen_Anv_Id, toeslagAanvrager_Anv_Id As Byte, jr_Hoogsteinkomen As Int16
        Dim woonquote As Double, In_Tweeverdieners As Boolean, Bd_OndergrensWoonquoteTweeverdieners As Double
        Dim mnd As Int16, In_OpslagWoonquote As Boolean, Pc_OpslagWoonquoteTweeverdieners As Double
        Dim In_BasisWoonquote, pensioenmnd As Boolean, Pc_WoonquoteMax As Single

        ' Two-earner treatment needs two applicants and, under GHF, the GHF flag as well.
        In_Tweeverdieners = _An_Aanvragers = 2 And IIf(_In_Ghf, _GhfToetsInfo.In_WoonquoteTweeverdieners, True)
        Bd_OndergrensWoonquoteTweeverdieners = IIf(_In_Ghf, _GhfToetsInfo.Bd_OndergrensWoonquoteTweeverdieners, _Bd_OndergrensWoonquoteTweeverdieners)

        ' The surcharge is only possible when its tariff is positive, GHF permits it, and neither
        ' the "OV"-with-starters-scheme case nor the "NI"-with-arrangement-3 case applies.
        In_OpslagWoonquote = _Tarieven.Nhg.Pc_OpslagWoonquote > 0 And IIf(_In_Ghf, _GhfToetsInfo.In_OpslagWoonquote, True) And (_Cd_Geldgever <> "OV" Or _In_StartersRenteregeling = False) And (_Cd_Geldgever <> "NI" Or _Cd_Arrangement <> 3)

        ' Before norm year 2016 the partner share is a fixed third; from then on it is the GHF
        ' percentage divided by 100, e.g. 50 becomes 0.5.
        Pc_OpslagWoonquoteTweeverdieners = IIf(_Tarieven.GetNormjaar < 2016, 0.3333333333333333#, _Tarieven.Ghf.Pc_OpslagWoonquoteTweeverdieners / 100)

        hoogsteInkomen_Anv_Id = 0
        toeslagAanvrager_Anv_Id = 0
        jr_Hoogsteinkomen = 0

        For mnd = 1 To _LooptijdJrToets * 12 Step 1
            hoogsteInkomen_Anv_Id = Get_Anv_Id_HoogsteInkomen(mnd)
            ' With one applicant both ids are 1, but In_Tweeverdieners is then false, so that
            ' income is never counted twice.
            toeslagAanvrager_Anv_Id = IIf(_An_Aanvragers = 2, IIf(hoogsteInkomen_Anv_Id = 1, 2, 1), 1)

            ' A month counts as a pension month once the highest earner's AOW date is on or before
            ' the test date plus mnd months.
            pensioenmnd = _Dt_AOW(hoogsteInkomen_Anv_Id) <= DateAdd(DateInterval.Month, mnd, _Dt_Toets)

            ' For example, 4000 and 2000 a month with a one-third share give 48000 + 24000 / 3 =
            ' 56000, provided the combined 72000 reaches the lower bound.
            woonquote = Fetch_Bd_Inkomen(hoogsteInkomen_Anv_Id, mnd, False) * 12.0#
            If In_Tweeverdieners And ((Fetch_Bd_Inkomen(hoogsteInkomen_Anv_Id, mnd, False) + Fetch_Bd_Inkomen(toeslagAanvrager_Anv_Id, mnd, False)) * 12.0#) >= Bd_OndergrensWoonquoteTweeverdieners Then
                woonquote += Fetch_Bd_Inkomen(toeslagAanvrager_Anv_Id, mnd, False) * 12.0# * Pc_OpslagWoonquoteTweeverdieners
            End If

            ' Without the foreign-income check, the lookup receives True and True; with it, it
            ' receives the applicant's foreign-income flag and False.
            Pc_Quote(mnd) = _Tarieven.Nhg.GetPc_Toegestane_FinLast(woonquote, IIf(In_CheckInkomenBuitenlands, _In_BuitenlandsInkomen(hoogsteInkomen_Anv_Id), True), Not In_CheckInkomenBuitenlands, pensioenmnd, _Pc_Toetsrente)

            If In_OpslagWoonquote Then
                ' The income band includes its lower bound and excludes its upper bound.
                In_BasisWoonquote = woonquote >= _Tarieven.Nhg.Bd_OpslagInkomenMin And woonquote < _Tarieven.Nhg.Bd_OpslagInkomenMax

                ' Before 2016 the partner must have income or be deceased; from 2016 on there must
                ' be a single applicant or a deceased partner.
                If In_BasisWoonquote Then In_BasisWoonquote = If(_Tarieven.GetNormjaar < 2016, Fetch_Bd_Inkomen(toeslagAanvrager_Anv_Id, mnd, False) > 0 Or _In_Overleden(toeslagAanvrager_Anv_Id), _An_Aanvragers = 1 Or _In_Overleden(toeslagAanvrager_Anv_Id))

                If In_BasisWoonquote Then
                    Pc_WoonquoteMax = _Tarieven.Nhg.GetPc_Toegestane_FinLast(_Tarieven.Nhg.Bd_OpslagInkomenMax, IIf(In_CheckInkomenBuitenlands, _In_BuitenlandsInkomen(hoogsteInkomen_Anv_Id), True), Not In_CheckInkomenBuitenlands, pensioenmnd, _Pc_Toetsrente)
                    ' The surcharge is capped at the percentage the band's upper bound would
                    ' receive. The class flag _In_OpslagWoonquote is set here and is never cleared
                    ' in this method.
                    Pc_Quote(mnd) = Min(Pc_Quote(mnd) + _Tarieven.Nhg.Pc_OpslagWoonquote, Pc_WoonquoteMax)
                    _In_OpslagWoonquote = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the present value of 1 per month at the monthly test rate, e.g. 5% gives 5/1200 per
    ''' month. When Jaar is shorter than the test term, the month count is cut to Jaar * 12.
    ''' </summary>
    Private Function AnnuiteitsFactor(ByVal Jaar As Byte) As Double
        Dim Mnd As Int32 = _LooptijdMndToets

        '// Tot toets looptijd indien kleiner dan eindigen looptijd
        If Jaar < _LooptijdJrToets Then Mnd = Min(Jaar * 12, Mnd)

        Return Pv(_Pc_Toetsrente / 1200, Mnd, -1)
    End Function

    ''' <summary>
    ''' Same calculation as AnnuiteitsFactor, but with the month count and rate given directly and
    ''' no cut-off.
    ''' </summary>
    Private Function AnnuiteitsFactorMnd(ByVal Mnd As Int32, ByVal Pc_Toetsrente As Single) As Double
        Return Pv(Pc_Toetsrente / 1200, Mnd, -1)
    End Function

    ''' <summary>
    ''' For each month, the permitted cost is the yearly test income times the percentage / 1200.
    ''' For example, 4000 a month at 25% gives 4000 * 12 * 25 / 1200 = 1000. Additions and
    ''' deductions follow, and the result is floored at 0. The month with the lowest value, before
    ''' smoothing, is recorded as the heaviest month.
    ''' </summary>
    Private Sub Fill_ToegestaneMaandlast(ByRef Pc_Quote() As Single, ByRef Bd_OverigeMaandlasten() As Double, ByRef Bd_ToegestaneMaandlast() As Double)
        Dim Mnd As Int16, Jr As Byte
        Dim Bd_StartersAnnuiteitsFactor As Double, Bd_RestschuldAflossen As Double, Bd_Inkomensdeel As Double

        Array.Clear(Bd_ToegestaneMaandlast, 0, Bd_ToegestaneMaandlast.Length)

        _Mnd_Zwaarst = 0
        _Jr_Zwaarst = 0

        ' Dividing the starters loan by the 30-year factor gives its monthly annuity. The factor
        ' is cut to the test term only when 30 is shorter than that term.
        Bd_StartersAnnuiteitsFactor = _Bd_Starterslening / AnnuiteitsFactor(30)
        Jr = 0

        For Mnd = 1 To _LooptijdJrToets * 12 Step 1
            ' Jr steps up at months 1, 13, 25 and so on, so it holds the 1-based year of Mnd.
            If Mnd Mod 12 = 1 Then Jr += 1

            Bd_RestschuldAflossen = CalcMaandlastRestschuld(Mnd)

            Bd_ToegestaneMaandlast(Mnd) = _Bd_Toetsinkomen(Mnd) * 12.0# * (Pc_Quote(Mnd) / 1200)

            Bd_Inkomensdeel = _Bd_Toetsinkomen(Mnd)
            ' Other monthly charges are grossed up by the percentage, e.g. 200 at 25% adds 800 to
            ' the income part used for the EBV extension.
            If Pc_Quote(Mnd) > 0 Then Bd_Inkomensdeel += Bd_OverigeMaandlasten(Mnd) / (Pc_Quote(Mnd) / 100)
            If Bd_ToegestaneMaandlast(Mnd) > 0 Then Bd_ToegestaneMaandlast(Mnd) += Calc_Bd_VerruimingEbv(Bd_Inkomensdeel * 12.0#)
            If Bd_Inkomensdeel > 0 And _In_Ghf = False Then Bd_ToegestaneMaandlast(Mnd) += Bd_StartersAnnuiteitsFactor
            ' The remaining-debt repayment is deducted up to _An_RestschuldMnd, or in every month
            ' when that count is 0.
            If Mnd <= _An_RestschuldMnd Or _An_RestschuldMnd = 0 Then Bd_ToegestaneMaandlast(Mnd) -= Bd_RestschuldAflossen

            If _In_Ghf Then
                ' Under GHF the ground-rent canon is deducted only when charged in arrears;
                ' otherwise it is always deducted.
                If _GhfToetsInfo.In_ErfpachtAchteraf Then Bd_ToegestaneMaandlast(Mnd) -= _Bd_ErfpachtCanon / 12.0#
            Else
                Bd_ToegestaneMaandlast(Mnd) -= _Bd_ErfpachtCanon / 12.0#
            End If

            Bd_ToegestaneMaandlast(Mnd) = Max(Bd_ToegestaneMaandlast(Mnd), 0)

            ' Month 1 seeds the tracking, because index 0 was cleared. With <=, a tie moves the
            ' heaviest month to the later one.
            If Mnd = 1 Or Bd_ToegestaneMaandlast(Mnd) <= Bd_ToegestaneMaandlast(_Mnd_Zwaarst) Then
                _Mnd_Zwaarst = Mnd : _Jr_Zwaarst = Jr
            End If

            If _In_Wlt = False Then
                ' Unless _In_Wlt is set, this keeps a running minimum, so the curve never rises
                ' from one month to the next.
                If Mnd > 1 Then Bd_ToegestaneMaandlast(Mnd) = Min(Bd_ToegestaneMaandlast(Mnd), Bd_ToegestaneMaandlast(Mnd - 1))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks the months backwards and opens a layer at the last month and wherever the value rises
    ''' above the previous layer. Each layer's loan is the rise times the annuity factor for its
    ''' months. For example, 800 up to the end and 1000 through month 60 give a layer of 800 over
    ''' the full term and a layer of 200 over 60 months.
    ''' </summary>
    Private Sub Fill_LagenToegestaneMaandlast(ByRef Bd_ToegestaneMaandlast() As Double, ByRef LaagList As List(Of ToegestaneMaandlastStructure))
        Dim mndtm As Int32 = 0, bedrag1, bedrag2 As Double, Laag As ToegestaneMaandlastStructure

        For mnd As Int16 = _LooptijdJrToets * 12 To 1 Step -1
            If mnd = _LooptijdJrToets * 12 Or Bd_ToegestaneMaandlast(mnd) > bedrag2 Then
                ' The last month's layer uses _LooptijdMnd rather than the test-term month count.
                mndtm = IIf(mnd = _LooptijdJrToets * 12, _LooptijdMnd, mnd)

                bedrag1 = (Bd_ToegestaneMaandlast(mnd) - bedrag2) * AnnuiteitsFactorMnd(mndtm, _Pc_Toetsrente)

                ' The remaining debt is added only to the outermost layer.
                If mnd = _LooptijdJrToets * 12 Then bedrag1 += _Bd_Restschuld

                With Laag
                    .Bd_ToegestaneMaandlast = Bd_ToegestaneMaandlast(mnd)
                    .An_LooptijdMnd = mndtm
                    .Bd_MaximaleHypotheek = bedrag1
                End With

                LaagList.Add(Laag)

                bedrag2 = Bd_ToegestaneMaandlast(mnd)
            End If
        Next
    End Sub

End Class
