' The COM client's part for each library: "Examples <Library> <input…>" runs the module of that name.
Module Program

    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("Usage: Examples <Library> <input…>")
            Return 1
        End If
        Dim example = GetType(Program).Assembly.GetType("Examples." & args(0), False, True)
        If example Is Nothing Then
            Console.WriteLine("No example for " & args(0))
            Return 1
        End If
        example.GetMethod("Run").Invoke(Nothing, New Object() {args.Skip(1).ToArray()})
        Return 0
    End Function

End Module
