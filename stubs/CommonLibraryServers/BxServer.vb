' Stand-in for the BX (bank guarantee) SOAP service that CommonLibrary.HDNCommunicator.SendBXBericht posts to.
' It takes the SOAP 1.1 BankGarantie request (no SOAPAction is sent, so the body element tells the operation),
' decodes the base64 BX message in XML_In, stores it as <n>.xml and answers with a BankGarantieResponse whose
' BankGarantieResult names what was stored; a request it cannot read gets a SOAP Fault (HTTP 500).
Public Class BxServer
    Inherits Server

    Private Shared ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly Bx As XNamespace = "norravex/BX_Bericht"

    Public Sub New(port As Integer, folder As String)
        MyBase.New(port, folder)
    End Sub

    Protected Overrides Function Reply(request As HttpListenerRequest, response As HttpListenerResponse) As XElement
        Dim body As XElement
        Try
            Dim bankGarantie = XDocument.Load(request.InputStream).Root.Element(Soap + "Body").Element(Bx + "BankGarantie")
            Dim message = Encoding.UTF8.GetString(Convert.FromBase64String(bankGarantie.Element(Bx + "XML_In").Value))
            Dim root = XDocument.Parse(message).Root.Name.LocalName
            body = New XElement(Bx + "BankGarantieResponse", New XElement(Bx + "BankGarantieResult",
                "BX bericht " & root & " ontvangen en opgeslagen als " & Store(message)))
        Catch ex As Exception
            response.StatusCode = 500
            body = New XElement(Soap + "Fault", New XElement("faultcode", "soap:Client"), New XElement("faultstring", ex.Message))
        End Try
        Return New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap), New XElement(Soap + "Body", body))
    End Function
End Class
