' Holds the details of one application error or notice in settable fields and offers three uses
' for them: a modal dialog, a plain-text dump and a screenshot file. A caller fills the properties
' and then calls ShowError, which hands this object to frmError. That form reads the fields when
' it loads and can call ToString and Save_Screenshot itself. The numeric and text forms of the
' number share one backing string, and the error level decides the dialog's icon and wording.
Imports System.Runtime.InteropServices

''' <summary>
''' With ClassInterfaceType.None no automatic class interface is generated, so COM clients reach
''' members through IApplicationError. Cd_ErrorNiveau has no Implements clause, so it is reachable
''' only through the class type.
''' </summary>
<ClassInterface(ClassInterfaceType.None)> Public Class ApplicationError
	Implements IApplicationError


#Region " Properties "

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private m_MeldingGebruiker As String = ""
	''' <summary>Melding die aan de gebruiker getoond wordt</summary>
	Public Property Om_MeldingGebruiker() As String Implements IApplicationError.Om_MeldingGebruiker
		Get
			Return m_MeldingGebruiker
		End Get
		Set(ByVal Value As String)
			m_MeldingGebruiker = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private m_Omschrijving As String = ""
	''' <summary>Omschrijving van de fout, tevens de melding de serverbeheerder krijgt</summary>
	Public Property Om_Omschrijving() As String Implements IApplicationError.Om_Omschrijving
		Get
			Return m_Omschrijving
		End Get
		Set(ByVal Value As String)
			m_Omschrijving = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private m_Nummer As String = CStr(0)
	''' <summary>Gebruikersnummer, vervangt property Nummer</summary>
	Public Property Nr_Nummer() As Integer Implements IApplicationError.Nr_Nummer
		Get
			' Nr_Nummer and Om_Nummer read and write the same string, so either setter changes
			' both views. This getter parses the string with CInt, which throws when the text is
			' not numeric, for example after Om_Nummer = "A12".
			Return CInt(m_Nummer)
		End Get
		Set(ByVal Value As Integer)
			' Stores the integer as text, so 404 becomes "404", which Om_Nummer then returns
			' unchanged.
			m_Nummer = CStr(Value)
		End Set
	End Property

	''' <summary>Gebruikersnummer, vervangt property Nummer</summary>
	Public Property Om_Nummer() As String Implements IApplicationError.Om_Nummer
		Get
			Return m_Nummer
		End Get
		Set(ByVal value As String)
			' Accepts any text without checking it. The starting value is "0", so both views read
			' zero until one of them is set.
			m_Nummer = value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	''' <summary>Naam van het component waarin de fout optrad</summary>
	Private m_Component As String = ""
	Public Property Om_Component() As String Implements IApplicationError.Om_Component
		Get
			Return m_Component
		End Get
		Set(ByVal Value As String)
			m_Component = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	''' <summary>Naam van de functie waarin de fout optrad</summary>
	Private m_Functie As String = ""
	Public Property Om_Functie() As String Implements IApplicationError.Om_Functie
		Get
			Return m_Functie
		End Get
		Set(ByVal Value As String)
			m_Functie = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	''' <summary>Naam van de Maatschappij</summary>
	Private m_Maatschappij As String = ""
	Public Property Om_Maatschappij() As String Implements IApplicationError.Om_Maatschappij
		Get
			Return m_Maatschappij
		End Get
		Set(ByVal Value As String)
			m_Maatschappij = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	''' <summary>Niveau van de fout</summary>
	Private m_ErrorNiveau As ErrorLevelType = ErrorLevelType.E_elNietKritiek
	''' <summary>
	''' The members number from 0: E_elOnbekend=0, E_elKritiek=1, E_elNietKritiek=2, E_elInfo=3.
	''' ToString writes these numbers, not the names.
	''' </summary>
	Public Enum ErrorLevelType
		E_elOnbekend
		E_elKritiek
		E_elNietKritiek
		E_elInfo
	End Enum
	''' <summary>
	''' Defaults to E_elNietKritiek, so an object whose level is never set is shown as a
	''' non-critical error.
	''' </summary>
	Public Property Cd_ErrorNiveau() As ErrorLevelType
		Get
			Return m_ErrorNiveau
		End Get
		Set(ByVal Value As ErrorLevelType)
			m_ErrorNiveau = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private m_ProduktNaam As String = ""
	''' <summary>Titel van het produkt</summary>
	Public Property Om_ProduktNaam() As String Implements IApplicationError.Om_ProduktNaam
		Get
			Return m_ProduktNaam
		End Get
		Set(ByVal Value As String)
			m_ProduktNaam = Value
		End Set
	End Property

	Private m_Source As String = ""
	''' <summary>Naam van de klasse waarin de fout optrad</summary>
	Public Property Om_Source() As String Implements IApplicationError.Om_Source
		Get
			Return m_Source
		End Get
		Set(ByVal Value As String)
			m_Source = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private m_Project As String = ""
	''' <summary>Naam van het visual studio project waarin de fout optrad</summary>
	Public Property Om_Project() As String Implements IApplicationError.Om_Project
		Get
			Return m_Project
		End Get
		Set(ByVal Value As String)
			m_Project = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private m_ExceptionInfo As Exception
	Public Property ExceptionInfo() As Exception Implements IApplicationError.ExceptionInfo
		Get
			Return m_ExceptionInfo
		End Get
		Set(ByVal Value As Exception)
			m_ExceptionInfo = Value
		End Set
	End Property

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private m_BackColor As System.Drawing.Color = System.Drawing.SystemColors.Control
	Public Property BackColor() As System.Drawing.Color Implements IApplicationError.BackColor
		Get
			Return m_BackColor
		End Get
		Set(ByVal Value As System.Drawing.Color)
			m_BackColor = Value
		End Set
	End Property

