''' <summary>
''' Asks the user for a customer code in GUID form and closes only once the code is valid. The OK
''' button copies the text into m_Om_Klantcode and checks it with CheckGUID. On closing, the same
''' check clears the text box whenever the stored value fails, including when the form is closed
''' without pressing OK. Errors go through Handle_Error, which fills m_Error and shows it.
''' </summary>
Public Class frmKlantcode

    Private m_Om_Klantcode As String

#Region "Error Handling"
    Private m_Error As New ApplicationError
#End Region

    Private Sub frmKlantcode_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' m_Om_Klantcode is Nothing until OK is pressed, so the test becomes "{}", which
            ' fails, and the box is emptied.
            If (Not CheckGUID("{" & m_Om_Klantcode & "}")) Then
                txtKlantcode.Text = ""
            End If
        Catch ex As Exception
            m_Error.Om_Functie = "frmKlantcode_FormClosing"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try

    End Sub

    Public Function CheckGUID(ByVal Value As String) As Boolean
        ' Each # becomes the class [0-9A-F], so the Like pattern needs 8-4-4-4-12 hex digits
        ' between braces; UCase lets lowercase through. For example,
        ' {0a1b2c3d-0000-0000-0000-000000000000} matches, while a missing hyphen or a letter G
        ' fails.
        Return UCase(Value) Like Replace("{########-####-####-####-############}", "#", "[0-9A-F]")
    End Function

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            m_Om_Klantcode = txtKlantcode.Text
            ' Braces are added because the user types the code without them, but the pattern
            ' requires them.
            If Not CheckGUID("{" & m_Om_Klantcode & "}") Then
                MsgBox("Klantcode is niet correct..." & vbCrLf & vbCrLf & _
                    "Controleer of de code voldoet aan de volgende structuur:" & vbCrLf & "########-####-####-####-############", _
                    MsgBoxStyle.Information, "Foutieve invoer")
            ElseIf m_Om_Klantcode.Contains(" ") Then
                MsgBox("Klantcode is niet correct..." & vbCrLf & vbCrLf & _
                    "Er komen ongeldige spaties in voor.", _
                    MsgBoxStyle.Information, "Foutieve invoer")
            Else
                Me.Close()
            End If
        Catch ex As Exception
            m_Error.Om_Functie = "cmdOk_Click"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    Private Sub cmdContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdContact.Click
        Process.Start("http://www.vendor.example/contact")
    End Sub

#Region "Error Handler"
    '-------------------------------------------------------------------------------------------------
    'Sub            :   Handle_Error
    'Description    :   Algemene Error Routine
    '-------------------------------------------------------------------------------------------------
    Private Sub Handle_Error(ByVal ex As Exception)

        'Set Mouse to Default
        Me.Cursor = Cursors.Default

        'Vul properties
        With m_Error
            .Om_Project = Application.ProductName
            .Om_Component = Me.Name
            .Om_Maatschappij = "Briralia Generiek"
            .Om_ProduktNaam = "Invoer klantcode"
            .Om_MeldingGebruiker = "Er is een fout opgetreden."
            .Om_Nummer = Err.Number
            .Om_Omschrijving = Err.Description
            .Om_Source = Err.Source
            ' Handle_Error never sets the error level itself. Both callers here pick the
            ' non-critical level, so the branch that ends the program is not taken from this form.
            .ExceptionInfo = ex

        End With

        ' Display ErrorBox
        m_Error.ShowError()

        'Als je deze error niet zelf kunt oplossen, beëindig de applicatie.
        If m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elKritiek Then
            End
        End If

    End Sub

#End Region

End Class
