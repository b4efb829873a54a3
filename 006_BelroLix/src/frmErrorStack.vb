' Shows the stack trace of an ApplicationError; set AppError before the form loads.
Imports System.Drawing

Friend Class frmErrorStack

#Region "Variabelen"

    Private m_Error As ApplicationError

#End Region

#Region "Properties"
    Public WriteOnly Property AppError() As ApplicationError
        Set(ByVal value As ApplicationError)
            m_Error = value
        End Set
    End Property

#End Region

    Private Sub frmErrorStack_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' If no exception is attached, the text box stays empty.
        txtErrorstack.Text = m_Error.ExceptionInfo?.StackTrace

    End Sub
End Class
