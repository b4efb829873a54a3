' NhgLibrary (005): loads the tariffs of norm year 2024 (the period of Tarieven.sql) from the database
' given, loads the case XML file given into Nhg as its COM client does, and prints the test rate, the
' maximum mortgage on income, the NHG guarantee fee on the proposed mortgage and the acceptance
' result with its messages. The client runs with Dutch settings, which the case's numbers and dates
' follow.
' Examples Nhg <database file> <case XML file>
Module Nhg

    Public Sub Run(args As String())
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("nl-NL")

        Dim tarieven = CreateObject("TariefLibrary.Cyrilia.TariefLibrary.Tarieven")
        tarieven.Om_ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & args(0)
        tarieven.Jr_Norm = 2024
        tarieven.ReadFromDatabase()

        Dim nhg = CreateObject("Cyrilia.NhgLibrary.Nhg")
        nhg.Tarieven = tarieven
        Dim advies As String = IO.File.ReadAllText(args(1))
        nhg.InitializeAdvies(advies)

        Dim toetsrente As Single = nhg.CalcToetsrente()
        Console.WriteLine("Test rate: " & toetsrente & "%")
        Console.WriteLine("Maximum mortgage on income: " & Math.Round(nhg.GetMaxHypotheek(toetsrente), 2) & " (housing-cost ratio " & nhg.Pc_Woonquote & "%, tightest month " & nhg.Mnd_Zwaarst & ")")

        Dim melding As String = ""
        Dim geldig As Boolean = nhg.CheckAcceptatienormen(melding)
        Console.WriteLine("Proposed maximum mortgage: " & nhg.Bd_MaxHypotheekVoorstel & ", NHG guarantee fee on it: " & nhg.Bd_BorgtochtProvisie(nhg.Bd_MaxHypotheekVoorstel))
        Console.WriteLine("Acceptance: " & If(geldig, "accepted", "not accepted"))
        If melding <> "" Then Console.WriteLine(melding)
    End Sub

End Module
