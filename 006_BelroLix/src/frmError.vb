' Shows an ApplicationError in a dialog whose icon, title and message depend on the error level,
' with a details panel that can be opened and closed. The caller must set AppError before the form
' loads, because the Load handler and every button read that shared field. From the open details
' panel the user can view the stack trace in a second dialog or write the error text to a
' timestamped log file. A separate button saves a screenshot to the temp folder.
#Region "Imports"

Imports Microsoft.Win32
Imports System.Runtime.InteropServices

#End Region

Friend Class frmError

#Region "Variabelen"

    Private m_Error As ApplicationError
    ''' <summary>
    ''' Pointer size in bytes times eight gives the process bitness: 8 bytes gives 64 and 4 bytes
    ''' gives 32. cmdCreateLog_Click uses it to pick a registry path.
    ''' </summary>
    Private m_ProccesorVersie As Integer = (Marshal.SizeOf(GetType(IntPtr)) * 8)

#End Region

#Region "Events"

    ''' <summary>
    ''' Opens or closes the details area. The arrows in the button caption record the current state,
    ''' and cmdDetails_Click reads them back.
    ''' </summary>
    Private Sub Toggle_Details(ByVal Display As Boolean)

        cmdDetails.Text = "Technische informatie " & _
                            IIf(Display, "<<", ">>")
        lblDetails.Visible = Display
        cmdShowStack.Visible = Display
        cmdCreateLog.Visible = Display
        cmdOk.Top = IIf(Display, _
                        cmdShowStack.Top, _
                        cmdDetails.Top)
        ' Sizes the window so the client area ends 10 pixels below the OK button. Adding the outer
        ' height minus the client height accounts for the border and caption.
        Me.Height = (cmdOk.Top + cmdOk.Height + 10) + (Me.Height - Me.ClientSize.Height)


    End Sub
    Private Sub cmdCreateLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCreateLog.Click

        Dim sFileName As String
        Dim iFilenummer As Short
        Dim strPath As String

        ' A 64-bit process reads the Wow6432Node branch, where Windows redirects the registry
        ' settings of 32-bit programs.
        If m_ProccesorVersie = 64 Then
            strPath = Registry.GetValue(Registry.LocalMachine.ToString & "\Software\WOW6432NODE\Welrivia", "Databasedir", "")
        Else
            strPath = Registry.GetValue(Registry.LocalMachine.ToString & "\Software\Welrivia", "Databasedir", "")
        End If

        ' The log path is the Databasedir folder, then Error, then the current time as
        ' year-month-day_hour-minute-second, then .log. The folder is empty when the registry
        ' value is absent.
        sFileName = strPath & "\Error" & Format(Now, "yyyyMMdd_HHmmss") & ".log"
        ' FreeFile supplies an unused number for the FileOpen, PrintLine and FileClose calls.
        ' Output mode creates the file or truncates an existing one.
        iFilenummer = FreeFile()

        FileOpen(iFilenummer, sFileName, OpenMode.Output)
        PrintLine(iFilenummer, m_Error.ToString)
        FileClose(iFilenummer)

        MsgBox("Logbestand " & sFileName & " aangemaakt.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Aanmaken bestand gelukt")

    End Sub
    Private Sub cmdDetails_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDetails.Click

        ' A caption ending in ">>" means the panel is closed, so the click opens it. Any other
        ' caption closes it.
        Toggle_Details(Microsoft.VisualBasic.Right(cmdDetails.Text, 2) = ">>")

    End Sub
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Me.Close()
    End Sub
    Private Sub cmdShowStack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowStack.Click

        Dim objAppErrorStack As New frmErrorStack

        objAppErrorStack.AppError = m_Error
        objAppErrorStack.ShowDialog()
        ' ShowDialog does not dispose the form when it closes, so it is disposed here.
        objAppErrorStack.Dispose()

    End Sub
    Private Sub frmError_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With m_Error

            ' Any level other than critical or non-critical, including info, gets the info icon
            ' and title.
            Select Case m_Error.Cd_ErrorNiveau
                Case ApplicationError.ErrorLevelType.E_elKritiek
                    imgErrorLevel.Image = imlErrorLevel.Images("welrivia_error")
                    Me.Text = "Kritieke fout"

                Case ApplicationError.ErrorLevelType.E_elNietKritiek
                    imgErrorLevel.Image = imlErrorLevel.Images("welrivia_warning")
                    Me.Text = "Niet kritieke fout"

                Case Else
                    imgErrorLevel.Image = imlErrorLevel.Images("welrivia_info")
                    Me.Text = "Informatie"

            End Select

            If m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elInfo Then
                lblFout.Text = "Dit is een informatieve melding over de " & .Om_ProduktNaam & _
                               " van: " & .Om_Maatschappij & "."
            Else
                lblFout.Text = "Er is een fout opgetreden in de applicatie." & vbCrLf & vbCrLf _
                               & .Om_ProduktNaam & " van: " & .Om_Maatschappij & _
                               "." & vbCrLf & _
                               "Mocht het probleem zich blijven voordoen kunt u contact opnemen met onze helpdesk."
            End If

            ' Only critical errors get the notice that the application will close.
            If .Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elKritiek Then _
                lblFout.Text = lblFout.Text & " De applicatie zal worden afgesloten."

            lblMeldingGebruiker.Text = .Om_MeldingGebruiker
            ' The details start closed each time the form loads.
            Toggle_Details(False)
            lblDetails.Text = "Project: " & .Om_Project & _
                              vbNewLine & "Component: " & _
                              .Om_Component & vbNewLine & _
                              "Functie: " & .Om_Functie & _
                              vbNewLine & "Omschrijving: " & _
                              .Om_Omschrijving & vbNewLine & _
                              "Nummer: " & .Nr_Nummer & vbNewLine

        End With

    End Sub
    ''' <summary>
    ''' The screenshot always goes to the same file name in the user's temp folder.
    ''' </summary>
    Private Sub cmdVersturen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVersturen.Click

        ' Methode aanroepen om Screenprint naar een van het nieuw aangemaakte bestand op te slaan.
        m_Error.Save_Screenshot(Microsoft.VisualBasic.FileIO.SpecialDirectories.Temp & "\schermprint.jpg")

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Must be set before the form is shown, because Load reads m_Error.
    ''' </summary>
    Public WriteOnly Property AppError() As ApplicationError
        Set(ByVal value As ApplicationError)
            m_Error = value
        End Set
    End Property

#End Region

End Class
