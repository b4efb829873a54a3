''' <summary>
''' Entry point that runs one conversion through WelriviaConversie.OpenSaveFile, then exits.
''' </summary>
Module modConversie

    Sub Main()
        Dim hbxXmlConv As New WelriviaConversie

        hbxXmlConv.OpenSaveFile()
    End Sub

End Module
