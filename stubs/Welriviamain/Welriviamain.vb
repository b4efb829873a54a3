' Stand-in for Welriviamain.exe, the adviser's main application (outside this project), which WeldaRio starts
' at the end of an update. It records that it was started, with its arguments, as one line of <its name>.txt
' beside itself, and ends.
Module Welriviamain

    Sub Main(args As String())
        IO.File.AppendAllText(Path.ChangeExtension(Reflection.Assembly.GetEntryAssembly().Location, ".txt"), String.Join(" ", args) & Environment.NewLine)
    End Sub

End Module
