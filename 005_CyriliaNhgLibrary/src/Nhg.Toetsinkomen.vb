' Builds the monthly income and credit-burden series that the mortgage test works on, per
' applicant and over up to 120 month slots. Fill_InkomenGhf adds up each applicant's income types
' into _Bd_InkomenGhf, then adds a yield on free assets and subtracts obligations unless those are
' flagged to be applied afterwards. Fill_MaandlastKredieten turns the credits in the loan XML into
' a monthly test burden per applicant, with a collective total in row 0. Fill_Toetsinkomen reads
' that row, together with the income and the deferred adjustments, to fill _Bd_Toetsinkomen, so it
' depends on Fill_MaandlastKredieten having run first. Get_ToetsinkomenComponenten ORs flags into
' _Cd_ToetsinkomenComponenten that record what kind of proof backs each applicant's income, and
' Fill_MaximaleHypotheekBox turns the allowed monthly burdens into layers whose maxima are summed.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Cyrilia.Tools
Imports Cyrilia.Tools.XML
Imports System.Runtime.InteropServices
Imports Cyrilia.NhgLibrary.modNhgConstants
Imports System.Xml.Serialization

Partial Public Class Nhg
    Implements INhg


    ''' <summary>
    ''' Rebuilds _Bd_InkomenGhf from scratch, clearing it, both percentage arrays and the message
    ''' first so nothing from an earlier run remains; _Cd_ToetsinkomenComponenten is not cleared and
    ''' only gains bits here. The applicant index is a counter that starts at 1 and rises once per
    ''' "aanvrager" element, so element order fixes which index each applicant gets; the element
    ''' content itself is not read in this method.
    ''' </summary>
    Private Sub Fill_InkomenGhf()
        Array.Clear(_Bd_InkomenGhf, 0, _Bd_InkomenGhf.Length)
        Array.Clear(_Pc_InkomenMeetellen, 0, _Pc_InkomenMeetellen.Length)
        Array.Clear(_Om_InkomenMeetellen, 0, _Om_InkomenMeetellen.Length)
        _Om_MeldingInkomenMeetellen = ""
        Dim AanvragerListXml As XmlNodeList = _AdviesElement.SelectNodes("aanvrager")

        Dim aanvrager As Byte = 1
        For Each AanvragerXml As XmlElement In AanvragerListXml
            ' Fills the per-applicant percentages and remarks that every AddInkomensvorm call
            ' below receives, once per applicant before its month loop.
            FillPc_InkomenMeetellen(_Pc_InkomenMeetellen, _Om_InkomenMeetellen, aanvrager)

            ' Month slots 120 down to 1 are each filled, and every statement in the body addresses
            ' only slot jr of the arrays it writes.
            For jr As Integer = 120 To 1 Step -1


                Dim inkTmp As Double = (0)

                ' With either overrule flag the entered total _Bd_Inkomen is copied as is and the
                ' applicant is marked as own input; the asset and obligation steps after this If
                ' still apply to that copied amount.
                If _In_OverruleInkomen Or _In_OverrulePensioen Then
                    _Bd_InkomenGhf(aanvrager, jr) = _Bd_Inkomen(aanvrager, jr)
                    _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioEigenInvoer
                Else


                    ' Each income type is handed the month's cell of _Bd_InkomenGhf as its last
                    ' argument. Work income and AOW are passed even when the applicant has no
                    ' income specification.
                    AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivInkomenUitArbeid, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                    AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivAow, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))

                    If _In_Inkomenspecificatie(aanvrager) Then

                        ' A separate quick test leaves out WinstUitOnderneming, OverigeWerkzaamheden,
                        ' OverigeUitkering and Verhuur.
                        If Not _In_LosseSneltoets Then
                            AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWinstUitOnderneming, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                            AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivOverigeWerkzaamheden, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                            AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivOverigeUitkering, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                            AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivVerhuur, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))

                        End If


                        ' These types are counted for every specified applicant, whether or not
                        ' the separate quick test is on.
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivOntvangenAlimentatie, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivAnwUitkering, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWwUitkering, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivNabestaandenpensioenVoorAow, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivNabestaandenpensioenNaAow, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivVrijeKolommen, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivLijfrenteUitkering, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWachtgeld, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))

                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWajong, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivBeleggingen, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivRww, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWaz, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))

                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWga, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivIva, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWaoTijdelijk, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))
                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWaoBlijvend, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))

                        AddInkomensvorm(aanvrager, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivPensioenUitkering, _Pc_InkomenMeetellen, _Om_InkomenMeetellen, jr, _Bd_InkomenGhf(aanvrager, jr))

                    Else
                        ' Plain assignment, so whatever the work-income and AOW calls above left
                        ' in the cell is replaced by the entered total.
                        _Bd_InkomenGhf(aanvrager, jr) = _Bd_Inkomen(aanvrager, jr)
                        _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioEigenInvoer
                    End If
                End If
                ' Assets are added here only when not deferred; when deferred, Fill_Toetsinkomen
                ' adds them instead, but only in its GHF branch and only for income that is not
                ' overruled.
                If Not _GhfToetsInfo.In_VermogenAchteraf Then
                    ' Lenders BB and RE count free assets only from 100000 upward, while any other
                    ' lender counts them at every amount. The monthly yield is assets times the
                    ' lower of the two percentages divided by 1200, that is by 100 and by 12:
                    ' 120000 at Min(4, 3) gives 120000 × 3 / 1200 = 300 per month.
                    If Not (_Cd_Geldgever = "BB" Or _Cd_Geldgever = "RE") Or _Bd_VrijVermogen(aanvrager) >= 100000 Then
                        _Bd_InkomenGhf(aanvrager, jr) = _Bd_InkomenGhf(aanvrager, jr) + _Bd_VrijVermogen(aanvrager) * (Math.Min(_GhfToetsInfo.Pc_VermogenMeetellen, _Pc_Toetsrente) / 1200.0F)
                    End If
                End If
                ' Obligations come off here unless deferred, in which case Fill_Toetsinkomen
                ' subtracts them from the joint total. No floor is applied, so a month may end
                ' negative in this array.
                If Not _GhfToetsInfo.In_AlimentatieAchteraf Then
                    _Bd_InkomenGhf(aanvrager, jr) = _Bd_InkomenGhf(aanvrager, jr) - _Bd_MaandlastVerplichtingen(aanvrager, jr)
                End If
            Next
            ' Advances once per XML element, so the Nth element always lands at index N.
            aanvrager += 1
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the credit burden per month: row 0 holds the sum over applicants, rows 1 to
    ''' _An_Aanvragers each applicant's share, slots 1 to 120 the months. The ReDim discards old
    ''' values, so every addition below starts from zero. Exactly one source is used: the actual
    ''' burden, a single entered test burden, or a calculation per credit in _LeningElement.
    ''' </summary>
    Private Sub Fill_MaandlastKredieten()
        ReDim _Bd_MaandlastKredieten(_An_Aanvragers, 120)
        ' In both fixed modes the whole amount is booked on applicant 1 and on row 0 for every
        ' month of the test term, so applicant 2's row stays zero.
        If _In_WerkelijkeMaandlastToets Then
            For jr As Integer = 1 To (_LooptijdJrToets * 12)
                _Bd_MaandlastKredieten(1, jr) = _Bd_MaandlastKredieten(1, jr) + _Bd_WerkelijkeMaandlastKrediet(1)
                _Bd_MaandlastKredieten(0, jr) = _Bd_MaandlastKredieten(0, jr) + _Bd_WerkelijkeMaandlastKrediet(1)
            Next
        ElseIf _In_KredietToetslastEigenInvoer Then
            For jr As Integer = 1 To (_LooptijdJrToets * 12)
                _Bd_MaandlastKredieten(1, jr) = _Bd_MaandlastKredieten(1, jr) + _Bd_KredietToetslastEigenInvoer
                _Bd_MaandlastKredieten(0, jr) = _Bd_MaandlastKredieten(0, jr) + _Bd_KredietToetslastEigenInvoer
            Next
        Else
            Dim KredietListxml As XmlNodeList = _LeningElement.SelectNodes("krediet")
            For Each Kredietxml As XmlElement In KredietListxml
                ' cd_aanvragers picks the owner: 1 or 2 for one applicant, 0 for a joint credit.
                ' Values above 2 are skipped, and so is a credit of a deceased applicant.
                Dim cd_aanvrager As Integer = XmlFunctions.Read_NodeAsInteger(Kredietxml, "cd_aanvragers")
                If cd_aanvrager > 2 Then Continue For
                If (cd_aanvrager = 1 Or cd_aanvrager = 2) AndAlso _In_Overleden(cd_aanvrager) Then Continue For
                Dim aanvrager As Integer = cd_aanvrager
                ' A joint credit goes wholly to the first living applicant, for example to 2 when
                ' applicant 1 is deceased, and is dropped when both are.
                If aanvrager = 0 Then
                    If Not _In_Overleden(1) Then
                        aanvrager = 1
                    ElseIf Not _In_Overleden(2) Then
                        aanvrager = 2
                    Else
                        Continue For
                    End If
                End If

                Dim bd_hoofdsom As Double = XmlFunctions.Read_NodeAsDouble(Kredietxml, "bd_hoofdsom")
                ' Under GHF a credit whose principal is below the configured minimum is not
                ' counted at all.
                If _In_Ghf AndAlso bd_hoofdsom < _GhfToetsInfo.Bd_MinKredietsom Then Continue For
                Dim cd_kredietvorm As TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType = XmlFunctions.Read_NodeAsInteger(Kredietxml, "cd_kredietvorm")

                ' Remaining principal per year, read in XML order into slots 1 to 120. Slot 0 is
                ' unused, and years without a value stay 0, which the month loop treats as paid
                ' off.
                Dim Bd_RestantHoofdsom(120) As Double
                Dim Restanthoofdsomxml As XmlElement = Kredietxml.SelectSingleNode("restanthoofdsom")
                If Not Restanthoofdsomxml Is Nothing Then
                    Dim Restnathoofdsomlistxml As XmlNodeList = Restanthoofdsomxml.SelectNodes("bd_restanthoofdsom")
                    Dim jr As Integer = 1
                    For Each Restnathoofdsomxml As XmlElement In Restnathoofdsomlistxml
                        Bd_RestantHoofdsom(jr) = CDbl(Restnathoofdsomxml.InnerText.Replace(".", ","))
                        jr += 1
                        ' The check follows the increment, so the 120th value is still stored
                        ' before the loop stops.
                        If jr > Bd_RestantHoofdsom.GetUpperBound(0) Then Exit For
                    Next
                End If
                ' A credit with no remaining balance in the first year adds no burden, except the
                ' PrivateLease form, which is always counted.
                If Bd_RestantHoofdsom(1) <= 0 And cd_kredietvorm <> TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType.E_kvPrivateLease Then Continue For
                ' The term in months drives both the study-loan percentage taken from the tariff
                ' table and the two methods that divide the principal by it.
                Dim an_mnd_looptijd As Integer = XmlFunctions.Read_NodeAsInteger(Kredietxml, "an_mnd_looptijd")
                Dim pc_rente As Double = XmlFunctions.Read_NodeAsDouble(Kredietxml, "pc_rente")
                Dim Pc_MaandlastStudielening As Single = _Tarieven.Get_Pc_MaandlastStudielening(an_mnd_looptijd)

                Dim Bd_Maandlast As Double = XmlFunctions.Read_NodeAsDouble(Kredietxml, "bd_maandlast")
                Dim Bd_Rentebox1 As Double = XmlFunctions.Read_NodeAsDouble(Kredietxml, "bd_rentebox1")


                ' Every branch below sets the method. In the quick test and outside GHF, lender HV
                ' tests E_kvAflopendKrediet and E_kvAutoLening as a regular loan and every other
                ' case uses the generic "XX" entry. Only under GHF without the quick test do
                ' lender and arrangement drive the lookup.
                Dim Toetsmethode As TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType = 0
                If _In_Sneltoets Then
                    If _Cd_Geldgever = "HV" And (cd_kredietvorm = TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType.E_kvAflopendKrediet OrElse cd_kredietvorm = TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType.E_kvAutoLening) Then
                        Toetsmethode = TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmOntoetsenReguliereLening
                    Else
                        Toetsmethode = _Tarieven.Get_Toetsmethode("XX", 0, cd_kredietvorm)
                    End If
                Else
                    If _In_Ghf Then
                        Toetsmethode = _Tarieven.Get_Toetsmethode(_Cd_Geldgever, _Cd_Arrangement, cd_kredietvorm)
                    Else
                        If _Cd_Geldgever = "HV" And (cd_kredietvorm = TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType.E_kvAflopendKrediet OrElse cd_kredietvorm = TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType.E_kvAutoLening) Then
                            Toetsmethode = TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmOntoetsenReguliereLening
                        Else
                            Toetsmethode = _Tarieven.Get_Toetsmethode("XX", 0, cd_kredietvorm)
                        End If
                    End If
                End If
                ' From norm year 2022, E_kvAflopendKrediet and E_kvDoorlopendKrediet are always
                ' tested as a regular loan, overriding whichever method was chosen above.
                If _Tarieven.GetNormjaar() >= 2022 And ({TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType.E_kvAflopendKrediet, TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType.E_kvDoorlopendKrediet}.Contains(cd_kredietvorm)) Then
                    Toetsmethode = TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmOntoetsenReguliereLening
                End If

                ' Year index into Bd_RestantHoofdsom, advanced after every 12th month.
                Dim jr_lening As Integer = 1


                'Anders kan de lening die eindigt eerder in de maandlast berekeningen worden opgenomen
                For jr As Integer = 1 To (_LooptijdJrToets * 12)
                    ' A month is skipped when its year's remaining principal is 0 or less, except
                    ' for PrivateLease. Because Continue For also skips the advance of jr_lening,
                    ' the year index then stays put and every later month is skipped as well, so
                    ' the credit stops counting from its first paid-off year.
                    If Bd_RestantHoofdsom(jr_lening) <= 0 And cd_kredietvorm <> TariefLibrary.Cyrilia.TariefLibrary.ENUM_KredietvormType.E_kvPrivateLease Then
                        Continue For
                    End If

                    Dim bd_maandlast_tmp As Double = (0)
                    ' Worked figures below use principal 10000, stated burden Bd_Maandlast 150 and
                    ' a term of 60 months. A method not listed leaves the burden at 0.
                    Select Case Toetsmethode
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tm2PcOKredietsom
                            bd_maandlast_tmp = (bd_hoofdsom * 0.02)
                        ' 200 against 150 gives 200 here. The next case takes the lower value,
                        ' 150.
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmHoogste2PcOKredietsomEnWL
                            bd_maandlast_tmp = (Math.Max(bd_hoofdsom * 0.02, Bd_Maandlast))
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmLaagste2PcOKredietsomEnWL
                            bd_maandlast_tmp = (Math.Min(bd_hoofdsom * 0.02, Bd_Maandlast))
                        ' Uses the stated burden when it is positive and falls back to 2% (200)
                        ' when it is 0 or missing.
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmWLof2PcOKredietsom
                            If Bd_Maandlast > 0 Then
                                bd_maandlast_tmp = (Bd_Maandlast)
                            Else
                                bd_maandlast_tmp = (bd_hoofdsom * 0.02)
                            End If
                        ' 10000 / 60 = 166.67. A term of 0 leaves the burden at 0 instead of
                        ' dividing by zero.
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmOKredietsomLooptijd
                            ' Berekening ( Bd_HoofdSom / n ) 
                            If an_mnd_looptijd > 0 Then
                                bd_maandlast_tmp = (bd_hoofdsom / an_mnd_looptijd)
                            End If
                        ' Max(200, 166.67) = 200. Without a term only the 2% remains.
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmHoogste2PcOKredietsomEnLooptijd
                            bd_maandlast_tmp = bd_hoofdsom * 0.02
                            If an_mnd_looptijd > 0 Then
                                bd_maandlast_tmp = (Math.Max(bd_maandlast_tmp, bd_hoofdsom / an_mnd_looptijd))
                            End If
                        ' The percentage comes from the tariff table by term, so a credit forced
                        ' to the regular-loan method above is tested the same way as a study loan:
                        ' at 0.5%, 10000 × 0.5 / 100 = 50.
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tm075Of045PcWetStudievoorschot, TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmOntoetsenReguliereLening
                            bd_maandlast_tmp = (bd_hoofdsom * Pc_MaandlastStudielening / 100.0)
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmHoogsteWetStudievoorschotEnWL
                            bd_maandlast_tmp = (Math.Max(bd_hoofdsom * Pc_MaandlastStudielening / 100.0, Bd_Maandlast))
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmBrutoWL
                            bd_maandlast_tmp = (Bd_Maandlast)
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmNettoWL
                            ' The AOW date of the applicant the credit is booked on is compared with
                            ' the test date plus jr months; before it the active bracket rates apply.
                            Dim In_AowPensioenleeftijd As Boolean = Not _Dt_AOW(aanvrager) > DateAdd(DateInterval.Month, jr, _Dt_Toets)
                            ' The month's income is multiplied by 12 for the bracket lookup, and
                            ' the AOW state is passed negated.
                            Dim pc_hoogsteschijf As Single = _Tarieven.Pc_HoogsteBelastingSchijf(Fetch_Bd_Inkomen(aanvrager, jr) * 12, Not In_AowPensioenleeftijd)

                            ' The stated burden is reduced by the top bracket rate, and any
                            ' shortfall against the principal spread over 24 months is added. With
                            ' burden 300, rate 37 and principal 12000: 300 × 0.63 = 189, plus
                            ' Max(12000 / 24 − 300, 0) = 200, gives 389.
                            Dim bd_1 As Double = (Bd_Maandlast * ((100 - pc_hoogsteschijf) / 100))
                            Dim bd_2 As Double = (Math.Max(CDbl(bd_hoofdsom / CDbl(2 * 12)) - Bd_Maandlast, 0))
                            bd_maandlast_tmp = (bd_2 + bd_1)
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tm075PcOKredietsom
                            '           4.7 Partiele aflossing eerste hypothecaire lening lager dan 0,75%, dan dient feitelijk gehanteerde partiele aflossing te worden ingevuld met een minimum van 0,75% daarvan
                            bd_maandlast_tmp = (bd_hoofdsom * 0.0075)
                            '           4.6 Door gemeente gegarandeerde lening met verplichte aflossing van 1%
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tmHoogste1PcOKredietlimietEnWL
                            ' Min of 1% and the stated burden: 10000 × 0.01 = 100 against 150
                            ' gives 100.
                            bd_maandlast_tmp = (Math.Min(bd_hoofdsom * 0.01, Bd_Maandlast))
                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_ToetsmethodeType.E_tm65Pc2PcMaandlastLooptijd
                            ' 1.3% of the sum of all stated payments: 150 × 60 × 0.013 = 117.
                            bd_maandlast_tmp = (0.013 * (Bd_Maandlast * an_mnd_looptijd))
                    End Select


                    ' The month's burden goes to the owner's row and, in the next statement, to
                    ' collective row 0, so row 0 stays equal to the sum of the applicant rows.
                    _Bd_MaandlastKredieten(aanvrager, jr) = (_Bd_MaandlastKredieten(aanvrager, jr) + bd_maandlast_tmp)
                    'collectieve maandlast
                    _Bd_MaandlastKredieten(0, jr) = (_Bd_MaandlastKredieten(0, jr) + bd_maandlast_tmp)

                    ' Month 12 moves the index to year 2, month 24 to year 3, and so on, so all 12
                    ' months of a year read the same remaining principal.
                    If jr Mod 12 = 0 Then jr_lening += 1
                Next
            Next


        End If
    End Sub

    ''' <summary>
    ''' Sums the twelve monthly burdens of year Jr for one row, with row 0 as the collective total:
    ''' Jr = 2 adds months 13 to 24. Returns 0 before Fill_MaandlastKredieten has run, for a row
    ''' outside the array, and for a year whose last month lies past the upper bound, for example Jr
    ''' = 11 when the slots end at 120. The zero cases return an Integer and the sum a Double, both
    ''' boxed as Object.
    ''' </summary>
    Public Function GetBd_JaarlastKredieten(Anv_Id As Integer, Jr As Integer) As Object Implements INhg.GetBd_JaarlastKredieten
        If IsNothing(_Bd_MaandlastKredieten) Then
            Return 0
        ElseIf Anv_Id < 0 Or Anv_Id > _Bd_MaandlastKredieten.GetUpperBound(0) Then
            Return 0
        ElseIf Jr < 1 Or Jr * 12 > _Bd_MaandlastKredieten.GetUpperBound(1) Then
            Return 0
        Else
            Dim BdRet As Double = 0
            Dim MndFr As Integer = 1 + (Jr - 1) * 12
            Dim MndTo As Integer = Jr * 12
            For m As Integer = MndFr To MndTo
                BdRet += _Bd_MaandlastKredieten(Anv_Id, m)
            Next
            Return BdRet
        End If
    End Function

    ''' <summary>
    ''' Adds each applicant's income from Fetch_Bd_Inkomen onto _Bd_Toetsinkomen month by month, so
    ''' that array should hold zeros beforehand; the ByRef flag reports whether that income was
    ''' overruled. It then applies the deferred adjustments, fills Bd_OverigeMaandlasten and
    ''' converts those costs into income through the quote.
    ''' </summary>
    Private Sub Fill_Toetsinkomen(ByRef pc_QuoteBox1() As Single, ByRef Bd_OverigeMaandlasten() As Double)
        Dim NaamInkomenBij As Int16 = (0)
        For jr As Integer = 1 To (_LooptijdJrToets * 12)
            If jr Mod 12 = 1 Then
                NaamInkomenBij = (NaamInkomenBij + 1)
            End If
            For aanvrager As Byte = 1 To _An_Aanvragers
                Dim In_InkomenOverruled As Boolean = False
                _Bd_Toetsinkomen(jr) = (_Bd_Toetsinkomen(jr) + Fetch_Bd_Inkomen(aanvrager, jr, In_InkomenOverruled))
                If _In_Ghf Then
                    ' The ground-lease canon is subtracted once per month, tied to applicant 1,
                    ' not once for each applicant.
                    If aanvrager = 1 And Not _GhfToetsInfo.In_ErfpachtAchteraf Then
                        _Bd_Toetsinkomen(jr) = (_Bd_Toetsinkomen(jr) - _Bd_ErfpachtCanon)
                    End If
                    ' Deferred assets are added here only for income that is not overruled. With
                    ' the deferred flag set, overruled income therefore gets no asset yield from
                    ' either this method or Fill_InkomenGhf.
                    If _GhfToetsInfo.In_VermogenAchteraf And Not In_InkomenOverruled Then
                        If Not (_Cd_Geldgever = "BB" Or _Cd_Geldgever = "RE") Or _Bd_VrijVermogen(aanvrager) >= 100000 Then
                            _Bd_Toetsinkomen(jr) = _Bd_Toetsinkomen(jr) + _Bd_VrijVermogen(aanvrager) * (Math.Min(_GhfToetsInfo.Pc_VermogenMeetellen, _Pc_Toetsrente) / 1200.0F)
                        End If
                    End If
                    If _GhfToetsInfo.In_AlimentatieAchteraf And Not In_InkomenOverruled Then
                        _Bd_Toetsinkomen(jr) = (_Bd_Toetsinkomen(jr) - _Bd_MaandlastVerplichtingen(aanvrager, jr))
                    End If
                Else
                    ' Outside GHF the deferral flag comes from the tariff's Nhg settings instead
                    ' of from _GhfToetsInfo.
                    If _Tarieven.Nhg.In_AlimentatieAchteraf And Not In_InkomenOverruled Then
                        _Bd_Toetsinkomen(jr) = (_Bd_Toetsinkomen(jr) - _Bd_MaandlastVerplichtingen(aanvrager, jr))
                    End If
                End If
            Next


            ' Other costs start at a twelfth of the yearly administration costs, so 240 gives 20 a
            ' month. Credit burdens from row 0 are added unless the actual-burden test is on, in
            ' which case that row is not read.
            Bd_OverigeMaandlasten(jr) = (_GhfToetsInfo.Bd_Administratiekosten / 12.0)
            If Not _In_WerkelijkeMaandlastToets Then
                Bd_OverigeMaandlasten(jr) = (Bd_OverigeMaandlasten(jr) + _Bd_MaandlastKredieten(0, jr))
            End If

            ' Costs are turned into the income needed to carry them by dividing by the quote: 150
            ' at a quote of 25 gives 150 / 0.25 = 600 less test income. A quote of 0 or less skips
            ' this step, so the costs then have no effect here.
            If pc_QuoteBox1(jr) > 0 Then
                _Bd_Toetsinkomen(jr) = _Bd_Toetsinkomen(jr) - (Bd_OverigeMaandlasten(jr) / (pc_QuoteBox1(jr) / 100.0F))
            End If

            ' Floors each month at 0, so high costs cannot produce a negative test income.
            _Bd_Toetsinkomen(jr) = System.Math.Max(_Bd_Toetsinkomen(jr), 0.0)
        Next
    End Sub

    ''' <summary>
    ''' Records per applicant which kind of proof backs the income by ORing flags into
    ''' _Cd_ToetsinkomenComponenten. Bits are only added, never cleared, and GHF runs skip this
    ''' method entirely. An income type in rubric 0 to 9 counts when its flag is set and at least
    ''' one month from 1 to 120 is positive; setting the same bit again for later months changes
    ''' nothing.
    ''' </summary>
    Private Sub Get_ToetsinkomenComponenten()
        If _In_Ghf Then Exit Sub
        For aanvrager As Byte = 1 To _An_Aanvragers
            If _In_Inkomenspecificatie(aanvrager) Then
                For InRubriek As Integer = 0 To 9
                    For Each InkomensVorm As TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType In [Enum].GetValues(GetType(TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType))
                        If _In_Inkomensvorm(aanvrager, InkomensVorm, InRubriek) Then
                            For jr As Integer = 120 To 1 Step -1
                                If _Bd_Inkomensvorm(aanvrager, InkomensVorm, InRubriek, jr) > 0 _
                                Then
                                    Select Case InkomensVorm
                                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivInkomenUitArbeid
                                            ' For work income the first match wins: UWV statement,
                                            ' then labour-market scan, then a pension employment
                                            ' type, and otherwise the employer statement.
                                            If _In_LoonverklaringUWV(aanvrager, InRubriek) Then
                                                _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioUWV
                                            ElseIf _In_Arbeidsmarktscan(aanvrager, InRubriek) Then
                                                _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioArbeidsmarktscan
                                            ElseIf _Cd_Dienstverband(aanvrager, InRubriek) = TariefLibrary.Cyrilia.TariefLibrary.ENUM_Cd_Dienstverband.E_cdfPensioen Then
                                                _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioPespectiefverklaring
                                            Else
                                                _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioWerkgeversverklaring
                                            End If
                                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivAow
                                            _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioUitkeringsinstantie
                                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWinstUitOnderneming
                                            ' Business profit sets the accountant bit when that
                                            ' statement is flagged and E_tioIBStukken otherwise.
                                            If _In_Accountantsverklaring(aanvrager, InRubriek) Then
                                                _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioAccountantverklaring
                                            Else
                                                _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioIBStukken
                                            End If

                                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivOverigeWerkzaamheden, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivOntvangenAlimentatie, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivOverigeUitkering, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivVerhuur, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivBeleggingen, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivVrijeKolommen, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivLijfrenteUitkering, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWachtgeld
                                            _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioInkomensbewijs
                                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivAnwUitkering, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWwUitkering, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWajong, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivRww, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWaz, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWga, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivIva, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWaoTijdelijk, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivWaoBlijvend
                                            _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioUitkeringsinstantie
                                        Case TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivNabestaandenpensioenVoorAow, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivNabestaandenpensioenNaAow, TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType.E_ivPensioenUitkering
                                            _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioUniformPensioenOverzicht
                                    End Select
                                End If
                            Next

                        End If
                    Next
                Next
            Else
                ' An applicant without an income specification is marked as own input, the same
                ' bit Fill_InkomenGhf sets for that case.
                _Cd_ToetsinkomenComponenten(aanvrager) = _Cd_ToetsinkomenComponenten(aanvrager) Or ENUM_ToetsinkomenOpties.E_tioEigenInvoer
            End If
        Next
    End Sub

    'Maandlasten vorm een lage box bij de hypotheek.
    'Er wordt naar een hypotheek gezocht welke ruimte voor de Maandlasten biedt.
    'Hieronder worden de lagen samengesteld, zodat de berekening met de klant besproken kan worden

    Private Sub Fill_MaximaleHypotheekBox(ByRef Pc_Quote() As Single, ByRef Bd_OverigeMaandlasten() As Double, ByRef Bd_ToegestaneMaandlast() As Double, ByRef LaagList As List(Of ToegestaneMaandlastStructure), ByRef Bd_MaximaleHypotheek As Double)

        'Bepaal de maandlasten welke maximaal aan hypotheek kunnen worden uitgegeven
        Fill_ToegestaneMaandlast(Pc_Quote, Bd_OverigeMaandlasten, Bd_ToegestaneMaandlast)
        'Zet de lage box om naar een lijst. Elke puntveranderingen in de lijst komt overeen met een veranderende hypotheek
        Fill_LagenToegestaneMaandlast(Bd_ToegestaneMaandlast, LaagList)
        'Totaal aan hypotheek op basis van maximaal toegestane maandlast
        Bd_MaximaleHypotheek = Bd_MaximaleHypotheek + LaagList.Sum(Function(ItemToegestaneMaandlast) ItemToegestaneMaandlast.Bd_MaximaleHypotheek)


    End Sub

End Class
