Imports BelroLix
Imports Microsoft.Win32

Public Class ApplicationErrorTests

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named with a fresh GUID, so the
    ''' missing file read below and the registry and log folders of the log test never collide
    ''' between tests.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "belrolix" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    ' An error as a caller sets it up after catching an exception.
    Private Function CaughtError(level As ApplicationError.ErrorLevelType) As ApplicationError
        Dim appError As New ApplicationError With {
            .Om_ProduktNaam = "Adviesprogramma", .Om_Maatschappij = "Welrivia", .Om_Project = "Offerte",
            .Om_Component = "frmOfferte", .Om_Functie = "Bereken", .Om_MeldingGebruiker = "De offerte kon niet worden berekend.",
            .Cd_ErrorNiveau = level}
        Try
            ' Reading a file that is never created in the fresh folder throws
            ' FileNotFoundException, which gives the error a real exception and stack trace to
            ' show.
            File.ReadAllText(Path.Combine(Dir, "missing.txt"))
        Catch ex As Exception
            ' In a Visual Basic Catch block Err is filled from the caught exception; a missing
            ' file gives number 53, which the details and log tests expect as "Nummer: 53" and
            ' "Nr_Nummer=53".
            appError.Om_Nummer = Err.Number
            appError.Om_Omschrijving = ex.Message
            appError.ExceptionInfo = ex
        End Try
        Return appError
    End Function

    ''' <summary>
    ''' Each level chooses its own dialog title and opening sentence; the informative text names
    ''' product and company itself, and only the critical level ends its text with the sentence that
    ''' the application will close.
    ''' </summary>
    <Theory>
    <InlineData(ApplicationError.ErrorLevelType.E_elKritiek, "Kritieke fout", "Er is een fout opgetreden in de applicatie.")>
    <InlineData(ApplicationError.ErrorLevelType.E_elNietKritiek, "Niet kritieke fout", "Er is een fout opgetreden in de applicatie.")>
    <InlineData(ApplicationError.ErrorLevelType.E_elInfo, "Informatie", "Dit is een informatieve melding over de Adviesprogramma van: Welrivia.")>
    Public Sub ShowError_OpensDialogWithCallersTextsAndLevel(level As ApplicationError.ErrorLevelType, title As String, firstLine As String)
        Dim appError = CaughtError(level)
        Dim text = "", fout = "", melding = "", detailsShown = True, image As Drawing.Image = Nothing

        ' The single step reads the dialog while it is open and must click OK, because the modal
        ' dialog otherwise stays up until RunWithDialogs gives up after 60 seconds.
        RunWithDialogs(AddressOf appError.ShowError,
            Sub(form)
                text = form.Text
                fout = form.Controls("lblFout").Text
                melding = form.Controls("lblMeldingGebruiker").Text
                detailsShown = form.Controls("lblDetails").Visible
                image = CType(form.Controls("imgErrorLevel"), PictureBox).Image
                Click(form, "cmdOk")
            End Sub)

        Assert.Equal(title, text)
        Assert.StartsWith(firstLine, fout)
        Assert.Contains("Adviesprogramma van: Welrivia.", fout)
        Assert.Equal(level = ApplicationError.ErrorLevelType.E_elKritiek, fout.EndsWith(" De applicatie zal worden afgesloten."))
        Assert.Equal("De offerte kon niet worden berekend.", melding)
        ' The details label starts hidden and only cmdDetails reveals it, as the next test shows.
        Assert.False(detailsShown)
        Assert.NotNull(image)
    End Sub

    <Fact>
    Public Sub Details_ShowTheErrorAndItsStack()
        Dim appError = CaughtError(ApplicationError.ErrorLevelType.E_elNietKritiek)
        Dim details = "", stack = "", detailsShown = False, forms As New List(Of Form)

        ' cmdShowStack opens a second modal dialog from within the first step, so the second step
        ' runs inside that dialog's own loop and must close it before the first step goes on to
        ' click OK.
        RunWithDialogs(AddressOf appError.ShowError,
            Sub(form)
                forms.Add(form)
                Click(form, "cmdDetails")
                detailsShown = form.Controls("lblDetails").Visible AndAlso form.Controls("cmdShowStack").Visible
                details = form.Controls("lblDetails").Text
                Click(form, "cmdShowStack")
                Click(form, "cmdOk")
            End Sub,
            Sub(stackForm)
                forms.Add(stackForm)
                stack = stackForm.Controls("txtErrorstack").Text
                stackForm.Close()
            End Sub)

        Assert.True(detailsShown)
        ' The details list the caller's Om_Project, Om_Component and Om_Functie, then the
        ' exception message and Err.Number, each on its own line with a trailing newline.
        Assert.Equal("Project: Offerte" & vbNewLine & "Component: frmOfferte" & vbNewLine & "Functie: Bereken" & vbNewLine &
                     "Omschrijving: " & appError.Om_Omschrijving & vbNewLine & "Nummer: 53" & vbNewLine, details)
        Assert.Contains("ReadAllText", stack)
        Assert.Equal(appError.ExceptionInfo.StackTrace, stack)
        ' Both dialogs are disposed once closed: left to the finalizer, the stack form's Dispose lays out its owner's
        ' already finalized controls and ends the process.
        Assert.All(forms, Sub(f) Assert.True(f.IsDisposed))
    End Sub

    <Fact>
    Public Sub CreateLog_WritesTheErrorIntoDatabasedir()
        ' Redirects the Mono registry to a folder under this test's directory before any registry
        ' write, so the Databasedir values stay private to this test.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Dir, "registry"))
        Dim logDir = Directory.CreateDirectory(Path.Combine(Dir, "database")).FullName
        ' The same folder is set under both the WOW6432NODE and the plain Welrivia key, so the log
        ' lands in it whichever of the two keys is read.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\WOW6432NODE\Welrivia", "Databasedir", logDir)
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Welrivia", "Databasedir", logDir)
        Dim appError = CaughtError(ApplicationError.ErrorLevelType.E_elKritiek)
        Dim caption = ""

        RunWithDialogs(AddressOf appError.ShowError,
            Sub(form)
                Click(form, "cmdDetails")
                Click(form, "cmdCreateLog")
                Click(form, "cmdOk")
            End Sub,
            Sub(messageBox)
                ' cmdCreateLog reports through a message box, which this second step reads and
                ' closes.
                caption = messageBox.Text
                messageBox.Close()
            End Sub)

        Assert.Equal("Aanmaken bestand gelukt", caption)
        ' Single proves that exactly one file matching Error*.log was written into Databasedir.
        Dim log = File.ReadAllText(Directory.GetFiles(logDir, "Error*.log").Single())
        ' The critical level is written as 1, and the value of Om_Nummer appears under the name
        ' Nr_Nummer.
        Assert.StartsWith("Inhoud errorobject:" & vbNewLine & "Cd_ErrorNiveau=1" & vbNewLine & "Nr_Nummer=53" & vbNewLine, log)
        Assert.Contains("Om_MeldingGebruiker=De offerte kon niet worden berekend." & vbNewLine, log)
        Assert.Contains("Inhoud errorstack:" & vbNewLine & appError.ExceptionInfo.StackTrace, log)
        ' An error raised without an exception behind it has an empty errorstack.
        Dim message As New ApplicationError With {.Om_MeldingGebruiker = "Er is geen rentetabel gekozen."}
        ' ToString gives the same text that the log holds; here nothing was caught, so
        ' ExceptionInfo is left unset.
        Assert.Contains("Om_MeldingGebruiker=Er is geen rentetabel gekozen." & vbNewLine, message.ToString())
        Assert.EndsWith("Inhoud errorstack:" & vbNewLine & vbNewLine, message.ToString())
    End Sub

End Class
