' Builds monthly and per-applicant figures for a mortgage income test from loan XML, tariff rules
' and income fields held on the shared Nhg instance. Fill_Box3CorrectieWerkelijkeMaandlast turns
' the non-deductible share of each loan part's actual monthly payments into a per-month correction
' array. It reads the Box 1 and Box 3 woonquote arrays, which must be filled before it runs. For
' income, FillPc_InkomenMeetellen first loads per-form percentages and descriptions from
' _Tarieven. AddInkomensvorm then uses them for one form and month, trims components through
' ApplyBeperkingInkomen, sets proof-type flags and adds the result to the caller's total. Notices
' go through AddMelding in month 1 only.
Imports <xmlns:ns="nl.cyrilia.nhg.prototype1">
Imports TariefLibrary.Cyrilia.TariefLibrary
Imports System.Math
Imports System.Xml
Imports System.Xml.XPath

Imports TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomensvormType
Imports TariefLibrary.Cyrilia.TariefLibrary.ENUM_InkomenOnderdeelType
Imports Cyrilia.NhgLibrary.modNhgFunctions
Imports Cyrilia.NhgLibrary.modNhgConstants
Imports Cyrilia.NhgLibrary.XmlFunctions
Imports Cyrilia.NhgLibrary.WFunctions

Partial Public Class Nhg
    Implements INhg

#Region "LeningElement"

#End Region

#Region "Inkomen"

#End Region

#Region "ToetsWaarden"

#End Region

#Region "Woonquotes"

#End Region

#Region "Melding"

