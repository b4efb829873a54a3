Imports Cyrilia.RenteLibrary
Imports Mono.Data.Sqlite

' Each test makes a rate box from the shipped Rentebox.sql (lender AB by market-value class: without NHG
' 0-60, 60-80, 80-90, 90-open; with NHG one open class) plus the same tables for DL, rated by execution
' percentage, and calls Rentebox as its COM client does.
Public Class RenteboxTests
    Implements IDisposable

    ' DL's rows; the Rente columns are those of Rentebox.sql.
    Private Const Rows As String =
        "INSERT INTO Arrangementen_DL VALUES (3, 'Basis', '2023-01-01');" &
        "INSERT INTO Hypotheken_DL VALUES (3, 20, 'Lineair', 3);" &
        "INSERT INTO Rentesoorten_DL VALUES (2, 1, 'Rentevast', 1, 'R10'), (2, 2, 'Variabel', 3, 'V'), (2, 4, 'Overbrugging', 0, 'O');" &
        "INSERT INTO Rente_DL VALUES (3,20,1,2,0,120,0,0,0,100,FALSE,0,0,FALSE,0.2,0.1,4.1), (3,20,1,2,0,120,0,0,100,125,FALSE,0,0,FALSE,0.2,0.1,4.3), " &
        "(3,20,2,2,0,1,0,0,0,0,FALSE,0,0,FALSE,0,0,5), (3,20,4,2,0,12,0,0,0,0,FALSE,0,0,FALSE,0,0,6), (3,20,1,2,2,60,0,0,0,100,FALSE,0,0,FALSE,0.2,0.1,3.9);"

    ''' <summary>
    ''' Each test class instance gets its own file in the temp folder, named with a dash-free GUID,
    ''' so tests do not share a database. The .mdb extension is only a name, because the content is
    ''' written through SQLite.
    ''' </summary>
    Private ReadOnly File As String = Path.Combine(Path.GetTempPath(), "rentebox" & Guid.NewGuid().ToString("N") & ".mdb")
    ''' <summary>
    ''' This is set once in the constructor from a late-bound COM creation and is used only through
    ''' the IRentebox interface.
    ''' </summary>
    Private ReadOnly Rentebox As IRentebox

    ''' <summary>
    ''' Builds the whole database in a single command, then creates the COM object and points it at
    ''' the file that command just filled.
    ''' </summary>
    Public Sub New()
        Dim script = IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Rentebox.sql"))
        Using connection As New SqliteConnection("Data Source=" & File)
            connection.Open()
            ' The command runs three parts in order: the full script for AB; the text before the
            ' script's first INSERT, with every "_AB" turned into "_DL", so DL gets AB's table
            ' definitions but none of AB's rows; and then DL's own rows. This depends on the
            ' script putting all its INSERTs after its CREATEs. If the script had no INSERT at
            ' all, IndexOf would return -1 and Remove would throw.
            Using command As New SqliteCommand(script & script.Remove(script.IndexOf("INSERT")).Replace("_AB", "_DL") & Rows, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
        ' CreateObject resolves the ProgID at run time, so the library has to be registered for
        ' COM where the tests run.
        Rentebox = CreateObject("Cyrilia.RenteLibrary.Rentebox")
        ' Initialize takes an OLE DB connection string to the same file that the SQLite connection
        ' wrote, which is closed by this point.
        Rentebox.Initialize("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & File & ";Jet OLEDB:Database Password=x")
    End Sub

    ''' <summary>
    ''' Deletes only the file that this instance created.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(File)
    End Sub

    ''' <summary>
    ''' Shared by the rate tests. It fixes the fifth argument to 0, the period to 120, the next two
    ''' to 0 and the following one to -32767, and it drops the two margin outputs.
    ''' </summary>
    Private Function Rate(mij As String, arrangement As Short, hypvorm As Short, rentevorm As Short, executie As Single, soort As Short, marktwaarde As Single, nhg As Short) As Single
        Dim boven, onder, rente As Single
        ' The call fills boven, onder and rente through its parameters; when no row matches, the
        ' tests expect rente to be 0.
        Rentebox.GetRentePc(mij, arrangement, hypvorm, rentevorm, 0, executie, soort, 120, 0, 0, boven, onder, rente, -32767, marktwaarde, nhg)
        Return rente
    End Function

    <Fact>
    Public Sub GetRentePc_GivesRateAndMarginsOfTheMarketValueClass()
        Dim boven, onder, rente As Single
        ' A market value of 85 without NHG falls in AB's 80-90 class, so the call fills rate 3.5,
        ' upper margin 0.1 and lower margin 0.05. They are compared in the order rate, upper,
        ' lower.
        Rentebox.GetRentePc("AB", 1, 10, 1, 0, 0, 1, 120, 0, 0, boven, onder, rente, -32767, 85, 0)
        Assert.Equal({3.5F, 0.1F, 0.05F}, {rente, boven, onder})
    End Sub

    <Fact>
    Public Sub GetRentePc_ClassesIncludeTheirUpperBoundAndNhgSelectsItsOwnRows()
        ' 80 is matched by the 60-80 class, not 80-90, because a class includes its upper bound.
        ' 95 lands in the open class from 90. With nhg 1, 85 finds the single open NHG class. An
        ' unknown lender "-" gives 0 and does not throw.
        Assert.Equal(3.35F, Rate("AB", 1, 10, 1, 0, 1, 80, 0))
        Assert.Equal(3.8F, Rate("AB", 1, 10, 1, 0, 1, 95, 0))
        Assert.Equal(3.0F, Rate("AB", 1, 10, 1, 0, 1, 85, 1))
        Assert.Equal(0F, Rate("-", 1, 10, 1, 0, 1, 85, 0))
    End Sub

    <Fact>
    Public Sub GetRentePc_MarketValueGoesBeforeTheCappedExecutionPercentage()
        ' With market value and NHG at -1, DL's execution percentage picks the row: 50 falls in
        ' 0-100 (4.1), and 130 is above the last class 100-125 and is capped into it (4.3). An
        ' execution of 0 gives 0. In the last call, market value 50 selects the 0-100 row even
        ' though execution 110 alone would select 100-125.
        Assert.Equal(4.1F, Rate("DL", 3, 20, 2, 50, 1, -1, -1))
        Assert.Equal(4.3F, Rate("DL", 3, 20, 2, 130, 1, -1, -1))
        Assert.Equal(0F, Rate("DL", 3, 20, 2, 0, 1, -1, -1))
        Assert.Equal(4.1F, Rate("DL", 3, 20, 2, 110, 1, 50, -1))
    End Sub

    <Fact>
    Public Sub OptionLists_GiveLendersArrangementsRepaymentFormsAgreementsAndVariants()
        ' EndsWith ignores any XML declaration before the root element. The lenders come in the
        ' order AB, DL.
        Assert.EndsWith("<maatschappijen><maatschappij>AB</maatschappij><maatschappij>DL</maatschappij></maatschappijen>", Rentebox.GetMaatschappijen())
        Assert.EndsWith("<arrangementen><arrangement><cd_arrangement>1</cd_arrangement><om_arrangement>Standaard</om_arrangement></arrangement></arrangementen>", Rentebox.GetArrangementen("AB"))
        ' Passing both lenders gives one combined list instead of one list per lender.
        Assert.EndsWith("<aflossingsvormen><aflossingsvorm>2</aflossingsvorm><aflossingsvorm>3</aflossingsvorm></aflossingsvormen>", Rentebox.GetAflosvormen({"AB", "DL"}))
        Assert.EndsWith("<soorten><soort>1</soort><soort>3</soort></soorten>", Rentebox.GetRentesoorten({"AB", "DL"}))
        Assert.EndsWith("<rentevarianten><rentevariant><srt_cd_rente>1</srt_cd_rente><srt_om_rente>Rentevast</srt_om_rente></rentevariant></rentevarianten>", Rentebox.GetRentevarianten("AB", 1, 10, 1))
    End Sub

    <Fact>
    Public Sub RateLists_GivePeriodsRatesMarketValueColumnsAndSurcharges()
        ' The period description repeats the rate of the class chosen by market value 85, and both
        ' margins follow as their own elements.
        Assert.EndsWith("<rentevastperiode><cd_periode>120</cd_periode><om_periode>10 jaar (Rente: 3.5%)</om_periode><pc_rente>3.5</pc_rente><pc_ondermarge>0.05</pc_ondermarge><pc_bovenmarge>0.1</pc_bovenmarge></rentevastperiode></rentevastperiodes>",
                        Rentebox.GetRentevastperiodes("AB", 1, 10, 1, 1, 0, 0, -32767, "", 85, 0))
        ' AB's period 120 comes back as cd_periode 12000.
        Assert.EndsWith("<rentevastperiode><cd_renteafspraak>1</cd_renteafspraak><cd_periode>12000</cd_periode></rentevastperiode></rentevastperiodes>", Rentebox.GetRentevastperiodesMeerdere({"AB"}))
        Dim rentes As New Xml.XmlDocument
        rentes.LoadXml(Rentebox.GetRentes({"AB", "DL"}, 0, 1, 120, 0, 0))
        ' Both lenders together give seven rate rows for these arguments.
        Assert.Equal(7, rentes.SelectNodes("/rentes/rente").Count)
        ' The first row is AB's annuity row for the 0-60 class without NHG, at 3.2.
        Assert.Equal("AB Standaard Annuiteit Rentevast 0 60 False 3.2", String.Join(" ", From name In {"cd_maatschappij", "om_arrangement", "om_hypotheek", "om_rentesoort", "pc_mwvanaf", "pc_mwtotmet", "in_nhg", "pc_rente"} Select rentes.SelectSingleNode("/rentes/rente/" & name).InnerText))
        ' An upper bound of 0 marks an open class. The list ends with AB's open class from 90 and
        ' the open NHG class.
        Assert.EndsWith("<marktwaardekolom><in_nhg>False</in_nhg><pc_mwvanaf>90</pc_mwvanaf><pc_mwtotmet>0</pc_mwtotmet></marktwaardekolom><marktwaardekolom><in_nhg>True</in_nhg><pc_mwvanaf>0</pc_mwvanaf><pc_mwtotmet>0</pc_mwtotmet></marktwaardekolom></marktwaardekolommen>",
                        Rentebox.GetMarktwaardeKolommen("AB", 1, 10, 1, 1, 0))
        ' This is compared whole, not by EndsWith, so this method's output has no declaration
        ' before the root. Each class carries its surcharge, rising from 0 for 0-60 to 0.6 for the
        ' open class.
        Assert.Equal("<risicoopslagen><risicoopslag pc_mw_vanaf=""0"" pc_mw_totmet=""60""><pc_opslag>0</pc_opslag></risicoopslag><risicoopslag pc_mw_vanaf=""60"" pc_mw_totmet=""80""><pc_opslag>0.15</pc_opslag></risicoopslag>" &
                     "<risicoopslag pc_mw_vanaf=""80"" pc_mw_totmet=""90""><pc_opslag>0.3</pc_opslag></risicoopslag><risicoopslag pc_mw_vanaf=""90"" pc_mw_totmet=""0""><pc_opslag>0.6</pc_opslag></risicoopslag></risicoopslagen>",
                     Rentebox.GetRenteRisicoKlasse("AB", 1, 10, 1, 1, 120, 0, 0, -32767, -1, 0))
    End Sub

    <Fact>
    Public Sub CodeLookups_FindAgreementRateKindLenderCodeMortgageFormDescriptionAndStartDate()
        Assert.Equal(1S, Rentebox.GetCd_Renteafspraak("AB", 1, 1))
        Assert.Equal(1S, Rentebox.GetCd_Rente("AB", 1, 1, 10))
        Assert.Equal("RV", Rentebox.GetCd_RenteMij("AB", 1, 1))
        Assert.Equal(10, Rentebox.GetCd_Hypvorm("AB", 1, 2))
        Assert.Equal("Rentevast", Rentebox.GetOm_Renteafspraak("AB", 1, 1, 10))
        Assert.Equal(#3/15/2024#, Rentebox.GetDt_IngangArrangement("AB", 1))
    End Sub

    <Fact>
    Public Sub GetCd_RenteMij_TakesTheAgreementIntoAccount()
        ' AB has no lender code for agreement 3, so an empty string comes back instead of "RV".
        Assert.Equal("", Rentebox.GetCd_RenteMij("AB", 1, 3))
    End Sub

    <Fact>
    Public Sub Limits_GiveTheHighestExecutionPercentageAndOpenMarketValue()
        ' 125 is the top of DL's highest execution class, and 999 is what comes back for AB, whose
        ' last class is open.
        Assert.Equal(125.0F, Rentebox.GetPc_MaxExecutie("DL", 3, 20, 1, 2, 0))
        Assert.Equal(999.0F, Rentebox.GetPc_MaxMarktwaarde("AB", 1, 10, 1, 1, 0))
    End Sub

    <Fact>
    Public Sub ExistenceChecks_FindMortgageFormsTestRatesAndRates()
        Assert.True(Rentebox.HasCd_Hypvorm("AB", 1, 10))
        ' Form 20 exists only in DL's tables, so AB does not have it.
        Assert.False(Rentebox.HasCd_Hypvorm("AB", 1, 20))
        Assert.True(Rentebox.HasToetsrente("AB", 1, 120, True))
        Assert.True(Rentebox.HasRentes("AB", 1, 10, 1, 1, 0, -32767, 120, 0, 0, 85, 0))
        ' No row has period 240. This call leaves out the trailing optional arguments.
        Assert.False(Rentebox.HasRentes("AB", 1, 10, 1, 1, 0, -32767, 240))
    End Sub

    <Fact>
    Public Sub HasToetsrente_FiltersOnTheRateForm()
        ' DL's period-120 rows exist for rate form 2 but not for rate form 1.
        Assert.True(Rentebox.HasToetsrente("DL", 3, 120, False, 0, -32767, 2))
        Assert.False(Rentebox.HasToetsrente("DL", 3, 120, False, 0, -32767, 1))
    End Sub

    <Fact>
    Public Sub GetRentevarianten_ModuleHTIKeepsOnlyTheVariantsAllowedForDL()
        ' Split gives one more piece than there are matches, so UBound 2 means two variants
        ' without a module.
        Assert.Equal(2, UBound(Split(Rentebox.GetRentevarianten("DL", 3, 20, 2), "<rentevariant>")))
        Assert.EndsWith("<rentevarianten><rentevariant><srt_cd_rente>2</srt_cd_rente><srt_om_rente>Variabel</srt_om_rente></rentevariant></rentevarianten>", Rentebox.GetRentevarianten("DL", 3, 20, 2, -32767, "HTI"))
    End Sub

    <Fact>
    Public Sub GetRentes_WithOnlyAMarketValueListsTheRatesOfThatClass()
        Dim rentes As New Xml.XmlDocument
        ' Arrangement, form, kind and period are left open, and only market value 85 is given,
        ' which yields one row: AB's 80-90 class at 3.5.
        rentes.LoadXml(Rentebox.GetRentes({"AB"}, 0, 0, -1, -1, 0, -32767, 0, 85, 0))
        Assert.Equal("3.5", rentes.SelectSingleNode("/rentes/rente/pc_rente").InnerText)
        Assert.Equal(1, rentes.SelectNodes("/rentes/rente").Count)
    End Sub

    <Fact>
    Public Sub GetRentevastperiodesMeerdere_ListsAgreementZeroAndWithoutBuildingTypeEveryType()
        ' For DL each period comes out multiplied by 100 (12 becomes 1200, 60 becomes 6000, 120
        ' becomes 12000, 1 becomes 100). Its agreement code is the one in the Rentesoorten_DL row
        ' of that rate kind: Overbrugging gives 0, Rentevast gives 1 and Variabel gives 3.
        Assert.EndsWith("<rentevastperiodes><rentevastperiode><cd_renteafspraak>0</cd_renteafspraak><cd_periode>1200</cd_periode></rentevastperiode>" &
                        "<rentevastperiode><cd_renteafspraak>1</cd_renteafspraak><cd_periode>6000</cd_periode></rentevastperiode>" &
                        "<rentevastperiode><cd_renteafspraak>1</cd_renteafspraak><cd_periode>12000</cd_periode></rentevastperiode>" &
                        "<rentevastperiode><cd_renteafspraak>3</cd_renteafspraak><cd_periode>100</cd_periode></rentevastperiode></rentevastperiodes>",
                        Rentebox.GetRentevastperiodesMeerdere({"DL"}))
    End Sub

End Class
