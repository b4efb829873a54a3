' Stand-ins for the two web services that CommonLibrary posts to (MailServer, BxServer): each an HttpListener
' on 127.0.0.1 that stores what it receives in its folder and answers from it with XML.
' By hand: mono CommonLibraryServers.exe mail|bx <port> <folder>
Public MustInherit Class Server
    Private ReadOnly Listener As New HttpListener
    Private ReadOnly Folder As String

    Protected Sub New(port As Integer, folder As String)
        Listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        Me.Folder = folder
    End Sub

    Public Shared Sub Main(args As String())
        Dim service As Server = If(args(0) = "bx", New BxServer(CInt(args(1)), args(2)), CType(New MailServer(CInt(args(1)), args(2)), Server))
        service.Start()
        Console.WriteLine(service.GetType().Name & " on http://127.0.0.1:" & args(1) & "/, messages in " & args(2))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub Start()
        Directory.CreateDirectory(Folder)
        Listener.Start()
        Listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Public Sub [Stop]()
        Listener.Close()
    End Sub

    ' Stores the message as the next <n>.xml in the folder and gives that file's name.
    Protected Function Store(message As String) As String
        Dim file = Path.Combine(Folder, Directory.GetFiles(Folder).Length + 1 & ".xml")
        IO.File.WriteAllText(file, message)
        Return Path.GetFileName(file)
    End Function

    Protected MustOverride Function Reply(request As HttpListenerRequest, response As HttpListenerResponse) As XElement

    Private Sub Answer(result As IAsyncResult)
        If Not Listener.IsListening Then Return
        Dim context = Listener.EndGetContext(result)
        Listener.BeginGetContext(AddressOf Answer, Nothing)
        Dim bytes = Encoding.UTF8.GetBytes(Reply(context.Request, context.Response).ToString(SaveOptions.DisableFormatting))
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub
End Class
