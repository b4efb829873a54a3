' Describes an application error through text and numeric fields, the underlying exception and a
' display colour, with operations to show it, format it as text and save a screenshot.
Imports System
Imports System.Environment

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
    Property BackColor() As System.Drawing.Color

    Sub ShowError()
    ''' <summary>
    ''' Shadows hides the inherited ToString, so calls made through this interface use the
    ''' implementing class's version.
    ''' </summary>
    Shadows Function ToString() As String
    Sub Save_Screenshot(ByVal Om_Savefile As String)
    Function GetOSVersion() As String

End Interface
