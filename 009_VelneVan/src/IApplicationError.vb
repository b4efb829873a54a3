' Declares an application error record: descriptive text about product, source, project, company,
' user message, error number, component and function, the caught exception and a display color,
' with operations to show the error, render it as text, save a screenshot and report the OS
' version.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Object
Imports VelneVan.RegWelrivia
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
    ''' <summary>
    ''' Carries the underlying exception next to the descriptive fields.
    ''' </summary>
    Property ExceptionInfo() As Exception
    Property BackColor() As Drawing.Color

    'Methods
    Sub ShowError()
    Function ToString() As String

    'Screenshot
    Sub Save_Screenshot(ByVal Om_Savefile As String)

    'GetOSVersion
    Function GetOSVersion() As String

End Interface
