''' <summary>
''' Collects a user name and password: clicking OK copies both text boxes into private fields and
''' closes the form, and the caller then reads them through the read-only properties. Exceptions go
''' to Handle_Error, which fills the single shared m_Error object, shows it, and ends the
''' application only at critical level.
''' </summary>
Public Class frmProxy
    Inherits System.Windows.Forms.Form

    Private UserName As String
    Private PassWord As String

    Private Sub frmProxy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' The values are stored before Close so the properties still return them after the form
    ''' closes; until OK is clicked both properties return Nothing.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Try
            Me.UserName = Me.txtUserName.Text
            Me.PassWord = Me.txtPassword.Text
            Me.Close()
        Catch ex As System.Exception
            With m_Error
                .Om_Functie = "cmdOk_Click"
                .Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            End With
            Me.Handle_Error(ex)
        End Try
    End Sub

    Public ReadOnly Property propUserName() As String
        Get
            Return Me.UserName
        End Get
    End Property

    Public ReadOnly Property propPassword() As String
        Get
            Return Me.PassWord
        End Get
    End Property

    ' 1 object voor het afhandelen van alle fouten
    Private m_Error As New ApplicationError
    Private Sub Handle_Error(ByVal ex As System.Exception)
        Me.Cursor = Cursors.Default

        With m_Error
            .Om_Project = Application.ProductName
            .Om_Component = Me.Name
            .Om_Maatschappij = "Briralia Generiek"
            .Om_ProduktNaam = "Invoer proxy"
            .Om_MeldingGebruiker = "Er is een fout opgetreden."
            .Om_Nummer = CStr(Err.Number)
            .Om_Omschrijving = Err.Description
            .Om_Source = Err.Source
            .ExceptionInfo = ex
        End With
        ' tonen van foutmelding
        m_Error.ShowError()

        ' Only E_elKritiek stops the program with End; cmdOk_Click sets the non-critical level, so
        ' an error there leaves the application running.
        If m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elKritiek Then
            End
        End If
    End Sub

End Class
