''' <summary>
''' Scrambles and unscrambles text with a repeating-key XOR over the string's UTF-16 bytes, and
''' ReadLicense decodes a file's text by running it through that same Encrypt. Both public methods
''' catch any exception, hand it to HandleError, and then return an empty string. HandleError fills
''' the shared m_Error object with fixed project text, the Err values and the exception, and then
''' calls ShowError.
''' </summary>
Public Class Encryption

    Private Const SLEUTEL = "CHANGE_ME_KEY_16"
    Private m_Error As New BelroLix.ApplicationError

    ' encrypt data
    '-----------------
    Public Function Encrypt(ByVal Data As String) As String

        Dim SleutelBytes() As Byte                          ' Een bytearray met sleutels
        Dim DataArray() As Byte                             ' een bytearray met String bytes in te versleutelen
        Dim EncryptedData As String                         ' resultaat
        Dim i As Long                                       ' counter
        Dim lenSleutel As Integer                           ' eindwaarde Sleutel array
        Dim sleutelCntr As Integer                          ' counter sleuten
        Dim ex As Exception

        Try
            ' Each key character becomes one byte through Asc, so the key array has as many
            ' entries as SLEUTEL has characters.
            ReDim SleutelBytes(Len(SLEUTEL) - 1)                            ' array grootte
            For i = LBound(SleutelBytes) To UBound(SleutelBytes)            ' zet array met ASCII getallen
                SleutelBytes(i) = Asc(Mid(SLEUTEL, (i + 1), 1))
            Next i
            lenSleutel = UBound(SleutelBytes)                               ' grootte Sleutel array
            sleutelCntr = 0                                                 ' eerste alfa in Sleutel
            ' Unicode here is UTF-16, two bytes per character, and each byte is XORed on its own:
            ' "A" gives bytes 65 and 0, which take key bytes 0 and 1.
            DataArray = System.Text.Encoding.Unicode.GetBytes(Data)
            For i = LBound(DataArray) To UBound(DataArray)                  ' versleutel Data
                If sleutelCntr > lenSleutel Then sleutelCntr = 0            ' reset sleutelCntr     
                DataArray(i) = DataArray(i) Xor SleutelBytes(sleutelCntr)   ' exclusive or
                sleutelCntr += 1
            Next i
            EncryptedData = System.Text.Encoding.Unicode.GetString(DataArray)
        Catch ex
            HandleError(ex)
            EncryptedData = ""
        End Try
        Return EncryptedData
    End Function

    ' Lees (en decodeer) een Encrypted Licensefile
    '--------------------------------------------
    Public Function ReadLicense(ByVal Om_LicFile As String) As String

        ' Lees het (gecodeerde) bestand
        '------------------------------
        Dim Data As String
        Dim ex As Exception

        Try
            Data = System.IO.File.ReadAllText(Om_LicFile)
            ' XOR with the same key byte undoes itself, so decoding is simply Encrypt applied
            ' again.
            Return Encrypt(Data)
        Catch ex
            HandleError(ex)
            Return ""
        End Try
    End Function

    ' errorhandling
    '--------------
    Private Sub HandleError(ByVal ex As Exception)
        With m_Error
            .Om_Project = "EvvaVik"
            .Om_Component = "Encryption.vb"
            .Om_Maatschappij = "Welrivia Generiek"
            .Om_ProduktNaam = "EvvaVik Library"
            .Om_MeldingGebruiker = "Er is een fout opgetreden, controleer de invoer..."
            ' Inside a Catch block, Visual Basic fills the Err object from the caught exception,
            ' so these values describe ex.
            .Om_Nummer = Err.Number
            .Om_Omschrijving = Err.Description
            .Om_Source = Err.Source
            .ExceptionInfo = ex
        End With
        m_Error.ShowError()
    End Sub

End Class
