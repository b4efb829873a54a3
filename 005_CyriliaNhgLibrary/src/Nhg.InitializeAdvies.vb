' Parses an advice XML string into the fields of the Nhg instance, which later calculations read.
' The root must be an advies element with algemeen, lening and pand children and at least one
' aanvrager; otherwise ThrowOngeldigeAdviesXml is called. Scalar values are read through
' XmlFunctions. The loan parts are scanned first to fix the term in years and months, because
' every per-year array is sized from that term. The applicants are counted before the
' per-applicant arrays are sized and filled. The last steps look up the GHF test info in _Tarieven
' and call ReCalc_GemiddeldResultaatOnderneming.
Option Strict On
Option Explicit On

Imports TariefLibrary.Cyrilia.TariefLibrary
Imports System.Math
Imports System.Xml

Partial Public Class Nhg
    Implements INhg

#Region " Load Advies "

    ''' <summary>
    ''' Every call re-dimensions the arrays and resets the term, residual-debt and override fields,
    ''' so a second advice does not inherit values from the first. Per-year and per-applicant arrays
    ''' are used from index 1, leaving slot 0 at its default. Monthly arrays are indexed by the
    ''' month numbers given in the XML. AdviesXml is only read, although it is passed ByRef.
    ''' </summary>
    Public Sub InitializeAdvies(ByRef AdviesXml As String) Implements INhg.InitializeAdvies
        '*************************************************************************
        'DESCRIPTION:    Maak een instantie van de Advies class dmv de advies xml-string
        'ACCEPTS:        advies xml-string
        'GLOBAL VARS:   _AdviesElement set
        'RETURNS:
        'NOTES:          !!! index arrays starten vanaf 1 i.p.v. 0 (zie Private sub's)
        '                De variabelen zullen in de rest-module zijn gedefinieerd
        '**************************************************************************/
        Dim Look_4_AanvragerElements As XmlNodeList
        Dim LeningDelenLijst As XmlNodeList
        Dim WaardeOpbouwLijst As XmlNodeList
        Dim EersteAanvragerElement As XmlElement
        Dim XmlDoc As XmlDocument
        Dim XmlElement As XmlElement
        ' Application_Ind is the 1-based applicant position. ApplInd is reused as the 1-based year
        ' position for repayments, value build-up and risk capital. Both are Bytes, so they count
        ' up to 255.
        Dim Application_Ind As Byte
        Dim ApplInd As Byte

        Dim BetaalObligo As Double
        Dim BetaalObligoElement As XmlElement

        Dim LooptijdLeningDelen As Integer
        Dim LooptijdLeningDelenElement As XmlElement
        Dim LeningdeelElement As XmlElement
        Dim AflosvormInt As Integer
        Dim AflosBetaal As Double
        Dim Bd_Aflossing As Double
        Dim Bd_AflossingElement As XmlElement
        Dim Bd_AflossingLijst As XmlNodeList

        Dim Bd_WaardeopbouwElement As XmlElement

        Dim iDagVerschil As Integer
        Dim RisicokapitaalElement As XmlElement
        Dim InkomenElement As XmlElement
        Dim InkomenSpecificatieElement As XmlElement
        Dim VerplichtingenElement As XmlElement
        Dim WerkelijkeMaandlastNode As XmlElement

        Dim lMnd_Van As Integer
        Dim lMnd_Tm As Integer
        Dim iMnd As Integer
        Dim KrachtLijst As XmlNodeList
        Dim KrachtElement As XmlElement
        Dim VerplichtingLijst As XmlNodeList
        Dim VerplichtingElement As XmlElement
        Dim WerkelijkeMaandlastLijst As XmlNodeList
        Dim WerkelijkeMaandlastElement As XmlElement
        Dim WerkelijkeMaandlastKredietLijst As XmlNodeList
        Dim WerkelijkeMaandlastKredietElement As XmlElement

        ApplInd = 0

        'maak een Advies object aan
        XmlDoc = New XmlDocument
        ' With no resolver, LoadXml does not fetch external DTDs or entities. Malformed text makes
        ' LoadXml throw an XmlException before the checks below run.
        XmlDoc.XmlResolver = Nothing
        XmlDoc.LoadXml(AdviesXml)

        ' Each required part is checked right after it is selected, so later reads can assume
        ' algemeen, lening, pand and at least one aanvrager exist.
        If XmlDoc.DocumentElement Is Nothing Then
            ThrowOngeldigeAdviesXml("Geen geldige XML.")
        End If
        _AdviesElement = XmlDoc.DocumentElement
        If _AdviesElement.Name <> "advies" Then
            ThrowOngeldigeAdviesXml("Er bestaat geen advies-node in de advies-XML.")
        End If

        ' This local holds the algemeen node and is the source for every read in the algemeen
        ' block below.
        XmlElement = CType(_AdviesElement.SelectSingleNode("algemeen"), XmlElement)
        If XmlElement Is Nothing Then
            ThrowOngeldigeAdviesXml("Er bestaat geen algemeen-node in de advies-XML.")
        End If
        _LeningElement = CType(_AdviesElement.SelectSingleNode("lening"), XmlElement)
        If _LeningElement Is Nothing Then
            ThrowOngeldigeAdviesXml("Er bestaat geen lening-node in de advies-XML.")
        End If
        _PandElement = CType(_AdviesElement.SelectSingleNode("pand"), XmlElement)
        If _PandElement Is Nothing Then
            ThrowOngeldigeAdviesXml("Er bestaat geen pand-node in de advies-XML.")
        End If
        ' Applicants are numbered in document order, so the first aanvrager element becomes index
        ' 1 in every per-applicant array.
        Look_4_AanvragerElements = _AdviesElement.SelectNodes("aanvrager")
        If Look_4_AanvragerElements.Count() = 0 Then
            ThrowOngeldigeAdviesXml("Er bestaat geen aanvragers in de advies-XML.")
        End If

        ' If there is a GHF element this is what is most likely used, not the GHF var in the Fields collection
        _In_Ghf = False


        ' -----------------------------------------------
        ' Read algemeen Node
        ' -----------------------------------------------
        _Dt_Toets = XmlFunctions.Read_NodeAsDate(XmlElement, "dt_toets")
        ' The interest test date is not read from the XML; it always equals the test date.
        _Dt_Toetsrente = _Dt_Toets
        ' Narrowed to Single, like _Pc_Restschuld further down.
        _Pc_Staatsrente = CSng(XmlFunctions.Read_NodeAsDouble(XmlElement, "pc_staatsrente"))
        _Bd_EersteHypRest = XmlFunctions.Read_NodeAsDouble(XmlElement, "bd_eerstehyprest")
        _Bd_BestaandNHG = XmlFunctions.Read_NodeAsDouble(XmlElement, "bd_bestaandnhg")
        _Bd_ErfpachtCanon = XmlFunctions.Read_NodeAsDouble(XmlElement, "bd_erfpachtcanon")
        _Bd_EWS_Bestaand = XmlFunctions.Read_NodeAsDouble(XmlElement, "bd_ewsbestaand")
        _In_Sneltoets = XmlFunctions.Read_NodeAsBoolean(XmlElement, "in_sneltoets")
        _In_LosseSneltoets = XmlFunctions.Read_NodeAsBoolean(XmlElement, "in_lossesneltoets")
        _Dt_ErfpachtEind = XmlFunctions.Read_NodeAsDate(XmlElement, "dt_erfpachteind")
        _Bd_EwsOvergangsrecht = XmlFunctions.Read_NodeAsDouble(XmlElement, "bd_ewsovergangsrecht")
        _In_Starter = XmlFunctions.Read_NodeAsBoolean(XmlElement, "in_starter")

        ' -----------------------------------------------
        ' Read lening Node
        ' -----------------------------------------------
        _Cd_Arrangement = XmlFunctions.Read_NodeAsInteger(_LeningElement, "cd_arrangement")
        _Cd_Opties = XmlFunctions.Read_NodeAsInteger(_LeningElement, "cd_opties")
        _Cd_Geldgever = XmlFunctions.Read_NodeAsString(_LeningElement, "cd_geldgever")
        ' The integer code is cast straight to the enum. A code with no matching member still
        ' converts, and it simply leaves _In_Aankoop False.
        _Cd_Financiering = CType(XmlFunctions.Read_NodeAsInteger(_LeningElement, "cd_financiering"), ENUM_TypeFinanciering)
        ' Purchase is True only for the existing-build and new-build purchase types.
        _In_Aankoop = _Cd_Financiering = ENUM_TypeFinanciering.E_tfAankoopBestaandeBouw _
        Or _Cd_Financiering = ENUM_TypeFinanciering.E_tfAankoopNieuwbouw
        _Bd_Aanvangsstorting = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_aanvangsstorting")
        _Bd_AfsluitProvisie = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_afsluitprovisie")
        _Bd_Adviseringskosten = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_adviseringskosten")
        _Bd_Advieskosten = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_advieskosten")
        _Bd_AdvieskostenOverig = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_advieskostenoverig")
        _Bd_ProvisieStarterslening = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_provisiestarterslening")
        _Bd_AfsluitkostenObk = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_afsluitkostenobk")
        _Bd_Dossiervergoeding = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_dossiervergoeding")
        _Bd_Royementskosten = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_royementskosten")
        _Bd_Bereidstellingsprovisie = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_bereidstellingsprovisie")
        _Bd_OverigeKosten = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_overigekosten")
        _Bd_Hypotheekakte = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_hypotheekakte")
        _Bd_ArbeidskostenNotaris = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_arbeidskostennotaris")
        _Bd_Taxatiekosten = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_taxatiekosten")
        _Bd_Boeterente = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_boeterente")
        _Bd_InTeLossenKredieten = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_intelossenkredieten")
        _Bd_InTeLossenKredietenBox1 = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_intelossenkredietenbox1")
        _Bd_InTeLossenKredietenBox3 = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_intelossenkredietenbox3")
        _Bd_VergoedingPartner = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_vergoedingpartner")
        _Bd_Starterslening = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_starterslening")
        _Bd_GewensteHypotheek = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_gewenstehypotheek")
        _Bd_DoorlopendeLeningdelen = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_doorlopendeleningdelen")
        _Bd_InbrengKrediet = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_inbrengkrediet")
        _Bd_Familielening = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_familielening")
        ' Only slots 1 and 2 of _Bd_OverigeFinanciering are filled, matching the 1-based
        ' convention.
        _Bd_OverigeFinanciering(1) = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_overigefinanciering1")
        _Bd_OverigeFinanciering(2) = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_overigefinanciering2")
        _Bd_HypotheekOpPand = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_hypotheekoppand")
        _Bd_WoonlastenKoopsom = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_woonlastenkoopsom")
        _Bd_EigenGeld = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_eigengeld")
        _Bd_Ltv = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_ltv")
        _In_KredietToetslastEigenInvoer = XmlFunctions.Read_NodeAsBoolean(_LeningElement, "in_krediettoetslasteigeninvoer")
        _Bd_KredietToetslastEigenInvoer = XmlFunctions.Read_NodeAsDouble(_LeningElement, "bd_krediettoetslasteigeninvoer")

        _Len_Id = XmlFunctions.Read_NodeAsInteger(_LeningElement, "len_id")

        ' Reset here because the loan-part loop only raises these values with Max or sets them
        ' when a part matches.
        _LooptijdJr = 0
        _LooptijdMnd = 0
        _Bd_Restschuld = 0.0#
        _Bd_RestschuldAftrekbaar = 0.0#
        _An_RestschuldMnd = 0
        _Pc_Restschuld = 0
        _Cd_AflosvormRestschuld = 0
        _In_StartersRenteregeling = False

        LooptijdLeningDelen = 0
        ' The same node list is walked twice. The first pass fixes the term and the residual-debt
        ' values. The second pass fills arrays that can only be sized once _LooptijdJr is known.
        LeningDelenLijst = _LeningElement.SelectNodes("leningdeel")
        BetaalObligo = 0
        For Each LeningdeelElement In LeningDelenLijst

            ' LooptijdLeningDelen is the running maximum of an_mnd over all parts. A part without
            ' an_mnd counts as whatever Read_NodeAsInteger returns for a missing node.
            LooptijdLeningDelen = Max(LooptijdLeningDelen, XmlFunctions.Read_NodeAsInteger(LeningdeelElement, "an_mnd"))
            _LooptijdMnd = Max(_LooptijdMnd, LooptijdLeningDelen)

            AflosvormInt = XmlFunctions.Read_NodeAsInteger(LeningdeelElement, "cd_aflosvorm")

            If Not (AflosvormInt = 0 _
                    Or AflosvormInt = 1 _
                    Or AflosvormInt = 2) Then
                ' Any repayment form other than 0, 1 or 2 lifts the month term to at least 360.
                ' This affects only _LooptijdMnd, not LooptijdLeningDelen, so it has no effect on
                ' the year count.
                _LooptijdMnd = Max(_LooptijdMnd, 360)
            End If

            If XmlFunctions.Read_NodeAsBoolean(LeningdeelElement, "in_startersrenteregeling") Then
                ' The flag is only ever set here, never cleared inside the loop, so one part with
                ' the flag is enough.
                _In_StartersRenteregeling = True
            End If

            If XmlFunctions.Read_NodeAsBoolean(LeningdeelElement, "in_restschuldfinanciering") Then
                ' If several parts are flagged as residual-debt financing, the last one in
                ' document order overwrites the earlier ones.
                _Bd_Restschuld = XmlFunctions.Read_NodeAsDouble(LeningdeelElement, "bd")
                _Bd_RestschuldAftrekbaar = XmlFunctions.Read_NodeAsDouble(LeningdeelElement, "bd_aftrekbaar")
                ' In a quick test that is not a loose quick test, the residual term is fixed at
                ' 180 months regardless of the part's an_mnd.
                _An_RestschuldMnd = CInt(IIf(_In_Sneltoets And Not _In_LosseSneltoets, _
                                             180, _
                                             XmlFunctions.Read_NodeAsInteger(LeningdeelElement, "an_mnd")))
                ' In any quick test the rate is the instance's current _Pc_Toetsrente, not the
                ' part's pc_rente. The value is narrowed to Single.
                _Pc_Restschuld = CSng(IIf(_In_Sneltoets, _Pc_Toetsrente, XmlFunctions.Read_NodeAsDouble(LeningdeelElement, "pc_rente")))
                ' Repayment form 0, or a non-loose quick test, is mapped to form 1. Otherwise the
                ' part's own form is kept. Example: form 2 in a loose quick test stays 2.
                _Cd_AflosvormRestschuld = CInt(IIf(AflosvormInt = 0 Or (_In_Sneltoets And Not _In_LosseSneltoets), _
                                                   1, _
                                                   AflosvormInt))
            End If
            ' Part amounts are summed only when no desired mortgage was given. The condition
            ' cannot change inside the loop, so either every part counts or none does.
            If _Bd_GewensteHypotheek = 0.0# Then
                BetaalObligo += XmlFunctions.Read_NodeAsDouble(LeningdeelElement, "bd")
            End If
        Next LeningdeelElement

        ' Terms shorter than ten years are raised to 120 months. After this, _LooptijdJr is at
        ' least 10, so the year arrays always have slots 1 to 10 or more.
        LooptijdLeningDelen = Max(LooptijdLeningDelen, 120)

        ' The year count is the month count rounded up. Example: 125 months gives 125\12 = 10, and
        ' 10*12 = 120 < 125, so it becomes 11 years. Exactly 240 months gives 20.
        _LooptijdJr = CShort(LooptijdLeningDelen \ 12)
        If _LooptijdJr * 12 < LooptijdLeningDelen Then
            _LooptijdJr += 1S
        End If
        ' The test values are capped at 360 months and 10 years. Example: 480 months gives
        ' _LooptijdMndToets 360 and _LooptijdJrToets 10.
        _LooptijdMndToets = Min(LooptijdLeningDelen, 360)
        _LooptijdJrToets = Min(CInt(_LooptijdJr), 10)

        ' bedrag hypotheek
        If _Bd_GewensteHypotheek = 0.0# Then
            ' With no desired mortgage given, the sum of all part amounts becomes the mortgage
            ' amount.
            _Bd_GewensteHypotheek = BetaalObligo
        End If

        _Bd_LeningBox3 = 0.0#
        ' One slot per year, 0 to _LooptijdJr. Slot 0 stays 0.
        ReDim _Bd_Afgelost(_LooptijdJr)

        For Each LeningdeelElement In LeningDelenLijst

            ' Only the positive non-deductible remainder counts. Example: bd 200000 and
            ' bd_aftrekbaar 150000 add 50000. If bd_aftrekbaar exceeds bd, the part adds 0.
            _Bd_LeningBox3 += Max(XmlFunctions.Read_NodeAsDouble(LeningdeelElement, "bd") - XmlFunctions.Read_NodeAsDouble(LeningdeelElement, "bd_aftrekbaar"), 0.0#)

            ' Parts without an aflossing child add nothing to _Bd_Afgelost.
            BetaalObligoElement = CType(LeningdeelElement.SelectSingleNode("aflossing"), XmlElement)
            If Not BetaalObligoElement Is Nothing Then
                Bd_AflossingLijst = BetaalObligoElement.SelectNodes("bd_aflossing")
                AflosBetaal = 0.0#
                ApplInd = 1
                For Each Bd_AflossingElement In Bd_AflossingLijst
                    ' The text's dots become commas before CDbl, which parses with the current
                    ' culture's number format.
                    Bd_Aflossing = CDbl(Bd_AflossingElement.InnerText.Replace(".", ","))
                    AflosBetaal += Bd_Aflossing
                    ' The array holds the cumulative amount repaid by the end of each year, summed
                    ' over all parts. Example with a 4-year term and entries 1000 and 2000: slot 1
                    ' gets +1000, slot 2 +3000, and the While loop adds 3000 to slots 3 and 4.
                    _Bd_Afgelost(ApplInd) += AflosBetaal
                    ApplInd += CByte(1)
                    ' Entries beyond the last year are ignored.
                    If ApplInd > _Bd_Afgelost.GetUpperBound(0) Then
                        Exit For
                    End If
                Next Bd_AflossingElement

                ' Fills the remaining years with the final cumulative total. With no bd_aflossing
                ' entries the total is 0, so nothing changes.
                While ApplInd <= _LooptijdJr
                    _Bd_Afgelost(ApplInd) += AflosBetaal
                    ApplInd += CByte(1)
                End While
            End If
        Next LeningdeelElement

        ' Unlike repayments, value build-up is stored per year as given, not accumulated. Years
        ' without an entry stay 0.
        ReDim _Bd_Waardeopbouw(_LooptijdJr)

        LooptijdLeningDelenElement = CType(_LeningElement.SelectSingleNode("waardeopbouw"), XmlElement)

        ' The term check always passes here, because _LooptijdJr is at least 10 after the
        ' 120-month floor. And evaluates both sides without short-circuiting.
        If Not LooptijdLeningDelenElement Is Nothing And _LooptijdJr > 0S Then
            WaardeOpbouwLijst = LooptijdLeningDelenElement.SelectNodes("bd_waardeopbouw")
            ApplInd = 1
            For Each Bd_WaardeopbouwElement In WaardeOpbouwLijst
                ' Same dot-to-comma conversion as the repayment entries. Entries past _LooptijdJr
                ' are dropped by the bound check below.
                _Bd_Waardeopbouw(ApplInd) = CDbl(Bd_WaardeopbouwElement.InnerText.Replace(".", ","))
                ApplInd += CByte(1)
                If ApplInd > _Bd_Waardeopbouw.GetUpperBound(0) Then
                    Exit For
                End If
            Next Bd_WaardeopbouwElement
        End If


        ' -----------------------------------------------
        ' Read pand Node
        ' -----------------------------------------------
        _Dt_Passeer = XmlFunctions.Read_NodeAsDate(_PandElement, "dt_passeer")
        _Bd_Koopsom = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_koopsom")
        _Bd_Meerwerk = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_meerwerk")
        _Bd_MeerwerkEBV = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_meerwerkebv")
        _Bd_EnergieBespaarBudget = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_energiebespaarbudget")
        _Bd_Verbouw = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_verbouw")
        _Bd_Vov = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_vov")
        _Bd_Grond = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_grond")
        _Bd_BouwrenteNaAankoop = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_bouwrentenaaankoop")
        _Bd_BouwrenteVoorAankoop = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_bouwrentevooraankoop")
        _Bd_Renteverlies = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_renteverlies")
        _Bd_VovNa = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_vovna")
        _Bd_Executie = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_executie")
        _Bd_ExecutieNa = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_executiena")
        _Bd_Woz = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_woz")
        _Bd_Marktwaarde = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_marktwaarde")
        ' CInt of a VB Boolean gives -1 for True and 0 for False, so the field holds -1 rather
        ' than 1 when market value applies.
        _In_Marktwaarde = CInt(XmlFunctions.Read_NodeAsBoolean(_PandElement, "in_marktwaarde"))
        _Bd_AfkoopErfpacht = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_afkooperfpacht")
        _Bd_Garantie = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_garantie")
        _Bd_Overdrachtsbelasting = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_overdrachtsbelasting")
        _Cd_Energieklasse = CType(XmlFunctions.Read_NodeAsInteger(_PandElement, "cd_energieklasse"), ENUM_EnergieklasseType)
        _Dt_Energieklasse = XmlFunctions.Read_NodeAsDate(_PandElement, "dt_energieklasse")
        _In_KostenKoper = XmlFunctions.Read_NodeAsBoolean(_PandElement, "in_kostenkoper")
        _In_PostcodeInRandstad = XmlFunctions.Read_NodeAsBoolean(_PandElement, "in_postcodeinrandstad")
        _Cd_AardOnderpand = XmlFunctions.Read_NodeAsInteger(_PandElement, "cd_aard")
        _In_Verhuurd = XmlFunctions.Read_NodeAsBoolean(_PandElement, "in_verhuurd")
        _Bd_KostenInEigendom = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_kostenineigendom")
        _Bd_Transportakte = XmlFunctions.Read_NodeAsDouble(_PandElement, "bd_transportakte")
        _Cd_Garantie = XmlFunctions.Read_NodeAsInteger(_PandElement, "cd_garantie")


        ' -----------------------------------------------
        ' Read aanvragers Node
        ' -----------------------------------------------
        _An_Aanvragers = 0
        ' Counts the applicant nodes into a Byte, which also sets the upper bound of every
        ' per-applicant array below.
        For Each EersteAanvragerElement In Look_4_AanvragerElements
            _An_Aanvragers += CByte(1)
        Next EersteAanvragerElement

        ' Risk capital is per applicant and per year, using the same year count as the loan
        ' arrays.
        ReDim _Bd_RisKap(_An_Aanvragers, _LooptijdJr)
        ' Income, GHF income and obligations are monthly with a fixed upper bound of 120. Month
        ' numbers in the XML above 120 do not fit these arrays.
        ReDim _Bd_Inkomen(_An_Aanvragers, 120)
        ReDim _Bd_InkomenGhf(_An_Aanvragers, 120)
        ReDim _Bd_MaandlastVerplichtingen(_An_Aanvragers, 120)
        ReDim _Dt_Geboorte(_An_Aanvragers)
        ReDim _Dt_AOW(_An_Aanvragers)
        ReDim _Dt_Pensioen(_An_Aanvragers)
        ReDim _Mnd_Pensioen(_An_Aanvragers)
        ReDim _Jr_Pensioen(_An_Aanvragers)
        ReDim _In_BuitenlandsInkomen(_An_Aanvragers)
        ' These income-form arrays have fixed upper bounds on their extra dimensions.
        ' ReadInkomenSpecificatie fills them per applicant below.
        ReDim _Bd_Inkomensvorm(_An_Aanvragers, 24, 9, 120)
        ReDim _In_Inkomensvorm(_An_Aanvragers, 24, 9)
        ReDim _Cd_Dienstverband(_An_Aanvragers, 9)
        ReDim _Bd_VastInkomen(_An_Aanvragers, 9)
        ReDim _Bd_KaalInkomen(_An_Aanvragers, 9)
        ReDim _Bd_Overwerk(_An_Aanvragers, 9)
        ReDim _Bd_Onregelmatigheidstoeslag(_An_Aanvragers, 9)
        ReDim _Bd_Inkomstentoeslag(_An_Aanvragers, 9)
        ReDim _Bd_Provisie(_An_Aanvragers, 9)
        ReDim _Bd_Gratificatie(_An_Aanvragers, 9)
        ReDim _In_LoonverklaringUWV(_An_Aanvragers, 9)
        ReDim _In_Arbeidsmarktscan(_An_Aanvragers, 9)
        ReDim _Bd_VrijVermogen(_An_Aanvragers)
        ReDim _In_Inkomenspecificatie(_An_Aanvragers)
        ReDim _In_Overleden(_An_Aanvragers)
        ReDim _In_Accountantsverklaring(_An_Aanvragers, 9)
        ReDim _Cd_ResultaatGemiddeldWinst(_An_Aanvragers, 9)
        ReDim _Jr_ResultaatWinstBoekjaar(_An_Aanvragers, 9)
        ReDim _Bd_ResultaatWinstJaar1(_An_Aanvragers, 9)
        ReDim _Bd_ResultaatWinstJaar2(_An_Aanvragers, 9)
        ReDim _Bd_ResultaatWinstJaar3(_An_Aanvragers, 9)
        ReDim _Cd_ResultaatGemiddeldOverig(_An_Aanvragers, 9)
        ReDim _Jr_ResultaatOverigBoekjaar(_An_Aanvragers, 9)
        ReDim _Bd_ResultaatOverigJaar1(_An_Aanvragers, 9)
        ReDim _Bd_ResultaatOverigJaar2(_An_Aanvragers, 9)
        ReDim _Bd_ResultaatOverigJaar3(_An_Aanvragers, 9)
        ReDim _Cd_ToetsinkomenComponenten(_An_Aanvragers)
        ' Both override flags start False on every load, and this method never sets them.
        _In_OverruleInkomen = False
        _In_OverrulePensioen = False

        ' select the eerste aanvrager
        Application_Ind = 1
        ' The same node list that was counted above is walked again, so Application_Ind runs from
        ' 1 to _An_Aanvragers.
        For Each EersteAanvragerElement In Look_4_AanvragerElements
            ' zet geboortedatum uit aanvrager
            _Dt_Geboorte(Application_Ind) = XmlFunctions.Read_NodeAsDate(EersteAanvragerElement, "dt_geboorte")
            _In_BuitenlandsInkomen(Application_Ind) = XmlFunctions.Read_NodeAsBoolean(EersteAanvragerElement, "in_buitenlandsinkomen")
            _Bd_VrijVermogen(Application_Ind) = XmlFunctions.Read_NodeAsDouble(EersteAanvragerElement, "bd_vrijvermogen")
            'Set dtAOW for Aanvrager
            If XmlFunctions.Read_NodeAsString(EersteAanvragerElement, "dt_aow") <> "" Then
                ' An empty dt_aow falls back to the birth date plus 67 years.
                _Dt_AOW(Application_Ind) = XmlFunctions.Read_NodeAsDate(EersteAanvragerElement, "dt_aow")
            Else
                'Calculate AOW
                _Dt_AOW(Application_Ind) = DateAdd("yyyy", 67, _Dt_Geboorte(Application_Ind))
            End If
            'Set dtPensioen for Aanvrager
            If XmlFunctions.Read_NodeAsString(EersteAanvragerElement, "dt_pensioen") <> "" Then
                ' An empty dt_pensioen falls back to the AOW date determined just above.
                _Dt_Pensioen(Application_Ind) = XmlFunctions.Read_NodeAsDate(EersteAanvragerElement, "dt_pensioen")
            Else
                'Calculate Pensioen
                _Dt_Pensioen(Application_Ind) = _Dt_AOW(Application_Ind)
            End If
            ' Shifts the pension date onto the birth day of the month. Example: born on the 15th
            ' with a pension date on the 1st gives a shift of +14 days, so the pension falls on
            ' the 15th.
            iDagVerschil = _Dt_Geboorte(Application_Ind).Day - _Dt_Pensioen(Application_Ind).Day
            If iDagVerschil <> 0 Then
                _Dt_Pensioen(Application_Ind) = DateAdd("d", iDagVerschil, _Dt_Pensioen(Application_Ind))
            End If
            'MND Pensioen = DateDiff(Toets)
            Dim sMndOffset As Short = 0
            If _Dt_Pensioen(Application_Ind).Month >= _Dt_Toets.Month Then sMndOffset = 1
            ' DateDiff counts calendar-month boundaries, and 1 is added. The result is never below
            ' 1, even when the pension lies before the test date.
            _Mnd_Pensioen(Application_Ind) = CShort(Max(DateDiff(DateInterval.Month, _Dt_Toets, _Dt_Pensioen(Application_Ind)) + 1, 1S))
            ' A pension day later in the month than the test day adds one more month, but only for
            ' a future pension. Example: test date on the 10th, pension on the 15th, 24 boundaries
            ' later gives 24 + 1 + 1 = 26 months.
            If (_Dt_Pensioen(Application_Ind).Day > _Dt_Toets.Day) And (_Dt_Pensioen(Application_Ind) > _Dt_Toets) Then
                _Mnd_Pensioen(Application_Ind) += 1S
            End If
            ' Years are the months rounded up. Example: 26 months gives 26\12 = 2, and the
            ' remainder of 2 adds 1, for 3 years.
            _Jr_Pensioen(Application_Ind) = CByte(Fix(_Mnd_Pensioen(Application_Ind) \ 12S))
            If (_Mnd_Pensioen(Application_Ind) Mod 12S) > 0S Then
                _Jr_Pensioen(Application_Ind) += CByte(1)
            End If

            ' set risicokapitaal
            RisicokapitaalElement = CType(EersteAanvragerElement.SelectSingleNode("risicokapitaal"), XmlElement)
            ' The bound check on the year dimension always passes, for the same reason as the
            ' value build-up check.
            If Not RisicokapitaalElement Is Nothing And _Bd_RisKap.GetUpperBound(1) > 0S Then
                KrachtLijst = RisicokapitaalElement.SelectNodes("bd_risicokapitaal")
                ApplInd = 1
                For Each KrachtElement In KrachtLijst
                    ' Risk capital per year, parsed like the repayment entries. Entries beyond
                    ' _LooptijdJr are dropped.
                    _Bd_RisKap(Application_Ind, ApplInd) = CDbl(KrachtElement.InnerText.Replace(".", ","))
                    ApplInd += CByte(1)
                    If ApplInd > _Bd_RisKap.GetUpperBound(1) Then
                        Exit For
                    End If
                Next KrachtElement
            End If

            ' set inkomen
            InkomenElement = CType(EersteAanvragerElement.SelectSingleNode("inkomen"), XmlElement)
            ' The income specification is read only inside this branch, so an applicant without an
            ' inkomen node also gets no specification.
            If Not InkomenElement Is Nothing And _Bd_Inkomen.GetUpperBound(1) > 0S Then
                KrachtLijst = InkomenElement.SelectNodes("bd")
                ' per maand!
                For Each KrachtElement In KrachtLijst
                    ' Val returns 0 for a missing attribute, so an entry without range attributes
                    ' writes month 0 only. Val always reads a dot as the decimal point, unlike the
                    ' CDbl conversions above.
                    lMnd_Van = CInt(Val(KrachtElement.GetAttribute("mnd_van")))
                    lMnd_Tm = CInt(Val(KrachtElement.GetAttribute("mnd_tm")))
                    For iMnd = lMnd_Van To lMnd_Tm
                        ' Each bd covers months mnd_van to mnd_tm inclusive. When ranges overlap,
                        ' later entries overwrite earlier ones.
                        _Bd_Inkomen(Application_Ind, iMnd) = Val(KrachtElement.InnerText)
                    Next iMnd
                Next KrachtElement

                ' set inkomenspecificatie
                InkomenSpecificatieElement = CType(InkomenElement.SelectSingleNode("inkomenspecificatie"), XmlElement)
                If Not InkomenSpecificatieElement Is Nothing Then

                    ' Stays False for applicants without an inkomenspecificatie node, from the
                    ' ReDim above.
                    _In_Inkomenspecificatie(Application_Ind) = True

                    ' Each call is given one income type and the name of its child element. Both
                    ' overigeuitkering and overigeuitkering2 are passed with the same
                    ' E_ivOverigeUitkering type.
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivInkomenUitArbeid, "inkomenuitarbeid")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivWinstUitOnderneming, "winstuitonderneming")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivOverigeWerkzaamheden, "overigewerkzaamheden")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivOntvangenAlimentatie, "ontvangenalimentatie")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivWWUitkering, "wwuitkering")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivANWUitkering, "anwuitkering")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivNabestaandenpensioenVoorAow, "npuitkeringvooraow")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivNabestaandenpensioenNaAow, "npuitkeringnaaow")
                    'BG2020 OverigeUitkering vervangen met twee nieuwe overige uitkeringen
                    'Lees overigeuitkering uit met index 8
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivOverigeUitkering, "overigeuitkering")
                    'Lees overigeuitkering2 uit met index 8
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivOverigeUitkering, "overigeuitkering2")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivVerhuur, "verhuur")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivBeleggingen, "beleggingen")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivVrijeKolommen, "vrijekolommen")
                    'v.8.3.3 Tarieven toevoeging lijfrenteuitkering
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivLijfrenteUitkering, "lijfrenteuitkering")
                    'BG2019 niet netto AOW als optioneel inkomensvorm meenemen
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivAOW, "aowuitkering")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivWajong, "wajonguitkering")
                    'BG2020 toevoeging inkomensvorm wachtgeld
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivWachtgeld, "wachtgeld")
                    'BG2021 toevoeging inkomensvorm rww
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivRww, "rwwuitkering")
                    'BG2022 toevoeging inkomensvorm waz
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivWaz, "wazuitkering")
                    'BG2022 toevoeging inkomensvorm wgauitkering
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivWga, "wgauitkering")
                    'BG2022 toevoeging inkomensvorm ivauitkering
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivIva, "ivauitkering")

                    ' The temporary and permanent WAO forms are read as separate types.
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivWAOTijdelijk, "waotijdelijk")
                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivWAOBlijvend, "waoblijvend")

                    ReadInkomenSpecificatie(InkomenSpecificatieElement, Application_Ind, ENUM_InkomensvormType.E_ivPensioenUitkering, "pensioenuitkering")
                End If
                '==== END  inkomenspecificatie =====================
            End If

            ' set verplichtingen
            VerplichtingenElement = CType(EersteAanvragerElement.SelectSingleNode("verplichtingen"), XmlElement)
            ' Obligations follow the same inclusive month-range rule as income: later overlapping
            ' entries win, and missing attributes write month 0.
            If Not VerplichtingenElement Is Nothing And _Bd_MaandlastVerplichtingen.GetUpperBound(1) > 0S Then
                VerplichtingLijst = VerplichtingenElement.SelectNodes("bd")
                For Each VerplichtingElement In VerplichtingLijst
                    lMnd_Van = CInt(Val(VerplichtingElement.GetAttribute("mnd_van")))
                    lMnd_Tm = CInt(Val(VerplichtingElement.GetAttribute("mnd_tm")))
                    For iMnd = lMnd_Van To lMnd_Tm
                        _Bd_MaandlastVerplichtingen(Application_Ind, iMnd) = Val(VerplichtingElement.InnerText)
                    Next iMnd
                Next VerplichtingElement
            End If

            Application_Ind += CByte(1)
        Next EersteAanvragerElement

        ' The actual-monthly-cost arrays cover months 0 to 360 for the loan as a whole, not per
        ' applicant. They are re-dimensioned on every load.
        ReDim _Bd_WerkelijkeMaandlast(360)
        _In_WerkelijkeMaandlastToets = False
        ' The test flag is only reset here and is not set by this method, whether or not this node
        ' is present.
        WerkelijkeMaandlastNode = CType(_LeningElement.SelectSingleNode("werkelijkemaandlast"), XmlElement)
        If Not WerkelijkeMaandlastNode Is Nothing Then
            WerkelijkeMaandlastLijst = WerkelijkeMaandlastNode.SelectNodes("bd")
            For Each WerkelijkeMaandlastElement In WerkelijkeMaandlastLijst
                lMnd_Van = CInt(Val(WerkelijkeMaandlastElement.GetAttribute("mnd_van")))
                lMnd_Tm = CInt(Val(WerkelijkeMaandlastElement.GetAttribute("mnd_tm")))
                For iMnd = lMnd_Van To lMnd_Tm
                    _Bd_WerkelijkeMaandlast(iMnd) = Val(WerkelijkeMaandlastElement.InnerText)
                Next iMnd
            Next WerkelijkeMaandlastElement
        End If
        ReDim _Bd_WerkelijkeMaandlastKrediet(360)
        WerkelijkeMaandlastNode = CType(_LeningElement.SelectSingleNode("werkelijkemaandlastkrediet"), XmlElement)
        ' The bound check always passes, because the array was just sized to 360.
        If Not WerkelijkeMaandlastNode Is Nothing And _Bd_WerkelijkeMaandlastKrediet.GetUpperBound(0) > 0S Then
            WerkelijkeMaandlastKredietLijst = WerkelijkeMaandlastNode.SelectNodes("bd")
            For Each WerkelijkeMaandlastKredietElement In WerkelijkeMaandlastKredietLijst
                lMnd_Van = CInt(Val(WerkelijkeMaandlastKredietElement.GetAttribute("mnd_van")))
                lMnd_Tm = CInt(Val(WerkelijkeMaandlastKredietElement.GetAttribute("mnd_tm")))
                For iMnd = lMnd_Van To lMnd_Tm
                    _Bd_WerkelijkeMaandlastKrediet(iMnd) = Val(WerkelijkeMaandlastKredietElement.InnerText)
                Next iMnd
            Next WerkelijkeMaandlastKredietElement
        End If


        ' -----------------------------------------------
        ' Get GhfToetsInfo
        ' -----------------------------------------------
        If _Cd_Geldgever = "" Then _Cd_Geldgever = "XX"
        ' An empty lender code is replaced with "XX" before the lookup. The arrangement code is
        ' narrowed to Short for GetGhfToetsInfo.
        _GhfToetsInfo = _Tarieven.GetGhfToetsInfo(_Cd_Geldgever, CShort(_Cd_Arrangement))

        ' Runs last, after every applicant's income specification has been read, so it sees the
        ' fully loaded per-applicant result fields.
        ReCalc_GemiddeldResultaatOnderneming()
    End Sub


#End Region
End Class
