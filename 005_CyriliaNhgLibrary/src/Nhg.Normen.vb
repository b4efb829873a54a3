' Checks a mortgage application against NHG acceptance rules and builds one Dutch text of
' violations, reading XML elements (lening, pand, aanvragers) and fields that the rest of the
' class has already filled, such as monthly-room, risk-capital and value-build-up arrays.
' CheckAcceptatienormen is the entry point. It runs the checks in a fixed order, appends each
' failure through AddMelding, and records the lower of the income-based and value-based maximum
' mortgage in _Bd_MaxHypotheekVoorstel. Along the way it calls CheckAflossingsvrijNormen for the
' interest-only limits and Check_RuimteToegestaneMaandlast for the month-by-month room.
' CalcAn_Restschuld supplies the number of months over which residual debt is spread.
Imports TariefLibrary.Cyrilia.TariefLibrary
Imports System.Math

Partial Public Class Nhg
    Implements INhg

    '-------------------------------------------------------------------------------
    ' CHECK AFLOSSINGSVRIJ NORMEN : AFLOSSINGSVRIJ PERCENTAGES
    ' 2021/01/08 : Starters maximaal annuïteit
    '-------------------------------------------------------------------------------
    Public Function CheckAflossingsvrijNormen(ByRef om_Melding As String, Optional ByVal in_Ghf As Boolean = False) As Boolean Implements INhg.CheckAflossingsvrijNormen
        ' For a GHF check with lender code NI or NN the rule does not apply. The function returns
        ' True at once, before om_Melding is cleared, so the caller's text is left as it was.
        If in_Ghf And Array.IndexOf({"NI", "NN"}, _Cd_Geldgever) > -1 Then Return True

        ' Despite its name, this totals the annuity and linear loan parts (see the Else branch
        ' below). The starter rule compares it with the desired mortgage.
        Dim Bd_Aflossingsvrij As Double = 0
        ' Total of the financed-property parts that are neither annuity nor linear, less the
        ' capital build-up of coverages on those parts and, later, on the loan itself.
        Dim Bd_Restsaldo As Double = 0

        ' Share of that total flagged in_huidig. The percentage limits are only tested when
        ' Bd_Restsaldo exceeds this amount.
        Dim Bd_Hypotheek_Huidig As Double = 0

        Dim Bd_MaxAflossingsvrij As Double
        Dim Bd_WaardeBeoordeling As Double = 0

        Dim Pc_MaxAflossingsvrij As Single = 0
        Dim Pc_Hypotheek_WaardeBeoordeling As Single = 0

        Dim Nd_Leningdeel As Xml.XmlNodeList
        Dim Nd_Dekking As Xml.XmlNodeList
        Dim El_Leningdeel As Xml.XmlElement
        Dim El_Dekking As Xml.XmlElement

        '-------------------------------------------------------------------------------
        'AFLOSSINGSVRIJ GEDEELTE LENING
        '-------------------------------------------------------------------------------
        om_Melding = ""
        Nd_Leningdeel = _LeningElement.SelectNodes("leningdeel")
        For Each El_Leningdeel In Nd_Leningdeel
            ' Parts not on the property being financed are ignored entirely.
            If Read_NodeAsBoolean(El_Leningdeel, "in_tefinancierenpand") Then
                '-------------------------------------------------------------------------------
                ' Restschuld die in aanmerking komt voor NHG
                '-------------------------------------------------------------------------------
                If Array.IndexOf({TYPAFLOSVORMANNUITEIT, TYPAFLOSVORMLINEAIR}, Read_NodeAsInteger(El_Leningdeel, "cd_aflosvorm")) <= -1 Then
                    Bd_Restsaldo += Read_NodeAsDouble(El_Leningdeel, "bd")      '***  te financieren pand  ***
                    If Read_NodeAsBoolean(El_Leningdeel, "in_huidig") Then
                        Bd_Hypotheek_Huidig += Read_NodeAsDouble(El_Leningdeel, "bd")
                    End If
                    '-------------------------------------------------------------------------------
                    ' Restschuld wordt verminderd met kapitaal-opbouwende dekkingen. 
                    '-------------------------------------------------------------------------------
                    Nd_Dekking = El_Leningdeel.SelectNodes("dekking")
                    ' Each coverage under the part lowers the balance by its capital build-up, so
                    ' a well-covered part may add little or even reduce the total.
                    For Each El_Dekking In Nd_Dekking
                        Bd_Restsaldo -= Read_NodeAsDouble(El_Dekking, "bd_kapitaalopbouw")
                    Next
                Else
                    Bd_Aflossingsvrij += Read_NodeAsDouble(El_Leningdeel, "bd")
                End If
            End If
        Next

        ' 2020/01/01 Starters maximaal annuïteit met Nhg
        If _In_Starter And Not in_Ghf And Math.Abs(_Bd_GewensteHypotheek - Bd_Aflossingsvrij) >= 1 Then
            ' Reached when the annuity and linear parts fall short of the desired mortgage by 1
            ' euro or more. Example: desired 300,000 with 250,000 annuity/linear gives a gap of
            ' 50,000, so the message is set. The 1-euro tolerance absorbs rounding.
            om_Melding = "Starters zijn verplicht de hypotheek minimaal annuïtair af te lossen."
        End If


        ' The percentage checks run only when the starter rule passed, so at most one message
        ' comes out of this function.
        If om_Melding = "" Then
            ' Coverages attached directly to the loan element reduce the same balance, after the
            ' part-level ones.
            Nd_Dekking = _LeningElement.SelectNodes("dekking")
            For Each El_Dekking In Nd_Dekking
                Bd_Restsaldo -= Read_NodeAsDouble(El_Dekking, "bd_kapitaalopbouw")
            Next

            ' If the new non-amortizing debt does not exceed the existing part, nothing is checked
            ' and the result is True.
            If Bd_Restsaldo > Bd_Hypotheek_Huidig Then
                ' Amount limit from the tariff table. Example: Bd_WaardeBepaling 300,000 with
                ' Pc_MaxAflosvrij 50 gives 150,000.
                Bd_MaxAflossingsvrij = Round(Bd_WaardeBepaling * _Tarieven.Nhg.Pc_MaxAflosvrij / 100)
                Bd_WaardeBeoordeling = Bd_Marktwaarde

                ' A zero value leaves the ratio at 0, which selects the 0.9 band in the AWB
                ' branch.
                If Bd_WaardeBeoordeling <> 0 Then
                    Pc_Hypotheek_WaardeBeoordeling = _Bd_GewensteHypotheek / Bd_WaardeBeoordeling * 100
                End If

                ' Pc_MaxAflossingsvrij is a fraction of the market value (0.5 means 50%), chosen
                ' by lender code, financing type and arrangement. Each branch except the last
                ' needs in_Ghf, so a non-GHF check always gets 0.5.
                If in_Ghf And Array.IndexOf({"OV"}, _Cd_Geldgever) > -1 _
                   And _Cd_Financiering = ENUM_TypeFinanciering.E_tfOversluiten Then
                    Pc_MaxAflossingsvrij = 0.5
                ElseIf in_Ghf And Array.IndexOf({"IN"}, _Cd_Geldgever) > -1 _
                   And _Cd_Financiering = ENUM_TypeFinanciering.E_tfOversluiten Then
                    Pc_MaxAflossingsvrij = 0.5
                ElseIf in_Ghf And Array.IndexOf({"DL", "CB"}, _Cd_Geldgever) > -1 _
                       And _Cd_Financiering = ENUM_TypeFinanciering.E_tfOversluiten Then
                    Pc_MaxAflossingsvrij = 0.8
                ElseIf in_Ghf And Array.IndexOf({"AWB"}, _Cd_Geldgever) > -1 _
                       And _Cd_Financiering = ENUM_TypeFinanciering.E_tfOversluiten Then
                    ' Banded by mortgage-to-value. Example: desired 270,000 on a market value of
                    ' 300,000 is 90%, giving 0.9; 95% gives 0.7; above 100% gives 0.5.
                    Pc_MaxAflossingsvrij = IIf(Pc_Hypotheek_WaardeBeoordeling <= 90, 0.9, IIf(Pc_Hypotheek_WaardeBeoordeling <= 100, 0.7, 0.5))
                ElseIf in_Ghf And _Cd_Geldgever = "WF" And _Cd_Arrangement = 5 Then
                    Pc_MaxAflossingsvrij = 0.6
                Else
                    Pc_MaxAflossingsvrij = 0.5
                End If
                ' For non-GHF checks the tariff amount is used only when it is below half the
                ' market value, so the effective limit is the lower of the two. Example: 120,000
                ' against 150,000 uses 120,000. Otherwise the balance is compared with value times
                ' the fraction.
                If (Not in_Ghf And Round(Bd_MaxAflossingsvrij) < Round(Bd_WaardeBeoordeling * 0.5)) Then
                    If Round(Bd_Restsaldo) > Bd_MaxAflossingsvrij Then om_Melding = "Aflossingsvrij deel maximaal " & _Tarieven.Nhg.Pc_MaxAflosvrij.ToString("#0") & "% van de waarde woning = € " & Bd_MaxAflossingsvrij.ToString("#,#0") & ",-."
                Else
                    If Round(Bd_Restsaldo) > Round(Bd_WaardeBeoordeling * Pc_MaxAflossingsvrij) Then om_Melding = "Aflossingsvrij deel maximaal " & CStr(Pc_MaxAflossingsvrij * 100) & "% van de marktwaarde woning = € " & (Bd_WaardeBeoordeling * Pc_MaxAflossingsvrij).ToString("#,#0") & ",-"

                End If
                ' Extra non-GHF limit, tested only when nothing has been reported yet and the
                ' existing own-home debt is positive. Example: existing debt 100,000 with a
                ' balance of 120,000 adds the message.
                If (Not in_Ghf And (om_Melding = "") And Round(Bd_Restsaldo) > Round(_Bd_EWS_Bestaand)) And (Round(_Bd_EWS_Bestaand) > 0) Then
                    om_Melding = "Aflossingsvrij deel maximaal mag maximaal de bestaande eigen woningschuld zijn = € " & _Bd_EWS_Bestaand.ToString("#,#0") & ",-"
                End If
            End If
        End If

        ' True exactly when no message was produced.
        Return om_Melding = ""

    End Function

    '-------------------------------------------------------------------------------
    ' CHECK ACCEPTATIE NORMEN
    '-------------------------------------------------------------------------------
    ' 20190319: Aanpassing norm inkomsten toegestaan bij tijdelijk dienstverband
    ' 20130220: Normen bijgewerkt: Oversluiten: Marktwaarde, NHG-grens
    ' 2019/11: energiebespaarbudget toegevoegd
    '-------------------------------------------------------------------------------
    Public Function CheckAcceptatienormen(ByRef om_Melding As String) As Boolean Implements INhg.CheckAcceptatienormen

        ' Applicant sequence number, starting at 1 in document order. It is reused by the SRR loop
        ' and reset before the per-applicant flags.
        Dim An_Routenr As Short

        Dim Bd_Marktwaarde As Double
        Dim Bd_WaardeOpbouw As Double
        Dim Bd_RiskapNaDekkingen As Double
        Dim Bd_ExtraAflossingJr0 As Double
        Dim Bd_ExtraAflossingTot As Double

        Dim Nd_Leningdeel As Xml.XmlNodeList
        Dim Nd_Dekking As Xml.XmlNodeList
        Dim El_Leningdeel As Xml.XmlElement
        Dim Nd_Aanvragers As Xml.XmlNodeList
        Dim El_Aanvrager As Xml.XmlElement
        Dim El_ExtraAflossing As Xml.XmlElement
        Dim Nd_ExtraAflossling As Xml.XmlNodeList
        Dim El_ExtraAflossing2 As Xml.XmlElement
        Dim El_Dekking As Xml.XmlElement
        Dim Geldig As Boolean
        Dim In_ExtraAflossing As Boolean
        Dim An_Aflosvorm As Integer
        ' Indexes 1 and 2 hold the first and second applicant; index 0 is not used.
        Dim In_Tijdelijk_Dienstverband(2) As Boolean
        Dim Bd_HypotheekOpPand As Double

        Dim Bd_MaxKoopSom_Ebv As Double

        Dim Eigengeld As Boolean = False

        om_Melding = ""
        ' Reset first so that an early exit leaves the proposal at 0 rather than a value from an
        ' earlier run.
        _Bd_MaxHypotheekVoorstel = 0

        ' Each early exit jumps to the label with Geldig still at its default False, so the call
        ' returns False with only this message and skips the later checks.
        If _An_Aanvragers = 0 Then
            AddMelding("- Geen aanvrager(s) ingevuld;", om_Melding)
            GoTo CheckAcceptatienormenExit
        End If

        If _LeningElement Is Nothing Then
            AddMelding("- Er bestaat geen lening-element;", om_Melding)
            GoTo CheckAcceptatienormenExit
        Else
            If _PandElement Is Nothing Then
                AddMelding("- Er bestaat geen pand-element;", om_Melding)
                GoTo CheckAcceptatienormenExit
            End If
        End If
        Nd_Leningdeel = _LeningElement.SelectNodes("leningdeel")
        If Nd_Leningdeel.Count = 0 Then
            AddMelding("- Er zijn geen leningdelen ingevuld;", om_Melding)
            GoTo CheckAcceptatienormenExit
        End If
        ' From here on, failures do not stop the run; every failing rule appends its own line
        ' through AddMelding.
        If _LooptijdJr > 30 Then
            AddMelding("- Maximale looptijd 30 jaar;", om_Melding)
        End If
        ' Property types whose cd_aard appears in this list are rejected.
        If Array.IndexOf({7, 8, 9, 11, 12, 13, 14, 15, 16}, Read_NodeAsInteger(_PandElement, "cd_aard")) > -1 Then
            AddMelding("- Het gekozen type onderpand komt niet in aanmerking voor een financiering met NHG;", om_Melding)
        End If

        If _Bd_Vov = 0 Then
            AddMelding("- VOV-waarde niet ingevuld;", om_Melding)
        End If

        ' Applied only when a VOV value is filled in and the financing code is 1 or 2. The
        ' purchase-price limit is raised by the EBV surcharge when an EBV is present.
        If _Bd_Vov > 0 And Array.IndexOf({2, 1}, CInt(_Cd_Financiering)) > -1 Then
            Bd_MaxKoopSom_Ebv = Bd_MaxKoopsomPand(False)
            If In_HasEbv() Then Bd_MaxKoopSom_Ebv += CalcOpslagEbv()

            ' Without kosten koper the purchase price counts at 97%. Example: 400,000 counts as
            ' 388,000; with a market value of 395,000 the lower figure, 388,000, is compared with
            ' the limit.
            If Min(CDbl(_Bd_Koopsom * IIf(_In_KostenKoper, 1, 0.97)), _Bd_Marktwaarde) > Bd_MaxKoopSom_Ebv Then
                AddMelding("- De laagste waarde van de koopsom en de marktwaarde van het onderpand bedraagt met NHG maximaal € " _
                    & Bd_MaxKoopSom_Ebv.ToString("#,#0") & ",-.", om_Melding)
            End If
        End If

        ' Only for refinancing without existing NHG.
        If _Cd_Financiering = ENUM_TypeFinanciering.E_tfOversluiten And _Bd_Marktwaarde > Bd_MaxKoopsomPand(False) And _Bd_BestaandNHG = 0 Then
            AddMelding("- De marktwaarde van het onderpand bij oversluiten bedraagt maximaal € " _
               & Bd_MaxKoopsomPand(False).ToString("#,#0") & ",-.", om_Melding)
        End If

        ' This rule applies only for norm years before 2018.
        If _Cd_Financiering = ENUM_TypeFinanciering.E_tfOversluiten And _Bd_Verbouw = 0 And _Bd_VergoedingPartner = 0 And _Tarieven.GetNormjaar() < 2018 Then
            AddMelding("- Oversluiten met NHG is alleen mogelijk indien er sprake is van een verbouwing (kwaliteitsverbetering), danwel uitkoop van een ex-partner;", om_Melding)
        End If

        ' 20200131 CheckVerbouwVov_200120
        If _Cd_Financiering = ENUM_TypeFinanciering.E_tfOversluiten And _Bd_Koopsom > _Bd_Vov And _Bd_Verbouw > 0 Then
            ' The message is added when the gap between Koopsom and VOV exceeds own money plus the
            ' listed other funding. _Bd_OverigeFinanciering needs indexes 1 and 2.
            If _Bd_Koopsom - _Bd_Vov > _Bd_EigenGeld + _Bd_InbrengKrediet + _Bd_Familielening + _Bd_OverigeFinanciering(1) + _Bd_OverigeFinanciering(2) Then
                AddMelding("- NHG niet mogelijk omdat de huidige restantschuld hoger is dan de marktwaarde (voor verbouwing);", om_Melding)
            End If
        End If

        For Each El_Leningdeel In Nd_Leningdeel
            Nd_Dekking = El_Leningdeel.SelectNodes("dekking")
            For Each Obj_Dekking As Object In Nd_Dekking
                El_Dekking = DirectCast(Obj_Dekking, Xml.XmlElement)
                ' Each coverage above 8% adds its own line, so the same text can appear several
                ' times.
                If Read_NodeAsDouble(El_Dekking, "pc_rendement") > 8 Then
                    AddMelding("- Maximaal bruto rendement is bij NHG 8%;", om_Melding)
                End If
            Next

            ' Rate periods are in months, so 120 means ten years; every part is checked.
            If _Bd_Starterslening > 0 And Read_NodeAsInteger(El_Leningdeel, "an_rentevastmnd") < 120 Then
                AddMelding("- Bij een Starterslening moeten alle rentevastperiodes minimaal 10 jaar zijn;", om_Melding)
            End If

            ' Aflosvorm

            An_Aflosvorm = Read_NodeAsInteger(El_Leningdeel, "cd_aflosvorm")

            ' Both amounts are rounded first, so a difference in cents alone does not trigger the rule.
            Dim Bd_NietAftrekbaar As Double = Round(Read_NodeAsDouble(El_Leningdeel, "bd")) - Round(Read_NodeAsDouble(El_Leningdeel, "bd_aftrekbaar"))

            ' Lenders LL and XX and existing parts are exempt. Otherwise any part with a
            ' non-deductible amount must amortize as annuity or linear.
            If Not _Cd_Geldgever = "LL" _
            And Not _Cd_Geldgever = "XX" _
            And Bd_NietAftrekbaar > 0 _
            And Not (An_Aflosvorm = TYPAFLOSVORMANNUITEIT Or An_Aflosvorm = TYPAFLOSVORMLINEAIR) _
            And Not Read_NodeAsBoolean(El_Leningdeel, "in_huidig") Then
                AddMelding("- De aflosvorm van een (gedeeltelijk) niet aftrekbaar leningdeel moet lineair of annuïtair dalend zijn;", om_Melding)
            End If

        Next

        ' Coverages directly on the loan element are held to the same 8% limit as part-level ones.
        Nd_Dekking = _LeningElement.SelectNodes("dekking")
        For Each Obj_Dekking As Object In Nd_Dekking
            El_Dekking = DirectCast(Obj_Dekking, Xml.XmlElement)
            If Read_NodeAsDouble(El_Dekking, "pc_rendement") > 8 Then
                AddMelding("- Maximaal bruto rendement is bij NHG 8%;", om_Melding)
            End If
        Next

        ' Index 1 holds the income-based maximum and index 2 the value-based maximum; indexes 0
        ' and 3 are unused.
        Dim Bd_MaxHypotheekVoorstel() As Double
        ReDim Bd_MaxHypotheekVoorstel(3)

        Bd_MaxHypotheekVoorstel(2) = Round(GetMaxHypotheekMarktwaardeNHG())
        ' Falls back to the desired mortgage when no amount on the property is set.
        Bd_HypotheekOpPand = IIf(_Bd_HypotheekOpPand <> 0, _Bd_HypotheekOpPand, _Bd_GewensteHypotheek)

        ' Value-based check; the income-based maximum is compared further down.
        If Round(Bd_HypotheekOpPand) > Bd_MaxHypotheekVoorstel(2) Then
            AddMelding("- Maximale hypotheek € " & Bd_MaxHypotheekVoorstel(2).ToString("#,#0") & " i.v.m. waarde pand;", om_Melding)
        End If

        '-------------------------------------------------------------------------------
        ' CHECK AFLOSSINGSVRIJ NORMEN : AFLOSSINGSVRIJ PERCENTAGES
        '-------------------------------------------------------------------------------
        Dim Mld As String = ""
        ' Called with in_Ghf False, so the lender-specific GHF percentages never apply here. Its
        ' message is wrapped in "- ...;" to match the other lines.
        CheckAflossingsvrijNormen(Mld, False)
        If Mld <> "" Then AddMelding("- " & Mld & ";", om_Melding)

        '-------------------------------------------------------------------------------
        ' CALCULATE ALL VALUES
        '-------------------------------------------------------------------------------
        Bd_MaxHypotheekVoorstel(1) = Round(GetMaxHypotheek(CalcToetsrente(), False))


        '-------------------------------------------------------------------------------
        'CHECK MAXIMALE KOSTEN CONFORM NHG-GRENS
        '-------------------------------------------------------------------------------
        Dim Bd_MaxKosten As Double
        Bd_MaxKosten = _Tarieven.Nhg.Bd_MaxKosten
        ' On a purchase with EBV, the property cost without the EBV extras and the energy-saving
        ' budget must stay within the base limit. The limit is then raised by the EBV surcharge
        ' but capped. Example: base 400,000 plus 24,000 is capped at a Bd_MaxKostenEBV of 416,000.
        If In_HasEbv() And _In_Aankoop Then
            If Round(Bd_WaardePand - _Bd_MeerwerkEBV - _Bd_EnergieBespaarBudget) > Round(Bd_MaxKosten) Then _
                                    AddMelding("- Maximale kosten verkrijgen in eigendom (excl. EBV) bedragen € " _
                & Bd_MaxKosten.ToString("#,#0") & ",-;", om_Melding)

            Bd_MaxKosten += CalcOpslagEbv()
            Bd_MaxKosten = Min(_Tarieven.Nhg.Bd_MaxKostenEBV, Bd_MaxKosten)

        ElseIf _In_Aankoop And Round(Bd_WaardePand) > Round(Bd_MaxKosten) Then
            AddMelding("- Maximale kosten verkrijgen in eigendom bedragen € " _
            & Bd_MaxKosten.ToString("#,#0") & ",-;", om_Melding)
        End If

        ' For these financing codes the income-based maximum is capped at
        ' Bd_MaxKostenOversluitenVerruimdeNorm, although the trigger still compares against
        ' Bd_MaxKosten.
        If Array.IndexOf({3, 4, 9, 5, 6, 7, 8}, CInt(_Cd_Financiering)) > -1 Then
            If Bd_MaxHypotheekVoorstel(1) > Bd_MaxKosten Then Bd_MaxHypotheekVoorstel(1) = Min(Bd_MaxHypotheekVoorstel(1), Bd_MaxKostenOversluitenVerruimdeNorm)
        Else
            ' For other financing codes the income-based maximum is simply cut to the cost limit.
            If Bd_MaxHypotheekVoorstel(1) > Bd_MaxKosten Then Bd_MaxHypotheekVoorstel(1) = Bd_MaxKosten
        End If
        ' The stored proposal is the lower of the income-based and value-based maxima.
        _Bd_MaxHypotheekVoorstel = Min(Bd_MaxHypotheekVoorstel(1), Bd_MaxHypotheekVoorstel(2))

        ' Compared only with the income-based maximum here; the value-based one was checked above.
        If Round(Bd_HypotheekOpPand) > Bd_MaxHypotheekVoorstel(1) Then
            AddMelding("- Maximale hypotheek € " & Bd_MaxHypotheekVoorstel(1).ToString("#,#0") & ";", om_Melding)
        End If

        '-------------------------------------------------------------------------------
        'CHECK TOEGESTANE MAANDLAST, INDICATIE MEER LENEN EN BOX 3
        '-------------------------------------------------------------------------------
        Dim Mld_Ruimte As String = ""
        ' The called check fills Mld_Ruimte only when some month is short.
        If Not Check_RuimteToegestaneMaandlast(Mld_Ruimte) Then AddMelding(Mld_Ruimte, om_Melding)

        ' Rounded first, so -0.40 becomes 0 and passes.
        If Round(_Bd_IndicatieMeerLenen) < 0 Then
            AddMelding("- De indicatie meer/minder lenen is € " & _Bd_IndicatieMeerLenen.ToString("#,#0") & ",-. Deze mag niet negatief (tekort) zijn;", om_Melding)
        End If

        If _Bd_LeningBox3 > _Bd_MaxHypotheekBox3 Then
            AddMelding("- Het box 3 deel van de lening overschrijdt de maximale hypotheek in box 3 € " & _Bd_MaxHypotheekBox3.ToString("#,#0") & ",-;", om_Melding)
        End If

        If _Bd_InTeLossenKredietenBox3 > 0 Then
            AddMelding("- Het meefinancieren van een consumptief krediet is niet toegestaan in de lening met Nationale Hypotheek Garantie;", om_Melding)
        End If

        '-------------------------------------------------------------------------------
        'EXTRA AFLOSSING
        '-------------------------------------------------------------------------------
        Bd_ExtraAflossingJr0 = 0
        For Each El_Leningdeel In Nd_Leningdeel
            ' The XPath takes the first bd_extraaflossing child with attribute jr="0" per part.
            ' Val yields 0 for non-numeric text.
            El_ExtraAflossing = CType(El_Leningdeel.SelectSingleNode("extraaflossing/bd_extraaflossing[@jr=""0""]"), Xml.XmlElement)
            If El_ExtraAflossing IsNot Nothing Then Bd_ExtraAflossingJr0 += Val(El_ExtraAflossing.InnerText)
        Next

        If _Bd_Extra_Aflossing > 0 Then
            In_ExtraAflossing = False
            For Each El_Leningdeel In Nd_Leningdeel
                ' The requirement is met if any one part runs off within the required years and is
                ' at least the required amount. Example: 20,000 in 5 years is met by a part with
                ' an_mnd 60 and bd 25,000.
                In_ExtraAflossing = In_ExtraAflossing Or (Read_NodeAsInteger(El_Leningdeel, "an_mnd") / 12 <= _Jr_Extra_Aflossing And Read_NodeAsDouble(El_Leningdeel, "bd") >= _Bd_Extra_Aflossing)
            Next

            Bd_ExtraAflossingTot = 0
            For Each El_Leningdeel In Nd_Leningdeel
                El_ExtraAflossing = CType(El_Leningdeel.SelectSingleNode("extraaflossing"), Xml.XmlElement)
                If El_ExtraAflossing IsNot Nothing Then
                    Nd_ExtraAflossling = El_ExtraAflossing.SelectNodes("bd_extraaflossing")
                    ' Entries are summed in document order up to and including the one for the
                    ' required year. Exit For leaves only this inner loop; with no such entry, all
                    ' entries of the part are summed.
                    For Each El_ExtraAflossing2 In Nd_ExtraAflossling
                        Bd_ExtraAflossingTot += Val(El_ExtraAflossing2.InnerText)
                        If Val(El_ExtraAflossing2.GetAttribute("jr")) = _Jr_Extra_Aflossing Then Exit For
                    Next
                End If
            Next

            ' Reported only when neither a short-running part nor the summed extra repayments
            ' satisfy the requirement.
            If Not In_ExtraAflossing And Bd_ExtraAflossingTot < _Bd_Extra_Aflossing Then
                AddMelding("- Minimale extra aflossing € " & _Bd_Extra_Aflossing.ToString("#,##0") & " in maximaal " & _Jr_Extra_Aflossing & " jaar;", om_Melding)
            End If
        End If

        '-------------------------------------------------------------------------------
        'CHECK MARKTWAARDE
        '-------------------------------------------------------------------------------
        If _Cd_Financiering = ENUM_TypeFinanciering.E_tfAankoopNieuwbouw Then
            ' This local variable hides the member Bd_Marktwaarde that CheckAflossingsvrijNormen
            ' reads; only Me.Bd_Marktwaarde reaches the member.
            Bd_Marktwaarde = CalcBd_Marktwaarde()
        Else
            Bd_Marktwaarde = IIf(_Bd_VovNa = 0, _Bd_Vov, _Bd_VovNa)
        End If

        '-----------------------------------------------------------------------------
        ' PARAMETERS
        '-----------------------------------------------------------------------------
        Bd_WaardeOpbouw = Bd_HypotheekOpPand - 0.8 * Bd_Marktwaarde
        ' The value build-up needed above 80% of market value, never negative. Example: 300,000 on
        ' 320,000 gives 300,000 minus 256,000, which is 44,000.
        If Bd_WaardeOpbouw < 0 Then Bd_WaardeOpbouw = 0

        Nd_Aanvragers = _AdviesElement.SelectNodes("aanvrager")

        If _Tarieven.GetNormjaar() < 2018 Then
            '-------------------------------------------------------------------------------
            ' MINIMUM TE VERZEKEREN RISKAP NA VERPANDE WAARDEN
            '-------------------------------------------------------------------------------
            Bd_RiskapNaDekkingen = 0
            An_Routenr = 1
            For Each Obj_Aanvrager As Object In Nd_Aanvragers
                For An_Cyclus As Short = 1 To _LooptijdJr
                    ' The need in each year is the build-up less that year's pledged value, the
                    ' repayment up to the previous year and the year-0 extra repayments.
                    Bd_RiskapNaDekkingen = Round(Bd_WaardeOpbouw - _Bd_Waardeopbouw(An_Cyclus) - _Bd_Afgelost(An_Cyclus - 1) - Bd_ExtraAflossingJr0)
                    ' Applicants without income are skipped. Exit For stops at the first failing
                    ' year, so each applicant gets at most one line.
                    If Fetch_Bd_Inkomen(An_Routenr, 1, False) > 0 And Bd_RiskapNaDekkingen > Round(_Bd_RisKap(An_Routenr, An_Cyclus)) Then
                        AddMelding("- Het minimaal te verzekeren risicokapitaal voor aanvrager " _
                        & An_Routenr & " bedraagt € " & Bd_RiskapNaDekkingen.ToString("#,##0") _
                        & " (jaar " & An_Cyclus _
                        & "). Hierbij is rekening gehouden met de waarde van de verpande dekking(en);", om_Melding)
                        Exit For
                    End If
                Next
                An_Routenr += 1
            Next
        End If


        '-----------------------------------------------------------------------------
        'VERGOEDING EX-PARTNER
        '-----------------------------------------------------------------------------
        If _Bd_VergoedingPartner > 0 And _Bd_VergoedingPartner + _Bd_Koopsom > Bd_Marktwaarde Then
            AddMelding("- De som van de af te lossen leningen en de vergoeding ex-partner mag niet meer bedragen dan de marktwaarde (€ " & Me.Bd_Marktwaarde.ToString("#,#0") & ",-);", om_Melding)
        End If


        '-----------------------------------------------------------------------------
        'MAXIMUM BRUTO INKOMEN INGEVAL SRR
        '-----------------------------------------------------------------------------
        If _In_StartersRenteregeling Then
            ' Each applicant above the SRR income ceiling adds the same line.
            For An_Routenr = 1 To _An_Aanvragers
                If Round(Fetch_Bd_Inkomen(An_Routenr, 1, False)) > _Tarieven.Nhg.Bd_MaxInkomenSRR Then
                    AddMelding("- Het maximum bruto inkomen met een SRR is € " & _Tarieven.Nhg.Bd_MaxInkomenSRR.ToString("#,#0") & ",-;", om_Melding)
                End If
            Next
        End If

        'GEEN BEZWAREN?
        Geldig = (om_Melding = "")

        ' TIJDELIJK DIENSTVERBAND EN INKOMENSVORMEN PER AANVRAGER
        An_Routenr = 1
        ' The result was fixed just above. The lines added from here to the end are reported, but
        ' do not change the returned value.
        For Each El_Aanvrager In Nd_Aanvragers
            In_Tijdelijk_Dienstverband(An_Routenr) = Read_NodeAsBoolean(El_Aanvrager, "in_tijdelijkdienstverband")
            ' Eigengeld becomes True when any applicant has business profit or other-work income.
            Eigengeld = Eigengeld Or _In_Inkomensvorm(An_Routenr, ENUM_InkomensvormType.E_ivWinstUitOnderneming, 0) Or _In_Inkomensvorm(An_Routenr, ENUM_InkomensvormType.E_ivOverigeWerkzaamheden, 0)
            An_Routenr += 1
        Next

        If In_Tijdelijk_Dienstverband(1) Or In_Tijdelijk_Dienstverband(2) Then
            AddMelding("- Bij een tijdelijk dienstverband zonder intentieverklaring dient een werkgeversverklaring te worden overlegd waaruit blijkt dat inkomen wordt genoten uit een (flexibele) arbeidsrelatie;", om_Melding)
        End If

        If _Bd_Starterslening > 0 Then
            AddMelding("- De maximale hypotheek is inclusief de Starterslening (" & _Bd_Starterslening.ToString("#,#0") & ",-);", om_Melding)
        End If

        'SPC: Zelfstandig toetsinkomen (3 jaar -> 1 jaar -> laatste boekjaar) 
        If (_GhfToetsInfo.Cd_GemiddeldResultaat = ENUM_GemiddeldResultaat.E_gr3xJaar1_2xJaar2_1xJaar3_div6 _
            Or _GhfToetsInfo.Cd_GemiddeldResultaat = ENUM_GemiddeldResultaat.E_gr3xJaar1_2xJaar2_1xJaar3_div6_90pc) And Eigengeld _
            And _In_Ghf Then
            ' The 3-2-1 notice is shown only for GHF and not for lender WF.
            If _Cd_Geldgever <> "WF" Then
                AddMelding("- Voor de bepaling van het zelfstandig toetsinkomen is de 3-2-1 methode gehanteerd;", om_Melding)
            End If
        End If

