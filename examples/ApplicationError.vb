' BelroLix: shows the error dialog for the message given, as a COM client raises it, then prints the error text.
' Examples ApplicationError <message>
Module ApplicationError

    Public Sub Run(args As String())
        Dim appError = CreateObject("BelroLix.ApplicationError")
        appError.Om_ProduktNaam = "Examples"
        appError.Om_Maatschappij = "Welrivia"
        appError.Om_Project = "Examples"
        appError.Om_Component = "ApplicationError.vb"
        appError.Om_Functie = "Run"
        appError.Om_MeldingGebruiker = args(0)
        Try
            Throw New InvalidOperationException(args(0))
        Catch ex As Exception
            appError.Om_Nummer = Err.Number
            appError.Om_Omschrijving = ex.Message
            appError.Om_Source = ex.Source
            appError.ExceptionInfo = ex
        End Try
        appError.ShowError()
        Console.WriteLine(appError.ToString())
    End Sub

End Module
