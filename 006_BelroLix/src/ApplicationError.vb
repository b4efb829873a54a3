' Holds the details of a single application error: severity, number, user message, description,
' origin fields, exception and background colour. COM clients reach it only through
' IApplicationError, because ClassInterfaceType.None exposes no class interface. Cd_ErrorNiveau
' has no Implements clause, so only .NET callers using the class type can reach it. Callers fill
' the properties first and then use them in one of three ways: ShowError hands the object to
' frmError, ToString dumps every field as text, and Save_Screenshot writes the primary screen to a
' JPEG.
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.None)> Public Class ApplicationError
    Implements IApplicationError
    Private m_MeldingGebruiker As String = ""
    Private m_Omschrijving As String = ""
    ''' <summary>
    ''' The number is kept as a string shared by Nr_Nummer and Om_Nummer, so the integer 0 becomes
    ''' "0". Setting Nr_Nummer to 42 makes Om_Nummer return "42", and setting Om_Nummer to "12"
    ''' makes Nr_Nummer return 12.
    ''' </summary>
    Private m_Nummer As String = 0
    Private m_Component As String = ""
    Private m_Functie As String = ""
    Private m_Maatschappij As String = ""
    ''' <summary>
    ''' A new error is non-critical until a caller sets another level.
    ''' </summary>
    Private m_ErrorNiveau As ErrorLevelType = ErrorLevelType.E_elNietKritiek
    Private m_ProduktNaam As String = ""
    Private m_Source As String = ""
    Private m_Project As String = ""
    Private m_ExceptionInfo As Exception
    ''' <summary>
    ''' Starts at the system control colour, so it looks like an ordinary window unless a caller
    ''' changes it.
    ''' </summary>
    Private m_BackColor As System.Drawing.Color = System.Drawing.SystemColors.Control

    Public Property Cd_ErrorNiveau() As ErrorLevelType
        Get
            Return m_ErrorNiveau
        End Get
        Set(ByVal Value As ErrorLevelType)
            m_ErrorNiveau = Value
        End Set
    End Property

    Public Property Om_ProduktNaam() As String Implements IApplicationError.Om_ProduktNaam
        Get
            Return m_ProduktNaam
        End Get
        Set(ByVal Value As String)
            m_ProduktNaam = Value
        End Set
    End Property

    Public Property Om_Source() As String Implements IApplicationError.Om_Source
        Get
            Return m_Source
        End Get
        Set(ByVal Value As String)
            m_Source = Value
        End Set
    End Property

    Public Property Om_Project() As String Implements IApplicationError.Om_Project
        Get
            Return m_Project
        End Get
        Set(ByVal Value As String)
            m_Project = Value
        End Set
    End Property

    Public Property Om_Maatschappij() As String Implements IApplicationError.Om_Maatschappij
        Get
            Return m_Maatschappij
        End Get
        Set(ByVal Value As String)
            m_Maatschappij = Value
        End Set
    End Property

    Public Property Om_MeldingGebruiker() As String Implements IApplicationError.Om_MeldingGebruiker
        Get
            Return m_MeldingGebruiker
        End Get
        Set(ByVal Value As String)
            m_MeldingGebruiker = Value
        End Set
    End Property

    Public Property Om_Omschrijving() As String Implements IApplicationError.Om_Omschrijving
        Get
            Return m_Omschrijving
        End Get
        Set(ByVal Value As String)
            m_Omschrijving = Value
        End Set
    End Property

    Public Property Nr_Nummer() As System.Int32 Implements IApplicationError.Nr_Nummer
        Get
            ' CType parses the stored text, so text that is not a whole number, for example "A1"
            ' set through Om_Nummer, makes this getter throw InvalidCastException.
            Return CType(m_Nummer, System.Int32)
        End Get
        Set(ByVal Value As System.Int32)
            m_Nummer = Value
        End Set
    End Property

    Public Property Om_Nummer() As String Implements IApplicationError.Om_Nummer
        Get
            Return m_Nummer
        End Get
        Set(ByVal Value As String)
            m_Nummer = Value
        End Set
    End Property

    Public Property Om_Component() As String Implements IApplicationError.Om_Component
        Get
            Return m_Component
        End Get
        Set(ByVal Value As String)
            m_Component = Value
        End Set
    End Property

    Public Property Om_Functie() As String Implements IApplicationError.Om_Functie
        Get
            Return m_Functie
        End Get
        Set(ByVal Value As String)
            m_Functie = Value
        End Set
    End Property
    Public Property ExceptionInfo() As Exception Implements IApplicationError.ExceptionInfo
        Get
            Return m_ExceptionInfo
        End Get
        Set(ByVal Value As Exception)
            m_ExceptionInfo = Value
        End Set
    End Property
    Public Property BackColor() As System.Drawing.Color Implements IApplicationError.BackColor
        Get
            Return m_BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_BackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Blocks until the user closes the dialog. The form is disposed explicitly because closing a
    ''' form shown with ShowDialog does not release it.
    ''' </summary>
    Public Sub ShowError() Implements IApplicationError.ShowError
        Dim objError As New frmError()

        ' The form gets a reference to this object, not a snapshot, so it reads the property
        ' values as they are while it is open.
        objError.AppError = Me
        objError.ShowDialog()
        objError.Dispose()

    End Sub

    ''' <summary>
    ''' Builds a plain-text dump with a header line and one "Name=value" line per field, in a fixed
    ''' order that is not the order of the properties. An empty blank line comes before the stack
    ''' trace section.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IApplicationError.ToString
        Dim o_InhoudError As String

        o_InhoudError = "Inhoud errorobject:" & vbNewLine

        ' The cast writes the level as its number rather than its name, so E_elKritiek appears as
        ' "Cd_ErrorNiveau=1".
        o_InhoudError = o_InhoudError & "Cd_ErrorNiveau=" & CType(Cd_ErrorNiveau, Int32) & vbNewLine
        ' This goes through the parsing getter, so a non-numeric Om_Nummer makes ToString throw as
        ' well.
        o_InhoudError = o_InhoudError & "Nr_Nummer=" & Nr_Nummer & vbNewLine
        o_InhoudError = o_InhoudError & "Om_Component=" & Om_Component & vbNewLine
        o_InhoudError = o_InhoudError & "Om_Functie=" & Om_Functie & vbNewLine
        o_InhoudError = o_InhoudError & "Om_Maatschappij=" & Om_Maatschappij & vbNewLine
        o_InhoudError = o_InhoudError & "Om_MeldingGebruiker=" & Om_MeldingGebruiker & vbNewLine
        o_InhoudError = o_InhoudError & "Om_Nummer=" & Om_Nummer & vbNewLine
        o_InhoudError = o_InhoudError & "Om_Omschrijving=" & Om_Omschrijving & vbNewLine
        o_InhoudError = o_InhoudError & "Om_ProduktNaam=" & Om_ProduktNaam & vbNewLine
        o_InhoudError = o_InhoudError & "Om_Project=" & Om_Project & vbNewLine
        o_InhoudError = o_InhoudError & "Om_Source=" & Om_Source & vbNewLine & vbNewLine
        ' Without ExceptionInfo the errorstack part stays empty.
        o_InhoudError = o_InhoudError & "Inhoud errorstack:" & vbNewLine & ExceptionInfo?.StackTrace & vbNewLine

        Return o_InhoudError

    End Function
    ''' <summary>
    ''' Captures an area the size of the primary screen, starting at screen coordinates 0,0, into a
    ''' bitmap and saves it as JPEG under the given path. The nested Try blocks release the Graphics
    ''' and the Bitmap even when copying or saving throws, and the exception still reaches the
    ''' caller.
    ''' </summary>
    Public Sub Save_Screenshot(ByVal Om_Savefile As String) Implements IApplicationError.Save_Screenshot
        Dim Pic As System.Drawing.Bitmap
        Dim Scherm As System.Drawing.Graphics
        Dim Grootte As System.Drawing.Size = My.Computer.Screen.Bounds.Size

        ' Bitmap-afbeelding met juiste afmetingen maken '
        Pic = New System.Drawing.Bitmap(Grootte.Width, Grootte.Height)
        Try
            ' Grafische omgeving uit bitmap maken '
            Scherm = System.Drawing.Graphics.FromImage(Pic)
            Try
                ' Kopiëren van het beeldscherm '
                Scherm.CopyFromScreen(0, 0, 0, 0, Grootte)
            Finally
                ' The Graphics is released before saving, so the bitmap is no longer being drawn
                ' on when it is written.
                Scherm.Dispose()
            End Try

            ' Pic opslaan als een JPEG-bestand '
            Pic.Save(Om_Savefile, System.Drawing.Imaging.ImageFormat.Jpeg)
        Finally
            Pic.Dispose()
        End Try
    End Sub

    Public Function GetOSVersion() As String Implements IApplicationError.GetOSVersion
        ' Returns the platform and version text reported by the runtime.
        GetOSVersion = System.Environment.OSVersion.ToString
    End Function
    ''' <summary>
    ''' The explicit values matter because ToString writes the level as this number.
    ''' </summary>
    Public Enum ErrorLevelType
        ''' <summary>Onbekend</summary>
        E_elOnbekend = 0
        ''' <summary>Kritiek</summary>
        E_elKritiek = 1
        ''' <summary>NietKritiek</summary>
        E_elNietKritiek = 2
        ''' <summary>Informatief</summary>
        E_elInfo = 3
        ''' <summary>Belangrijk: shown with the info icon and title, logged as information</summary>
        E_elImportant = 4
    End Enum
End Class
