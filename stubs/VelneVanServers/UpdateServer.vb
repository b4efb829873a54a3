' Stand-in for the update server of 009 VelneVan ({URLServer}/Update/…), which is a licence server too, so it
' always refuses the licence:
' - POST Updater.asp (licence and update request <velnevan>): stored; the answer is
'   <velnevan><melding>…</melding></velnevan>, refusing every customer code the request names.
' - POST Update_Updatedatum.asp (<licentie_gebruikers>): stored; the answer names the stored file.
' - Any other page, such as the download page (it holds no files to download): 404.
Public Class UpdateServer
    Inherits Server

    Public Sub New(port As Integer, folder As String)
        MyBase.New(port, folder)
    End Sub

    Protected Overrides Function Reply(request As HttpListenerRequest, response As HttpListenerResponse) As XElement
        Dim page = request.Url.AbsolutePath.ToLowerInvariant()
        If Not page.EndsWith("/updater.asp") And Not page.EndsWith("/update_updatedatum.asp") Then
            response.StatusCode = 404
            Return New XElement("fout", page & " is hier niet aanwezig.")
        End If
        Dim message = Body(request), stored = Store(message)
        If page.EndsWith("/update_updatedatum.asp") Then Return New XElement("velnevan", New XElement("opgeslagen", stored))
        Dim codes As String
        Try
            codes = String.Join(", ", XDocument.Parse(message).Root.Elements().Where(Function(e) e.Name = "afzender" OrElse e.Name = "gebruiker").
                Select(Function(e) CStr(e.Attribute("code"))).Where(Function(c) c <> "").Distinct())
        Catch ex As Xml.XmlException
            Return New XElement("velnevan", New XElement("melding", "Het verzoek is geen geldige XML: " & ex.Message))
        End Try
        Return New XElement("velnevan", New XElement("melding",
            If(codes = "", "Het verzoek noemt geen klantcode.", "Voor klantcode " & codes & " wordt geen licentie gegeven.") & " (" & stored & ")"))
    End Function
End Class
