' TariefLibrary (011): loads the tariffs of norm year 2024 (the period of Tarieven.sql) from the database
' given and prints, for the income given, the income tax, the work credit, the NHG allowed housing-cost
' percentage at the interest rate given and the NHG guarantee fee on the mortgage given.
' Examples Tarieven <database file> <income> [<interest rate, 4.2>] [<mortgage, 250000>]
Module Tarieven

    Public Sub Run(args As String())
        Dim inkomen As Double = Val(args(1))
        Dim rente As Single = If(args.Length > 2, Val(args(2)), 4.2)
        Dim hypotheek As Double = If(args.Length > 3, Val(args(3)), 250000)

        Dim tarieven = CreateObject("TariefLibrary.Cyrilia.TariefLibrary.Tarieven")
        tarieven.Om_ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & args(0)
        tarieven.Jr_Norm = 2024
        tarieven.ReadFromDatabase()

        Console.WriteLine("Tariffs " & tarieven.Om_Versie & ", fiscal year " & tarieven.Jr_Fiscaal & ", norm " & tarieven.GetNormjaar() & "-" & tarieven.Mnd_Norm)
        Console.WriteLine("Income tax box 1 on " & inkomen & ": " & tarieven.Bd_Belasting(inkomen, True) & " (inactive " & tarieven.Bd_Belasting(inkomen, False) & "), top rate " & tarieven.Pc_HoogsteBelastingSchijf(inkomen, True) & "%")
        Console.WriteLine("Work credit: " & tarieven.GetArbeidskorting(inkomen, False))
        Console.WriteLine("NHG allowed housing cost at " & rente & "%: " & tarieven.Nhg.GetPc_Toegestane_FinLast(inkomen, False, False, False, rente) & "%")
        Console.WriteLine("NHG guarantee fee on " & hypotheek & ": " & tarieven.Nhg.Bd_BorgtochtProvisie(hypotheek))
    End Sub

End Module
