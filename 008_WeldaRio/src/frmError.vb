' Presents one ApplicationError in a dialog. On load it picks an icon, title and message from the
' error level and fills a hidden technical-details panel, which the details button shows or hides
' by resizing the form. From the expanded panel the user can open the stack window or write the
' error's ToString text to a timestamped log in a directory read from the registry. Another button
' saves a screenshot to the temp folder. AppError must be set before the form loads, as ShowError
' does, because Load dereferences it.
Imports System.Runtime.InteropServices

Friend Class frmError
	Inherits System.Windows.Forms.Form
	Private m_Error As ApplicationError

	''' <summary>
	''' Holds the pointer size in bits: 64 in a 64-bit process, 32 otherwise. cmdCreateLog_Click
	''' uses it to choose the registry path.
	''' </summary>
	Private m_ProccesorVersie As Integer = Marshal.SizeOf(GetType(IntPtr)) * 8

	Public WriteOnly Property AppError() As ApplicationError
		Set(ByVal Value As ApplicationError)
			m_Error = Value
		End Set
	End Property

	''' <summary>
	''' Shows or hides the technical controls and moves cmdOk under the lowest button still shown,
	''' then resizes the form to fit.
	''' </summary>
	Private Sub Toggle_Details(ByVal Display As Boolean)
		cmdDetails.Text = "Technische informatie " & IIf(Display, "<<", ">>")
		lblDetails.Visible = Display
		cmdShowStack.Visible = Display
		cmdCreateLog.Visible = Display
		cmdOk.Top = IIf(Display, cmdShowStack.Top, cmdDetails.Top)
		With Me
			' Outer height is cmdOk's bottom plus a 10-pixel margin plus the border and title bar
			' (Height minus ClientSize.Height). For example, Top 200, Height 25 and a 39-pixel
			' frame give 274.
			.Height = cmdOk.Top + cmdOk.Height + (10) + (.Height - Me.ClientSize.Height)
		End With
	End Sub

	Private Sub cmdCreateLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCreateLog.Click
		Dim Filename As String
		Dim Key As String
		If m_ProccesorVersie = 64 Then
			' A 64-bit process reads the WOW6432Node branch, where values written for 32-bit
			' programs are stored. The "" default applies when the value is missing.
			Key = CStr(Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & "\Software\WOW6432NODE\Welrivia", "Databasedir", ""))
		Else
			Key = CStr(Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & "\Software\Welrivia", "Databasedir", ""))
		End If
		' The name is Error plus yyyyMMdd_HHmmss, so logs written in different seconds get
		' different files. A second log within the same second replaces the first because Output
		' mode overwrites.
		Filename = Key & "\Error" & Format(Now, "yyyyMMdd_HHmmss") & ".log"
		' FreeFile supplies an unused file number for the legacy FileOpen, PrintLine and FileClose
		' calls.
		Dim iFN As Short = CShort(FreeFile())
		FileOpen(iFN, Filename, OpenMode.Output)
		PrintLine(iFN, m_Error.ToString)
		FileClose(iFN)
		MsgBox("Logbestand " & Filename & " aangemaakt.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Aanmaken bestand gelukt")
	End Sub

	Private Sub cmdDetails_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDetails.Click
		' The caption ends in ">>" while the panel is collapsed, so a click expands it. After
		' expansion the caption ends in "<<", and the next click collapses the panel.
		Toggle_Details(Strings.Right(cmdDetails.Text, 2) = ">>")
	End Sub

	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
		Close()
	End Sub

	Private Sub cmdShowStack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowStack.Click
		Using ErrorStack As New frmErrorStack
			ErrorStack.AppError = m_Error
			ErrorStack.ShowDialog()
		End Using
	End Sub

	Private Sub frmError_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		With m_Error

			' Lever bijpassend icoontje af.
			Select Case m_Error.Cd_ErrorNiveau
				' Case Else also catches E_elOnbekend, which gets the info icon and title but,
				' further down, the error wording.
				Case ApplicationError.ErrorLevelType.E_elKritiek
					imgErrorLevel.Image = Me.imlErrorLevel.Images.Item("welrivia_error")
					Me.Text = "Kritieke fout"
				Case ApplicationError.ErrorLevelType.E_elNietKritiek
					imgErrorLevel.Image = Me.imlErrorLevel.Images.Item("welrivia_warning")
					Me.Text = "Niet kritieke fout"
				Case Else
					imgErrorLevel.Image = Me.imlErrorLevel.Images.Item("welrivia_info")
					Me.Text = "Informatie"
			End Select

			' stel de melding op.
			If m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elInfo Then
				' Only E_elInfo gets this informative wording. Every other level, E_elOnbekend
				' included, gets the error text.
				lblFout.Text = "Dit is een informatieve melding over de " & .Om_ProduktNaam & " van: " & .Om_Maatschappij & "."
			Else
				lblFout.Text = "Er is een fout opgetreden in de applicatie." & vbCrLf & vbCrLf & .Om_ProduktNaam & " van: " & .Om_Maatschappij & "." & vbCrLf & "Mocht het probleem zich blijven voordoen kunt u contact opnemen met onze helpdesk."
			End If
			If .Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elKritiek Then
				' Added only for critical errors. This form does not close the application itself.
				lblFout.Text = lblFout.Text & " De applicatie zal worden afgesloten."
			End If

			' Details
			lblMeldingGebruiker.Text = .Om_MeldingGebruiker
			' Starts the panel collapsed, which also sets the form height for that state.
			Call Toggle_Details(False)

			' Laat de technische details zien.
			lblDetails.Text = "Project: " & .Om_Project & vbCrLf & "Component: " & .Om_Component & vbCrLf & _
			  "Functie: " & .Om_Functie & vbCrLf & "Omschrijving: " & .Om_Omschrijving & vbCrLf & _
			  "Nummer: " & .Nr_Nummer & vbCrLf
		End With


	End Sub

	Private Sub cmdVersturen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVersturen.Click
		' Writes to a fixed name in the user's temp folder, replacing any earlier screenshot.
		m_Error.Save_Screenshot(FileIO.SpecialDirectories.Temp & "\schermprint.jpg")

	End Sub
End Class
