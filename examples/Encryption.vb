' EvvaVik: encrypts the text given and decrypts it back; reads a licence file when its path is given.
' Examples Encryption <text> [<licence file>]
Module Encryption

    Public Sub Run(args As String())
        Dim encryption = CreateObject("EvvaVik.Encryption")
        Dim encrypted As String = encryption.Encrypt(args(0))
        Console.WriteLine("Encrypted (UTF-16 code units): " & String.Join(" ", encrypted.Select(Function(c) AscW(c).ToString("X4"))))
        Console.WriteLine("Decrypted: " & encryption.Encrypt(encrypted))
        If args.Length > 1 Then Console.WriteLine("Licence: " & encryption.ReadLicense(args(1)))
    End Sub

End Module
