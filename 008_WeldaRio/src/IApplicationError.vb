' Declares an error record: descriptive text, a number held as both Integer and String, the
' underlying exception and a display colour, plus members to show it, format it, save a screenshot
' and report the OS.
Imports System.Drawing
Imports System.Windows.Forms
Public Interface IApplicationError
	Property Om_ProduktNaam() As String
	Property Om_Source() As String
	Property Om_Project() As String
	Property Om_Maatschappij() As String
	Property Om_MeldingGebruiker() As String
	Property Om_Omschrijving() As String
	Property Nr_Nummer() As Integer
	Property Om_Nummer() As String
	Property Om_Component() As String
	Property Om_Functie() As String
	Property ExceptionInfo() As System.Exception
	Property BackColor() As Color
	Sub ShowError()
	''' <summary>
	''' Shadows declares a new ToString for this interface instead of relying on the one inherited
	''' from Object.
	''' </summary>
	Shadows Function ToString() As String
	Sub Save_Screenshot(ByVal Om_Savefile As String)
	Function GetOSVersion() As String
End Interface