#End Region

    ''' <summary>
    ''' The result lives in the _Bd_WlBox3Correctie array, one slot per month, and is read by other
    ''' code after this runs.
    ''' </summary>
    Private Function Fill_Box3CorrectieWerkelijkeMaandlast() As Double
        ' The ReDim gives slots 0 to 360 and discards totals left from an earlier call, so each
        ' call rebuilds the corrections from scratch.
        ReDim _Bd_WlBox3Correctie(360)
        Dim leningdeelnodes As XmlNodeList = _LeningElement.SelectNodes("leningdeel")

        For Each leningdeel As XmlElement In leningdeelnodes
            Dim Bd As Double = XmlFunctions.Read_NodeAsDouble(leningdeel, "bd")
            ' The non-deductible part is the loan amount minus its deductible amount, floored at
            ' 0. A deductible amount above the loan amount therefore gives 0, never a negative
            ' share.
            Dim Bd_NietAftrekbaar As Double = Max(Bd - XmlFunctions.Read_NodeAsDouble(leningdeel, "bd_aftrekbaar"), 0)
            ' Parts with no amount, or that are fully deductible, add nothing and skip the
            ' division below. Example: bd 200000 and bd_aftrekbaar 150000 give 50000
            ' non-deductible, so Pc_Box3 is 25.
            If Bd = 0 Or Bd_NietAftrekbaar = 0 Then Continue For

            Dim Pc_Box3 As Double = (Bd_NietAftrekbaar / Bd) * 100
            Dim WerkelijkeMaandlastNode As XmlElement = leningdeel.SelectSingleNode("werkelijkemaandlast")
            ' A loan part without a werkelijkemaandlast element adds nothing.
            If WerkelijkeMaandlastNode Is Nothing Or _Bd_WlBox3Correctie.GetUpperBound(0) = 0 Then Continue For
            ' Each bd child gives a monthly amount, its text, for the inclusive month range in its
            ' mnd_van and mnd_tm attributes.
            For Each werkelijkemaandlast_Bd As XmlElement In WerkelijkeMaandlastNode.SelectNodes("bd")

                Dim mnd_van As Integer = Val(werkelijkemaandlast_Bd.GetAttribute("mnd_van"))
                ' The end month is capped at the test term in months. Example: a 20-year
                ' _LooptijdJrToets with mnd_tm 360 stops at month 240.
                Dim mnd_tm As Integer = Min(Val(werkelijkemaandlast_Bd.GetAttribute("mnd_tm")), _LooptijdJrToets * 12)

                For mnd As Integer = mnd_van To mnd_tm
                    ' Months past the array's upper bound of 360 are skipped, which prevents an
                    ' index error.
                    If mnd > _Bd_WlBox3Correctie.GetUpperBound(0) Then Continue For

                    Dim Bd_Wl As Double = Val(werkelijkemaandlast_Bd.InnerText)
                    Dim Bd_Wl_Box3 As Double = Bd_Wl * Pc_Box3 / 100
                    ' Example: a payment of 1000 at Pc_Box3 25 puts 250 in Box 3. With a Box 1
                    ' quote of 30 and a Box 3 quote of 25 for that month, this becomes 300 in Box
                    ' 1, so the correction is 50. Because the quotes are per month, the correction
                    ' can vary over the term.
                    Dim Bd_Wl_Box1 As Double = Bd_Wl_Box3 * (_Pc_WoonquoteBox1(mnd) / _Pc_WoonquoteBox3(mnd))
                    Dim Bd_WlBox3Correctie As Double = Bd_Wl_Box1 - Bd_Wl_Box3

                    ' The value is added, not assigned, so overlapping bd ranges and several loan
                    ' parts accumulate in the same month.
                    _Bd_WlBox3Correctie(mnd) += Bd_WlBox3Correctie
                Next
            Next
        Next
    End Function

    ''' <summary>
    ''' Returns the term in months used for a loan part. Repayment codes 0, 1 and 2 use an_mnd, and
    ''' so does a heropname financing with lender code "OV". Otherwise it uses the original term
    ''' when in_WerkelijkeLooptijd is set, else a fixed 360. The checks run in this order and the
    ''' first match wins.
    ''' </summary>
    Private Function Get_Mnd_LooptijdLeningdeel(ByVal Cd_Aflosvorm As Integer, ByVal an_mnd As Integer, ByVal an_mnd_oorspronkelijk As Integer, ByVal in_WerkelijkeLooptijd As Boolean) As Integer
        If {0, 1, 2}.Contains(Cd_Aflosvorm) Then
            Return an_mnd
        ElseIf _Cd_Financiering = ENUM_TypeFinanciering.E_tfHeropname And _Cd_Geldgever = "OV" Then
            Return an_mnd
        ElseIf in_WerkelijkeLooptijd Then
            Return an_mnd_oorspronkelijk
        Else
            Return 360
        End If
    End Function

    ''' <summary>
    ''' The maximum mortgage on income under the lender's GHF rules.
    ''' </summary>
    Public Function GetMaxHypotheekGhf(ByVal pc_Toetsrente As Single) As Double Implements INhg.GetMaxHypotheekGhf
        ' All the work is done in GetMaxHypotheek; this entry only fixes its second argument to
        ' True.
        Return GetMaxHypotheek(pc_Toetsrente, True)
    End Function

    ''' <summary>
    ''' Returns the loan as a percentage of the market value. Each amount field counts as present
    ''' when it is nonzero, and the first present one in the listed order is used. Example: VovNa 0,
    ''' Vov 300000 and Ltv 270000 give 90.
    ''' </summary>
    Public Function CalcPc_Marktwaarde() As Double Implements INhg.CalcPc_Marktwaarde
        Dim Marktwaarde As Double = 0
        Dim Bd_Hyp As Double = 0
        If _Bd_VovNa Then
            Marktwaarde = _Bd_VovNa
        ElseIf _Bd_Vov Then
            Marktwaarde = _Bd_Vov
        Else
            Marktwaarde = _Bd_Woz
        End If
        ' A zero market value returns 0 instead of dividing by zero.
        If Marktwaarde = 0 Then Return 0
        If _Bd_Ltv Then
            Bd_Hyp = _Bd_Ltv
        ElseIf _Bd_HypotheekOpPand Then
            Bd_Hyp = _Bd_HypotheekOpPand
        Else
            Bd_Hyp = _Bd_GewensteHypotheek
        End If
        CalcPc_Marktwaarde = Bd_Hyp / Marktwaarde * 100
    End Function

    ''' <summary>
    ''' Adds the counted income of one form, for one applicant and month, to Bd_Totaal slot by slot.
    ''' It expects Pc_InkomenMeetellen and Om_InkomenMeetellen as filled by FillPc_InkomenMeetellen
    ''' for the same applicant. Bd_Totaal is ByRef, so the caller's running total grows across forms
    ''' and months.
    ''' </summary>
    Private Sub AddInkomensvorm(ByVal Anv_Id As Byte, ByVal Cd_Inkomensvorm As ENUM_InkomensvormType, _
    ByRef Pc_InkomenMeetellen(,) As Single, _
    ByRef Om_InkomenMeetellen(,) As String, ByVal Mnd As Short, ByRef Bd_Totaal As Double)

        ' Slots are read in order and the loop stops at the first absent one. Income in a slot
        ' after a gap is never counted.
        For Anv_Inkomen As Integer = 0 To 9 Step 1
            If Not _In_Inkomensvorm(Anv_Id, Cd_Inkomensvorm, Anv_Inkomen) Then Exit For
            ' Example: 3000 for the month at 80% gives 2400 before any component limits.
            Dim Bd As Double = _Bd_Inkomensvorm(Anv_Id, Cd_Inkomensvorm, Anv_Inkomen, Mnd) * Pc_InkomenMeetellen(Cd_Inkomensvorm, Anv_Inkomen) / 100

            ' Only employment income with neither _In_LoonverklaringUWV nor _In_Arbeidsmarktscan
            ' set goes through the component limits.
            If Cd_Inkomensvorm = E_ivInkomenUitArbeid And Not _In_LoonverklaringUWV(Anv_Id, Anv_Inkomen) And Not _In_Arbeidsmarktscan(Anv_Id, Anv_Inkomen) Then
                If _In_BuitenlandsInkomen(Anv_Id) Then
                    ' For foreign income the component is the whole current Bd. Bd_Onderdeel is
                    ' ByVal, so it takes a copy before the ByRef Bd is lowered.
                    ApplyBeperkingInkomen(Anv_Id, E_ioBuitenlandsInkomen, Anv_Inkomen, Mnd, Bd, Bd)
                End If
                ' Each call can lower Bd, so the order matters: a total-income cap in a later call
                ' is computed on the already lowered Bd.
                ApplyBeperkingInkomen(Anv_Id, E_ioOverwerk, Anv_Inkomen, Mnd, Bd, _Bd_Overwerk(Anv_Id, Anv_Inkomen))
                ApplyBeperkingInkomen(Anv_Id, E_ioOnregelmatigheidstoeslag, Anv_Inkomen, Mnd, Bd, _Bd_Onregelmatigheidstoeslag(Anv_Id, Anv_Inkomen))
                ApplyBeperkingInkomen(Anv_Id, E_ioInkomstentoeslag, Anv_Inkomen, Mnd, Bd, _Bd_Inkomstentoeslag(Anv_Id, Anv_Inkomen))
                ApplyBeperkingInkomen(Anv_Id, E_ioProvisie, Anv_Inkomen, Mnd, Bd, _Bd_Provisie(Anv_Id, Anv_Inkomen))
                ApplyBeperkingInkomen(Anv_Id, E_ioGratificatie, Anv_Inkomen, Mnd, Bd, _Bd_Gratificatie(Anv_Id, Anv_Inkomen))

                ' The combined limit uses the raw overwerk, onregelmatigheidstoeslag and provisie
                ' amounts, not what the earlier calls let through. It lowers Bd on top of those
                ' earlier reductions.
                ApplyBeperkingInkomen(Anv_Id, E_ioSomProvisieOnregelmatigheidstoeslagOverwerk, Anv_Inkomen, Mnd, Bd, _Bd_Overwerk(Anv_Id, Anv_Inkomen) + _Bd_Onregelmatigheidstoeslag(Anv_Id, Anv_Inkomen) + _Bd_Provisie(Anv_Id, Anv_Inkomen))
            End If

            'Indien normatiefbedrag groter is dan 0, dan ToetsinkomenComponent vullen
            If Bd > 0 Then
                ' Flags are ORed in, so _Cd_ToetsinkomenComponenten collects every proof type seen
                ' for the applicant across forms, slots and months. Nothing here clears it.
                Select Case Cd_Inkomensvorm
                    Case E_ivInkomenUitArbeid
                        ' For employment the first matching check wins: UWV statement, then labour
                        ' market scan, then a pension-type dienstverband, otherwise an employer
                        ' statement.
                        If _In_LoonverklaringUWV(Anv_Id, Anv_Inkomen) Then
                            _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioUWV
                        ElseIf _In_Arbeidsmarktscan(Anv_Id, Anv_Inkomen) Then
                            _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioArbeidsmarktscan
                        ElseIf _Cd_Dienstverband(Anv_Id, Anv_Inkomen) = ENUM_Cd_Dienstverband.E_cdfPensioen Then
                            _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioPespectiefverklaring
                        Else
                            _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioWerkgeversverklaring
                        End If
                    Case E_ivAow : _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioUitkeringsinstantie
                    Case E_ivWinstUitOnderneming : If _In_Accountantsverklaring(Anv_Id, Anv_Inkomen) Then _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioAccountantverklaring Else _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioIBStukken
                    ' Forms not listed in any case set no flag.
                    Case E_ivOverigeWerkzaamheden, E_ivOntvangenAlimentatie, E_ivOverigeUitkering, E_ivVerhuur, E_ivBeleggingen, E_ivVrijeKolommen, E_ivLijfrenteUitkering, E_ivWachtgeld : _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioInkomensbewijs
                    Case E_ivAnwUitkering, E_ivWwUitkering, E_ivWajong, E_ivRww, E_ivWaz, E_ivWga, E_ivIva, E_ivWaoTijdelijk, E_ivWaoBlijvend : _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioUitkeringsinstantie
                    Case E_ivNabestaandenpensioenVoorAow, E_ivNabestaandenpensioenNaAow, E_ivPensioenUitkering : _Cd_ToetsinkomenComponenten(Anv_Id) = _Cd_ToetsinkomenComponenten(Anv_Id) Or ENUM_ToetsinkomenOpties.E_tioUniformPensioenOverzicht
                End Select
            End If

            ' Bd is added even when it is zero or has been cut by the limits above.
            Bd_Totaal += Bd

            ' The notice is raised only in month 1, so a caller looping over months reports each
            ' reduced slot once. A 0% share reads "niet"; any other share reads "voor slechts"
            ' followed by the percentage.
            If Pc_InkomenMeetellen(Cd_Inkomensvorm, Anv_Inkomen) < 100 And Mnd = 1 Then
                AddMelding("- Bij aanvrager " & Anv_Id & " is " & Om_InkomenMeetellen(Cd_Inkomensvorm, Anv_Inkomen).ToLower & " " & IIf(Pc_InkomenMeetellen(Cd_Inkomensvorm, Anv_Inkomen) = 0, "niet", "voor slechts " & Pc_InkomenMeetellen(Cd_Inkomensvorm, Anv_Inkomen) & "%") & " meegenomen.", _Om_MeldingInkomenMeetellen)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lowers Bd, the counted income, so that its part Bd_Onderdeel counts only for the lender's
    ''' Pc_Meetellen, and for at most Pc_MaxMeetellen of the fixed, bare or total income
    ''' (GetBeperkingInkomen). Example: overtime 500 at 50%, at most 20% of a fixed 2000, counts
    ''' 250, so Bd drops by 250. Without a limit, or in a month without income, Bd stays.
    ''' </summary>
    Private Sub ApplyBeperkingInkomen(ByVal Anv_Id As Byte, ByVal Cd As ENUM_InkomenOnderdeelType, ByVal Anv_Inkomen As Integer, ByVal Mnd As Short, ByRef Bd As Double, ByVal Bd_Onderdeel As Double)
        ' The rule is looked up per lender, arrangement and component type. No rule means no
        ' limit.
        Dim beperking As Tarieven.BeperkingInkomenStructure? = _Tarieven.GetBeperkingInkomen(_Cd_Geldgever, _Cd_Arrangement, Cd)
        ' A non-positive component also leaves Bd unchanged.
        If Not beperking.HasValue Or Bd_Onderdeel <= 0 Or Bd <= 0 Then Exit Sub

        With beperking.Value
            Dim bd_Meetellen As Double = Bd_Onderdeel * .Pc_Meetellen / 100
            ' Beperking types other than these three keep only the Pc_Meetellen share, with no
            ' further cap.
            Select Case .Cd_Beperking
                Case ENUM_BeperkingType.E_btVastInkomen : bd_Meetellen = Min(bd_Meetellen, _Bd_VastInkomen(Anv_Id, Anv_Inkomen) * .Pc_MaxMeetellen / 100)
                Case ENUM_BeperkingType.E_btKaalInkomen : bd_Meetellen = Min(bd_Meetellen, _Bd_KaalInkomen(Anv_Id, Anv_Inkomen) * .Pc_MaxMeetellen / 100)
                ' The total-income cap uses Bd as it stands. That value still includes this
                ' component and already reflects reductions from earlier calls.
                Case ENUM_BeperkingType.E_btTotaalInkomen : bd_Meetellen = Min(bd_Meetellen, Bd * .Pc_MaxMeetellen / 100)
            End Select
            ' If the counted share reaches the full component, nothing is cut, so this routine
            ' never raises Bd.
            If bd_Meetellen >= Bd_Onderdeel Then Exit Sub

            ' Only the part of the component that does not count is removed from Bd.
            Bd -= Bd_Onderdeel - bd_Meetellen
            ' Reported once, in month 1, like the reduced income forms.
            If Mnd = 1 Then AddMelding("- Bij aanvrager " & Anv_Id & " is " & .Om_InkomenOnderdeel.ToLower & " voor slechts € " & bd_Meetellen.ToString("#,#0") & " per maand meegenomen.", _Om_MeldingInkomenMeetellen)
        End With
    End Sub

    ''' <summary>
    ''' Fills the description and percentage for each slot of every income form the applicant has,
    ''' looked up in _Tarieven by lender and arrangement. Unlike AddInkomensvorm, it checks all ten
    ''' slots without stopping at a gap. Entries for absent forms are left as they were.
    ''' </summary>
    Private Sub FillPc_InkomenMeetellen(ByRef Pc_InkomenMeetellen(,) As Single, ByRef Om_InkomenMeetellen(,) As String, ByVal Anv_Id As Byte)

        For Anv_Inkomen As Integer = 0 To 9 Step 1
            If _In_Inkomensvorm(Anv_Id, 1, Anv_Inkomen) Then
                ' Only employment income passes the slot's _Cd_Dienstverband to the lookups; all
                ' other forms pass 0.
                Om_InkomenMeetellen(1, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivInkomenUitArbeid, _Cd_Dienstverband(Anv_Id, Anv_Inkomen))
                Pc_InkomenMeetellen(1, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivInkomenUitArbeid, _Cd_Dienstverband(Anv_Id, Anv_Inkomen))
            End If

            ' AddInkomensvorm reads these arrays by the enum value of the form. Each literal row
            ' index here must therefore equal the numeric value of the enum it is paired with. Row
            ' 6 is not filled.
            If _In_Inkomensvorm(Anv_Id, 2, Anv_Inkomen) Then
                Om_InkomenMeetellen(2, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWinstUitOnderneming, 0)
                Pc_InkomenMeetellen(2, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWinstUitOnderneming, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 3, Anv_Inkomen) Then
                Om_InkomenMeetellen(3, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivOverigeWerkzaamheden, 0)
                Pc_InkomenMeetellen(3, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivOverigeWerkzaamheden, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 4, Anv_Inkomen) Then
                Om_InkomenMeetellen(4, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivOntvangenAlimentatie, 0)
                Pc_InkomenMeetellen(4, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivOntvangenAlimentatie, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 5, Anv_Inkomen) Then
                Om_InkomenMeetellen(5, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivAnwUitkering, 0)
                Pc_InkomenMeetellen(5, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivAnwUitkering, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 7, Anv_Inkomen) Then
                Om_InkomenMeetellen(7, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWwUitkering, 0)
                Pc_InkomenMeetellen(7, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWwUitkering, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 13, Anv_Inkomen) Then
                Om_InkomenMeetellen(13, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivNabestaandenpensioenVoorAow, 0)
                Pc_InkomenMeetellen(13, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivNabestaandenpensioenVoorAow, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 14, Anv_Inkomen) Then
                Om_InkomenMeetellen(14, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivNabestaandenpensioenNaAow, 0)
                Pc_InkomenMeetellen(14, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivNabestaandenpensioenNaAow, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 8, Anv_Inkomen) Then
                Om_InkomenMeetellen(8, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivOverigeUitkering, 0)
                Pc_InkomenMeetellen(8, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivOverigeUitkering, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 9, Anv_Inkomen) Then
                Om_InkomenMeetellen(9, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivVerhuur, 0)
                Pc_InkomenMeetellen(9, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivVerhuur, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 10, Anv_Inkomen) Then
                Om_InkomenMeetellen(10, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivBeleggingen, 0)
                Pc_InkomenMeetellen(10, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivBeleggingen, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 11, Anv_Inkomen) Then
                Om_InkomenMeetellen(11, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivVrijeKolommen, 0)
                Pc_InkomenMeetellen(11, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivVrijeKolommen, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 12, Anv_Inkomen) Then
                Om_InkomenMeetellen(12, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivLijfrenteUitkering, 0)
                Pc_InkomenMeetellen(12, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivLijfrenteUitkering, 0)
            End If

            ' The rows are not in numeric order, but each block is independent, so the order has
            ' no effect on the result.
            If _In_Inkomensvorm(Anv_Id, 16, Anv_Inkomen) Then
                Om_InkomenMeetellen(16, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivAow, 0)
                Pc_InkomenMeetellen(16, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivAow, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 15, Anv_Inkomen) Then
                Om_InkomenMeetellen(15, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWajong, 0)
                Pc_InkomenMeetellen(15, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWajong, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 17, Anv_Inkomen) Then
                Om_InkomenMeetellen(17, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWachtgeld, 0)
                Pc_InkomenMeetellen(17, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWachtgeld, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 18, Anv_Inkomen) Then
                Om_InkomenMeetellen(18, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivRww, 0)
                Pc_InkomenMeetellen(18, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivRww, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 19, Anv_Inkomen) Then
                Om_InkomenMeetellen(19, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWaz, 0)
                Pc_InkomenMeetellen(19, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWaz, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 20, Anv_Inkomen) Then
                Om_InkomenMeetellen(20, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWga, 0)
                Pc_InkomenMeetellen(20, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWga, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 21, Anv_Inkomen) Then
                Om_InkomenMeetellen(21, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivIva, 0)
                Pc_InkomenMeetellen(21, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivIva, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 22, Anv_Inkomen) Then
                Om_InkomenMeetellen(22, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWaoTijdelijk, 0)
                Pc_InkomenMeetellen(22, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWaoTijdelijk, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 23, Anv_Inkomen) Then
                Om_InkomenMeetellen(23, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWaoBlijvend, 0)
                Pc_InkomenMeetellen(23, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivWaoBlijvend, 0)
            End If

            If _In_Inkomensvorm(Anv_Id, 24, Anv_Inkomen) Then
                Om_InkomenMeetellen(24, Anv_Inkomen) = _Tarieven.GetOm_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivPensioenUitkering, 0)
                Pc_InkomenMeetellen(24, Anv_Inkomen) = _Tarieven.GetPc_InkomenMeetellen(_Cd_Geldgever, _Cd_Arrangement, E_ivPensioenUitkering, 0)
            End If

        Next
    End Sub

End Class