' Early exits land here with Geldig still False.
CheckAcceptatienormenExit:
        Return Geldig
    End Function

    '-------------------------------------------------------------------------------
    ' CHECK RUIMTETOEGESTANEMAANDLAST
    '-------------------------------------------------------------------------------
    Public Function Check_RuimteToegestaneMaandlast(ByRef om_Melding As String) As Boolean _
    Implements INhg.Check_RuimteToegestaneMaandlast
        ' True unless some month shows a shortage. om_Melding is only written on failure.
        Dim Geldig As Boolean = True
        ' Every month of the test term is scanned, and the first shortage stops the loop.
        For Maand As Short = 1 To _LooptijdJrToets * 12
            ' Rounded to cents first, so -0.004 counts as 0 and is not a shortage.
            If Math.Round(_Bd_RuimteToegestaneMaandlast(Maand), 2) < 0 Then
                ' The amount is negated so the shortage reads as positive. Example: -12.35 is
                ' reported as 12.35, written with the current culture's separators.
                om_Melding = "- In maand " & Maand & " bestaat een tekort van € " & CStr(-(CDbl(_Bd_RuimteToegestaneMaandlast(Maand).ToString("#,#0.00")))) & " ten opzichte van de toegestane maandlast;"
                Geldig = False
                Exit For
            End If
        Next
        Return Geldig
    End Function

    ''' <summary>
    ''' The months over which CalcMaandlastRestschuld spreads the residual debt: the term of the
    ''' residual-debt part, or 180 in a quick test that gives none. Without residual debt, 0.
    ''' </summary>
    Public Function CalcAn_Restschuld(Optional ByVal In_Ghf As Boolean = False) As Integer Implements INhg.CalcAn_Restschuld
        ' Zero or negative residual debt gives 0 before the term is consulted.
        If _Bd_Restschuld <= 0 Then Return 0
        ' IIf evaluates both arguments; the 180 months apply only when no residual-debt term is
        ' known and the quick test is active.
        Return IIf(_An_RestschuldMnd = 0 And _In_Sneltoets, 180, _An_RestschuldMnd)
    End Function

End Class
