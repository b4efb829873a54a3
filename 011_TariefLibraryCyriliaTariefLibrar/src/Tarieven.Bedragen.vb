' Turns incomes, profits, property values, mortgage and purchase sums into tax, fee, deduction and
' allowance amounts by reading the rate fields and lookup arrays of Tarieven, and exposes many of
' those fields unchanged through ITarieven. Most lookups scan a table from its upper bound
' downward and take the first row whose lower threshold the input meets, then apply a percentage,
' fixed sum, cap or floor and round the outcome. Several code-based lookups take 1-based codes,
' subtract one and return 0 or an empty string for a code outside the array. Members only read
' fields and change no shared state, so call order does not matter; the leasehold calculation also
' reads the current year from the system clock.
Option Explicit On 

Partial Public Class Tarieven


#Region "ZEER ALGEMENE FUNCTIES"
    ''' <summary>
    ''' Takes the configured percentage of the profit and caps it at _Bd_ForDotatieMax before
    ''' Math.Round. Example: a profit of 40000 at 10 percent gives 4000, and with a cap of 3000 the
    ''' result is 3000. A negative profit gives a negative amount because nothing floors it.
    ''' </summary>
    ReadOnly Property Bd_ForDotatie(ByVal bd_Winst As Double) As Double Implements ITarieven.Bd_ForDotatie
        Get
            Return Math.Round(IIf(bd_Winst * _Pc_ForDotatie / 100 > _Bd_ForDotatieMax, _Bd_ForDotatieMax, bd_Winst * _Pc_ForDotatie / 100))
        End Get
    End Property


    ''' <summary>
    ''' Returns 0 unless in_65Jaar is set. Otherwise income strictly below
    ''' _Bd_OuderenAftrek_Loongrens gets element 0 and income equal to or above it gets element 1,
    ''' so the limit itself belongs to the higher band.
    ''' </summary>
    ReadOnly Property Bd_OuderenAftrek(ByVal bd_Inkomen As Double, ByVal in_65Jaar As Boolean) As Double Implements ITarieven.Bd_OuderenAftrek
        Get
            If in_65Jaar Then
                If bd_Inkomen < _Bd_OuderenAftrek_Loongrens Then
                    Return _Bd_OuderenAftrek(0)
                Else
                    Return _Bd_OuderenAftrek(1)
                End If
            Else
                Return 0
            End If
        End Get
    End Property
#End Region

