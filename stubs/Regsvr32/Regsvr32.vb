' Stand-in for regsvr32.exe and RegAsm.exe (Windows only), which WeldaRio's frmCopy starts to register the COM
' and .NET components an update brings: Regsvr32.exe /s [/u] "<file>" and RegAsm.exe "<file>" /tlb /codebase
' /silent. It serves under either name (copy it as RegAsm.exe). It checks that the file exists and keeps the
' registered files in a plain list beside itself, <its name>.txt, one full path a line; /u takes the file off the
' list. Exit code 0, or 3 (regsvr32's "module failed to load") for a missing file.
Module Regsvr32

    Function Main(args As String()) As Integer
        Dim switches = args.Where(Function(a) a.Length > 1 AndAlso a(0) = "/"c AndAlso a.Skip(1).All(AddressOf Char.IsLetter)).ToArray()
        Dim file = args.Except(switches).FirstOrDefault()?.Replace("\"c, Path.DirectorySeparatorChar)
        If file Is Nothing OrElse Not IO.File.Exists(file) Then Return 3

        Dim list = Path.ChangeExtension(Reflection.Assembly.GetEntryAssembly().Location, ".txt")
        Dim registered = If(IO.File.Exists(list), IO.File.ReadAllLines(list).ToList(), New Collections.Generic.List(Of String))
        registered.Remove(file)
        If Not switches.Contains("/u", StringComparer.OrdinalIgnoreCase) Then registered.Add(file)
        IO.File.WriteAllLines(list, registered)
        Return 0
    End Function

End Module
