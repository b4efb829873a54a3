' Stand-in for WMI's scripting objects (ProgId WbemScripting.SWbemLocator), which exist only on Windows.
' It serves Win32_Service objects for the services registered in the registry under
' HKLM\SYSTEM\CurrentControlSet\Services and keeps their states ("Stopped" until started) for the process.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

<ComVisible(True), ProgId("WbemScripting.SWbemLocator")>
Public Class SWbemLocator
    ' "" is the local machine, the only one there is here.
    Public Function ConnectServer(Optional strServer As String = "") As SWbemServices
        Return New SWbemServices
    End Function
End Class

Public Class SWbemServices
    Friend Shared ReadOnly States As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ' Path as "Win32_Service.Name='<name>'"; Nothing when no such service is registered.
    Public Function [Get](strObjectPath As String) As Win32_Service
        Dim path = Regex.Match(strObjectPath, "^Win32_Service\.Name='(.+)'$", RegexOptions.IgnoreCase)
        If Not path.Success Then Throw New ArgumentException("Invalid object path: " & strObjectPath)
        Using key = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & path.Groups(1).Value)
            If key Is Nothing Then Return Nothing
        End Using
        Return New Win32_Service(path.Groups(1).Value)
    End Function
End Class

Public Class Win32_Service
    Private ReadOnly Name As String

    Friend Sub New(name As String)
        Me.Name = name
    End Sub

    Public ReadOnly Property State As String
        Get
            Dim value As String = Nothing
            Return If(SWbemServices.States.TryGetValue(Name, value), value, "Stopped")
        End Get
    End Property

    Public Sub StartService()
        SWbemServices.States(Name) = "Running"
    End Sub

    Public Sub StopService()
        SWbemServices.States(Name) = "Stopped"
    End Sub
End Class
