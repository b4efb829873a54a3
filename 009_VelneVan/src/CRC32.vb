''' <summary>
''' Version of a file without a file version, from its CRC-32 checksum: the four bytes of the checksum,
''' high to low, as "a.b.c.d". "0.0.0.0" means unknown (the file cannot be read); the caller then
''' uses the file's timestamp.
''' </summary>
Public Class CRC32

    Public Function GetCrcFileVersion(ByVal Om_Pad As String) As String
        Dim Crc() As Byte

        Try
            Crc = BitConverter.GetBytes(Force.Crc32.Crc32Algorithm.Compute(IO.File.ReadAllBytes(Om_Pad)))
            Return Crc(3) & "." & Crc(2) & "." & Crc(1) & "." & Crc(0)
        Catch ex As Exception
            Return "0.0.0.0"
        End Try
    End Function

End Class
