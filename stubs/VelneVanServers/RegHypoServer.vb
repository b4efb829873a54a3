' Stand-in for the registration web service RegHypo (SOAP 1.1, http://www.regservice.example/) that 009 VelneVan
' hands its usage data to: RegisterData stores the xmlData it receives (an XML document) as <n>.xml and answers
' an empty RegisterDataResult (accepted); xmlData that is not well-formed XML is not stored and its result
' names the fault. A request that is not a RegisterData call gets a SOAP Fault.
Public Class RegHypoServer
    Inherits Server

    Private Shared ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly Ns As XNamespace = "http://www.regservice.example/"

    Public Sub New(port As Integer, folder As String)
        MyBase.New(port, folder)
    End Sub

    Protected Overrides Function Reply(request As HttpListenerRequest, response As HttpListenerResponse) As XElement
        Dim content As XElement, call_ As XElement = Nothing
        Try
            call_ = XDocument.Parse(Body(request)).Root.Element(Soap + "Body").Element(Ns + "RegisterData")
        Catch ex As Exception
        End Try
        If call_ Is Nothing Then
            response.StatusCode = 500
            content = New XElement(Soap + "Fault", New XElement("faultcode", "soap:Client"), New XElement("faultstring", "Geen RegisterData-aanroep."))
        Else
            Dim result = ""
            Try
                XDocument.Parse(CStr(call_.Element(Ns + "xmlData")))
                Store(CStr(call_.Element(Ns + "xmlData")))
            Catch ex As Exception
                result = "Geen geldige XML: " & ex.Message
            End Try
            content = New XElement(Ns + "RegisterDataResponse", New XElement(Ns + "RegisterDataResult", result))
        End If
        Return New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap), New XElement(Soap + "Body", content))
    End Function
End Class
