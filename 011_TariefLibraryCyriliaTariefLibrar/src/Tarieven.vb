' Holds a large set of rate, threshold and percentage parameters as private fields and arrays of
' structures, and exposes them to COM clients through ITarieven. The two methods shown only read
' this state and never write it. GetArbeidskorting looks up an income band in _Arbeidskorting and
' turns it into a rounded credit amount. Get_Pc_MaxAftrek derives a yearly maximum percentage from
' the phase-out fields. The arrays stay Nothing until assigned, so they must be filled before
' these methods are called.
Imports System.Data.OleDb
Imports System.Math
Imports System.Runtime.InteropServices
Imports TariefLibrary.Cyrilia.SDK
<ClassInterface(ClassInterfaceType.None), ComVisible(True)> _
Partial Public Class Tarieven
    Implements ITarieven
    ''' <summary>
    ''' These three helper objects are created with each Tarieven instance, so they exist even
    ''' before any array field below is assigned.
    ''' </summary>
    Dim _NhgTarieven As New NhgTarieven
    Dim _GhfTarieven As New GhfTarieven
    Dim _Jaarruimte As New Jaarruimte

    ''' <summary>
    ''' Declared without a size, each of these arrays is Nothing until an array is assigned to it;
    ''' LBound or UBound on one of them before then throws.
    ''' </summary>
    Dim _Portfolio() As PortfolioStructure
    Dim _Horizon() As HorizonStructure
    Dim _Belastingschijf() As BelastingschijfStructure
    Dim _BelastingschijfBox2() As BelastingschijfStructure

    Dim _Tariefgroep() As TariefgroepStructure
    Dim _Reiskosten() As ReiskostenStructure
    Dim _OuderenToeslag() As OuderenToeslagStructure
    Dim _Huurwaarde() As HuurwaardeStructure
    Dim _Courtage() As CourtageStructure
    Dim _Taxatie() As TaxatieStructure
    Dim _Notarisakte() As NotarisakteStructure
    Dim _FondsRendement() As FondsStructure
    Dim _Kinderbijslag() As KinderBijslagStructure
    Dim _ZelfstandigenAftrek() As ZelfstandigenAftrekStructure
    Dim _MeewerkAftrek() As MeewerkAftrekStructure
    Dim _OverdrachtErfpacht() As OverdrachtErfpachtStructure
    ''' <summary>
    ''' Bands read by GetArbeidskorting: each carries an AOW flag, an income range (lower bound
    ''' exclusive, upper inclusive), a base amount, a percentage and an offset amount.
    ''' </summary>
    Dim _Arbeidskorting() As ArbeidskortingStructure

    'Klasse variablen
    Dim _Jr_Fiscaal As Integer
    Dim _An_SVW_Dagen As Integer
    Dim _Bd_AOW_Gehuwd As Double
    Dim _Bd_AOW_Ongehuwd As Double
    Dim _Bd_AOW_OngehuwdKind As Double
    Dim _Pc_AOW_Toeslag As Single
    Dim _Dt_AOW_Toeslag As Date
    Dim _Bd_AOW_KortingGrens As Double
    Dim _Bd_Anw As Double
    Dim _Bd_AnwKind As Double
    Dim _Bd_Anw_Wezen As Double

    Dim _Pc_Wia As Single
    Dim _Bd_MinimumLoon As Double
    Dim _Pc_WW_Werkgever As Single
    Dim _Pc_WW_Werknemer As Single
    Dim _Bd_WW_MaxDagInkomen As Double
    Dim _Bd_WW_DagFranchise As Double
    Dim _Pc_ZFW_Werkgever As Single
    Dim _Pc_ZFW_Werknemer As Single
    Dim _Bd_ZFW_Nominaal As Double
    Dim _Pc_Overheveling As Single
    Dim _Bd_OverhevelingMaxInk As Double

    Dim _Pc_Arbeidskosten As Single
    Dim _Bd_ArbeidskostenMin As Double
    Dim _Bd_ArbeidskostenMax As Double
    Dim _Bd_ArbeidskostenInAktief As Double
    Dim _Bd_OuderenAftrek_Loongrens As Double
    ''' <summary>
    ''' Bound 1 gives two elements, indices 0 and 1.
    ''' </summary>
    Dim _Bd_OuderenAftrek(1) As Double
    ''' <summary>
    ''' Also two elements, indices 0 and 1.
    ''' </summary>
    Dim _Bd_AanvOuderenAftrek(1) As Double
    Dim _Bd_MaxAftrek_Consumtief As Double
    Dim _Bd_MaxAftrek_Lijfrente As Double
    Dim _Bd_MaxPremieSpaar As Double
    Dim _Bd_MaxSpaarloon As Double
    Dim _Pc_VB As Single
    Dim _Bd_VB_Franchise_Ongehuwd As Double
    Dim _Bd_VB_Franchise_Gehuwd As Double
    Dim _Pc_BtwHoog As Single
    Dim _Pc_BtwLaag As Single
    Dim _Pc_Overdrachtsbelasting As Single
    Dim _Pc_OverdrachtsbelastingStarters As Single
    Dim _Pc_OverdrachtsbelastingBeleggers As Single
    Dim _Bd_KadastraalRechtMet As Double
    Dim _Bd_KadastraalRechtZonder As Double
    Dim _Bd_GeheelPerceel As Double
    Dim _Bd_GedeeldPerceel As Double
    Dim _Bd_Registratierecht As Double
    Dim _Pc_KortingHypAkte As Single
    Dim _Bd_AOW_Franchise_Gehuwd As Double
    Dim _Bd_AOW_Franchise_Ongehuwd As Double
    Dim _Pc_ForDotatie As Single
    Dim _Bd_ForDotatieMax As Double
    Dim _Bd_ZFW_MaxGrondslag As Double
    Dim _Pc_MaxLevensloop As Single
    Dim _Lft_LevensloopUitzonderingVan As Integer
    Dim _Lft_LevensloopUitzonderingTot As Integer
    Dim _Dt_LevensloopPeildatum As Date
    Dim _Pc_StaatsRente As Single
    Dim _Bd_ModaalInkomen As Double
    Dim _Bd_JRU_Franchise As Double
    Dim _Bd_JRU_MaxPremiegrondslag As Double
    Dim _Pc_WGA_2Mnd As Single
    Dim _Pc_WGA_Na2Mnd As Single

    Dim _Pc_ProvisieStarterslening As Single
    Dim _Pc_MkbWinstvrijstelling As Single
    Dim _Bd_AOW_GehuwdVakantieToeslag As Double
    Dim _Bd_AOW_OngehuwdVakantieToeslag As Double
    Dim _Bd_AOW_OngehuwdKindVakantieToeslag As Double
    Dim _Bd_AOW_Franchise_Gehuwd_Eindloon As Double
    Dim _Bd_AOW_Franchise_Ongehuwd_Eindloon As Double
    Dim _Bd_OverdrachtsbelastingStartersVrijstelling As Double
    Dim _Bd_Basiskorting As Double
    Dim _Bd_BasisKortingNa65 As Double
    Dim _Dt_BasiskortingAfbouw As Date
    Dim _An_BasiskortingAfbouw As Integer
    Dim _Dt_BasiskortingAfbouwVanaf As Date
    Dim _Dt_BasiskortingAfbouwPeil As Date
    Dim _Dt_BasiskortingAfbouwKind As Date
    Dim _Bd_BasiskortingInkAfbouwVanaf As Double
    Dim _Bd_BasiskortingInkAfbouwMax As Double
    Dim _Pc_BasiskortingInkAfbouw As Single
    Dim _Bd_BasiskortingInkAfbouwVanafNa65 As Double
    Dim _Bd_BasiskortingInkAfbouwMaxNa65 As Double
    Dim _Pc_BasiskortingInkAfbouwNa65 As Single
    Dim _Bd_Arbeidskorting As Double
    Dim _Bd_Arbeidskorting57_59 As Double
    Dim _Bd_Arbeidskorting60_61 As Double
    Dim _Bd_Arbeidskorting62_64 As Double
    Dim _Bd_ArbeidskortingNa65 As Double
    Dim _Pc_ArbeidsKortingLaag As Single
    Dim _Pc_ArbeidskortingLaagNa65 As Single
    Dim _Pc_ArbeidsKortingHoog As Single
    Dim _Pc_ArbeidsKortingHoog57_59 As Single
    Dim _Pc_ArbeidsKortingHoog60_61 As Single
    Dim _Pc_ArbeidsKortingHoog62_64 As Single

    Dim _Pc_ArbeidsKortingHoogNa65 As Single
    Dim _Bd_MaxArbeidsKortingLaag As Double
    Dim _Bd_ArbeidskortingGrens As Double
    Dim _Pc_ArbeidskortingGrens As Single
    Dim _Bd_ArbeidskortingMaxMindering As Double
    Dim _Pc_ArbeidskortingGrensNa65 As Single
    Dim _Bd_ArbeidskortingMaxMinderingNa65 As Double
    Dim _Bd_MinInkomen As Double
    Dim _Bd_KinderKorting As Double
    Dim _Bd_KinderKortingNa65 As Double
    Dim _Bd_MaxInkomenKinderKorting As Double
    Dim _Bd_CombinatieKorting As Double
    Dim _Bd_CombinatieKortingNa65 As Double
    Dim _Bd_MinInkomenCombinatieKorting As Double
    Dim _Bd_AanvCombinatieKorting As Double
    Dim _Bd_AanvCombinatieKortingNa65 As Double
    Dim _Bd_AanvCombinatieKortingMax As Double
    Dim _Bd_AanvCombinatieKortingMaxNa65 As Double
    Dim _Pc_AanvCombinatieKorting As Single
    Dim _Pc_AanvCombinatieKortingNa65 As Single
    Dim _Bd_OuderKorting As Double
    Dim _Bd_OuderKortingNa65 As Double
    Dim _Bd_AanvOuderKorting As Double
    Dim _Bd_AanvOuderKortingNa65 As Double
    Dim _Pc_AanvOuderKorting As Single
    Dim _Pc_AanvOuderKortingNa65 As Single
    Dim _Bd_OuderenKorting As Double
    Dim _Bd_MaxInkomenOuderenKorting As Double
    Dim _Pc_AfbouwOuderenKorting As Single
    Dim _Pc_MaxKinderKorting As Single
    Dim _Pc_MaxKinderKortingNa65 As Single
    Dim _Bd_LaagInkomenKinderKorting As Double
    Dim _Bd_AlleenstaandeOuderenKorting As Double
    Dim _Bd_KinderToeslag_Box1 As Double
    Dim _Pc_KinderToeslag_Box1 As Single
    Dim _Bd_KindBudgetGrens As Double
    Dim _Pc_KindBudgetGrens As Single
    Dim _Bd_KindBudget1Kind As Double
    Dim _Bd_KindBudget2Kind As Double
    Dim _Bd_KindBudget3Kind As Double
    Dim _Bd_KindBudget4Kind As Double
    Dim _Bd_KindBudget5Kind As Double
    Dim _Bd_KindBudget6Kind As Double
    Dim _Bd_KindBudget1215 As Double
    Dim _Bd_KindBudget1617 As Double
    Dim _Bd_KindBudgetOuderkop As Double
    Dim _Bd_DoorwerkDrempel As Double
    Dim _Bd_DoorwerkMax As Double
    Dim _Pc_Doorwerk62 As Single
    Dim _Pc_Doorwerk63 As Single
    Dim _Pc_Doorwerk64 As Single
    Dim _Pc_Doorwerk65 As Single
    Dim _Pc_Doorwerk66 As Single
    Dim _Pc_Doorwerk67 As Single
    Dim _Bd_VrijstellingKapitaalBox1 As Double
    Dim _Bd_VrijstellingKapitaal_15jaar As Double
    Dim _Bd_Drempel As Double
    Dim _Bd_AlgemeneVermogensvrijeVoet As Double
    Dim _Bd_KinderToeslag As Double
    Dim _Bd_MaxGrondslag As Double
    Dim _Bd_VrijstellingKapitaalBox3 As Double
    Dim _Pc_Belastingheffing As Single
    Dim _Pc_ForfaitairRendementSpaar As Single
    Dim _Pc_ForfaitairRendementBelegging As Single
    Dim _Pc_ForfaitairRendementSchulden As Single
    Dim _Bd_SchenkingsVrijstelling As Double
    Dim _Bd_Kosten_Fortuin As Double
    Dim _Bd_Kosten_Fortuin_Personeel As Double
    Dim _Bd_Min_HLV_Maand As Double
    Dim _Bd_Max_HLV_Maand As Double
    Dim _Bd_Kosten_Overbrugging As Double
    Dim _Bd_Max_Provisie As Double
    Dim _Bd_Min_Verzekerd_Bedrag As Double
    Dim _Bd_Kosten_ExtraRuimte_Laag As Double
    Dim _Bd_Kosten_ExtraRuimte_Hoog As Double
    Dim _Bd_Min_Limiet_ExtraRuimte As Double
    Dim _Bd_Omslagpunt_ExtraRuimte As Double
    Dim _Bd_Max_Premie_GemengdeVerzekering As Double
    Dim _Bd_Min_Doelvermogen_PVP As Double
    Dim _Bd_Min_Poliskosten As Double
    Dim _Bd_Max_Poliskosten As Double
    Dim _Bd_Poliskosten_Spaar1Leven As Double
    Dim _Bd_Poliskosten_Spaar2Leven As Double
    Dim _Bd_Max_VoorlopigeUitkering As Double
    Dim _Bd_Max_VoorlopigeDekking As Double
    Dim _Bd_Max_VoorlopigOverlijdensRisico As Double
    Dim _Bd_Min_Artsenkeuring As Double
    Dim _Bd_Max_Artsenkeuring As Double
    Dim _Bd_Min_Internistenkeuring As Double
    Dim _Bd_Max_Internistenkeuring As Double
    Dim _Bd_Min_InternistenUitgebreid As Double
    Dim _Bd_Aidskeuring As Double
    Dim _Bd_VerzekerdBedragOpstal As Double
    Dim _Bd_Min_EigenRisico As Double
    Dim _Bd_Max_EigenRisico As Double
    Dim _Bd_EenheidDekking As String
    Dim _Bd_LaagPremie_Hout As Double
    Dim _Bd_LaagPremie_Beton As Double
    Dim _Bd_LaagPremie_Nieuwbouw As Double
    Dim _Bd_HoogPremie_Hout As Double
    Dim _Bd_HoogPremie_Beton As Double
    Dim _Bd_HoogPremie_Nieuwbouw As Double
    Dim _Bd_Max_MeeFinancieren_HLV As Double
    Dim _Bd_Min_PremiePVP As Double
    Dim _Bd_PremieOpslagPVP As Double
    Dim _Cd_Valuta As Integer
    Dim _Bd_KoopsubsidieMaxVermogen As Double
    Dim _Bd_KoopsubsidieMaxKoopsom As Double
    Dim _Bd_KoopsubsidieMaxHypotheek As Double
    Dim _Pc_Fisc65Boven As Single
    Dim _Pc_Fisc65Onder As Single
    Dim _Pc_FiscBoven As Single
    Dim _Pc_FiscOnder As Single
    Dim _Bd_FiscEffectGrens As Double

    Dim _Cd_Versie As String
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on it do not fail before
    ''' it is set.
    ''' </summary>
    Dim _Om_Connectionstring As String = ""

    Dim _Chf_Factor() As ChfFactorStructure

    ''' <summary>
    ''' These fields get explicit zero starting values, while the two arrays among them remain
    ''' Nothing until assigned.
    ''' </summary>
    Dim _Bd_OuderenKortingMaxInkomen As Double = 0
    Dim _Bd_Werkbonus As Double = 0
    Dim _An_SVW_DagenUitkering As Integer = 0
    Dim _Bd_WerkbonusGrens() As Double
    Dim _Pc_WerkbonusGrens() As Single
    Dim _An_Loondienstvak_Dagen As Integer = 0

    Dim _Arrangementen() As ArrangementStructure
    ''' <summary>
    ''' This group, from _Jr_AfbouwHypRenteAftrek to _Jr_AfbouwEinde, drives Get_Pc_MaxAftrek: a
    ''' start year, a per-year step, starting and floor percentages, an optional accelerated start
    ''' year with its own step, and an end year.
    ''' </summary>
    Dim _Jr_AfbouwHypRenteAftrek As Integer
    Dim _Pc_AfbouwHypRenteAftrek As Single
    Dim _Pc_AfbouwHypRenteAftrekTot As Single
    Dim _Pc_AfbouwHypRenteAftrekVanaf As Single
    Dim _Jr_AfbouwNihilSchuldAftrek As Integer
    Dim _Pc_AfbouwNihilSchuldAftrek As Single
    Dim _Jr_AfbouwVersneldHypRenteAftrek As Integer
    Dim _Pc_AfbouwVersneldHypRenteAftrek As Single
    Dim _Jr_AfbouwEinde As Integer
    Dim _Jr_Norm As Integer
    ''' <summary>
    ''' Byte limits this value to 0 through 255.
    ''' </summary>
    Dim _Mnd_Norm As Byte
    Dim _Pc_MaandlastStudielening15jr As Single
    Dim _Pc_MaandlastStudielening35jr As Single
    Dim _Pc_EindloonOpbouwMax As Single
    Dim _Pc_MiddelloonOpbouwMax As Single
    Dim _Kredietnormen() As Kredietnorm

    ''' <summary>
    ''' Returns the credit from the first band whose AOW flag and income range match, as Bd_Basis
    ''' plus Pc_Korting percent of (income minus Bd_Afslag), rounded to whole units. If no band
    ''' matches, the loop ends without a Return and the function yields the Double default 0.
    ''' Example: Bd_Basis 100, Pc_Korting 2.5, Bd_Afslag 10000 and income 20000 give 100 + 0.025 *
    ''' 10000 = 350.
    ''' </summary>
    Function GetArbeidskorting(ByVal Bd_Inkomen As Double, ByVal In_Aow As Boolean) As Double Implements ITarieven.GetArbeidskorting
        For i As Integer = LBound(_Arbeidskorting) To UBound(_Arbeidskorting)
            With _Arbeidskorting(i)
                ' The lower bound is exclusive, so an income exactly equal to Bd_InkomenVan falls
                ' into the band that ends there, not this one. All three conditions are checked
                ' with And, which does not short-circuit.
                If In_Aow = .In_Aow And Bd_Inkomen > .Bd_InkomenVan And Bd_Inkomen <= .Bd_InkomenTot Then
                    ' Math.Round with no mode rounds halves to even, so 350.5 becomes 350 and
                    ' 351.5 becomes 352.
                    Return (Round(.Bd_Basis + (.Pc_Korting / 100 * (Bd_Inkomen - .Bd_Afslag)), 0))
                End If
            End With
        Next
    End Function

    ''' <summary>
    ''' Works in three regimes. Before the start year the starting percentage is returned. From the
    ''' end year on, the floor percentage is returned. In between, a per-year reduction is
    ''' subtracted from the starting percentage, counting the start year itself as the first step.
    ''' </summary>
    Function Get_Pc_MaxAftrek(ByVal Jaar As Integer) As Single Implements ITarieven.Get_Pc_MaxAftrek
        ' This initial value is only used in the middle branch, where it is always overwritten.
        Dim Pc_MaxAftrek As Single = 0
        ' This test comes before the end-year test, so a year below the start year returns the
        ' starting percentage even when the end year is set lower.
        If Jaar < _Jr_AfbouwHypRenteAftrek Then
            Return _Pc_AfbouwHypRenteAftrekVanaf
        ElseIf Jaar >= _Jr_AfbouwEinde Then
            Return _Pc_AfbouwHypRenteAftrekTot
        Else
            Dim Pc_a As Single
            Dim Tj_old As Integer
            ' The accelerated schedule applies only when its year and step are both positive and
            ' the requested year has reached that year; otherwise the plain linear schedule is
            ' used.
            If _Jr_AfbouwVersneldHypRenteAftrek > 0 And _Pc_AfbouwVersneldHypRenteAftrek > 0 And Jaar >= _Jr_AfbouwVersneldHypRenteAftrek Then
                ' Counts the normal-rate years before acceleration. There is no +1 here, so the
                ' accelerated year itself is charged at the accelerated step.
                Tj_old = _Jr_AfbouwVersneldHypRenteAftrek - _Jr_AfbouwHypRenteAftrek
                Pc_a = Tj_old * _Pc_AfbouwHypRenteAftrek
                ' Counts the accelerated years inclusively. Example: start 2014, accelerated year
                ' 2020, normal step 0.5 and accelerated step 3 give, for 2020, Tj_old 6 with 3.0
                ' plus Tj_new 1 with 3.0, a total reduction of 6.0.
                Dim Tj_new As Integer = Max(Jaar - _Jr_AfbouwVersneldHypRenteAftrek + 1, 0)
                Dim Pc_b As Single = Tj_new * _Pc_AfbouwVersneldHypRenteAftrek
                Pc_MaxAftrek = Pc_a + Pc_b
            Else
                ' Years since the start, inclusive. Example: start 2014, step 0.5, year 2016 give
                ' Tj 3 and a reduction of 1.5. This branch is only reached with Jaar at or after
                ' the start year, so Tj is at least 1.
                Dim Tj As Integer = Max(Jaar - _Jr_AfbouwHypRenteAftrek + 1, 0)
                Pc_MaxAftrek = Tj * _Pc_AfbouwHypRenteAftrek
            End If
            ' The floor percentage bounds the result from below. Example: starting value 52 minus
            ' reduction 1.5 gives 50.5, kept if the floor is 38, while a reduction of 20 would
            ' give 38. If the floor exceeds the starting value, the floor is returned.
            Pc_MaxAftrek = Max(_Pc_AfbouwHypRenteAftrekVanaf - Pc_MaxAftrek, _Pc_AfbouwHypRenteAftrekTot)
            Return Pc_MaxAftrek

        End If

    End Function

End Class
