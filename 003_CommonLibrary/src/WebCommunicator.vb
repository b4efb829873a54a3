' Posts an XML request to a URL over HTTP, keeps the reply body, and then pulls a message text out
' of that reply. Callers set URL, CharSet and RequestXML and call Send, which fills ResponseXML;
' ReadMailResponse then parses ResponseXML. The two methods share state only through those fields,
' so ReadMailResponse must follow a successful Send or an explicit ResponseXML assignment. Proxy
' credentials come from the registry, but only when the system default proxy has an address and
' SetProxyAuthentication was given a non-empty URL. Exceptions inside either method are caught and
' reported as a number and description on the passed ErrorClass.
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.Win32
Imports System.Xml

''' <summary>
''' ClassInterfaceType.None makes COM clients see only the members of IWebCommunicator.
''' </summary>
<ComVisible(True)> <ClassInterface(ClassInterfaceType.None)> Public Class WebCommunicator
    Implements IWebCommunicator

    Private Structure ProxyStructure
        Public URL As String
        Public UserName As String
        Public PassWord As String
    End Structure

    Private _url As String = ""
    ''' <summary>
    ''' Filled by SetProxyAuthentication; until then its URL is Nothing, which compares equal to ""
    ''' in Send, so no credentials are attached.
    ''' </summary>
    Private _ProxyAuthentication As ProxyStructure
    ''' <summary>
    ''' Used both to encode the request bytes and in the Content-Type header, so the two always
    ''' agree.
    ''' </summary>
    Private _Charset As String = "iso-8859-1"
    Private _RequestXML As String
    ''' <summary>
    ''' Set only by a successful Send or by the property setter; a failed Send leaves the previous
    ''' value in place.
    ''' </summary>
    Private _ResponseXML As String

    Public Property URL() As String Implements IWebCommunicator.URL
        Get
            URL = _url
        End Get
        Set(ByVal Value As String)
            _url = Value
        End Set
    End Property

    Public Property CharSet() As String Implements IWebCommunicator.CharSet
        Get
            CharSet = _Charset
        End Get
        Set(ByVal Value As String)
            _Charset = Value
        End Set
    End Property

    Public Property RequestXML() As String Implements IWebCommunicator.RequestXML
        Get
            RequestXML = _RequestXML
        End Get
        Set(ByVal Value As String)
            _RequestXML = Value
        End Set
    End Property

    Public Property ResponseXML() As String Implements IWebCommunicator.ResponseXML
        Get
            ResponseXML = _ResponseXML
        End Get
        Set(ByVal Value As String)
            _ResponseXML = Value
        End Set
    End Property

    Public Sub SetProxyAuthentication(ByVal URL As String, ByVal userName As String, ByVal passWord As String) Implements IWebCommunicator.SetProxyAuthentication
        _ProxyAuthentication.URL = URL
        _ProxyAuthentication.UserName = userName
        _ProxyAuthentication.PassWord = passWord
    End Sub


    Public Function Send(ByRef errorObject As ErrorClass) As Boolean Implements IWebCommunicator.Send
        Dim myProxy As System.Net.WebProxy
        Dim myCredentials As New System.Net.NetworkCredential()
        Dim proxySet As Boolean = False
        '-- heeft Welrivia een proxy ingesteld voor email
        Dim bitVersie As Integer = Marshal.SizeOf(GetType(IntPtr)) * 8

        Dim myHttp As HttpWebRequest = Nothing
        Dim myHttpResp As HttpWebResponse = Nothing
        Dim myReader As StreamReader = Nothing
        Dim myStream As Stream = Nothing
        Dim Data() As Byte
        Try
            ' An http or https URL yields an HttpWebRequest; any other scheme fails the conversion
            ' and ends in the catch.
            myHttp = HttpWebRequest.Create(_url)

            If System.Net.WebProxy.GetDefaultProxy().Address IsNot Nothing Then
                proxySet = True
            End If

            If proxySet = True Then
                ' The registered URL only switches credentials on; the proxy address itself still
                ' comes from the default proxy.
                If Not (_ProxyAuthentication.URL = "") Then
                    '--- bepaal het adres van de sleutels
                    If bitVersie = 64 Then
                        ' A 64-bit process reads under WOW6432Node so that it finds the same keys
                        ' a 32-bit process sees under Software\Welrivia.
                        myCredentials.UserName = CStr(Registry.GetValue(Registry.LocalMachine.ToString + "\Software\WOW6432NODE\Welrivia", "ProxyUsername", ""))
                        myCredentials.Password = CStr(Registry.GetValue(Registry.LocalMachine.ToString + "\Software\WOW6432NODE\Welrivia", "ProxyPassword", ""))
                    Else
                        myCredentials.UserName = CStr(Registry.GetValue(Registry.LocalMachine.ToString + "\Software\Welrivia", "ProxyUsername", ""))
                        myCredentials.Password = CStr(Registry.GetValue(Registry.LocalMachine.ToString + "\Software\Welrivia", "ProxyPassword", ""))
                    End If

                    myProxy = System.Net.WebProxy.GetDefaultProxy()
                    myProxy.Credentials = myCredentials
                    myHttp.Proxy = myProxy
                End If
            End If

            ' An unknown charset name or a Nothing RequestXML throws here and is reported as
            ' &H80040001.
            Data = System.Text.Encoding.GetEncoding(_Charset).GetBytes(_RequestXML)
            With myHttp
                ' 15000 ms, so the request gives up after 15 seconds.
                .Timeout = 15000
                .Method = "POST"
                .ContentType = "text/xml; charset=" & _Charset
                ' Must be the byte count, not the string length; "é" is one character but two
                ' bytes in UTF-8.
                .ContentLength = Data.Length()
                myStream = .GetRequestStream
                myStream.Write(Data, 0, Data.Length)
                ' Closing the request stream completes the body before GetResponse is called.
                myStream.Close()
            End With

            ' A 4xx or 5xx status throws a WebException here, so error responses end in the catch
            ' and never reach ResponseXML.
            myHttpResp = myHttp.GetResponse
            myStream = myHttpResp.GetResponseStream
            ' No encoding is passed, so the body is decoded as UTF-8 unless a byte-order mark says
            ' otherwise, regardless of CharSet.
            myReader = New StreamReader(myStream)
            _ResponseXML = myReader.ReadToEnd
            myReader.Close()
            myHttpResp.Close()

            Return True
        Catch ex As Exception
            errorObject.Number = &H80040001
            errorObject.Description = "Fout in Send. Melding: " & ex.Message
            Return False
        End Try
    End Function

    Public Function ReadMailResponse(ByRef errorObject As ErrorClass) As String Implements IWebCommunicator.ReadMailResponse
        Dim myXmldoc As New XmlDocument
        Dim xRoot As XmlElement
        Dim xMelding As XmlElement

        Try
            ' An empty, Nothing or malformed response throws here and is reported as &H80040002.
            myXmldoc.LoadXml(_ResponseXML)

            If myXmldoc.HasChildNodes() = True Then
                ' The root must be named exactly welrivia_emailbericht with no namespace; for
                ' example, <welrivia_emailbericht><melding>ok</melding></welrivia_emailbericht>
                ' returns "ok".
                xRoot = DirectCast(myXmldoc.SelectSingleNode("welrivia_emailbericht"), XmlElement)
                If Not IsNothing(xRoot) Then
                    ' melding must be a direct child of the root; deeper elements are not found.
                    xMelding = DirectCast(xRoot.SelectSingleNode("melding"), XmlElement)
                    If Not IsNothing(xMelding) Then
                        ' InnerXml keeps markup and escaping, so "a &amp; b" comes back as
                        ' written.
                        Return xMelding.InnerXml
                    Else
                        errorObject.Number = &H80040003
                        errorObject.Description = "Functie ReadMailResponse: Melding: Geen Meldingelement"
                        ' Each failure path returns "Niet ok" and sets its own number: 3 for a
                        ' missing melding, 4 for a wrong root, 5 for no child nodes and 2 for an
                        ' exception.
                        ReadMailResponse = "Niet ok"
                    End If
                Else
                    errorObject.Number = &H80040004
                    errorObject.Description = "Functie ReadMailResponse: Melding: Geen RootElement"
                    ReadMailResponse = "Niet ok"
                End If
            Else
                errorObject.Number = &H80040005
                errorObject.Description = "Functie ReadMailResponse: Melding: Geen childnodes"
                ReadMailResponse = "Niet ok"
            End If
        Catch ex As Exception
            errorObject.Number = &H80040002
            errorObject.Description = "Functie ReadMailResponse: Melding: " & ex.Message
            ReadMailResponse = "Niet ok"
        End Try

    End Function

End Class
