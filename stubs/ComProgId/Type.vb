' Stand-in for COM's ProgID lookup behind Type.GetTypeFromProgID (HKEY_CLASSES_ROOT on Windows; Mono throws
' NotImplementedException for it). Compiled into WeldaRio: declared as WeldaRio.Type, it is the Type that
' frmCopy's unqualified calls reach when it checks that the main application's base components are registered.
' A ProgID is registered when HKEY_CLASSES_ROOT\<ProgID>\CLSID exists in Mono's registry; otherwise it throws
' the COMException Windows gives for an unknown ProgID ("Invalid class string", CO_E_CLASSSTRING).
Imports System.Runtime.InteropServices

Namespace Global.WeldaRio

    Friend NotInheritable Class Type
        Inherits Reflection.TypeDelegator

        Private Sub New()
            MyBase.New(GetType(Object))
        End Sub

        Public Shared Shadows Function GetTypeFromProgID(ByVal progID As String, ByVal throwOnError As Boolean) As Type
            Using key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(progID & "\CLSID")
                If key IsNot Nothing Then Return New Type
            End Using
            If throwOnError Then Throw New COMException("Invalid class string", &H800401F3)
            Return Nothing
        End Function

    End Class

End Namespace
