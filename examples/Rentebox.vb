' RenteLibrary: lists the lenders in a rate box and looks up one rate by market value.
' Examples Rentebox <connection string> [<lender> <arrangement> <mortgage form> <rate form> <rate kind> <fixed months> <market value %> <NHG 0/1>]
Module Rentebox

    Public Sub Run(args As String())
        Dim rentebox = CreateObject("Cyrilia.RenteLibrary.Rentebox")
        rentebox.Initialize(args(0))
        Console.WriteLine("Lenders: " & rentebox.GetMaatschappijen())
        If args.Length < 9 Then Return
        Dim bovenmarge, ondermarge, rente As Single
        rentebox.GetRentePc(args(1), args(2), args(3), args(4), 0, 0, args(5), args(6), 0, 0, bovenmarge, ondermarge, rente, -32767, args(7), args(8))
        Console.WriteLine("Rate: " & rente & " (upper margin " & bovenmarge & ", lower margin " & ondermarge & ")")
    End Sub

End Module
