' DraleRio.dll as its COM client calls it: send an invitation, read the statuses back, fetch the
' office key set and a session key, download a document and decrypt it, printing each result.
' Examples DraleRio <invitation.xml> <klantcode> <invitationId> <documentId> <documentKey> <targetFolder>
Module DraleRio

    Public Sub Run(args As String())
        Dim wrapper = CreateObject("Cyrilia.DraleRio.Wrapper")
        wrapper.Klantcode = args(1)
        Dim errors As String = "", statuses As String = "", keySet As String = "", sessionKey As String = "", result As String = ""
        Show("SendUitnodiging", wrapper.SendUitnodiging(IO.File.ReadAllText(args(0)), errors), "", errors)
        Show("GetStatussen", wrapper.GetStatussen("<uitnodigingen/>", statuses, errors), statuses, errors)
        Show("GetKantoorKeySet", wrapper.GetKantoorKeySet(args(1), keySet, errors), keySet, errors)
        Show("GetSessionKey", wrapper.GetSessionKey(args(1), sessionKey, errors), sessionKey, errors)
        Show("DownloadDocument", wrapper.DownloadDocument(sessionKey, keySet, args(1), args(2), args(3), "document.zip", args(5), result, errors), result, errors)
        Dim file = IO.Path.Combine(args(5), args(3) & ".zip")
        Show("DecryptFile", wrapper.DecryptFile(file, keySet, args(4), errors), If(IO.File.Exists(file), IO.File.ReadAllText(file), ""), errors)
    End Sub

    Private Sub Show(name As String, ok As Boolean, result As String, ByRef errors As String)
        Console.WriteLine(name & ": " & ok & If(result <> "", vbLf & "  " & result, "") & If(errors <> "", vbLf & "  om_Errors: " & errors, ""))
        errors = ""
    End Sub

End Module