#End Region

#Region " Methods "

	Public Sub New()
	End Sub

	''' <summary>
	''' Blocks until the dialog closes. The form receives this object before ShowDialog because its
	''' Load handler reads the fields, and Using disposes the form afterwards.
	''' </summary>
	Public Sub ShowError() Implements IApplicationError.ShowError
		Using ErrorBox As New frmError
			ErrorBox.AppError = Me
			ErrorBox.ShowDialog()
		End Using
	End Sub

	''''
	Public Overrides Function ToString() As String Implements IApplicationError.ToString
		' Builds one name=value line per property, separated by CRLF, with the function name
		' serving as the result variable being appended to.
		ToString = "Inhoud errorobject:" & vbCrLf
		' CStr on the enum yields its number, so an object left at the default level writes
		' "Cd_ErrorNiveau=2".
		ToString = ToString & ("Cd_ErrorNiveau=" & CStr(Cd_ErrorNiveau) & vbCrLf)
		ToString = ToString & ("Nr_Nummer=" & Nr_Nummer & vbCrLf)
		ToString = ToString & ("Om_Component=" & Om_Component & vbCrLf)
		ToString = ToString & ("Om_Functie=" & Om_Functie & vbCrLf)
		ToString = ToString & ("Om_Maatschappij=" & Om_Maatschappij & vbCrLf)
		ToString = ToString & ("Om_MeldingGebruiker=" & Om_MeldingGebruiker & vbCrLf)
		ToString = ToString & ("Om_Nummer=" & Om_Nummer & vbCrLf)
		ToString = ToString & ("Om_Omschrijving=" & Om_Omschrijving & vbCrLf)
		ToString = ToString & ("Om_ProduktNaam=" & Om_ProduktNaam & vbCrLf)
		ToString = ToString & ("Om_Project=" & Om_Project & vbCrLf)
		' The second CRLF leaves a blank line between the property list and the stack section.
		ToString = ToString & ("Om_Source=" & Om_Source & vbCrLf & vbCrLf)
		' Without ExceptionInfo the errorstack part stays empty.
		ToString = ToString & ("Inhoud errorstack:" & vbCrLf & ExceptionInfo?.StackTrace & vbCrLf)
	End Function


	''' <summary>
	''' Captures a bitmap the size of the primary screen, starting at the screen origin, and writes
	''' it as JPEG to the given path, replacing any file already there.
	''' </summary>
	Public Sub Save_Screenshot(ByVal Om_Savefile As String) Implements IApplicationError.Save_Screenshot
		Dim ScreenSize As Size = My.Computer.Screen.Bounds.Size
		Using Screengrab As New Bitmap(ScreenSize.Width, ScreenSize.Height)
			Using GrafObj As Graphics = Graphics.FromImage(Screengrab)
				' Copies from screen point (0,0) to bitmap point (0,0). The Graphics object is
				' disposed before Save, so drawing is finished when the file is written.
				GrafObj.CopyFromScreen(0, 0, 0, 0, ScreenSize)
			End Using
			Screengrab.Save(Om_Savefile, System.Drawing.Imaging.ImageFormat.Jpeg)
		End Using
	End Sub

	''''
	Public Function GetOSVersion() As String Implements IApplicationError.GetOSVersion
		' Returns the text form of Environment.OSVersion, which gives the platform followed by the
		' version number.
		GetOSVersion = System.Environment.OSVersion.ToString
	End Function

#End Region

End Class