#Region "ZEER SPECIFIEKE FUNCTIES"
    ''' <summary>
    ''' Prices the act with the first _Notarisakte row, scanning down from the upper bound, whose
    ''' Bd_VanAf the mortgage meets; this is the highest bracket only when rows are stored in
    ''' ascending Bd_VanAf order. A mortgage of zero or less skips the loop and returns 0. The
    ''' function-name variable doubles as the loop flag: once it holds a nonzero amount the While
    ''' condition ends the scan.
    ''' </summary>
    ReadOnly Property Bd_Hypotheekakte(ByVal bd_Hypotheek As Double, ByVal in_MetTransportakte As Boolean) As Double Implements ITarieven.Bd_Hypotheekakte
        Get

            Dim index As Integer

            index = UBound(_Notarisakte)
            Bd_Hypotheekakte = 0

            Do While index >= LBound(_Notarisakte) And Bd_Hypotheekakte = 0 And bd_Hypotheek > 0

                If bd_Hypotheek >= _Notarisakte(index).Bd_VanAf Then
                    ' A positive Bd_Max on the row replaces Bd_Min as the base fee; a row whose
                    ' Bd_Max is zero or less keeps Bd_Min.
                    Bd_Hypotheekakte = _Notarisakte(index).Bd_Min

                    If _Notarisakte(index).Bd_Max > 0 Then
                        Bd_Hypotheekakte = _Notarisakte(index).Bd_Max
                    End If

                    ' The base fee is cut to two thirds first, and the discount for a combined
                    ' transport act is taken from that reduced amount. Example: a base of 900
                    ' becomes 600, and a 10 percent discount makes it 540.
                    Bd_Hypotheekakte = Bd_Hypotheekakte * 2 / 3

                    If in_MetTransportakte Then
                        Bd_Hypotheekakte = Bd_Hypotheekakte * (1 - _Pc_KortingHypAkte / 100)
                    End If

                    ' Int floors the value, so a fractional positive fee is raised to the next
                    ' whole unit: 540.4 becomes 541, while an exact 540 stays 540.
                    If Bd_Hypotheekakte <> Int(Bd_Hypotheekakte) Then
                        Bd_Hypotheekakte = Int(Bd_Hypotheekakte) + 1
                    End If

                    ' Cadastral and registration fees are added before VAT, so both are taxed at
                    ' _Pc_BtwHoog together with the notary fee. Example with a 21 percent rate:
                    ' (541 + 50 + 20) × 1.21 = 739.31.
                    Bd_Hypotheekakte = (Bd_Hypotheekakte + _Bd_KadastraalRechtMet + _Bd_Registratierecht) * (1 + _Pc_BtwHoog / 100)

                    ' The row's Bd_Inschrijving is added after VAT and is therefore not taxed;
                    ' adding 0.5 before Math.Round lifts fractional totals, e.g. 739.31 + 100 +
                    ' 0.5 = 839.81 rounds to 840.
                    Bd_Hypotheekakte = Math.Round(Bd_Hypotheekakte + _Notarisakte(index).Bd_Inschrijving + 0.5)

                Else

                    ' Only a row that fails the threshold moves the scan down; once index drops
                    ' below LBound the loop ends and the result stays 0.
                    index -= 1

                End If

            Loop
        End Get
    End Property


    ''' <summary>
    ''' cd_Tariefgroep is 1-based for callers and shifted to the array index here; a code outside
    ''' the array gives 0. The amount is the row's base plus a percentage of income, capped at
    ''' Bd_Max. Example: Bd_Min 100, Pc_Inkomen 1 and income 50000 give 600, and with Bd_Max 400 the
    ''' result is 400.
    ''' </summary>
    ReadOnly Property Bd_Tariefgroep(ByVal cd_Tariefgroep As Integer, ByVal bd_Inkomen As Double) As Double Implements ITarieven.Bd_Tariefgroep
        Get
            cd_Tariefgroep -= 1

            If cd_Tariefgroep >= LBound(_Tariefgroep) And cd_Tariefgroep <= UBound(_Tariefgroep) Then
                Bd_Tariefgroep = Math.Min(_Tariefgroep(cd_Tariefgroep).Bd_Min + bd_Inkomen * _Tariefgroep(cd_Tariefgroep).Pc_Inkomen / 100, _Tariefgroep(cd_Tariefgroep).Bd_Max)
            Else
                Bd_Tariefgroep = 0
            End If
        End Get
    End Property



    ''' <summary>
    ''' Scans _Huurwaarde downward for the first row whose Bd_VanAf the WOZ value strictly exceeds,
    ''' so a value exactly on a threshold falls into the row below, unlike the &gt;= tests elsewhere
    ''' in this class. A WOZ at or below every threshold leaves the result at 0. in_Gevonden, not
    ''' the result value, ends the loop, so a computed amount of 0 still stops the scan.
    ''' </summary>
    ReadOnly Property Bd_Huurwaarde(ByVal bd_WOZ As Double) As Double Implements ITarieven.Bd_Huurwaarde
        Get
            Dim index As Integer
            Dim in_Gevonden As Boolean

            index = UBound(_Huurwaarde)
            Bd_Huurwaarde = 0
            in_Gevonden = False

            Do Until index < LBound(_Huurwaarde) Or in_Gevonden
                If bd_WOZ > _Huurwaarde(index).Bd_VanAf Then
                    ' A positive Bd_Max marks a row priced as a fixed sum plus a percentage of the
                    ' part above Bd_VanAf. Example: Bd_VanAf 100000, Pc 0.5, Bd_Max 300 and WOZ
                    ' 140000 give 40000 × 0.5 / 100 + 300 = 500.
                    If _Huurwaarde(index).Bd_Max > 0 Then 'Ten eerste Vaste som
                        Bd_Huurwaarde = (bd_WOZ - _Huurwaarde(index).Bd_VanAf) * _Huurwaarde(index).Pc / 100 + _Huurwaarde(index).Bd_Max
                    Else 'Ten tweede Evt opslag
                        ' Rows without a positive Bd_Max apply their percentage to the whole WOZ
                        ' value rather than to the excess; e.g. a WOZ of 200000 at 0.6 percent
                        ' gives 1200.
                        Bd_Huurwaarde = bd_WOZ * _Huurwaarde(index).Pc / 100
                    End If

                    in_Gevonden = True
                Else
                    index -= 1
                End If
            Loop
        End Get
    End Property

    ''' <summary>
    ''' Finds the highest-index _MeewerkAftrek row whose hour threshold an_Uren reaches and applies
    ''' its percentage to the profit. Fewer hours than every row leave pc_Aftrek at 0 and the result
    ''' 0. Example: 900 hours against rows at 525 and 875 hours picks the 875 row, and at 2 percent
    ''' a profit of 50000 gives 1000.
    ''' </summary>
    ReadOnly Property Bd_MeewerkAftrek(ByVal an_Uren As Integer, ByVal bd_Winst As Double) As Double Implements ITarieven.Bd_MeewerkAftrek
        Get

            Dim index As Integer
            Dim pc_Aftrek As Single

            index = UBound(_MeewerkAftrek)
            pc_Aftrek = 0

            Do While pc_Aftrek = 0 And index >= LBound(_MeewerkAftrek)

                If an_Uren >= _MeewerkAftrek(index).An_Uren Then
                    pc_Aftrek = _MeewerkAftrek(index).Pc_Aftrek
                    ' Exit Do ends the scan even when the matching row's percentage is 0, which
                    ' the pc_Aftrek = 0 loop test alone would not do.
                    Exit Do
                Else
                    index -= 1

                End If
            Loop

            ' The percentage is held as Single, and the product is rounded with Math.Round.
            Bd_MeewerkAftrek = Math.Round(bd_Winst * pc_Aftrek / 100)
        End Get
    End Property

    ''' <summary>
    ''' Builds a taxable sum for a leasehold and returns pc_Overdrachtsbelasting percent of it. A
    ''' positive buy-off sum is used as is; otherwise the sum is built from the annual canon and,
    ''' for end dates after 1900, depends on the current year read through Now.
    ''' </summary>
    Function GetBd_OverdrachtErfpacht(ByVal bd_Afkoopsom As Double, ByVal bd_Canon As Double, ByVal Dt_Eind As Date, ByVal pc_Overdrachtsbelasting As Single) As Double Implements ITarieven.GetBd_OverdrachtErfpacht

        'Omdat uit het bestand alleen een datum is mee te geven vanaf 1900 wordt bekeken wat het verschil is tussen jaar van eind en nu.
        Dim in_Jaren As Integer

        'Als bekend is wat het totaal bedrag is moet daar overdrachtsbelasting over worden berekend.
        Dim bd_tellerafkoopsom As Double = 0

        in_Jaren = 0

        Dim ParCounter As Integer = 0
        Dim JaarTeller As Integer = 0

        If bd_Afkoopsom > 0 Then
            bd_tellerafkoopsom = bd_Afkoopsom
        Else
            ' An end date in or before 1900 fixes the taxable sum at 17 times the canon without
            ' counting years.
            If Year(Dt_Eind) <= 1900 Then
                bd_tellerafkoopsom = 17 * bd_Canon
            Else
                ' Math.Abs makes an end year in the past count the same as one equally far in the
                ' future; an end year equal to the current year gives 0 years and a sum of 0.
                in_Jaren = Math.Abs(Now.Year - Dt_Eind.Year)

                ParCounter = LBound(_OverdrachtErfpacht)
                JaarTeller = 1

                ' Each year adds the current row's Pc_Factor times the canon; when the year
                ' counter reaches the row's An_Jr_Tot, the next row applies from the following
                ' year. The loop ends when the years or the rows run out, so years beyond the last
                ' row add nothing. Example: rows (factor 1 up to year 2) and (factor 0.9 up to
                ' year 5) with 4 years give 1 + 1 + 0.9 + 0.9 = 3.8 times the canon.
                Do While ParCounter <= UBound(_OverdrachtErfpacht) And JaarTeller <= in_Jaren
                    bd_tellerafkoopsom = bd_tellerafkoopsom + _OverdrachtErfpacht(ParCounter).Pc_Factor * bd_Canon
                    If JaarTeller = _OverdrachtErfpacht(ParCounter).An_Jr_Tot Then ParCounter += 1

                    JaarTeller = JaarTeller + 1
                Loop

                ' The built sum is capped at 17 times the canon, the same figure used for end
                ' dates in or before 1900.
                If bd_tellerafkoopsom > 17 * bd_Canon Then
                    bd_tellerafkoopsom = 17 * bd_Canon
                End If
            End If
        End If

        ' No rounding is applied here; e.g. a sum of 3800 at 6 percent returns 228.
        Return bd_tellerafkoopsom * pc_Overdrachtsbelasting / 100
    End Function
