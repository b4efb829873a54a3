Imports System.Net
Imports System.Xml

''' <summary>
''' The startup mode and the helpers that frmUpdate, modLicense and modComponentUpdate share: the XML
''' messages to the update server and the registration service, the proxy they go through, and the
''' versions of local files.
''' </summary>
Public Module modUpdate

    '##############################################################################
    '# Enumeration of modes can be switched on at a startup time (as in frmUpdate).
    '##############################################################################
    Public Enum ENUM_StartupMode
        E_smOnbekend = 0
        E_smSilenceMode = 1
        E_smWelrivia = 2
        E_smGebruiker = 3
        E_smSilenceDownload = 4
        E_smAutoDownload = 5
    End Enum

    ' Parts of a file version, in the order of "major.minor.revision.build".
    Public Enum ENUM_FileversionItem
        E_fviMajor = 0
        E_fviMinor = 1
        E_fviRevision = 2
        E_fviBuild = 3
    End Enum

    ' Proxy server, set once the user has given its account in frmProxy; SendXml, RegisterData and
    ' the downloads go through it.
    Public In_Proxy As Boolean = False
    Public ProxyServer As WebProxy

    ' Startup mode of this run; the silent modes show no proxy dialog.
    Public Property Cd_Mode As ENUM_StartupMode

    ''' <summary>
    ''' Posts the XML document to the URL and gives the answer as XML document. When the proxy server
    ''' asks for an account, frmProxy asks the user for it (not in a silent mode) and the post is
    ''' repeated through that proxy.
    ''' </summary>
    Public Function SendXml(ByVal xDoc As XmlDocument, ByVal Om_Url As String, ByVal In_Licentiebeheer As Boolean) As XmlDocument
        Dim Client As New WebClient
        Dim Antwoord As New XmlDocument

        Client.Encoding = System.Text.Encoding.UTF8
        Do
            If In_Proxy And Not ProxyServer Is Nothing Then Client.Proxy = ProxyServer
            Client.Headers(HttpRequestHeader.ContentType) = "text/xml; charset=UTF-8"
            Try
                Antwoord.LoadXml(Client.UploadString(Om_Url, xDoc.OuterXml))
                Return Antwoord
            Catch ex As WebException
                If Not TypeOf ex.Response Is HttpWebResponse OrElse CType(ex.Response, HttpWebResponse).StatusCode <> HttpStatusCode.ProxyAuthenticationRequired _
                   OrElse Cd_Mode = ENUM_StartupMode.E_smSilenceMode OrElse Cd_Mode = ENUM_StartupMode.E_smSilenceDownload Then Throw
                Dim Om_Proxy As Uri = Client.Proxy.GetProxy(New Uri(Om_Url))
                Using Dialoog As New frmProxy
                    Dialoog.txtServerName.Text = Om_Proxy.ToString
                    Dialoog.ShowDialog()
                    If Dialoog.propUserName Is Nothing Then Throw
                    ProxyServer = New WebProxy(Om_Proxy)
                    If Dialoog.propUserName <> "" Then ProxyServer.Credentials = New NetworkCredential(Dialoog.propUserName, Dialoog.propPassword)
                End Using
                In_Proxy = True
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Hands the usage data to the registration web service; "" means accepted.
    ''' </summary>
    Public Function RegisterData(ByVal Om_Xml As String) As String
        Dim Service As New RegWelrivia.RegHypo

        If In_Proxy And Not ProxyServer Is Nothing Then Service.Proxy = ProxyServer
        Return Service.RegisterData(Om_Xml)
    End Function

    Public Sub AppendNode(ByVal xDoc As XmlDocument, ByVal xParent As XmlElement, ByVal Om_Naam As String, ByVal Om_Waarde As String)
        Dim xmlElm As XmlElement = xDoc.CreateElement(Om_Naam)

        xmlElm.InnerText = Om_Waarde
        xParent.AppendChild(xmlElm)
    End Sub

    Public Sub CreateProcessingInstruction(ByVal xDoc As XmlDocument)
        xDoc.AppendChild(xDoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8"""))
    End Sub

    ''' <summary>
    ''' The hardware address of the first network card that is up (not the loopback), as hex digits.
    ''' </summary>
    Public Function GetMACAddress() As String
        For Each Kaart As NetworkInformation.NetworkInterface In NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If Kaart.OperationalStatus = NetworkInformation.OperationalStatus.Up And Kaart.NetworkInterfaceType <> NetworkInformation.NetworkInterfaceType.Loopback Then
                Return Kaart.GetPhysicalAddress().ToString()
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' One part of the file version of the file ("0" without the file).
    ''' </summary>
    Public Function GetFileVersion_Item(ByVal Om_Pad As String, ByVal Cd_Item As ENUM_FileversionItem) As String
        If Not IO.File.Exists(Om_Pad) Then Return "0"
        Return Split(GetFileVersion(Om_Pad), ".")(Cd_Item)
    End Function

    Public Function Get_Is64bit() As Integer
        Return If(Environment.Is64BitOperatingSystem, 64, 32)
    End Function

    ''' <summary>
    ''' Version of an HDN schema file (AX.XSD, AX.XML …): the version attribute of its root element,
    ''' as an xs:schema carries it; "0.0.0.0" when it has none or cannot be read.
    ''' </summary>
    Public Function GetSchemaVersie(ByVal Om_Map As String, ByVal Om_Bestand As String) As String
        Dim xDoc As New XmlDocument

        Try
            xDoc.Load(Om_Map & Om_Bestand)
            If xDoc.DocumentElement.GetAttribute("version") <> "" Then Return xDoc.DocumentElement.GetAttribute("version")
        Catch ex As Exception
        End Try
        Return "0.0.0.0"
    End Function

    ''' <summary>
    ''' Version of a rate file rente_*.xml: the parts under maatschappij/versienummer joined with ".",
    ''' as the RenteInserter reads it; "0.0.0.0" when it has none or cannot be read.
    ''' </summary>
    Public Function GetRenteboxVersie(ByVal Om_Map As String, ByVal Om_Bestand As String) As String
        Dim xDoc As New XmlDocument
        Dim Delen As New List(Of String)

        Try
            xDoc.Load(Om_Map & Om_Bestand)
            For Each xDeel As XmlNode In xDoc.SelectNodes("//maatschappij[1]/versienummer/*")
                Delen.Add(xDeel.InnerText)
            Next
        Catch ex As Exception
        End Try
        Return If(Delen.Count = 0, "0.0.0.0", Join(Delen.ToArray, "."))
    End Function

End Module
