Friend Class frmErrorStack
	Inherits System.Windows.Forms.Form
	Private m_Error As ApplicationError
	Public WriteOnly Property AppError() As ApplicationError
		Set(ByVal Value As ApplicationError)
			m_Error = Value
		End Set
	End Property
    Private Sub frmErrorStack_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' AppError must be set before the form loads; without its ExceptionInfo the box stays empty.
        txtErrorstack.Text = m_Error.ExceptionInfo?.StackTrace
    End Sub
End Class
