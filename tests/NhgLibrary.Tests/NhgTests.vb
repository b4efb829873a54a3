Imports System.Globalization
Imports System.Threading
Imports Cyrilia.NhgLibrary
Imports Mono.Data.Sqlite

' Each test makes Tarieven.mdb from 011's shipped Tarieven.sql (fiscal year 2024, norm period 2024-01),
' loads it into Tarieven and creates Nhg or Ghf as the COM client does, with the client's Dutch
' settings. The expected values are worked out from the case and these tariffs: for lender XX the
' NHG housing-cost ratio is 23.5% from a yearly income of 30000 at a rate from 4.0 (21% from 20000),
' administration costs are 500 a year, and AF is the annuity factor PV(4.5%/12, 360) = 197.36116.
Public Class NhgTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own database file name in the temp folder; Dispose deletes it.
    ''' </summary>
    Private ReadOnly File As String = Path.Combine(Path.GetTempPath(), "nhg" & Guid.NewGuid().ToString("N") & ".mdb")
    ''' <summary>
    ''' The thread's culture at construction, put back by Dispose because Load switches to nl-NL.
    ''' </summary>
    Private ReadOnly Culture As CultureInfo = Thread.CurrentThread.CurrentCulture
    ''' <summary>
    ''' Loaded by the first Load of an instance and reused by later Loads and by the Ghf test.
    ''' </summary>
    Private Tarieven As TariefLibrary.Cyrilia.TariefLibrary.Tarieven

    ''' <summary>
    ''' The annuity factor at full precision: a monthly charge times AF is the 30-year loan it
    ''' carries at 4.5%, so 1000 a month carries about 197361.
    ''' </summary>
    Private Const AF As Double = 197.36115900885974
    Private Const Koop As String = "<bd_koopsom>320000</bd_koopsom><bd_vov>325000</bd_vov><in_kostenkoper>True</in_kostenkoper><cd_aard>1</cd_aard>"

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = Culture
        IO.File.Delete(File)
    End Sub

    ''' <summary>
    ''' The extra SQL is appended to the shipped script and only runs with the first Load of an
    ''' instance, so any added tariff rows must come with that first call; later Loads only create a
    ''' new Nhg on the same Tarieven.
    ''' </summary>
    Private Function Load(advies As String, Optional extraSql As String = "") As INhg
        ' Set on every Load so that the Nhg reads decimal commas such as "4,5" and "5,0" and
        ' writes thousands with a dot, as the expected messages do.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("nl-NL")
        ' xUnit makes a new instance for every test, so each test starts here with Tarieven
        ' Nothing and builds its own database.
        If Tarieven Is Nothing Then
            Using connection As New SqliteConnection("Data Source=" & File)
                connection.Open()
                Using command As New SqliteCommand(IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tarieven.sql")) & extraSql, connection)
                    command.ExecuteNonQuery()
                End Using
            End Using
            Tarieven = CreateObject("TariefLibrary.Cyrilia.TariefLibrary.Tarieven")
            ' Points Tarieven at the file just created; Jr_Norm 2024 matches the fiscal year of
            ' the shipped tariffs and is set before they are read.
            Tarieven.Om_ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & File
            Tarieven.Jr_Norm = 2024
            Tarieven.ReadFromDatabase()
        End If
        Dim nhg As INhg = CreateObject("Cyrilia.NhgLibrary.Nhg")
        ' Tarieven is set before InitializeAdvies reads the case.
        nhg.Tarieven = Tarieven
        nhg.InitializeAdvies(advies)
        Return nhg
    End Function

    ' A loan part of 360 months from 01-04-2024, fully deductible, with its fixed-rate months.
    Private Shared Function Deel(bd As Integer, rente As String, Optional aflosvorm As Integer = 1, Optional rentevastMnd As Integer = 360, Optional extra As String = "") As String
        ' The fixed-rate end date is derived from the months: 360 gives 01-04-2054 and 60 gives
        ' 01-04-2029, written dd-MM-yyyy like the other dates.
        Return "<leningdeel><bd>" & bd & "</bd><bd_aftrekbaar>" & bd & "</bd_aftrekbaar><an_mnd>360</an_mnd><cd_aflosvorm>" & aflosvorm &
            "</cd_aflosvorm><pc_rente>" & rente & "</pc_rente><dt_aanvang>01-04-2024</dt_aanvang><an_mnd_oorspronkelijk>360</an_mnd_oorspronkelijk>" &
            "<dt_aanvangoorspronkelijk>01-04-2024</dt_aanvangoorspronkelijk><dt_rentevast>" & #4/1/2024#.AddMonths(rentevastMnd).ToString("dd-MM-yyyy") &
            "</dt_rentevast><an_rentevastmnd>" & rentevastMnd & "</an_rentevastmnd><dt_einderenteaftrek>01-04-2054</dt_einderenteaftrek><in_tefinancierenpand>True</in_tefinancierenpand>" & extra & "</leningdeel>"
    End Function

    Private Shared Function Aanvrager(inkomen As String, Optional geboren As String = "15-06-1990", Optional extra As String = "") As String
        Return "<aanvrager><dt_geboorte>" & geboren & "</dt_geboorte><inkomen>" & inkomen & "</inkomen>" & extra & "</aanvrager>"
    End Function

    ''' <summary>
    ''' One amount for months van through tm of the term; the default 1 to 120 covers the first ten
    ''' years.
    ''' </summary>
    Private Shared Function Maanden(bedrag As Double, Optional van As Integer = 1, Optional tm As Integer = 120) As String
        Return "<bd mnd_van=""" & van & """ mnd_tm=""" & tm & """>" & bedrag & "</bd>"
    End Function

    ' Lender XX and a purchase (cd_financiering 1) unless the lening gives its own first.
    Private Shared Function Advies(lening As String, aanvragers As String, Optional pand As String = Koop, Optional algemeen As String = "") As String
        ' dt_toets and pc_staatsrente 5,0 are the same in every case; 5.0 is the rate
        ' CalcToetsrente puts in for parts fixed under ten years.
        Return "<advies><algemeen><dt_toets>01-03-2024</dt_toets><pc_staatsrente>5,0</pc_staatsrente>" & algemeen & "</algemeen><lening>" & lening &
            "<cd_geldgever>XX</cd_geldgever><cd_financiering>1</cd_financiering></lening><pand>" & pand & "</pand>" & aanvragers & "</advies>"
    End Function

    <Fact>
    Public Sub TwoApplicants_MaxMortgageOnIncomeAndAcceptance()
        ' Two applicants earning 4000 and 2500 a month, that is 48000 and 30000 a year, with one
        ' annuity part of 250000 at 4.5.
        Dim nhg = Load(Advies("<bd_gewenstehypotheek>250000</bd_gewenstehypotheek>" & Deel(250000, "4,5"), Aanvrager(Maanden(4000)) & Aanvrager(Maanden(2500), "20-09-1992")))

        ' 48000 plus 1% of the partner's 30000 is 48300 at 4.5: 23.5%; allowed 6500 * 0.235 - 500 / 12.
        Assert.Equal(4.5F, nhg.CalcToetsrente())
        ' 6500 * 0.235 = 1527.50, less 41.67 of administration, is 1485.83 a month; times AF that
        ' is about 293245.79.
        Assert.Equal((6500 * 0.235 - 500 / 12) * AF, nhg.GetMaxHypotheek(4.5F), 0.01)
        Assert.Equal(23.5F, nhg.Pc_Woonquote)
        Dim melding As String = "x"
        ' The desired 250000 stays under the maximum, so the norms are met and the message is
        ' cleared from "x" to empty.
        Assert.True(nhg.CheckAcceptatienormen(melding))
        Assert.Equal("", melding)
        ' The proposal is that maximum rounded to whole euros: 293245.79 gives 293246.
        Assert.Equal(293246.0, nhg.Bd_MaxHypotheekVoorstel)
    End Sub

    <Fact>
    Public Sub OneApplicant_GetsTheHousingCostSurchargeUpToTheRatioOfTheTopIncome()
        Dim nhg = Load(Advies(Deel(150000, "4,5"), Aanvrager(Maanden(2500))), "INSERT INTO Tbl_Nhg_FinLast VALUES (2024, 1, 1, 4.0, 40000, 25);")

        ' With a 25% bracket from 40000, 30000 (23.5%) gets 1% more, below the 25% of 50000.
        Assert.Equal((2500 * 0.245 - 500 / 12) * AF, nhg.GetMaxHypotheek(4.5F), 0.01)
        ' 2500 * 0.245 = 612.50, less 41.67, is 570.83 a month for the maximum above; the ratio
        ' used is 24.5.
        Assert.Equal(24.5F, nhg.Pc_Woonquote)
        Assert.NotEqual(0.0F, nhg.In_OpslagWoonquote)
    End Sub

    <Fact>
    Public Sub WithAndWithoutNhg_TheCostLimitCapsOnlyNhg()
        Dim nhg = Load(Advies(Deel(400000, "4,5"), Aanvrager(Maanden(12000)), "<bd_koopsom>480000</bd_koopsom><bd_vov>470000</bd_vov><in_kostenkoper>True</in_kostenkoper>"))

        ' The income maximum of about 548335 (12000 * 0.235 - 41.67 = 2778.33 a month, times AF)
        ' is capped at the NHG cost limit of 435000.
        Assert.Equal(435000.0, nhg.GetMaxHypotheek(4.5F))
        ' Without NHG no cost limit applies, so the full income maximum remains.
        Assert.Equal((12000 * 0.235 - 500 / 12) * AF, nhg.GetMaxHypotheekGhf(4.5F), 0.01)
        ' The lower of price and valuation, capped with NHG; the market value without NHG.
        Assert.Equal({435000.0, 470000.0, 470000.0}, {nhg.GetMaxHypotheekMarktwaardeNHG(), nhg.GetMaxHypotheekMarktwaarde(), nhg.GetMaxHypotheekOnderpandGhf()})
        ' Bd_MaxHypotheekPand caps 470000 at the same 435000; 1525 is 0.61% of 250000.
        Assert.Equal({435000.0, 435000.0, 1525.0}, {nhg.Bd_MaxKosten, nhg.Bd_MaxHypotheekPand(False, 470000), nhg.Bd_BorgtochtProvisie(250000)})
        ' Refinancing (cd_financiering 3) with energy-saving work: an income maximum above the cost limit stays below the wider limit of 450000.
        nhg.InitializeAdvies(Advies("<cd_financiering>3</cd_financiering><bd_gewenstehypotheek>470000</bd_gewenstehypotheek>" & Deel(470000, "4,5"), Aanvrager(Maanden(9400)), "<bd_vov>500000</bd_vov><bd_marktwaarde>500000</bd_marktwaarde><bd_meerwerkebv>15000</bd_meerwerkebv>"))
        Dim melding As String = ""
        nhg.CheckAcceptatienormen(melding)
        ' 9400 * 0.235 - 41.67 = 2167.33 a month, times AF, is about 427747; plus 9000 that is
        ' about 436747, which "#,#0" writes as 436.747 under nl-NL.
        Assert.Contains("- Maximale hypotheek € " & Math.Round((9400 * 0.235 - 500 / 12) * AF + 9000).ToString("#,#0") & ";", melding)
    End Sub

    <Fact>
    Public Sub GetMaxHypotheekOnderpandGhf_TakesTheLendersNormOnItsValue()
        Dim extra = "<bd_executie>400000</bd_executie><in_postcodeinrandstad>True</in_postcodeinrandstad>"
        Dim pand = "<bd_koopsom>480000</bd_koopsom><bd_vov>470000</bd_vov>"
        Dim nhg = Load(Advies("<cd_geldgever>CD</cd_geldgever>" & Deel(300000, "4,5"), Aanvrager(Maanden(5000)), pand & extra),
                       "INSERT INTO Tbl_Mij_GhfNormOnderpand VALUES ('CD', 0, 4, 110, 90, 0, 0, FALSE, 0, 0);")

        ' Execution value by postcode: the alternative 90% in the Randstad, else 110%.
        Assert.Equal(360000.0, nhg.GetMaxHypotheekOnderpandGhf())
        ' Without in_postcodeinrandstad the 110% applies, 400000 * 110% = 440000; the Randstad
        ' case above gave 400000 * 90% = 360000.
        nhg.InitializeAdvies(Advies("<cd_geldgever>CD</cd_geldgever>" & Deel(300000, "4,5"), Aanvrager(Maanden(5000)), pand & "<bd_executie>400000</bd_executie>"))
        Assert.Equal(440000.0, nhg.GetMaxHypotheekOnderpandGhf())
        ' AB's norm is 100% of the market value.
        nhg.InitializeAdvies(Advies("<cd_geldgever>AB</cd_geldgever>" & Deel(300000, "4,5"), Aanvrager(Maanden(5000)), pand & extra))
        ' 470000 is the lower of the price 480000 and the valuation 470000.
        Assert.Equal(470000.0, nhg.GetMaxHypotheekOnderpandGhf())
    End Sub

    <Fact>
    Public Sub InterestOnlyPart_IsLimitedToHalfTheMarketValue()
        ' Of the 300000, the 180000 is in the part with aflosvorm 5.
        Dim nhg = Load(Advies("<bd_gewenstehypotheek>300000</bd_gewenstehypotheek>" & Deel(120000, "4,5") & Deel(180000, "4,5", 5), Aanvrager(Maanden(6000))))

        Dim melding As String = ""
        Assert.False(nhg.CheckAflossingsvrijNormen(melding))
        ' The limit is half of the valuation 325000, so 162500, and the 180000 is above it.
        Assert.Equal("Aflossingsvrij deel maximaal 50% van de marktwaarde woning = € 162.500,-", melding)
        ' GHF lender WF with arrangement 5 allows 60%.
        nhg.Cd_Geldgever = "WF"
        nhg.Cd_Arrangement = 5
        ' 60% of 325000 is 195000, and the 180000 fits under it.
        Assert.True(nhg.CheckAflossingsvrijNormen(melding, True))
        nhg.Cd_Geldgever = "NI"
        melding = "eerder"
        Assert.True(nhg.CheckAflossingsvrijNormen(melding, True))
        ' A passing check does not reset the message.
        Assert.Equal("eerder", melding)
    End Sub

    <Fact>
    Public Sub CreditObligations_LowerTheMaxMortgageAndShowAsShortfall()
        Dim krediet = "<krediet><cd_aanvragers>0</cd_aanvragers><cd_kredietvorm>1</cd_kredietvorm><bd_hoofdsom>10000</bd_hoofdsom><an_mnd_looptijd>60</an_mnd_looptijd>" &
            "<restanthoofdsom><bd_restanthoofdsom>10000</bd_restanthoofdsom></restanthoofdsom></krediet>"
        Dim nhg = Load(Advies("<bd_gewenstehypotheek>300000</bd_gewenstehypotheek>" & Deel(200000, "4,2") & Deel(100000, "4,8", 5, 60) & krediet,
                              Aanvrager(Maanden(4000)) & Aanvrager(Maanden(2500), "20-09-1992")))

        ' From norm year 2022 a running credit costs 0.75% of its principal a month, here in year 1.
        Dim toetsrente As Single = nhg.CalcToetsrente()
        Assert.Equal(279390.29, nhg.GetMaxHypotheek(toetsrente), 0.01)
        ' 0.75% of 10000 is 75 a month, 900 a year; years 2 and 11 carry nothing here.
        Assert.Equal({900.0, 0.0, 0.0}, {CDbl(nhg.GetBd_JaarlastKredieten(0, 1)), CDbl(nhg.GetBd_JaarlastKredieten(0, 2)), CDbl(nhg.GetBd_JaarlastKredieten(0, 11))})
        Dim melding As String = ""
        Assert.False(nhg.CheckAcceptatienormen(melding))
        ' The desired 300000 against the maximum of 279390.29 gives the negative indication of
        ' -20610; the lines are joined with CrLf and the amounts written in nl-NL.
        Assert.Equal("- Maximale hypotheek € 279.390;" & vbCrLf & "- In maand 1 bestaat een tekort van € 104,02 ten opzichte van de toegestane maandlast;" & vbCrLf &
                     "- De indicatie meer/minder lenen is € -20.610,-. Deze mag niet negatief (tekort) zijn;", melding)
        Assert.Equal(1701.0, nhg.Bd_BorgtochtProvisie(nhg.Bd_MaxHypotheekVoorstel))
        ' Under GHF a credit below the lender's minimum principal (2500) is left out.
        nhg.InitializeAdvies(Advies(Deel(200000, "4,2") & krediet.Replace("10000", "2000"), Aanvrager(Maanden(4000))))
        ' The Replace above turns both the principal and the remaining principal into 2000.
        nhg.GetMaxHypotheekGhf(4.5F)
        Assert.Equal(0.0, CDbl(nhg.GetBd_JaarlastKredieten(0, 1)))
    End Sub

    <Fact>
    Public Sub JointCredit_NetChargeUsesTheApplicantItIsBookedOn()
        ' Study loans tested on the net charge (11); the applicant is past AOW, so the inactive
        ' 19.07% of the first bracket applies: 100 * 0.8093 + (12000 / 24 - 100) = 480.93 a month.
        Dim nhg = Load(Advies(Deel(150000, "4,5") & "<krediet><cd_aanvragers>0</cd_aanvragers><cd_kredietvorm>3</cd_kredietvorm><bd_hoofdsom>12000</bd_hoofdsom>" &
                              "<bd_maandlast>100</bd_maandlast><an_mnd_looptijd>180</an_mnd_looptijd><restanthoofdsom><bd_restanthoofdsom>12000</bd_restanthoofdsom></restanthoofdsom></krediet>",
                              Aanvrager(Maanden(2500), "01-01-1955")), "INSERT INTO Tbl_Mij_GhfKrediettoetsing VALUES ('XX', 0, 3, 11);")

        nhg.GetMaxHypotheek(4.5F)
        ' 12 * 480.93 = 5771.16 a year.
        Assert.Equal(12 * 480.93, CDbl(nhg.GetBd_JaarlastKredieten(0, 1)), 0.01)
    End Sub

    <Fact>
    Public Sub CalcToetsrente_WeighsEachPartAtTheStateRateWhenItsFixedPeriodIsUnderTenYears()
        Dim aanvragers = Aanvrager(Maanden(4000))
        ' Fixed 60 months: 5.0 instead of 4.8; fixed 120 months or to the end: its own rate.
        Assert.Equal(5.0F, Load(Advies(Deel(100000, "4,8", 5, 60), aanvragers)).CalcToetsrente())
        ' A fixed period of 120 months is not under ten years, so the part keeps its 4.8.
        Assert.Equal(4.8F, Load(Advies(Deel(100000, "4,8", 5, 120), aanvragers)).CalcToetsrente())
        ' (200000 * 4.2 + 100000 * 5.0) / 300000 over equal terms.
        Assert.Equal(4.467F, Load(Advies(Deel(200000, "4,2") & Deel(100000, "4,8", 5, 60), aanvragers)).CalcToetsrente())
    End Sub

    <Fact>
    Public Sub SelfEmployedIncome_UnderGhfIsTheLendersWeightedAverageCappedAtTheLastYear()
        Dim winst = Function(j1 As Integer, j2 As Integer, j3 As Integer) "<inkomenspecificatie><winstuitonderneming>" & Maanden(1) & "<bd_resultaatjaar1>" & j1 &
            "</bd_resultaatjaar1><bd_resultaatjaar2>" & j2 & "</bd_resultaatjaar2><bd_resultaatjaar3>" & j3 & "</bd_resultaatjaar3></winstuitonderneming></inkomenspecificatie>"
        ' Three years' results per applicant, which lender XX weighs 3, 2 and 1 from
        ' bd_resultaatjaar1 down.
        Dim nhg = Load(Advies(Deel(200000, "4,5"), Aanvrager(winst(60000, 48000, 36000)) & Aanvrager(winst(30000, 60000, 60000), "20-09-1992")))

        nhg.GetMaxHypotheekGhf(4.5F)
        ' XX: (3 * 5000 + 2 * 4000 + 3000) / 6 = 4333.33, counted for 90%; the second is capped at 2500.
        Assert.Equal(3900.0, nhg.GetInkomen(1, 1), 0.01)
        ' 30000, 60000 and 60000 are 2500, 5000 and 5000 a month; (3 * 2500 + 2 * 5000 + 5000) / 6
        ' = 3750, capped at year 1's 2500, then 90% gives 2250.
        Assert.Equal(2250.0, nhg.GetInkomen(2, 1), 0.01)
        Assert.Contains("- Bij aanvrager 1 is winst uit onderneming voor slechts 90% meegenomen.", nhg.Get_MeldingMeetellenInkomen())
    End Sub

    <Fact>
    Public Sub IncomeParts_UnderGhfCountForTheLendersShareUpToItsMaximum()
        Dim loon = Function(overwerk As Integer) "<inkomenspecificatie><inkomenuitarbeid>" & Maanden(4000) &
            "<bd_vastinkomen>36000</bd_vastinkomen><bd_overwerk>" & overwerk & "</bd_overwerk></inkomenuitarbeid></inkomenspecificatie>"
        ' Both earn 4000 a month with a fixed 36000, that is 3000 a month, and overtime of 12000
        ' or 24000 a year.
        Dim nhg = Load(Advies("<cd_geldgever>AB</cd_geldgever>" & Deel(200000, "4,5"), Aanvrager(loon(12000)) & Aanvrager(loon(24000), "20-09-1992")))

        ' The overtime inside the 4000 is swapped for its counted share: 4000 - 1000 + 500 = 3500
        ' and 4000 - 2000 + 600 = 2600.
        nhg.GetMaxHypotheekGhf(4.5F)
        ' AB counts overtime for 50%, at most 20% of the fixed 3000: 1000 counts 500, 2000 counts 600.
        Assert.Equal({3500.0, 2600.0}, {nhg.GetInkomen(1, 1), nhg.GetInkomen(2, 1)})
        Assert.Contains("- Bij aanvrager 2 is overwerk voor slechts € 600 per maand meegenomen.", nhg.Get_MeldingMeetellenInkomen())
    End Sub

    <Fact>
    Public Sub EnergyLabels_RaiseTheAllowedChargeByTheExemptionAboveTheIncomeMinimum()
        Dim lening = Deel(250000, "4,5")
        Dim nhg = Load(Advies(lening, Aanvrager(Maanden(5000))))
        Dim basis As Double = nhg.GetMaxHypotheek(4.5F)
        ' 5000 * 0.235 - 41.67 = 1133.33 a month, times AF.
        Assert.Equal((5000 * 0.235 - 500 / 12) * AF, basis, 0.01)
        Assert.Equal(0.0, nhg.Bd_VerruimingEbv)

        For Each label In {New With {.Klasse = 12, .Vrijstelling = 15000.0}, New With {.Klasse = 13, .Vrijstelling = 27000.0}}
            nhg.InitializeAdvies(Advies(lening, Aanvrager(Maanden(5000)), Koop & "<cd_energieklasse>" & label.Klasse & "</cd_energieklasse>"))
            Assert.Equal(basis + label.Vrijstelling, nhg.GetMaxHypotheek(4.5F), 0.01)
            Assert.Equal(label.Vrijstelling, nhg.Bd_VerruimingEbv)
        Next
        ' A new build without a label gets the EBV exemption; its market value is the price plus extra work.
        nhg.InitializeAdvies(Advies("<cd_financiering>2</cd_financiering>" & lening, Aanvrager(Maanden(5000)), Koop & "<bd_meerwerk>15000</bd_meerwerk>"))
        ' The price 320000 plus the extra work of 15000 gives the market value of 335000 checked
        ' next.
        Assert.Equal(basis + 9000, nhg.GetMaxHypotheek(4.5F), 0.01)
        Assert.Equal(335000.0, nhg.CalcBd_Marktwaarde())
        ' Below a yearly income of 33000 there is none.
        nhg.InitializeAdvies(Advies(lening, Aanvrager(Maanden(2000)), Koop & "<cd_energieklasse>12</cd_energieklasse>"))
        ' 2000 a month is 24000 a year, under 33000.
        nhg.GetMaxHypotheek(4.5F)
        Assert.Equal(0.0, nhg.Bd_VerruimingEbv)
    End Sub

    <Fact>
    Public Sub FallingIncome_AsksForTheExtraRepaymentWithinTheYearsOfTheHigherLayer()
        ' An income of 6000 a month in months 1-60 and 3000 in months 61-120.
        Dim nhg = Load(Advies("<bd_gewenstehypotheek>300000</bd_gewenstehypotheek>" & Deel(300000, "4,5"), Aanvrager(Maanden(6000, 1, 60) & Maanden(3000, 61, 120))))

        Dim melding As String = ""
        nhg.CheckAcceptatienormen(melding)
        ' The full-term layer carries 3000 * 0.235 - 500 / 12 a month; the rest of 300000 goes in 5 years.
        Dim extra As Double = 300000 - (3000 * 0.235 - 500 / 12) * AF
        ' 663.33 a month carries about 130916, which leaves 169084 to repay; the 5 years are the
        ' 60 months of the higher income.
        Assert.Equal(extra, nhg.Bd_Extra_Aflossing, 0.01)
        Assert.Equal(extra, nhg.Bd_VerplichteExtraAflossing, 0.01)
        Assert.Equal(5S, nhg.Jr_Extra_Aflossing)
        Assert.Contains("- Minimale extra aflossing € 169.084 in maximaal 5 jaar;", melding)
    End Sub

    <Fact>
    Public Sub OverruledIncomeUnderGhf_DeductsObligationsOnce()
        Dim nhg = Load(Advies(Deel(200000, "4,5"), Aanvrager(Maanden(5000), extra:="<verplichtingen>" & Maanden(500) & "</verplichtingen>")))
        ' Overrules applicant 1's income in year 1 with the same 5000.
        nhg.Bd_Inkomen(1, 1) = 5000

        ' The 500 of obligations comes off once: 5000 - 500 = 4500.
        Assert.Equal((4500 * 0.235 - 500 / 12) * AF, nhg.GetMaxHypotheekGhf(4.5F), 0.01)
    End Sub

    <Fact>
    Public Sub ActualCosts_GiveTheRoomPerPeriodBesideTheFictitiousCharge()
        Dim nhg = Load(Advies(Deel(250000, "4,5") & "<werkelijkemaandlast>" & Maanden(1200, 1, 360) & "</werkelijkemaandlast>", Aanvrager(Maanden(5000))))
        ' Set before GetMaxHypotheek, which then builds the periods of actual costs read below.
        nhg.In_WerkelijkeMaandlastToets = True
        nhg.GetMaxHypotheek(4.5F)

        ' One period, as the actual costs stay at 1200 over the whole term.
        Assert.Equal(1, nhg.GetAn_WerkelijkeMaandlastEnRuimte())
        Dim van, tm As Short, fictief, ruimteFictief, toegestaan, werkelijk, ruimte As Double
        nhg.Get_WerkelijkeMaandlastEnRuimteV2(0, van, tm, fictief, ruimteFictief, toegestaan, werkelijk, ruimte)
        ' Allowed 5000 * 0.235 - 500 / 12; the fictitious charge is the annuity of 250000.
        Dim allowed As Double = 5000 * 0.235 - 500 / 12
        Assert.Equal({1S, 360S}, {van, tm})
        ' 250000 / AF = 1266.71, so the room against the fictitious charge is 1133.33 - 1266.71 =
        ' -133.38, and against the actual 1200 it is -66.67; CentComparer compares each pair to
        ' the cent.
        Assert.Equal({250000 / AF, allowed - 250000 / AF, allowed, 1200, allowed - 1200}, {fictief, ruimteFictief, toegestaan, werkelijk, ruimte}, New CentComparer())
        nhg.Get_WerkelijkeMaandlastEnRuimte(0, van, tm, fictief, werkelijk, ruimte)
        Assert.Equal({250000 / AF, 1200, allowed - 1200}, {fictief, werkelijk, ruimte}, New CentComparer())
        ' The monthly room is capitalised as yearly interest at 4.5%: 250000 - 66.67 * 12 / 0.045
        ' is about 232222.
        Assert.Equal(250000 + (allowed - 1200) * 12 / 0.045, nhg.Bd_MaximaleHypotheekWerkelijkeMaandlast, 0.01)
        ' Costs that rise in month 61 close the first period at month 60.
        nhg.InitializeAdvies(Advies(Deel(250000, "4,5") & "<werkelijkemaandlast>" & Maanden(1200, 1, 60) & Maanden(1500, 61, 360) & "</werkelijkemaandlast>", Aanvrager(Maanden(5000))))
        nhg.In_WerkelijkeMaandlastToets = True
        nhg.GetMaxHypotheek(4.5F)
        Assert.Equal(2, nhg.GetAn_WerkelijkeMaandlastEnRuimte())
        Dim tm2 As Short
        nhg.Get_WerkelijkeMaandlastEnRuimte(0, van, tm, fictief, werkelijk, ruimte)
        nhg.Get_WerkelijkeMaandlastEnRuimte(1, van, tm2, fictief, werkelijk, ruimte)
        Assert.Equal({60S, 61S, 360S}, {tm, van, tm2})
    End Sub

    <Fact>
    Public Sub ResidualDebt_IsSpreadOverItsOwnTerm()
        Dim nhg = Load(Advies(Deel(200000, "4,5") & "<leningdeel><bd>20000</bd><bd_aftrekbaar>20000</bd_aftrekbaar><an_mnd>120</an_mnd><pc_rente>5</pc_rente>" &
                              "<cd_aflosvorm>1</cd_aflosvorm><in_restschuldfinanciering>True</in_restschuldfinanciering></leningdeel>", Aanvrager(Maanden(5000))))

        nhg.GetMaxHypotheek(4.5F)
        ' The residual-debt part keeps its own 120 months.
        Assert.Equal(120, nhg.CalcAn_Restschuld())
        ' 94.28135 is the annuity factor of 120 months at 5% a year, so 20000 needs about 212.13 a
        ' month.
        Assert.Equal(20000 / 94.28135, nhg.CalcMaandlastRestschuld(1), 0.01)
    End Sub

    <Fact>
    Public Sub Ghf_YearlyCalculationTakesTheTightestYearAndRepaysTheEarlierSurplus()
        ' Only run to fill Tarieven; the Nhg it creates is not used.
        Load(Advies(Deel(1, "4,5"), Aanvrager(Maanden(1))))
        Dim ghf As IGhf = CreateObject("Cyrilia.NhgLibrary.Ghf")
        ghf.Tarieven = Tarieven
        ghf.Init()
        ' Age and AOW age are given in months: 34 and 67 years.
        ghf.Leeftijd(1) = 34 * 12
        ghf.Lt_AOW(1) = 67 * 12
        ghf.Pc_Toetsrente = 4.5F
        ghf.Pc_Staatsrente = 5.0F
        ghf.An_Rentevast = 120
        ghf.An_Mnd_Looptijd = 360
        For jaar As Short = 1 To 10
            ' An income of 60000 in years 1-5 and 30000 in years 6-10.
            ghf.Bd_Inkomen(1, jaar) = If(jaar <= 5, 60000, 30000)
        Next
        ghf.Calc()

        ' Years 6-10 carry 30000 * 23.5% a year; the 7050 more of years 1-5 is repaid over 60 months.
        Assert.Equal(CByte(6), ghf.Jr_Zwaarst)
        Assert.Equal({23.5, 1200.0, 31514.0, 5.0}, {CDbl(ghf.Pc_Woonquote), ghf.Bd_Ghf_Factor, ghf.Bd_ExtraAflossing, CDbl(ghf.An_ExtraAflossing)})
        ' The maximum is the 587.5 a month of the tightest year (7050 / 12) times AF, plus the
        ' extra repayment; no administration costs are taken off here.
        Assert.Equal(587.5 * AF + 31514, ghf.Bd_MaxHypotheek, 0.01)
    End Sub

    Private Class CentComparer
        Implements Collections.Generic.IEqualityComparer(Of Double)
        ''' <summary>
        ''' Two doubles count as equal when they are less than a cent apart.
        ''' </summary>
        Public Overloads Function Equals(x As Double, y As Double) As Boolean Implements Collections.Generic.IEqualityComparer(Of Double).Equals
            Return Math.Abs(x - y) < 0.01
        End Function
        Public Overloads Function GetHashCode(obj As Double) As Integer Implements Collections.Generic.IEqualityComparer(Of Double).GetHashCode
            ' Every value gets the same hash, so only Equals decides, and values within a cent are
            ' never kept apart by their hash.
            Return 0
        End Function
    End Class

End Class
