Imports Mono.Data.Sqlite

' Each test makes Tarieven.mdb from the shipped Tarieven.sql (fiscal year 2024, norm period 2024-01),
' creates Tarieven as its COM client does and loads it; the expected values are worked out from the
' rows of that script.
Public Class TarievenTests
    Implements IDisposable

    ''' <summary>
    ''' Each test class instance gets its own temp file, as in RenteboxTests, so tests that change
    ''' rows do not affect one another.
    ''' </summary>
    Private ReadOnly File As String = Path.Combine(Path.GetTempPath(), "tarieven" & Guid.NewGuid().ToString("N") & ".mdb")
    ''' <summary>
    ''' Typed as the concrete class, so the calls below are early bound even though the object comes
    ''' from CreateObject.
    ''' </summary>
    Private ReadOnly Tarieven As Tarieven

    ''' <summary>
    ''' The order matters here: the database has to exist, and the connection string and Jr_Norm
    ''' have to be set, before ReadFromDatabase loads the 2024 norms.
    ''' </summary>
    Public Sub New()
        Execute(IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tarieven.sql")))
        Tarieven = CreateObject("TariefLibrary.Cyrilia.TariefLibrary.Tarieven")
        Tarieven.Om_ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & File & ";Jet OLEDB:Database Password=x"
        Tarieven.Jr_Norm = 2024
        Tarieven.ReadFromDatabase()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(File)
    End Sub

    ''' <summary>
    ''' Opens and closes its own connection on each call, so tests can change rows after
    ''' construction and then have Tarieven read them again.
    ''' </summary>
    Private Sub Execute(sql As String)
        Using connection As New SqliteConnection("Data Source=" & File)
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ReadFromDatabase_LoadsTheFiscalYearAndTheNormPeriod()
        Assert.Equal({"2024.1", "2024", "2024", "1"}, {Tarieven.Om_Versie, CStr(Tarieven.Jr_Fiscaal), CStr(Tarieven.GetNormjaar()), CStr(Tarieven.Mnd_Norm)})
        Assert.Equal(3000.0, Tarieven.Bd_Max_Provisie)
        Assert.Equal("promille", Tarieven.Bd_EenheidDekking)
        Assert.Equal({30.0F, 1.875F}, {Tarieven.Jaarruimte.Pc_Premiegrondslag, Tarieven.Jaarruimte.Pc_Pensioenaangroei})
        Assert.Equal(100.0F, Tarieven.Ghf.Pc_MaxOnderpand)
    End Sub

    <Fact>
    Public Sub Bd_Belasting_SumsTheBracketsEachCutToWholeUnits()
        ' The boolean picks between two rate columns for the same brackets, as Pc_BelastingSchijf
        ' shows with 36.97 against 19.07. Box 2 on 100000 is the sum of two brackets, 16415 and
        ' 10890.
        Assert.Equal(18484.0, Tarieven.Bd_Belasting(50000, True))
        Assert.Equal(11665.0, Tarieven.Bd_Belasting(50000, False))
        Assert.Equal(40036.0, Tarieven.Bd_Belasting(100000, True))
        Assert.Equal(16415.0 + 10890.0, Tarieven.Bd_BelastingBox2(100000))
    End Sub

    <Fact>
    Public Sub Brackets_CapAtTheirTopExceptTheOpenLastAndTakeTheActiveOrInactiveRate()
        ' At an income of 100000, bracket 2 stops at its top (37420) and bracket 3 takes the rest
        ' (24482). At 50000 bracket 3 is not reached and gives 0.
        Assert.Equal({37420.0, 24482.0, 0.0}, {Tarieven.Bd_BelastingSchijf(2, 100000), Tarieven.Bd_BelastingSchijf(3, 100000), Tarieven.Bd_BelastingSchijf(3, 50000)})
        ' There is no fourth bracket, so its rate is 0 and no error is raised.
        Assert.Equal({36.97F, 19.07F, 0F}, {Tarieven.Pc_BelastingSchijf(1, True), Tarieven.Pc_BelastingSchijf(1, False), Tarieven.Pc_BelastingSchijf(4, True)})
        ' At 50000 the highest bracket reached is still the first at 36.97, while 100000 reaches
        ' the top rate of 49.5.
        Assert.Equal({36.97F, 49.5F}, {Tarieven.Pc_HoogsteBelastingSchijf(50000, True), Tarieven.Pc_HoogsteBelastingSchijf(100000, True)})
    End Sub

    <Fact>
    Public Sub GetArbeidskorting_TakesTheBandOfTheIncomeForTheAowFlag()
        ' The AOW flag selects a separate set of bands, and an income of 200000 gives 0.
        Assert.Equal(4878.0, Tarieven.GetArbeidskorting(50000, False))
        Assert.Equal(2500.0, Tarieven.GetArbeidskorting(50000, True))
        Assert.Equal(0.0, Tarieven.GetArbeidskorting(200000, False))
    End Sub

    <Fact>
    Public Sub Deductions_FollowTheOwnHomeBracketsAndThePhaseDown()
        ' The last argument compares to two decimal places. 400000 gives 1400, which is 0.35%.
        Assert.Equal(1400.0, Tarieven.Bd_Huurwaarde(400000), 2)
        Assert.Equal(20800.0, Tarieven.Bd_Huurwaarde(2000000), 2)
        ' The maximum deduction percentage depends on the year given and falls from 52 in 2013 to
        ' 38 in 2025.
        Assert.Equal({52.0F, 50.5F, 46.0F, 40.0F, 38.0F}, {Tarieven.Get_Pc_MaxAftrek(2013), Tarieven.Get_Pc_MaxAftrek(2016), Tarieven.Get_Pc_MaxAftrek(2020), Tarieven.Get_Pc_MaxAftrek(2022), Tarieven.Get_Pc_MaxAftrek(2025)})
        Assert.Equal({3750.0, 5030.0}, {Tarieven.Bd_ZelfstandigenAftrek(50000), Tarieven.Bd_ZelfstandigenAftrekInJaar(2023)})
    End Sub

    <Fact>
    Public Sub Bd_MeewerkAftrek_TakesTheHighestBandTheHoursReach()
        ' 1000 hours gives 2000 and 1800 hours gives 4000. 500 hours is below every band and gives
        ' 0.
        Assert.Equal({2000.0, 4000.0, 0.0}, {Tarieven.Bd_MeewerkAftrek(1000, 100000), Tarieven.Bd_MeewerkAftrek(1800, 100000), Tarieven.Bd_MeewerkAftrek(500, 100000)})
    End Sub

    <Fact>
    Public Sub SocialPremiums_CapTheIncomeAndLookUpTheWgaSupplement()
        ' The income of 80000 is above the cap of 261 days × 256.54 = 66956.94, so the premium is
        ' 2.64% of the cap, about 1767.66.
        Assert.Equal(261 * 256.54 * 0.0264, Tarieven.Bd_WW_PremieWerkgever(80000), 2)
        ' A key of 50 finds a supplement of 28, while 20 finds none and gives 0.
        Assert.Equal({28.0F, 0F}, {Tarieven.GetPcWGAAanvullend(50), Tarieven.GetPcWGAAanvullend(20)})
    End Sub

    <Fact>
    Public Sub PurchaseCosts_TakeTheirBracketWithVatAndCharges()
        Assert.Equal(4356.0, Tarieven.Bd_Courtage(300000))
        Assert.Equal(799.0, Tarieven.Bd_Taxatie(600000))
        Assert.Equal(1341.0, Tarieven.Bd_Transportakte(300000, True))
        Assert.Equal(935.0, Tarieven.Bd_Hypotheekakte(300000, True))
        Assert.Equal(340.0, Tarieven.GetBd_OverdrachtErfpacht(0, 1000, #1/1/1900#, 2))
    End Sub

    <Fact>
    Public Sub Bd_Kinderbijslag_CountsTheAgeByBirthday()
        ' Age counts from the birthday itself: on the fourth birthday the child is 4 (280), and on
        ' the sixth it is 6 (340). At 18 the result is 0.
        Assert.Equal(280.0, Tarieven.Bd_Kinderbijslag(#6/15/2020#, #6/15/2024#, 1))
        Assert.Equal(340.0, Tarieven.Bd_Kinderbijslag(#3/1/2000#, #3/1/2006#, 1))
        Assert.Equal(0.0, Tarieven.Bd_Kinderbijslag(#1/1/2000#, #1/1/2018#, 1))
    End Sub

    <Fact>
    Public Sub Funds_AreFoundByNameOrCodeAndNumberedFromOne()
        ' GetFondsNr and GetFondsNrByCode count from one; GetFondsId below counts from zero, so
        ' code "aan" here and "AAN" there give the same fund as 2 and 1.
        Assert.Equal({1, 2, 10}, {Tarieven.GetFondsNr("AB", 10, "mix"), Tarieven.GetFondsNrByCode("AB", 10, "aan"), Tarieven.GetPunten("AB", 1, 2)})
        Assert.Equal({50.0F, 15.0F, 25.0F, 0.6F, 7.5F}, {Tarieven.Pc_BeleggingMix(1), Tarieven.Pc_ValutaRisicoMix(1), Tarieven.Pc_ValutaRisicoAandelen(2), Tarieven.Pc_Verkoopkosten(2), Tarieven.Pc_VoorbeeldRendement(2)})
        Assert.Equal(7.0, Tarieven.Pc_GemRendement("Offensief"))
        ' GetFondsId gives the zero-based index, and -1 for a code that no fund has.
        Assert.Equal({1, -1}, {Tarieven.GetFondsId("AB", "AAN"), Tarieven.GetFondsId("AB", "XYZ")})
    End Sub

    <Fact>
    Public Sub Bd_Reiskosten_TakesTheHighestStartDistanceReachedForTheTransportFlag()
        ' 12 km reaches the band worth 500 and 40 km the band worth 800. The transport flag
        ' switches to its own bands, giving 400 at 10 km.
        Assert.Equal({500.0, 800.0, 400.0}, {Tarieven.Bd_Reiskosten(False, 12), Tarieven.Bd_Reiskosten(False, 40), Tarieven.Bd_Reiskosten(True, 10)})
    End Sub

    <Fact>
    Public Sub BandLookups_StopAtAMatchingBandThatGrantsNothing()
        ' Adds a travel band and a co-working band that start at 0 and grant 0, and sets a
        ' valuation bracket whose franchise of 200000 is above the 150000 asked for. A lookup that
        ' reaches one of these bands has to return 0 there.
        Execute("INSERT INTO Tbl_Reiskosten VALUES (2024, FALSE, 0, 0); INSERT INTO Tbl_MeewerkAftrek VALUES (2024, 0, 0);" &
                "UPDATE Tbl_Taxatie SET Txi_Bd_Franchise = 200000, Txi_Bd_Vast = 0, Txi_Bd_Min = 0 WHERE Txi_Bd_VanAf = 0;")
        ' Loads again so the changed rows are used.
        Tarieven.ReadFromDatabase()
        ' Runs on a task and waits at most ten seconds, so a lookup that never returns fails the
        ' test instead of stalling the run.
        Dim lookups = Threading.Tasks.Task.Run(Function() {Tarieven.Bd_Reiskosten(False, 5), Tarieven.Bd_MeewerkAftrek(500, 100000), Tarieven.Bd_Taxatie(150000)})
        Assert.True(lookups.Wait(10000))
        Assert.Equal({0.0, 0.0, 0.0}, lookups.Result)
    End Sub

    <Fact>
    Public Sub Bd_OuderenToeslag_TakesTheBandTheIncomeReachesIncludingTheLowest()
        ' An income of 10000, equal to the lowest band's start, still gets that band's 150, while
        ' 20000 gets 100.
        Assert.Equal(150.0, Tarieven.Bd_OuderenToeslag(False, 10000, 0, 10000))
        Assert.Equal(100.0, Tarieven.Bd_OuderenToeslag(False, 20000, 0, 10000))
    End Sub

    <Fact>
    Public Sub Nhg_GivesTheAllowedHousingCostTheStudyLoanFactorAndTheFee()
        Assert.Equal(23.5, Tarieven.Nhg.GetPc_Toegestane_FinLast(35000, False, False, False, 4.2F))
        Assert.Equal({0.3F, 0.75F}, {Tarieven.Nhg.GetPc_Studielening(0.5, 420), Tarieven.Nhg.GetPc_Studielening(2, 180)})
        ' With the 2024 norm, a guarantee of 250000 costs a fee of 1525.
        Assert.Equal(1525.0, Tarieven.Nhg.Bd_BorgtochtProvisie(250000))
    End Sub

    <Fact>
    Public Sub GetPc_Toegestane_FinLast_TakesTheRateGroupAndIncomeBracketFloorsAtOne()
        Dim nhg = Tarieven.Nhg
        ' Each result depends on the rate and income bracket: 25000 at 3.5 gives 20, and 35000
        ' gives 21 or 26 depending on the flags. A rate of 2.5 gives the floor of 1.
        Assert.Equal({20.0, 21.0, 26.0, 1.0}, {nhg.GetPc_Toegestane_FinLast(25000, False, False, False, 3.5F), nhg.GetPc_Toegestane_FinLast(35000, True, False, False, 4.2F),
                                               nhg.GetPc_Toegestane_FinLast(35000, False, False, True, 4.2F), nhg.GetPc_Toegestane_FinLast(35000, False, False, False, 2.5F)})
        ' An income below the first bracket must also end at the floor of 1, and it runs under a
        ' timeout for the same reason as above.
        Dim belowFirstBracket = Threading.Tasks.Task.Run(Function() nhg.GetPc_Toegestane_FinLast(15000, False, False, False, 4.2F))
        Assert.True(belowFirstBracket.Wait(10000))
        Assert.Equal(1.0, belowFirstBracket.Result)
    End Sub

    <Fact>
    Public Sub Jr_Norm_ReloadsTheNhgAndGhfNormsOfAnotherPeriod()
        ' Each norm table gets a copy of its row, then rowid 2 is moved to 2025 with a different
        ' value. rowid 2 is the copy only while each table holds a single row.
        Execute("INSERT INTO Tbl_Nhg_Tarieven SELECT * FROM Tbl_Nhg_Tarieven; UPDATE Tbl_Nhg_Tarieven SET Jr_Norm = 2025, Pc_Provisie = 0.5 WHERE rowid = 2;" &
                "INSERT INTO Tbl_GhfTarieven SELECT * FROM Tbl_GhfTarieven; UPDATE Tbl_GhfTarieven SET Jr_Norm = 2025, Pc_MaxOnderpand = 90 WHERE rowid = 2;")
        ' Setting Jr_Norm alone loads the other period, with no ReadFromDatabase call.
        Tarieven.Jr_Norm = 2025
        ' Only Pc_Provisie changed, to 0.5, and the fee on 250000 drops from 1525 to 1275.
        Assert.Equal({1275.0, 90.0, 2025.0}, {Tarieven.Nhg.Bd_BorgtochtProvisie(250000), Tarieven.Ghf.Pc_MaxOnderpand, Tarieven.GetNormjaar()})
        ' A year with no rows throws a plain Exception with this message.
        Assert.Equal("Er bestaan geen tarieven voor normjaar 2030.", Assert.Throws(Of Exception)(Sub() Tarieven.Jr_Norm = 2030).Message)
    End Sub

    <Fact>
    Public Sub LenderRules_TakeTheArrangementThenArrangementZeroThenXX()
        ' ZZ has no woonquote rule of its own or under arrangement 0, so the result is 0.
        Assert.Equal({28.0F, 27.0F, 0F}, {Tarieven.GetWoonquote("AB", 4.5, 45000, 30), Tarieven.GetWoonquote("AB", 4, 45000, 30), Tarieven.GetWoonquote("ZZ", 4.5, 45000, 30)})
        ' For ZZ, types 2 and 1 come from the XX rules, giving 90 and 100.
        Assert.Equal({80.0F, 70.0F, 90.0F, 100.0F}, {Tarieven.GetPc_InkomenMeetellen("AB", 5, 2, 0), Tarieven.GetPc_InkomenMeetellen("AB", 7, 2, 0),
                                                   Tarieven.GetPc_InkomenMeetellen("ZZ", 0, 2, 0), Tarieven.GetPc_InkomenMeetellen("ZZ", 0, 1, 0)})
        Assert.Equal("Winst uit onderneming", Tarieven.GetOm_InkomenMeetellen("AB", 5, 2, 0))
        Assert.Equal({True, False, True, True}, {Tarieven.In_ToetsinkomenUwv("AB", 5), Tarieven.In_ToetsinkomenUwv("AB", 7), Tarieven.In_Perspectiefverklaring("AB", 7), Tarieven.In_Werkgeversverklaring("ZZ", 0)})
        Assert.Equal(2, Tarieven.GetGhfToetsInfo("AB", 5).Cd_GemiddeldResultaat)
        ' Doorlopend krediet for ZZ gets its method through XX, while studielening finds none and
        ' gives E_tmOnbekend.
        Assert.Equal({ENUM_ToetsmethodeType.E_tmHoogste2PcOKredietsomEnWL, ENUM_ToetsmethodeType.E_tm2PcKredietlimiet, ENUM_ToetsmethodeType.E_tmOnbekend},
                     {Tarieven.Get_Toetsmethode("AB", 0, ENUM_KredietvormType.E_kvAflopendKrediet), Tarieven.Get_Toetsmethode("ZZ", 0, ENUM_KredietvormType.E_kvDoorlopendKrediet),
                      Tarieven.Get_Toetsmethode("ZZ", 0, ENUM_KredietvormType.E_kvStudielening)})
        ' An income of 30000 gives 4 and 50000 gives 4.5, and the flag lowers 30000 to 3.
        Assert.Equal({4.0F, 4.5F, 3.0F}, {Tarieven.GetPc_CHF_Factor(30000, False, 4), Tarieven.GetPc_CHF_Factor(50000, False, 4), Tarieven.GetPc_CHF_Factor(30000, True, 4)})
    End Sub

    <Fact>
    Public Sub GetBeperkingInkomen_FindsEachLimitWithoutEmptySlots()
        Assert.Equal({75.0F, 50.0F, 60.0F, 100.0F}, {Tarieven.GetBeperkingInkomen("AB", 5, ENUM_InkomenOnderdeelType.E_ioOverwerk).Value.Pc_Meetellen,
                                                   Tarieven.GetBeperkingInkomen("AB", 7, ENUM_InkomenOnderdeelType.E_ioOverwerk).Value.Pc_Meetellen,
                                                   Tarieven.GetBeperkingInkomen("AB", 7, ENUM_InkomenOnderdeelType.E_ioProvisie).Value.Pc_Meetellen,
                                                   Tarieven.GetBeperkingInkomen("CD", 0, ENUM_InkomenOnderdeelType.E_ioProvisie).Value.Pc_Meetellen})
        ' An unknown income part gives no value at all rather than an empty limit.
        Assert.False(Tarieven.GetBeperkingInkomen("AB", 0, ENUM_InkomenOnderdeelType.E_ioOnbekend).HasValue)
        ' Gratificatie has no limit under arrangement 7, so the result has no value.
        Assert.False(Tarieven.GetBeperkingInkomen("AB", 7, ENUM_InkomenOnderdeelType.E_ioGratificatie).HasValue)
    End Sub

    <Fact>
    Public Sub GetKredietNorm_FallsBackToXXWhoseLimitsAreItsOwn()
        ' CD has no norm of its own, so the XX norm comes back, keeping XX as its lender code.
        Assert.Equal({"AB", "XX"}, {Tarieven.GetKredietNorm("AB").Cd_Mij, Tarieven.GetKredietNorm("CD").Cd_Mij})
        Assert.Equal({50000.0, 25000.0}, {Tarieven.GetKredietNorm("AB").GetKredietgrens(1).Bd_Maximum, Tarieven.GetKredietNorm("CD").GetKredietgrens(1).Bd_Maximum})
        ' Limit 2 does not exist for AB, so the lookup gives Nothing.
        Assert.Null(Tarieven.GetKredietNorm("AB").GetKredietgrens(2))
    End Sub

    <Fact>
    Public Sub GetKoopsubsidieOpslag_TakesTheHighestIncomeStepForTheAge()
        ' At age 30, an income of 10000 reaches the step worth 0.5 and 35000 the one worth 0.3. At
        ' age 40 the result is 0.
        Assert.Equal({0.3F, 0.5F, 0F}, {Tarieven.GetKoopsubsidieOpslag(35000, 30), Tarieven.GetKoopsubsidieOpslag(10000, 30), Tarieven.GetKoopsubsidieOpslag(35000, 40)})
    End Sub

End Class