#End Region

    ''' <summary>
    ''' The argument-free properties from here on return their backing field unchanged, so their
    ''' values are whatever those fields hold.
    ''' </summary>
    ReadOnly Property Bd_HoogPremie_Beton() As Double Implements ITarieven.Bd_HoogPremie_Beton
        Get
            Return _Bd_HoogPremie_Beton
        End Get
    End Property

    ReadOnly Property Bd_HoogPremie_Hout() As Double Implements ITarieven.Bd_HoogPremie_Hout
        Get
            Return _Bd_HoogPremie_Hout
        End Get
    End Property

    ReadOnly Property Bd_HoogPremie_Nieuwbouw() As Double Implements ITarieven.Bd_HoogPremie_Nieuwbouw
        Get
            Return _Bd_HoogPremie_Nieuwbouw
        End Get
    End Property

    ReadOnly Property Bd_JRU_Franchise() As Double Implements ITarieven.Bd_JRU_Franchise
        Get
            Return _Bd_JRU_Franchise
        End Get
    End Property

    ReadOnly Property Bd_JRU_MaxPremiegrondslag() As Double Implements ITarieven.Bd_JRU_MaxPremiegrondslag
        Get
            Return _Bd_JRU_MaxPremiegrondslag
        End Get
    End Property

    ReadOnly Property Bd_KindBudget1215() As Double Implements ITarieven.Bd_KindBudget1215
        Get
            Return _Bd_KindBudget1215
        End Get
    End Property

    ReadOnly Property Bd_KindBudget1617() As Double Implements ITarieven.Bd_KindBudget1617
        Get
            Return _Bd_KindBudget1617
        End Get
    End Property

    ReadOnly Property Bd_KindBudget1Kind() As Double Implements ITarieven.Bd_KindBudget1Kind
        Get
            Return _Bd_KindBudget1Kind
        End Get
    End Property

    ReadOnly Property Bd_KindBudget2Kind() As Double Implements ITarieven.Bd_KindBudget2Kind
        Get
            Return _Bd_KindBudget2Kind
        End Get
    End Property

    ReadOnly Property Bd_KindBudget3Kind() As Double Implements ITarieven.Bd_KindBudget3Kind
        Get
            Return _Bd_KindBudget3Kind
        End Get
    End Property

    ReadOnly Property Bd_KindBudget4Kind() As Double Implements ITarieven.Bd_KindBudget4Kind
        Get
            Return _Bd_KindBudget4Kind
        End Get
    End Property

    ReadOnly Property Bd_KindBudget5Kind() As Double Implements ITarieven.Bd_KindBudget5Kind
        Get
            Return _Bd_KindBudget5Kind
        End Get
    End Property

    ReadOnly Property Bd_KindBudget6Kind() As Double Implements ITarieven.Bd_KindBudget6Kind
        Get
            Return _Bd_KindBudget6Kind
        End Get
    End Property

    ReadOnly Property Bd_KindBudgetGrens() As Double Implements ITarieven.Bd_KindBudgetGrens
        Get
            Return _Bd_KindBudgetGrens
        End Get
    End Property

    ReadOnly Property Bd_KindBudgetOuderkop() As Double Implements ITarieven.Bd_KindBudgetOuderkop
        Get
            Return _Bd_KindBudgetOuderkop
        End Get
    End Property

    ''' <summary>
    ''' Finds the row whose An_Kinderen equals the child count and picks an age band from
    ''' GetLeeftijdInJaren at Dt_Bereken: under 6, under 12 or under 18. A count with no row gives
    ''' 0.
    ''' </summary>
    ReadOnly Property Bd_Kinderbijslag(ByVal Dt_Geboorte As Date, ByVal Dt_Bereken As Date, ByVal an_Kinderen As Integer) As Double Implements ITarieven.Bd_Kinderbijslag
        Get
            Dim an_Leeftijd As Long = GetLeeftijdInJaren(Dt_Geboorte, Dt_Bereken)
            Dim index As Short

            ' A birth date on or after 1 January 1995 replaces the child count with 0, so such
            ' children are always priced from the row with An_Kinderen 0, whatever count was
            ' passed.
            If Dt_Geboorte >= #1/1/1995# Then an_Kinderen = 0

            For index = CShort(LBound(_Kinderbijslag)) To CShort(UBound(_Kinderbijslag))
                If _Kinderbijslag(index).An_Kinderen = an_Kinderen Then
                    ' Bands are tested youngest first and each Return ends the search, so age 5
                    ' takes Bd_Tm5 and age 11 takes Bd_Tm11; an age of 18 or more fails all three
                    ' tests, the loop runs on and the result is 0.
                    If an_Leeftijd < 6 Then Return _Kinderbijslag(index).Bd_Tm5
                    If an_Leeftijd < 12 Then Return _Kinderbijslag(index).Bd_Tm11
                    If an_Leeftijd < 18 Then Return _Kinderbijslag(index).Bd_Tm17
                End If
            Next

            Return 0
        End Get
    End Property

    ReadOnly Property Bd_KinderKorting() As Double Implements ITarieven.Bd_KinderKorting
        Get
            Return _Bd_KinderKorting
        End Get
    End Property

    ReadOnly Property Bd_KinderKortingNa65() As Double Implements ITarieven.Bd_KinderKortingNa65
        Get
            Return _Bd_KinderKortingNa65
        End Get
    End Property

    ReadOnly Property Bd_KinderToeslag() As Double Implements ITarieven.Bd_KinderToeslag
        Get
            Return _Bd_KinderToeslag
        End Get
    End Property

    ''' <summary>
    ''' The stored amount is narrowed to Single on return, so it carries less precision than the
    ''' Double properties.
    ''' </summary>
    ReadOnly Property Bd_KinderToeslag_Box1() As Single Implements ITarieven.Bd_KinderToeslag_Box1
        Get
            Return CSng(_Bd_KinderToeslag_Box1)
        End Get
    End Property

    ReadOnly Property Bd_KoopsubsidieMaxHypotheek() As Double Implements ITarieven.Bd_KoopsubsidieMaxHypotheek
        Get
            Return _Bd_KoopsubsidieMaxHypotheek
        End Get
    End Property

    ReadOnly Property Bd_KoopsubsidieMaxKoopsom() As Double Implements ITarieven.Bd_KoopsubsidieMaxKoopsom
        Get
            Return _Bd_KoopsubsidieMaxKoopsom
        End Get
    End Property

    ReadOnly Property Bd_KoopsubsidieMaxVermogen() As Double Implements ITarieven.Bd_KoopsubsidieMaxVermogen
        Get
            Return _Bd_KoopsubsidieMaxVermogen
        End Get
    End Property

    ReadOnly Property Bd_Kosten_ExtraRuimte_Hoog() As Double Implements ITarieven.Bd_Kosten_ExtraRuimte_Hoog
        Get
            Return _Bd_Kosten_ExtraRuimte_Hoog
        End Get
    End Property

    ReadOnly Property Bd_Kosten_ExtraRuimte_Laag() As Double Implements ITarieven.Bd_Kosten_ExtraRuimte_Laag
        Get
            Return _Bd_Kosten_ExtraRuimte_Laag
        End Get
    End Property

    ReadOnly Property Bd_Kosten_Fortuin() As Double Implements ITarieven.Bd_Kosten_Fortuin
        Get
            Return _Bd_Kosten_Fortuin
        End Get
    End Property

    ReadOnly Property Bd_Kosten_Fortuin_Personeel() As Double Implements ITarieven.Bd_Kosten_Fortuin_Personeel
        Get
            Return _Bd_Kosten_Fortuin_Personeel
        End Get
    End Property

    ReadOnly Property Bd_Kosten_Overbrugging() As Double Implements ITarieven.Bd_Kosten_Overbrugging
        Get
            Return _Bd_Kosten_Overbrugging
        End Get
    End Property

    ReadOnly Property Bd_LaagInkomenKinderKorting() As Double Implements ITarieven.Bd_LaagInkomenKinderKorting
        Get
            Return _Bd_LaagInkomenKinderKorting
        End Get
    End Property

    ReadOnly Property Bd_LaagPremie_Beton() As Double Implements ITarieven.Bd_LaagPremie_Beton
        Get
            Return _Bd_LaagPremie_Beton
        End Get
    End Property

    ReadOnly Property Bd_LaagPremie_Hout() As Double Implements ITarieven.Bd_LaagPremie_Hout
        Get
            Return _Bd_LaagPremie_Hout
        End Get
    End Property

    ReadOnly Property Bd_LaagPremie_Nieuwbouw() As Double Implements ITarieven.Bd_LaagPremie_Nieuwbouw
        Get
            Return _Bd_LaagPremie_Nieuwbouw
        End Get
    End Property

    ReadOnly Property Bd_Max_Artsenkeuring() As Double Implements ITarieven.Bd_Max_Artsenkeuring
        Get
            Return _Bd_Max_Artsenkeuring
        End Get
    End Property

    ReadOnly Property Bd_Max_EigenRisico() As Double Implements ITarieven.Bd_Max_EigenRisico
        Get
            Return _Bd_Max_EigenRisico
        End Get
    End Property

    ReadOnly Property Bd_Max_HLV_Maand() As Double Implements ITarieven.Bd_Max_HLV_Maand
        Get
            Return _Bd_Max_HLV_Maand
        End Get
    End Property

    ReadOnly Property Bd_Max_Internistenkeuring() As Double Implements ITarieven.Bd_Max_Internistenkeuring
        Get
            Return _Bd_Max_Internistenkeuring
        End Get
    End Property

    ReadOnly Property Bd_Max_MeeFinancieren_HLV() As Double Implements ITarieven.Bd_Max_MeeFinancieren_HLV
        Get
            Return _Bd_Max_MeeFinancieren_HLV
        End Get
    End Property

    ReadOnly Property Bd_Max_Poliskosten() As Double Implements ITarieven.Bd_Max_Poliskosten
        Get
            Return _Bd_Max_Poliskosten
        End Get
    End Property

    ReadOnly Property Bd_Max_Premie_GemengdeVerzekering() As Double Implements ITarieven.Bd_Max_Premie_GemengdeVerzekering
        Get
            Return _Bd_Max_Premie_GemengdeVerzekering
        End Get
    End Property

    ReadOnly Property Bd_Max_Provisie() As Double Implements ITarieven.Bd_Max_Provisie
        Get
            Return _Bd_Max_Provisie
        End Get
    End Property

    ReadOnly Property Bd_Max_VoorlopigeDekking() As Double Implements ITarieven.Bd_Max_VoorlopigeDekking
        Get
            Return _Bd_Max_VoorlopigeDekking
        End Get
    End Property

    ReadOnly Property Bd_Max_VoorlopigeUitkering() As Double Implements ITarieven.Bd_Max_VoorlopigeUitkering
        Get
            Return _Bd_Max_VoorlopigeUitkering
        End Get
    End Property

    ReadOnly Property Bd_Max_VoorlopigOverlijdensRisico() As Double Implements ITarieven.Bd_Max_VoorlopigOverlijdensRisico
        Get
            Return _Bd_Max_VoorlopigOverlijdensRisico
        End Get
    End Property

    ReadOnly Property Bd_MaxAftrek_Consumtief() As Double Implements ITarieven.Bd_MaxAftrek_Consumtief
        Get
            Return _Bd_MaxAftrek_Consumtief
        End Get
    End Property

    ReadOnly Property Bd_MaxAftrek_Lijfrente() As Double Implements ITarieven.Bd_MaxAftrek_Lijfrente
        Get
            Return _Bd_MaxAftrek_Lijfrente
        End Get
    End Property

    ReadOnly Property Bd_MaxArbeidsKortingLaag() As Double Implements ITarieven.Bd_MaxArbeidsKortingLaag
        Get
            Return _Bd_MaxArbeidsKortingLaag
        End Get
    End Property

    ''' <summary>
    ''' Returns the WW maximum day income, the same field the WW premium properties multiply by
    ''' _An_Loondienstvak_Dagen to cap their base.
    ''' </summary>
    ReadOnly Property Bd_MaxDagInkomen() As Double Implements ITarieven.Bd_MaxDagInkomen
        Get
            Return _Bd_WW_MaxDagInkomen
        End Get
    End Property

    ReadOnly Property Bd_MaxGrondslag() As Double Implements ITarieven.Bd_MaxGrondslag
        Get
            Return _Bd_MaxGrondslag
        End Get
    End Property

    ReadOnly Property Bd_MaxInkomenKinderKorting() As Double Implements ITarieven.Bd_MaxInkomenKinderKorting
        Get
            Return _Bd_MaxInkomenKinderKorting
        End Get
    End Property

    ReadOnly Property Bd_MaxInkomenOuderenKorting() As Double Implements ITarieven.Bd_MaxInkomenOuderenKorting
        Get
            Return _Bd_MaxInkomenOuderenKorting
        End Get
    End Property

    ''' <summary>
    ''' Returned as a Single percentage, unlike the Double amounts around it.
    ''' </summary>
    ReadOnly Property Pc_AfbouwOuderenKorting() As Single Implements ITarieven.Pc_AfbouwOuderenKorting
        Get
            Return _Pc_AfbouwOuderenKorting
        End Get
    End Property

    ReadOnly Property Bd_MaxPremieSpaar() As Double Implements ITarieven.Bd_MaxPremieSpaar
        Get
            Return _Bd_MaxPremieSpaar
        End Get
    End Property

    ReadOnly Property Bd_MaxSpaarloon() As Double Implements ITarieven.Bd_MaxSpaarloon
        Get
            Return _Bd_MaxSpaarloon
        End Get
    End Property

    ReadOnly Property Bd_Min_Artsenkeuring() As Double Implements ITarieven.Bd_Min_Artsenkeuring
        Get
            Return _Bd_Min_Artsenkeuring
        End Get
    End Property

    ReadOnly Property Bd_Min_Doelvermogen_PVP() As Double Implements ITarieven.Bd_Min_Doelvermogen_PVP
        Get
            Return _Bd_Min_Doelvermogen_PVP
        End Get
    End Property

    ReadOnly Property Bd_Min_EigenRisico() As Double Implements ITarieven.Bd_Min_EigenRisico
        Get
            Return _Bd_Min_EigenRisico
        End Get
    End Property

    ReadOnly Property Bd_Min_HLV_Maand() As Double Implements ITarieven.Bd_Min_HLV_Maand
        Get
            Return _Bd_Min_HLV_Maand
        End Get
    End Property

    ReadOnly Property Bd_Min_Internistenkeuring() As Double Implements ITarieven.Bd_Min_Internistenkeuring
        Get
            Return _Bd_Min_Internistenkeuring
        End Get
    End Property

    ReadOnly Property Bd_Min_InternistenUitgebreid() As Double Implements ITarieven.Bd_Min_InternistenUitgebreid
        Get
            Return _Bd_Min_InternistenUitgebreid
        End Get
    End Property

    ReadOnly Property Bd_Min_Limiet_ExtraRuimte() As Double Implements ITarieven.Bd_Min_Limiet_ExtraRuimte
        Get
            Return _Bd_Min_Limiet_ExtraRuimte
        End Get
    End Property

    ReadOnly Property Bd_Min_Poliskosten() As Double Implements ITarieven.Bd_Min_Poliskosten
        Get
            Return _Bd_Min_Poliskosten
        End Get
    End Property

    ReadOnly Property Bd_Min_PremiePVP() As Double Implements ITarieven.Bd_Min_PremiePVP
        Get
            Return _Bd_Min_PremiePVP
        End Get
    End Property

    ReadOnly Property Bd_Min_Verzekerd_Bedrag() As Double Implements ITarieven.Bd_Min_Verzekerd_Bedrag
        Get
            Return _Bd_Min_Verzekerd_Bedrag
        End Get
    End Property

    ReadOnly Property Bd_MinimumLoon() As Double Implements ITarieven.Bd_MinimumLoon
        Get
            Return _Bd_MinimumLoon
        End Get
    End Property

    ReadOnly Property Bd_MinInkomen() As Double Implements ITarieven.Bd_MinInkomen
        Get
            Return _Bd_MinInkomen
        End Get
    End Property

    ReadOnly Property Bd_MinInkomenCombinatieKorting() As Double Implements ITarieven.Bd_MinInkomenCombinatieKorting
        Get
            Return _Bd_MinInkomenCombinatieKorting
        End Get
    End Property

    ReadOnly Property Bd_ModaalInkomen() As Double Implements ITarieven.Bd_ModaalInkomen
        Get
            Return _Bd_ModaalInkomen
        End Get
    End Property

    ReadOnly Property Bd_Omslagpunt_ExtraRuimte() As Double Implements ITarieven.Bd_Omslagpunt_ExtraRuimte
        Get
            Return _Bd_Omslagpunt_ExtraRuimte
        End Get
    End Property

    ReadOnly Property Bd_OuderenKorting() As Double Implements ITarieven.Bd_OuderenKorting
        Get
            Return _Bd_OuderenKorting
        End Get
    End Property

    ''' <summary>
    ''' Returns a supplement computed from the return base, chosen by the number of incomes and by
    ''' income thresholds in _OuderenToeslag; any case without a match gives 0.
    ''' </summary>
    ReadOnly Property Bd_OuderenToeslag(ByVal in_FiscPartners As Boolean, ByVal bd_InkomenAanvrager As Double, ByVal bd_InkomenPartner As Double, ByVal bd_RendementsGrondslag As Double) As Double Implements ITarieven.Bd_OuderenToeslag
        Get
            Dim an_Inkomens As Integer = 0
            Dim bd_GrensGrondslag As Double
            Dim bd_Toeslag As Double
            Dim index As Integer = UBound(_OuderenToeslag)
            Dim index_Gevonden As Integer = -1

            bd_Toeslag = 0
            bd_GrensGrondslag = 0

            ' A non-positive applicant income is replaced by 1, but for the partner only negative
            ' income is replaced, so a partner income of exactly 0 stays 0. Both are rounded to
            ' whole units before they are compared with table thresholds.
            If bd_InkomenAanvrager <= 0 Then bd_InkomenAanvrager = 1
            bd_InkomenAanvrager = Math.Round(bd_InkomenAanvrager)

            If bd_InkomenPartner < 0 Then bd_InkomenPartner = 1
            bd_InkomenPartner = Math.Round(bd_InkomenPartner)

            ' Fiscal partners count as two incomes, which doubles the ceiling on the return base
            ' and selects rows with An_Inkomens 2.
            an_Inkomens = 1
            If in_FiscPartners Then an_Inkomens = 2

            bd_GrensGrondslag = _Bd_MaxGrondslag * an_Inkomens
            bd_Toeslag = 0

            ' A return base above the ceiling gives no supplement at all. Example: with
            ' _Bd_MaxGrondslag 20000 and partners, a base of 38000 qualifies while 41000 gives 0.
            If bd_RendementsGrondslag <= bd_GrensGrondslag Then
                index = UBound(_OuderenToeslag)

                ' Scans downward for the first row with the matching income count whose thresholds
                ' are met; a single person checks only Bd_Inkomen1Box1Vanaf, while partners must
                ' meet both the applicant and the partner threshold.
                Do While index >= LBound(_OuderenToeslag)
                    If an_Inkomens = _OuderenToeslag(index).An_Inkomens Then
                        If an_Inkomens = 1 Then
                            If bd_InkomenAanvrager >= _OuderenToeslag(index).Bd_Inkomen1Box1Vanaf Then
                                index_Gevonden = index
                                ' Setting index to LBound lets the decrement at the bottom of the
                                ' loop take it below LBound, which ends the scan at the first
                                ' match.
                                index = LBound(_OuderenToeslag)
                            End If
                        Else
                            If bd_InkomenAanvrager >= _OuderenToeslag(index).Bd_Inkomen1Box1Vanaf And bd_InkomenPartner >= _OuderenToeslag(index).Bd_Inkomen2Box1Vanaf Then
                                index_Gevonden = index
                                index = LBound(_OuderenToeslag)
                            End If
                        End If
                    End If

                    index -= 1
                Loop

                If index_Gevonden >= 0 Then
                    ' The supplement is the row's percentage of the return base, capped at
                    ' Bd_MaxToeslag and rounded. Example: a base of 30000 at 2 percent gives 600,
                    ' and with a cap of 500 the result is 500. index_Gevonden stays -1 when no row
                    ' matches, leaving 0.
                    bd_Toeslag = Math.Round(Math.Min(_OuderenToeslag(index_Gevonden).Bd_MaxToeslag, bd_RendementsGrondslag * (_OuderenToeslag(index_Gevonden).Pc_Toeslag / 100)))
                End If
            End If

            Return bd_Toeslag
        End Get
    End Property

    ReadOnly Property Bd_OuderKorting() As Double Implements ITarieven.Bd_OuderKorting
        Get
            Return _Bd_OuderKorting
        End Get
    End Property

    ReadOnly Property Bd_OuderKortingNa65() As Double Implements ITarieven.Bd_OuderKortingNa65
        Get
            Return _Bd_OuderKortingNa65
        End Get
    End Property

    ''' <summary>
    ''' Income is capped at _Bd_OverhevelingMaxInk before the percentage is applied, and the result
    ''' is not rounded. Example: income 80000 with a cap of 60000 at 1 percent gives 600. Negative
    ''' income is not floored and gives a negative amount.
    ''' </summary>
    ReadOnly Property Bd_Overhevelingstoeslag(ByVal bd_Inkomen As Double) As Double Implements ITarieven.Bd_Overhevelingstoeslag
        Get
            Return Math.Min(bd_Inkomen, _Bd_OverhevelingMaxInk) * _Pc_Overheveling / 100
        End Get
    End Property

    ReadOnly Property Bd_Poliskosten_Spaar1Leven() As Double Implements ITarieven.Bd_Poliskosten_Spaar1Leven
        Get
            Return _Bd_Poliskosten_Spaar1Leven
        End Get
    End Property

    ReadOnly Property Bd_Poliskosten_Spaar2Leven() As Double Implements ITarieven.Bd_Poliskosten_Spaar2Leven
        Get
            Return _Bd_Poliskosten_Spaar2Leven
        End Get
    End Property

    ReadOnly Property Bd_PremieOpslagPVP() As Double Implements ITarieven.Bd_PremieOpslagPVP
        Get
            Return _Bd_PremieOpslagPVP
        End Get
    End Property

    ''' <summary>
    ''' Picks the highest-index row whose In_Ov flag equals in_OvVerkl and whose An_KmVan the
    ''' distance reaches, and returns its amount unchanged; no match gives 0. The scan skips rows of
    ''' the other flag, so rows of both kinds can share one table. As a Byte, an_Km ranges from 0 to
    ''' 255.
    ''' </summary>
    ReadOnly Property Bd_Reiskosten(ByVal in_OvVerkl As Boolean, ByVal an_Km As Byte) As Double Implements ITarieven.Bd_Reiskosten
        Get
            Dim index As Integer

            index = UBound(_Reiskosten)
            Bd_Reiskosten = 0

            Do While Bd_Reiskosten = 0 And index >= LBound(_Reiskosten)
                If in_OvVerkl = _Reiskosten(index).In_Ov And an_Km >= _Reiskosten(index).An_KmVan Then
                    Bd_Reiskosten = _Reiskosten(index).Bd
                    Exit Do
                Else
                    index -= 1
                End If
            Loop
        End Get
    End Property

    ''' <summary>
    ''' The argument is a 1-based position shifted to the array index, and a position outside the
    ''' table gives 0. Unlike Bd_Reiskosten, it ignores the flag and the distance and reads a row by
    ''' position.
    ''' </summary>
    ReadOnly Property Bd_ReiskostenTabel(ByVal index As Byte) As Double Implements ITarieven.Bd_ReiskostenTabel
        Get
            index -= 1

            If index >= LBound(_Reiskosten) And index <= UBound(_Reiskosten) Then
                Return _Reiskosten(index).Bd
            Else
                Return 0
            End If
        End Get
    End Property

    ReadOnly Property Bd_SchenkingsVrijstelling() As Double Implements ITarieven.Bd_SchenkingsVrijstelling
        Get
            Return _Bd_SchenkingsVrijstelling
        End Get
    End Property

    ''' <summary>
    ''' Uses the highest-index row whose Bd_VanAf the value reaches. It takes the percentage of the
    ''' amount above Bd_Franchise, adds Bd_Vast, raises the total to at least Bd_Min, adds VAT and
    ''' rounds. Example: Bd_Franchise 100000, Pc 0.1, Bd_Vast 350 and a value of 250000 give 150 +
    ''' 350 = 500, or 605 with 21 percent VAT. A value below every row gives 0.
    ''' </summary>
    ReadOnly Property Bd_Taxatie(ByVal bd_VOV As Double) As Double Implements ITarieven.Bd_Taxatie
        Get
            Dim index As Integer

            index = UBound(_Taxatie)
            Bd_Taxatie = 0

            Do While Bd_Taxatie = 0 And index >= LBound(_Taxatie)
                If bd_VOV >= _Taxatie(index).Bd_VanAf Then
                    Bd_Taxatie = Math.Round(Math.Max((bd_VOV - _Taxatie(index).Bd_Franchise) * _Taxatie(index).Pc / 100 + _Taxatie(index).Bd_Vast, _Taxatie(index).Bd_Min) * (1 + _Pc_BtwHoog / 100))
                    Exit Do
                Else
                    index -= 1
                End If
            Loop
        End Get
    End Property

    ''' <summary>
    ''' Uses the same _Notarisakte brackets and the same Bd_Max-over-Bd_Min choice as
    ''' Bd_Hypotheekakte, but without the two-thirds cut, the discount, the round-up or the
    ''' registration fee. A purchase price of zero or less returns 0.
    ''' </summary>
    ReadOnly Property Bd_Transportakte(ByVal bd_Koopsom As Double, ByVal in_GeheelPerceel As Boolean) As Double Implements ITarieven.Bd_Transportakte
        Get
            Dim index As Integer

            index = UBound(_Notarisakte)
            Bd_Transportakte = 0

            Do While index >= LBound(_Notarisakte) And Bd_Transportakte = 0 And bd_Koopsom > 0
                If bd_Koopsom >= _Notarisakte(index).Bd_VanAf Then
                    Bd_Transportakte = _Notarisakte(index).Bd_Min

                    If _Notarisakte(index).Bd_Max > 0 Then
                        Bd_Transportakte = _Notarisakte(index).Bd_Max
                    End If

                    ' Only the notary fee and the cadastral fee carry VAT here; the parcel fee
                    ' added next is not taxed.
                    Bd_Transportakte = (Bd_Transportakte + _Bd_KadastraalRechtMet) * (1 + _Pc_BtwHoog / 100.0)

                    If in_GeheelPerceel Then
                        Bd_Transportakte = Bd_Transportakte + _Bd_GeheelPerceel
                    Else
                        Bd_Transportakte = Bd_Transportakte + _Bd_GedeeldPerceel
                    End If

                    ' Int(x + 0.5) rounds halves upward for positive totals: 1234.5 becomes 1235
                    ' and 1234.49 becomes 1234.
                    Bd_Transportakte = Int(Bd_Transportakte + 0.5)
                Else
                    index -= 1
                End If
            Loop
        End Get
    End Property

    ''' <summary>
    ''' Subtracts the married or unmarried allowance and floors the result at 0, so wealth under the
    ''' allowance gives no tax.
    ''' </summary>
    ReadOnly Property Bd_VermogensBelasting(ByVal bd_Vermogen As Double, ByVal in_Gehuwd As Boolean) As Double Implements ITarieven.Bd_VermogensBelasting
        Get
            Dim bd_Grondslag As Double = 0

            If in_Gehuwd Then
                bd_Grondslag = Math.Max(bd_Vermogen - _Bd_VB_Franchise_Gehuwd, 0)
            Else
                bd_Grondslag = Math.Max(bd_Vermogen - _Bd_VB_Franchise_Ongehuwd, 0)
            End If

            ' The base is cut to whole thousands before the rate applies. Example: a base of
            ' 123456 counts as 123 thousand, and at 0.7 percent that is 123 × 0.7 / 100 × 1000 =
            ' 861.
            Return Int(bd_Grondslag / 1000) * _Pc_VB / 100 * 1000
        End Get
    End Property

    ReadOnly Property Bd_VerzekerdBedragOpstal() As Double Implements ITarieven.Bd_VerzekerdBedragOpstal
        Get
            Return _Bd_VerzekerdBedragOpstal
        End Get
    End Property

    ReadOnly Property Bd_VrijstellingKapitaal_15jaar() As Double Implements ITarieven.Bd_VrijstellingKapitaal_15jaar
        Get
            Return _Bd_VrijstellingKapitaal_15jaar
        End Get
    End Property

    ReadOnly Property Bd_VrijstellingKapitaalBox1() As Double Implements ITarieven.Bd_VrijstellingKapitaalBox1
        Get
            Return _Bd_VrijstellingKapitaalBox1
        End Get
    End Property

    ReadOnly Property Bd_VrijstellingKapitaalBox3() As Double Implements ITarieven.Bd_VrijstellingKapitaalBox3
        Get
            Return _Bd_VrijstellingKapitaalBox3
        End Get
    End Property

    ''' <summary>
    ''' The base is income minus the yearly franchise (days times _Bd_WW_DagFranchise), floored at 0
    ''' and capped at days times _Bd_WW_MaxDagInkomen; the employer percentage of that base is
    ''' returned as Single. Example: 250 days, franchise 10, maximum 200 and income 60000 give
    ''' min(57500, 50000) = 50000 as the base.
    ''' </summary>
    ReadOnly Property Bd_WW_PremieWerkgever(ByVal bd_Inkomen As Double) As Single Implements ITarieven.Bd_WW_PremieWerkgever
        Get
            Return CSng(Math.Min(Math.Max(bd_Inkomen - _An_Loondienstvak_Dagen * _Bd_WW_DagFranchise, 0), _An_Loondienstvak_Dagen * _Bd_WW_MaxDagInkomen) * _Pc_WW_Werkgever / 100)
        End Get
    End Property

    ''' <summary>
    ''' The employee base is capped at the maximum minus the franchise rather than at the maximum
    ''' itself, so the same figures give min(57500, 47500) = 47500.
    ''' </summary>
    ReadOnly Property Bd_WW_PremieWerknemer(ByVal bd_Inkomen As Double) As Single Implements ITarieven.Bd_WW_PremieWerknemer
        Get
            Return CSng(Math.Min(Math.Max(bd_Inkomen - _An_Loondienstvak_Dagen * _Bd_WW_DagFranchise, 0), _An_Loondienstvak_Dagen * _Bd_WW_MaxDagInkomen - _An_Loondienstvak_Dagen * _Bd_WW_DagFranchise) * _Pc_WW_Werknemer / 100)
        End Get
    End Property

    ''' <summary>
    ''' Has no Implements clause, so callers reach it through the Tarieven type only and not through
    ''' ITarieven. Only rows whose Jr_Aftrek equals _Jr_Fiscaal are considered.
    ''' </summary>
    ReadOnly Property Bd_ZelfstandigenAftrek(ByVal bd_Winst As Double) As Double
        Get
            ' The row of the fiscal year with the highest Bd_Winst_Van that the profit reaches. No
            ' such row returns 0.
            Dim bd_Aftrek As Double = 0
            ' Starting at Double.MinValue lets the first qualifying row win whatever its
            ' threshold, and the strict > keeps the earlier row when two rows share a threshold.
            ' Example: a profit of 5000 against thresholds 0 and 1225 takes the 1225 row.
            Dim bd_WinstVan As Double = Double.MinValue

            For Each aftrek As ZelfstandigenAftrekStructure In _ZelfstandigenAftrek
                If aftrek.Jr_Aftrek = _Jr_Fiscaal And bd_Winst >= aftrek.Bd_Winst_Van And aftrek.Bd_Winst_Van > bd_WinstVan Then
                    bd_Aftrek = aftrek.Bd_Aftrek
                    bd_WinstVan = aftrek.Bd_Winst_Van
                End If
            Next

            Return bd_Aftrek
        End Get
    End Property

    ''' <summary>
    ''' Returns the amount of the first row for the given year and ignores profit; a year with no
    ''' row gives 0.
    ''' </summary>
    ReadOnly Property Bd_ZelfstandigenAftrekInJaar(ByVal jr As Integer) As Double Implements ITarieven.Bd_ZelfstandigenAftrekInJaar
        Get
            Dim bd_Aftrek As Double = 0
            Dim index As Short

            ' Years after 2027 are clamped to 2027, so they return that year's row.
            If jr > 2027 Then jr = 2027

            For index = CShort(LBound(_ZelfstandigenAftrek)) To CShort(UBound(_ZelfstandigenAftrek))
                If jr = _ZelfstandigenAftrek(index).Jr_Aftrek Then
                    bd_Aftrek = _ZelfstandigenAftrek(index).Bd_Aftrek
                    Exit For
                End If
            Next

            Return bd_Aftrek
        End Get
    End Property

    ''' <summary>
    ''' Income is capped at _Bd_ZFW_MaxGrondslag and the result is floored at 0, so negative income
    ''' gives 0. Example: income 40000 with a cap of 30000 at 5 percent gives 1500.
    ''' </summary>
    ReadOnly Property Bd_ZFW_Werkgever(ByVal bd_Inkomen As Double, ByVal in_65Jaar As Boolean) As Double Implements ITarieven.Bd_ZFW_Werkgever
        Get
            Return Math.Max(0, Math.Min(bd_Inkomen, _Bd_ZFW_MaxGrondslag) * _Pc_ZFW_Werkgever / 100)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same capped income and adds _Bd_ZFW_Nominaal; with no floor, negative income can
    ''' bring the result below the nominal amount.
    ''' </summary>
    ReadOnly Property Bd_ZFW_Werknemer(ByVal bd_Inkomen As Double, ByVal in_65Jaar As Boolean) As Double Implements ITarieven.Bd_ZFW_Werknemer
        Get
            Return Math.Min(bd_Inkomen, _Bd_ZFW_MaxGrondslag) * _Pc_ZFW_Werknemer / 100 + _Bd_ZFW_Nominaal
        End Get
    End Property

    ''' <summary>
    ''' Fund codes are 1-based and are shifted to the array index, and a code out of range gives
    ''' category 0. The HDN code, mortgage form and company properties below read the same row in
    ''' the same way.
    ''' </summary>
    ReadOnly Property Cd_Categorie(ByVal cd_Fonds As Integer) As Integer Implements ITarieven.Cd_Categorie
        Get
            cd_Fonds -= 1

            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Cd_Categorie
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Matches the fund by exact Om_Code comparison and returns the first hit's category as Single;
    ''' no match gives 0.
    ''' </summary>
    ReadOnly Property Cd_CategorieByCode(ByVal Om_FondsCode As String) As Single Implements ITarieven.Cd_CategorieByCode
        Get
            Dim index As Integer

            For index = LBound(_FondsRendement) To UBound(_FondsRendement)
                If _FondsRendement(index).Om_Code = Om_FondsCode Then Return _FondsRendement(index).Cd_Categorie
            Next

            Return 0
        End Get
    End Property

    ''' <summary>
    ''' An unknown fund code gives an empty string instead of 0.
    ''' </summary>
    ReadOnly Property Cd_HDN_CodeFondsMij(ByVal cd_Fonds As Integer) As String Implements ITarieven.Cd_HDN_CodeFondsMij
        Get
            cd_Fonds -= 1

            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Cd_HDN_CodeFondsMij
            Else
                Return ""
            End If
        End Get
    End Property

    ReadOnly Property Cd_HDN_LX_CodeFondsMij(ByVal cd_Fonds As Integer) As String Implements ITarieven.Cd_HDN_LX_CodeFondsMij
        Get
            cd_Fonds -= 1

            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Cd_HDN_LX_CodeFondsMij
            Else
                Return ""
            End If
        End Get
    End Property

    ReadOnly Property Cd_Hypotheekvorm(ByVal cd_Fonds As Integer) As Integer Implements ITarieven.Cd_Hypotheekvorm
        Get
            cd_Fonds -= 1

            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Hypotheekvorm
            Else
                Return 0
            End If
        End Get
    End Property

    ReadOnly Property Cd_Maatschappij(ByVal cd_Fonds As Integer) As String Implements ITarieven.Cd_Maatschappij
        Get
            cd_Fonds -= 1

            If cd_Fonds >= LBound(_FondsRendement) And cd_Fonds <= UBound(_FondsRendement) Then
                Return _FondsRendement(cd_Fonds).Maatschappij
            Else
                Return ""
            End If
        End Get
    End Property

    ReadOnly Property Cd_Valuta() As Integer Implements ITarieven.Cd_Valuta
        Get
            Return _Cd_Valuta
        End Get
    End Property

    ReadOnly Property Dt_AOWToeslag() As Date Implements ITarieven.Dt_AOWToeslag
        Get
            Return _Dt_AOW_Toeslag
        End Get
    End Property

    ReadOnly Property Dt_LevensloopPeildatum() As Date Implements ITarieven.Dt_LevensloopPeildatum
        Get
            Return _Dt_LevensloopPeildatum
        End Get
    End Property

    ''' <summary>
    ''' Returns the HDN code of the first fund whose Maatschappij and Omschrijving both equal the
    ''' arguments, or an empty string when none does. The loop index is Short, and CShort throws if
    ''' a table bound does not fit that type.
    ''' </summary>
    Function GetFondsHDNCode(ByVal cd_Mij As String, ByVal cd As String, ByVal Om As String) As String Implements ITarieven.GetFondsHDNCode
        Dim index As Short

        For index = CShort(LBound(_FondsRendement)) To CShort(UBound(_FondsRendement))
            If _FondsRendement(index).Maatschappij = cd_Mij And _FondsRendement(index).Omschrijving = Om Then Return _FondsRendement(index).Cd_HDN_CodeFondsMij
        Next

        Return ""
    End Function

End Class
