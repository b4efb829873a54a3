' Stand-in for the e-mail endpoint that CommonLibrary.WebCommunicator posts its XML messages to.
' Each message is read in the charset its Content-Type names and stored as <n>.xml (UTF-8); the answer is
' <welrivia_emailbericht><melding>…</melding></welrivia_emailbericht> naming what was stored.
' A message that is not well-formed XML is not stored, and its answer holds <fout> and no melding.
Public Class MailServer
    Inherits Server

    Public Sub New(port As Integer, folder As String)
        MyBase.New(port, folder)
    End Sub

    Protected Overrides Function Reply(request As HttpListenerRequest, response As HttpListenerResponse) As XElement
        Dim message As String, charset = New Mime.ContentType(request.ContentType).CharSet
        Using reader As New StreamReader(request.InputStream, Encoding.GetEncoding(If(charset, "utf-8")))
            message = reader.ReadToEnd()
        End Using
        Try
            Dim root = XDocument.Parse(message).Root.Name.LocalName
            Return New XElement("welrivia_emailbericht", New XElement("melding", "Bericht " & root & " opgeslagen als " & Store(message)))
        Catch ex As Xml.XmlException
            Return New XElement("welrivia_emailbericht", New XElement("fout", ex.Message))
        End Try
    End Function
End Class
