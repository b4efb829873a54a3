' DynamicsLibrary: signs in, searches contacts by last name and shows the details of the first contact found.
' Examples Dynamics <resource> <username> <password> <last name>
' The sign-in URL comes from the DynamicsTokenUrl appSetting in App.config (Examples.exe.config).
Module Dynamics

    Public Sub Run(args As String())
        Dim dynamics = CreateObject("DynamicsLibrary.Dynamics")
        Dim melding As String = ""
        Dim signedIn As Boolean = dynamics.Authenticate(args(0), args(1), args(2), melding)
        Console.WriteLine("Authenticate: " & signedIn & " " & melding)
        If Not signedIn Then Return
        Dim contacts As String = dynamics.GetContacts(args(3))
        Console.WriteLine(contacts)
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(contacts)
        Dim first = doc.SelectSingleNode("//ContactOutput/Contact/Contactid")
        If first IsNot Nothing Then Console.WriteLine(dynamics.GetContactDetails(first.InnerText))
    End Sub

End Module
