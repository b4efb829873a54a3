' Stand-ins for the two servers that 009 VelneVan calls (UpdateServer, RegHypoServer): HttpListeners on 127.0.0.1
' on the listener of CommonLibraryServers.Server, each storing the XML it receives in its folder as <n>.xml.
' By hand: mono VelneVanServers.exe update|reghypo <port> <folder>
Public Module Program
    Public Sub Main(args As String())
        Dim service As Server = If(args(0) = "reghypo", New RegHypoServer(CInt(args(1)), args(2)), CType(New UpdateServer(CInt(args(1)), args(2)), Server))
        service.Start()
        Console.WriteLine(service.GetType().Name & " on http://127.0.0.1:" & args(1) & "/, messages in " & args(2))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Friend Function Body(request As HttpListenerRequest) As String
        Using reader As New StreamReader(request.InputStream, If(request.ContentEncoding, Encoding.UTF8))
            Return reader.ReadToEnd()
        End Using
    End Function
End Module
