''' <summary>
''' Created by the COM client and handed ByRef to every call, which puts its error number and text in it.
''' </summary>
<Runtime.InteropServices.ComVisible(True)> _
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class ErrorClass
	Implements IErrorClass

	Public Property Number() As Integer Implements IErrorClass.Number
	Public Property Description() As String = "" Implements IErrorClass.Description
End Class
