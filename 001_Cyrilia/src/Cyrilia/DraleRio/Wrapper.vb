' Wraps two SOAP services behind IWrapper: an advice service reached through WsClient and a file
' service reached through AllaDex. Each public method creates a fresh proxy and lets
' CheckWebserviceUrl set its Url from the registry or a built-in default. It then calls one
' operation and turns the XML reply into a Boolean plus output strings. Advice-service replies are
' judged by their root element name, and an "error" root is translated by Get_Om_Error.
' File-service replies go through ProcessResult, which reads HasError and Result/Content.
' GetKantoorKeySet, GetSessionKey, DownloadDocument and DecryptFile produce and consume key
' material and files that fit as each other's inputs.
Imports System.Xml
Imports Microsoft.Win32
Imports Cyrilia.DraleRio.Proxies.Briralia
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography

Namespace Cyrilia.DraleRio
''' <summary>
''' Client for two SOAP services: the online advice service (WsClient) and the file service
''' (AllaDex). Every public method builds a fresh proxy, points it at its URL, and reports failure
''' through the Boolean result and om_Errors. Each one catches every exception instead of letting it
''' escape.
''' </summary>
Public Class Wrapper : Implements IWrapper

    ''' <summary>
    ''' Selects which registry value and default address CheckWebserviceUrl uses, and which reply
    ''' layout Get_Om_Error parses. The shown callers only pass E_wsAdviesOnline or E_wsIswFile.
    ''' With E_wsOnbekend the proxy Url is left untouched and Get_Om_Error returns an empty string.
    ''' </summary>
    Private Enum ENUM_DraleRios
        E_wsOnbekend = 0         'onbekend
        E_wsAdviesOnline = 1     'webservice voor communicatie online
        E_wsIswFile = 2          'webservice voor de filedienst
    End Enum

    ''' <summary>
    ''' Pointer size in bits for the running process. An 8-byte IntPtr gives 8 * 8 = 64 in a 64-bit
    ''' process, and 4 * 8 = 32 otherwise. CheckWebserviceUrl uses it to choose the registry path.
    ''' </summary>
    Dim m_ProccesorVersie As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr)) * 8

    ''' <summary>
    ''' Customer code handed to every WsClient constructor. The AllaDex proxies are built without
    ''' it.
    ''' </summary>
    Private m_Klantcode As String

    Public Property Klantcode() As String Implements IWrapper.Klantcode
        Get
            Return m_Klantcode
        End Get
        Set(ByVal value As String)
            m_Klantcode = value
        End Set
    End Property

    ''' <summary>
    ''' Reports success only when the reply root is "resultaat" with non-empty text. The other
    ''' advice calls instead require child nodes. When the root is neither "error" nor such a
    ''' "resultaat", the function ends without setting om_Errors and returns its default False.
    ''' </summary>
    Public Function SendUitnodiging(ByVal om_UitnodigingXml As String, ByRef om_Errors As String) As Boolean Implements IWrapper.SendUitnodiging
        Try
            Dim ws As New WsClient(Me.m_Klantcode)
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsAdviesOnline)


            ' The reply is XML as a string, so all decisions below rest on parsing it.
            Dim Result As String = ws.VerwerkUitnodiging(om_UitnodigingXml)

            ' An empty reply counts as a failure, with a fixed message.
            If Result <> "" Then

                Dim resultDocument As New System.Xml.XmlDocument
                ' Malformed XML makes LoadXml throw, and the Catch below turns that into the full
                ' exception text.
                resultDocument.LoadXml(Result)
                If Not resultDocument.DocumentElement Is Nothing Then
                    If resultDocument.DocumentElement.Name = "error" Then

                        Dim Code As Long
                        ' The numeric code is filled in by Get_Om_Error but not needed here. Only
                        ' the translated message is passed on.
                        om_Errors = Get_Om_Error(resultDocument, ENUM_DraleRios.E_wsAdviesOnline, Code)

                        Return False

                    ElseIf resultDocument.DocumentElement.Name = "resultaat" And resultDocument.DocumentElement.InnerText <> "" Then
                        Return True

                    End If
                Else
                    om_Errors = "Er is geen resultaat van het versturen van de uitnodiging."
                End If
            Else
                om_Errors = "Er is geen resultaat van het versturen van de uitnodiging."
            End If
        Catch ex As Exception
            ' ToString includes the exception type, message and stack trace, so callers receive
            ' technical detail rather than a user message.
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the whole "resultaat" element, tag included, in om_StatussenXml. A "resultaat" root
    ''' with no child nodes, such as &lt;resultaat/&gt;, is not a success. It falls through to the
    ''' default False with om_Errors unset.
    ''' </summary>
    Public Function GetStatussen(ByVal om_UitnodigingenXml As String, ByRef om_StatussenXml As String, ByRef om_Errors As String) As Boolean Implements IWrapper.GetStatussen
        Try
            Dim ws As New WsClient(Me.m_Klantcode)
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsAdviesOnline)

            Dim Result As String = ws.GetStatussen(om_UitnodigingenXml)

            If Result <> "" Then

                Dim resultDocument As New System.Xml.XmlDocument
                resultDocument.LoadXml(Result)
                If Not resultDocument.DocumentElement Is Nothing Then

                    If resultDocument.DocumentElement.Name = "error" Then

                        Dim Code As Long
                        om_Errors = Get_Om_Error(resultDocument, ENUM_DraleRios.E_wsAdviesOnline, Code)

                        Return False

                    ElseIf resultDocument.DocumentElement.Name = "resultaat" And resultDocument.DocumentElement.HasChildNodes Then

                        ' OuterXml keeps the root element itself, so callers get a complete
                        ' fragment they can load as a document.
                        om_StatussenXml = resultDocument.DocumentElement.OuterXml

                        Return True

                    End If
                Else
                    om_Errors = "Er is geen resultaat van het bepalen van de statussen."
                End If
            Else
                om_Errors = "Er is geen resultaat van het bepalen van de statussen."
            End If
        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same reply handling as GetStatussen. The full "resultaat" element goes to om_ResultaatXml
    ''' only when it has children.
    ''' </summary>
    Public Function GetAdviesAdviseur(ByVal om_OpenAdviesXml As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean Implements IWrapper.GetAdviesAdviseur
        Try
            Dim ws As New WsClient(Me.m_Klantcode)
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsAdviesOnline)

            Dim Result As String = ws.GetAdviesAdviseur(om_OpenAdviesXml)

            If Result <> "" Then

                Dim resultDocument As New System.Xml.XmlDocument
                resultDocument.LoadXml(Result)
                If Not resultDocument.DocumentElement Is Nothing Then

                    If resultDocument.DocumentElement.Name = "error" Then

                        Dim Code As Long
                        om_Errors = Get_Om_Error(resultDocument, ENUM_DraleRios.E_wsAdviesOnline, Code)

                        Return False

                    ElseIf resultDocument.DocumentElement.Name = "resultaat" And resultDocument.DocumentElement.HasChildNodes Then

                        ' The caller receives the element's markup, not its text, and must parse
                        ' it again.
                        om_ResultaatXml = resultDocument.DocumentElement.OuterXml

                        Return True

                    End If
                Else
                    om_Errors = "Er is geen resultaat van het opvragen van het advies."
                End If
            Else
                om_Errors = "Er is geen resultaat van het opvragen van het advies."
            End If
        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes an invitation by its guid. An "advice not found" error counts as success, so
    ''' removing something already gone does not fail the caller.
    ''' </summary>
    Public Function RemoveUitnodiging(ByVal uit_Guid As String, ByRef om_Errors As String) As Boolean Implements IWrapper.RemoveUitnodiging
        Try
            Dim ws As New WsClient(Me.m_Klantcode)
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsAdviesOnline)

            ' The second argument is always True in this call.
            Dim Result As String = ws.RemoveUitnodiging(uit_Guid, True)

            ' Upper-casing does not change whether the string is empty, so this test matches the
            ' plain empty check used elsewhere.
            If Result.ToUpper <> "" Then

                Dim resultDocument As New XmlDocument
                resultDocument.LoadXml(Result)
                If Not resultDocument.DocumentElement Is Nothing Then

                    If resultDocument.DocumentElement.Name = "error" Then
                        Dim Code As Long
                        ' Get_Om_Error also fills Code, which is what makes the 1009 test below
                        ' possible.
                        om_Errors = Get_Om_Error(resultDocument, ENUM_DraleRios.E_wsAdviesOnline, Code)
                        'Dit is geen fout als het gewist advies niet gevonden is.
                        If Code = 1009 Then
                            ' Example: an error reply with code 1009 yields om_Errors "1009:Het
                            ' advies kon niet gevonden worden..." and a True result. The prefix
                            ' lets the caller see that a message came with the success.
                            om_Errors = Code & ":" & om_Errors
                            Return True
                        Else
                            Return False
                        End If

                    ElseIf resultDocument.DocumentElement.Name = "resultaat" And resultDocument.DocumentElement.HasChildNodes Then
                        ' A "resultaat" root with children means the removal went through.
                        Return True

                    End If
                Else
                    om_Errors = "Er is geen resultaat bij het verwijderen van het advies."
                End If
            Else
                ' Unlike the other advice calls, an empty reply here gets its own message and an
                ' explicit False.
                om_Errors = "De uitnoding kon niet worden verwijderd."
                Return False
            End If
        Catch ex As System.Net.WebException
            ' Network failures get a connection hint instead of the exception text. With no Return
            ' in this branch, the function gives back the default False.
            om_Errors = "Er kon geen contact worden gemaakt met de server. Controleer a.u.b. uw verbinding met internet."
        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a new status code for one invitation. The enum is passed as its integer value.
    ''' </summary>
    Public Function SetStatus(ByVal uit_Guid As String, ByVal cd_Status As ENUM_StatusUitnodiging, ByRef om_Errors As String) As Boolean _
        Implements IWrapper.SetStatus
        Try
            Dim ws As New WsClient(Me.m_Klantcode)
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsAdviesOnline)

            ' The reply, if any, is not inspected. Success means only that the call did not throw.
            ws.SetStatus(uit_Guid, CInt(cd_Status))

            Return True

        Catch ex As System.Net.WebException
            ' Connection failures are reported with the same friendly message that
            ' RemoveUitnodiging uses.
            om_Errors = "Er kon geen contact worden gemaakt met de server. Controleer a.u.b. uw verbinding met internet."
            Return False
        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the file service for an RSA key set for an office. After unescaping, the key set can be
    ''' passed to DownloadDocument and DecryptFile as om_KeySet.
    ''' </summary>
    Public Function GetKantoorKeySet(ByVal om_Kantoorcode As String, ByRef om_ResultaatXml As String, _
            ByRef om_Errors As String) As Boolean Implements IWrapper.GetKantoorKeySet
        ' Declared before Try so ProcessResult can set it by reference. It is also what the method
        ' returns on the normal path.
        Dim Succes As Boolean = False
        Try
            Dim ws As New AllaDex.AllaDex
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsIswFile)

            ' The first argument is a fixed application name. The office code selects which key
            ' set is generated.
            Dim result As String = ws.GenerateKeySet("Briralia", om_Kantoorcode)

            ' On success om_ResultaatXml holds the Content element's outer XML. On failure
            ' om_Errors holds the reason and the result XML is left as it was.
            ProcessResult(result, Succes, om_ResultaatXml, om_Errors)
            ' Content carries the key set as escaped text, and turning &lt; and &gt; back gives
            ' markup usable as om_KeySet. Other entities such as &amp; stay escaped.
            If Not Succes Then Return False
            om_ResultaatXml = om_ResultaatXml.Replace("&lt;", "<")
            om_ResultaatXml = om_ResultaatXml.Replace("&gt;", ">")

            Return Succes

        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the file service to authorize a customer code and returns the session key it issues as
    ''' plain base64 text.
    ''' </summary>
    Public Function GetSessionKey(ByVal om_Klantcode As String, ByRef om_ResultaatXml As String, _
            ByRef om_Errors As String) As Boolean Implements IWrapper.GetSessionKey
        Try
            Dim Succes As Boolean = False
            Dim ws As New AllaDex.AllaDex
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsIswFile)

            ' Authorize uses the same fixed application name as GenerateKeySet.
            Dim result As String = ws.Authorize("Briralia", om_Klantcode)

            ' ProcessResult hands back <Content>...</Content>, which still has to be stripped to
            ' its text.
            ProcessResult(result, Succes, om_ResultaatXml, om_Errors)
            ' DownloadDocument takes the bare base64 session key, not the Content element.
            If Succes Then om_ResultaatXml = (New XmlDocument With {.InnerXml = om_ResultaatXml}).DocumentElement.InnerText

            Return Succes

        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    Public Function DownloadOverzichtAdviseur(ByVal om_UitnodigingId As String, ByRef om_ResultaatXml As String, _
            ByRef om_Errors As String) As Boolean Implements IWrapper.DownloadOverzichtAdviseur
        Try
            Dim ws As New WsClient(Me.m_Klantcode)
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsAdviesOnline)

            Dim Result As String = ws.GetOverzichtAdviseur(om_UitnodigingId)

            If Result <> "" Then

                Dim resultDocument As New XmlDocument
                resultDocument.LoadXml(Result)
                If Not resultDocument.DocumentElement Is Nothing Then

                    If resultDocument.DocumentElement.Name = "error" Then
                        Dim Code As Long
                        om_Errors = Get_Om_Error(resultDocument, ENUM_DraleRios.E_wsAdviesOnline, Code)

                        Return False

                    ElseIf resultDocument.DocumentElement.Name = "resultaat" And resultDocument.DocumentElement.HasChildNodes Then

                        om_ResultaatXml = resultDocument.DocumentElement.OuterXml

                        Return True

                    End If
                Else
                    om_Errors = "Er is geen resultaat van het opvragen van het overzicht."
                End If
            Else
                om_Errors = "Er is geen resultaat van het opvragen van het overzicht."
            End If
        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    Public Function DownloadOverzichtKlant(ByVal om_UitnodigingId As String, ByRef om_ResultaatXml As String, _
            ByRef om_Errors As String) As Boolean Implements IWrapper.DownloadOverzichtKlant
        Try
            Dim ws As New WsClient(Me.m_Klantcode)
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsAdviesOnline)

            Dim Result As String = ws.GetOverzichtKlant(om_UitnodigingId)

            If Result <> "" Then

                Dim resultDocument As New XmlDocument
                resultDocument.LoadXml(Result)
                If Not resultDocument.DocumentElement Is Nothing Then

                    If resultDocument.DocumentElement.Name = "error" Then
                        Dim Code As Long
                        om_Errors = Get_Om_Error(resultDocument, ENUM_DraleRios.E_wsAdviesOnline, Code)

                        Return False

                    ElseIf resultDocument.DocumentElement.Name = "resultaat" And resultDocument.DocumentElement.HasChildNodes Then

                        om_ResultaatXml = resultDocument.DocumentElement.OuterXml

                        Return True

                    End If
                Else
                    om_Errors = "Er is geen resultaat van het opvragen van het overzicht."
                End If
            Else
                om_Errors = "Er is geen resultaat van het opvragen van het overzicht."
            End If
        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    Public Function GetDocumentenOverzicht(ByVal om_UitnodigingId As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean _
            Implements IWrapper.GetDocumentenOverzicht
        Try
            Dim ws As New WsClient(Me.m_Klantcode)
            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsAdviesOnline)

            Dim Result As String = ws.GetDocumentenOverzicht(om_UitnodigingId)

            If Result <> "" Then

                Dim resultDocument As New XmlDocument
                resultDocument.LoadXml(Result)
                If Not resultDocument.DocumentElement Is Nothing Then

                    If resultDocument.DocumentElement.Name = "error" Then
                        Dim Code As Long
                        om_Errors = Get_Om_Error(resultDocument, ENUM_DraleRios.E_wsAdviesOnline, Code)

                        Return False

                    ElseIf resultDocument.DocumentElement.Name = "documenten" And resultDocument.DocumentElement.HasChildNodes Then

                        om_ResultaatXml = resultDocument.DocumentElement.OuterXml

                        Return True

                    End If
                Else
                    om_Errors = "Er is geen resultaat van het opvragen van het documentenoverzicht."
                End If
            Else
                om_Errors = "Er is geen resultaat van het opvragen van het documentenoverzicht."
            End If
        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decrypts the session key with the office key set, asks the file service where the document
    ''' lives, and downloads it into the target folder.
    ''' </summary>
    Public Function DownloadDocument(ByVal om_SessionKey As String, ByVal om_KeySet As String, ByVal om_LicCode As String, _
            ByVal om_UitnodigingId As String, ByVal om_DocumentId As String, ByVal om_FileName As String, _
            ByVal om_Doelmap As String, ByRef om_ResultaatXml As String, ByRef om_Errors As String) As Boolean Implements IWrapper.DownloadDocument
        Try
            Dim Succes As Boolean = False
            Dim ws As New AllaDex.AllaDex

            CheckWebserviceUrl(ws, ENUM_DraleRios.E_wsIswFile)

            ' FromXmlString loads the key set. Decrypt needs its private part, or it throws and
            ' the Catch reports the exception.
            Dim Rsa As New RSACryptoServiceProvider
            Rsa.FromXmlString(om_KeySet)
            ' False selects PKCS#1 v1.5 padding rather than OAEP, so the session key must have
            ' been encrypted that way. The decrypted bytes are sent to the service as they are.
            Dim DecryptedBytes() As Byte = Rsa.Decrypt(System.Convert.FromBase64String(om_SessionKey), False)


            ' The remote path joins three ids with backslashes. Example: licence "L1", invitation
            ' "U7", document "D3" give "L1\U7\D3", and the file name is always "document.zip".
            Dim pad As String = om_LicCode & "\" & om_UitnodigingId & "\" & om_DocumentId
            Dim Response As String = ws.DownloadFile(DecryptedBytes, pad, "document.zip")

            ' The reply must follow the HasError/Result/Content layout. Only a Content element
            ' leads to the download step.
            ProcessResult(Response, Succes, om_ResultaatXml, om_Errors)

            ' The file service returns a location rather than the file bytes, so a second HTTP
            ' request fetches the zip.
            If Succes = True Then
                Dim client As New WebClient
                Dim myXmlDocument As New XmlDocument()

                myXmlDocument.LoadXml(om_ResultaatXml)

                ' The root here is the Content element copied by ProcessResult, and its text is
                ' taken as the download URL.
                client.DownloadFile(New System.Uri(myXmlDocument.DocumentElement.InnerText), om_Doelmap & "\" & om_DocumentId & ".zip")
            End If

            ' True means both the service call and the HTTP download succeeded. A download failure
            ' throws and becomes False in the Catch.
            Return Succes

        Catch ex As Exception
            om_Errors = ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decrypts a file in place. The RSA key set unwraps om_Key into an XML document holding an AES
    ''' key and IV, which then decrypt the file's bytes. Each step first writes its name to stap, so
    ''' a failure message shows how far the work got.
    ''' </summary>
    Public Function DecryptFile(ByVal om_FileName As String, ByVal om_KeySet As String, ByVal om_Key As String, ByRef om_Errors As String) As Boolean Implements IWrapper.DecryptFile

        ' Declared outside Try so the Catch can include the last step reached in om_Errors.
        Dim stap As String = ""
        Try

            stap = "Dimensioneren RSA start"
            Dim rsa As New RSACryptoServiceProvider

            stap = "Dimensioneren RSA gereed"
            stap = "Initialiseren RSA start"
            rsa.FromXmlString(om_KeySet)

            stap = "Initialiseren RSA gereed"
            stap = "Decrypt data to AesKeyBytes start"

            ' PKCS#1 v1.5 unwrapping, as in DownloadDocument. The plaintext is expected to be
            ' UTF-8 XML.
            Dim AesKeyBytes As Byte() = rsa.Decrypt(System.Convert.FromBase64String(om_Key), False)
            stap = "Decrypt data to AesKeyBytes gereed"

            stap = "Dimensioneren AesKeyDocument start"
            Dim AesKeyDocument As New XmlDocument

            stap = "Dimensioneren AesKeyDocument start"

            stap = "LoadXML AesKeyDocument start"
            ' The unwrapped key is an XML document whose root has Key and IV child elements.
            AesKeyDocument.LoadXml(System.Text.Encoding.UTF8.GetString(AesKeyBytes))

            stap = "LoadXML AesKeyDocument start"
            stap = "Dimensioneren en initialiseren KeyElement start"

            ' SelectSingleNode with a bare name finds a direct child of the root with that name.
            Dim keyElement As XmlElement = AesKeyDocument.DocumentElement.SelectSingleNode("Key")
            stap = "Dimensioneren en initialiseren KeyElement gereed"

            stap = "Dimensioneren en initialiseren IvElement start"
            Dim ivElement As XmlElement = AesKeyDocument.DocumentElement.SelectSingleNode("IV")
            stap = "Dimensioneren en initialiseren IvElement gereed"

            stap = "Dimensioneren en initialiseren KeyBytes start"
            ' InnerXml of Key is read as base64. Any markup or stray characters inside the element
            ' make the conversion throw.
            Dim KeyBytes As Byte() = Convert.FromBase64String(keyElement.InnerXml)
            stap = "Dimensioneren en initialiseren KeyBytes gereed"

            stap = "Dimensioneren en initialiseren IvBytes start"
            Dim IvBytes As Byte() = Convert.FromBase64String(ivElement.InnerXml)
            stap = "Dimensioneren en initialiseren IvBytes gereed"

            stap = "Dimensioneren en initialiseren RmAlgorithm start"
            ' With a 128-bit block, Rijndael works as AES, and its default mode is CBC. PKCS7
            ' padding must match the encrypting side.
            Dim rmAlgorithm As New RijndaelManaged
            rmAlgorithm.KeySize = 256
            rmAlgorithm.BlockSize = 128
            rmAlgorithm.Padding = PaddingMode.PKCS7
            ' Assigning Key and IV checks their lengths. The IV must be 16 bytes for the 128-bit
            ' block, or a CryptographicException is raised.
            rmAlgorithm.Key = KeyBytes
            rmAlgorithm.IV = IvBytes
            stap = "Dimensioneren en initialiseren RmAlgorithm gereed"

            stap = "Dimensioneren en initialiseren cryptoTransform start"
            Dim cryptoTransform As ICryptoTransform = rmAlgorithm.CreateDecryptor(rmAlgorithm.Key, rmAlgorithm.IV)
            stap = "Dimensioneren en initialiseren cryptoTransform gereed"

            stap = "ReadAllBytes " & om_FileName & " start"
            ' The whole file is read into memory and decrypted in one call, so memory use grows
            ' with file size.
            Dim EncryptedBytes As Byte() = File.ReadAllBytes(om_FileName)
            stap = "ReadAllBytes " & om_FileName & " gereed"
            stap = "Dimensioneren en initialiseren DecryptedBytes start"

            ' TransformFinalBlock processes all bytes and removes the PKCS7 padding. A wrong key
            ' or corrupted data usually shows up here as a padding error.
            Dim DecryptedBytes() As Byte = cryptoTransform.TransformFinalBlock(EncryptedBytes, 0, EncryptedBytes.Length)
            stap = "Dimensioneren en initialiseren DecryptedBytes gereed"

            stap = "WriteAllBytes to " & om_FileName & ".rename start"
            ' The plaintext is written beside the original first, so the encrypted file is deleted
            ' only after decryption has fully succeeded.
            File.WriteAllBytes(om_FileName & ".rename", DecryptedBytes)
            stap = "WriteAllBytes to " & om_FileName & ".rename gereed"

            stap = "Dimensioneren en initialiseren Om_FileTitle start"


            ' RenameFile takes a bare new name, not a path, so only the file name is kept.
            ' Example: "C:\d\D3.zip" gives "D3.zip".
            Dim Om_FileTitle As String = My.Computer.FileSystem.GetName(om_FileName)
            stap = "Dimensioneren en initialiseren Om_FileTitle (=" & Om_FileTitle & ") gereed"


            stap = "Delete " & om_FileName & " start"
            ' The original must be gone before the rename, because RenameFile fails if the target
            ' name already exists.
            File.Delete(om_FileName)
            stap = "Delete " & om_FileName & " gereed"

            stap = "Rename " & om_FileName & ".rename" & " to " & Om_FileTitle & " start"
            ' Example: "C:\d\D3.zip.rename" becomes "C:\d\D3.zip" again. If this step fails, only
            ' the .rename copy with the plaintext remains.
            My.Computer.FileSystem.RenameFile(om_FileName & ".rename", Om_FileTitle)
            stap = "Rename " & om_FileName & ".rename" & " to " & Om_FileTitle & " gereed"

            Return True

        Catch ex As Exception
            om_Errors = "Fout in DecryptFile. Stap: " & stap & ". " & ex.ToString
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Parses a file-service reply shaped as a root with HasError and Result/Content children.
    ''' in_Succes is True only when Content was found, and om_ResultaatXml is written only in that
    ''' case.
    ''' </summary>
    Private Sub ProcessResult(ByVal om_Result As String, ByRef in_Succes As Boolean, ByRef om_ResultaatXml As String, ByRef om_Errors As String)
        ' Reset first, so any early exit below reports failure.
        in_Succes = False
        If om_Result <> "" Then
            Dim resultDocument As New XmlDocument
            resultDocument.LoadXml(om_Result)
            If Not resultDocument.DocumentElement Is Nothing Then
                Dim myHasErrorNode As System.Xml.XmlElement = resultDocument.DocumentElement.SelectSingleNode("HasError")
                ' The comparison is exact and case-sensitive. Only the text "true" takes the error
                ' path, and anything else is treated as no error.
                If myHasErrorNode.InnerText = "true" Then
                    Dim Code As Long
                    ' The code output is discarded. For this service Get_Om_Error builds a message
                    ' but leaves the code at 0.
                    om_Errors = Get_Om_Error(resultDocument, ENUM_DraleRios.E_wsIswFile, Code)
                Else
                    Dim result As System.Xml.XmlElement = resultDocument.DocumentElement.SelectSingleNode("Result")
                    If Not result Is Nothing Then
                        Dim content As System.Xml.XmlElement = result.SelectSingleNode("Content")
                        If Not content Is Nothing Then
                            ' The whole Content element is returned. Callers either unescape it or
                            ' parse it to read its text.
                            om_ResultaatXml = content.OuterXml
                            in_Succes = True
                        Else
                            om_Errors = "Het resultaat van de webservice bevatte geen Content-element."
                        End If
                    Else
                        om_Errors = "Het resultaat van de webservice is leeg."
                    End If
                End If
            Else
                om_Errors = "Er is geen resultaat van de webservice."
            End If
        Else
            om_Errors = "Er is geen resultaat van de webservice."
        End If
    End Sub

    ''' <summary>
    ''' Sets the proxy's Url. It prefers a per-service registry value under HKEY_LOCAL_MACHINE, then
    ''' a test or production default chosen by whether a URLServer value exists. wsClient is typed
    ''' Object, so the Url assignment is bound at run time and any proxy with a Url property fits.
    ''' </summary>
    Private Sub CheckWebserviceUrl(ByRef wsClient As Object, ByVal cd_Webservice As ENUM_DraleRios)
        Dim wsUrl As String = ""
        If cd_Webservice = ENUM_DraleRios.E_wsAdviesOnline Then
            ' A 64-bit process reads under WOW6432Node, where a 32-bit installation's values are
            ' stored.
            If m_ProccesorVersie = 64 Then
                ' GetValue returns Nothing when the key is missing and "" when only the value is
                ' missing. CStr turns both into "".
                wsUrl = CStr(Registry.GetValue(Registry.LocalMachine.ToString _
                                               & "\Software\WOW6432NODE\Welrivia", "BriraliaOnlineWS", ""))
            Else
                wsUrl = CStr(Registry.GetValue(Registry.LocalMachine.ToString _
                                               & "\Software\Welrivia", "BriraliaOnlineWS", ""))
            End If
        ElseIf cd_Webservice = ENUM_DraleRios.E_wsIswFile Then
            If m_ProccesorVersie = 64 Then
                wsUrl = CStr(Registry.GetValue(Registry.LocalMachine.ToString _
                                           & "\Software\WOW6432NODE\Welrivia", "AllaDex", ""))
            Else
                wsUrl = CStr(Registry.GetValue(Registry.LocalMachine.ToString _
                                               & "\Software\Welrivia", "AllaDex", ""))
            End If
        End If
        ' Falls back to built-in addresses only when the registry gave nothing.
        If wsUrl = "" Then
            Dim TestMode As Boolean = False
            If m_ProccesorVersie = 64 Then
                ' TestMode is True when a non-empty URLServer value exists. A missing key yields
                ' Nothing, which compares equal to "", so TestMode stays False.
                TestMode = Registry.GetValue(Registry.LocalMachine.ToString _
                                               & "\Software\WOW6432NODE\Welrivia", "URLServer", "") <> ""
            Else
                TestMode = Registry.GetValue(Registry.LocalMachine.ToString _
                                               & "\Software\Welrivia", "URLServer", "") <> ""
            End If
            ' Each service has its own test and production default. Test mode picks the test
            ' address.
            If cd_Webservice = ENUM_DraleRios.E_wsAdviesOnline Then
                If TestMode Then
                    wsUrl = "http://online-ws-test.advice-portal.example/briraliaws.asmx"
                Else
                    wsUrl = "https://consumer.advice-portal.example/briraliaws/briraliaws.asmx"
                End If
            ElseIf cd_Webservice = ENUM_DraleRios.E_wsIswFile Then
                If TestMode Then
                    wsUrl = "http://test.software-house.example/alladex/AllaDex.asmx"
                Else
                    wsUrl = "https://consumer.advice-portal.example/alladex/AllaDex.asmx"
                End If
            End If
        End If
        ' For an unknown service wsUrl stays "", and the proxy keeps its own default address.
        If wsUrl <> "" Then
            wsClient.Url = wsUrl
        End If

    End Sub

    ''' <summary>
    ''' Builds a Dutch user message from an error reply. The advice service uses an "error" root
    ''' with "code" and "mesg", and known codes map to fixed texts. The file service uses HasError
    ''' plus an Error element whose parts are joined into a detailed text. cd_FoutCode is set only
    ''' for the advice service.
    ''' </summary>
    Private Function Get_Om_Error(ByVal resultDocument As XmlDocument, ByVal cd_Webservice As ENUM_DraleRios, _
                                  ByRef cd_FoutCode As Long) As String
        ' Reset so callers never see a stale code, even when no code node exists.
        cd_FoutCode = 0
        Dim Om_Error As String = ""
        If Not resultDocument.DocumentElement Is Nothing Then
            'Webservice Briraliaws.
            If cd_Webservice = ENUM_DraleRios.E_wsAdviesOnline Then
                If resultDocument.DocumentElement.Name = "error" Then

                    Dim resultNode As System.Xml.XmlElement
                    Dim mesgNode As System.Xml.XmlElement
                    Dim codeNode As System.Xml.XmlElement

                    codeNode = resultDocument.DocumentElement.SelectSingleNode("code")
                    If Not codeNode Is Nothing Then
                        ' Val reads a leading number and gives 0 for non-numeric text. Example:
                        ' "1009" gives 1009, while "abc" gives 0 and reaches Case Else.
                        cd_FoutCode = Val(codeNode.InnerText)
                        Select Case cd_FoutCode
                            Case 1000
                                Om_Error = "U kunt geen uitnodiging versturen omdat de vorige uitnodiging op het betreffende e-mailadres nog bij de klant in behandeling is."
                            Case 1001
                                Om_Error = "U kunt geen uitnodiging versturen omdat het e-mailadres van de klant meerdere keren voorkomt. Neem a.u.b. contact op " _
                                    & "met de Helpdesk."
                            Case 1002
                                Om_Error = "U kunt geen uitnodiging versturen omdat deze in behandeling is bij  de klant en de gegevens nog niet " _
                                    & "in Briralia zijn ingelezen."
                            Case 1003
                                Om_Error = "Er is een fout opgetreden bij het overnemen van de adviesgegevens. Neem a.u.b. contact op met de Helpdesk."
                            Case 1004
                                Om_Error = "U kunt geen uitnodiging versturen omdat een collega al een uitnodiging naar het betreffende e-mailadres " _
                                    & "heeft gestuurd."
                            Case 1005
                                ' Code 1005 prefers the server's own "mesg" text and falls back to
                                ' a fixed message only when it is absent.
                                resultNode = resultDocument.DocumentElement.SelectSingleNode("mesg")
                                If Not resultNode Is Nothing Then
                                    Om_Error = resultNode.InnerText
                                Else
                                    Om_Error = "U kunt geen uitnodiging versturen naar deze klant omdat er al een uitnodiging naar het betreffende " _
                                        & "e-mailadres is gestuurd"
                                End If
                            Case 1006
                                Om_Error = "Er is een fout opgetreden bij het ophalen van de gegevens. De gegevens zijn niet gevonden."
                            Case 1007
                                Om_Error = "U kunt geen uitnodiging versturen omdat de gegevens al in Briralia zijn ingelezen."
                            Case 1008
                                Om_Error = "Er is namens dit kantoor reeds een uitnodiging verstuurd naar het opgegeven e-mailadres."
                            Case 1009
                                Om_Error = "Het advies kon niet gevonden worden. Neem a.u.b. contact op met de Helpdesk."
                            Case 1010
                                Om_Error = "Het advies kon niet worden verwijderd. Neem a.u.b. contact op met de Helpdesk."
                            Case 1011
                                Om_Error = "Er is een fout opgetreden bij het wijzigen van het wachtwoord. Neem a.u.b. contact op met de Helpdesk."
                            Case 1012
                                Om_Error = "Er is een fout in de 'invoer-xml' aanwezig. Neem a.u.b. contact op met de Helpdesk."
                            Case 1013
                                Om_Error = "De uitnodiging kon niet verwerkt worden. Neem a.u.b. contact op met de Helpdesk."
                            Case 1014
                                Om_Error = "Voor de uitnodiging kan geen overzicht gegenereerd worden. Neem a.u.b. contact op met de Helpdesk."
                            Case 1015
                                Om_Error = "Het advies kon niet versleuteld worden. Neem a.u.b. contact op met de Helpdesk."
                            Case 1016
                                Om_Error = "Het advies kon niet geconverteerd worden. Neem a.u.b. contact op met de Helpdesk."
                            Case 1017
                                Om_Error = "Het is niet gelukt om menudata op te halen. Neem a.u.b. contact op met de Helpdesk."
                            Case 1018
                                Om_Error = "De documenten konden niet geserialiseerd worden. Neem a.u.b. contact op met de Helpdesk."
                            Case 1019
                                Om_Error = "De uitnodiging kon niet worden opgeslagen in de database. Neem a.u.b. contact op met de Helpdesk."
                            Case 1020
                                Om_Error = "Het advies kon niet worden opgeslagen in de database. Neem a.u.b. contact op met de Helpdesk."
                            Case 5000
                                Om_Error = "U bent niet bevoegd deze service te gebruiken. Neem a.u.b. contact op met de Helpdesk."
                            Case 5001
                                Om_Error = "De Briraliaversie is verouderd. Werk uw Briralia bij."
                            Case Else
                                ' Unknown codes, including 0 from unparsable text, show the server
                                ' message or "Onbekende fout".
                                mesgNode = resultDocument.DocumentElement.SelectSingleNode("mesg")
                                If Not mesgNode Is Nothing Then
                                    Om_Error = "Er is een systeemfout opgetreden. De foutmelding is: " & mesgNode.InnerText
                                Else
                                    Om_Error = "Er is een systeemfout opgetreden. De foutmelding is: Onbekende fout."
                                End If
                        End Select

                    End If
                End If
            ElseIf cd_Webservice = ENUM_DraleRios.E_wsIswFile Then

                ' Re-reads HasError, which ProcessResult has already tested, so this branch also
                ' works when it is called on its own.
                Dim myHasErrorNode As System.Xml.XmlElement = resultDocument.DocumentElement.SelectSingleNode("HasError")
                If myHasErrorNode.InnerText = "true" Then
                    Dim myError As String = "Bij het ophalen van de beveiligingssleutel is een fout opgetreden."
                    ' Each part of the Error element is optional and goes on its own line, with a
                    ' blank line before the technical details.
                    Dim myErrorNode As System.Xml.XmlElement = resultDocument.DocumentElement.SelectSingleNode("Error")
                    If Not myErrorNode Is Nothing Then
                        Dim myMessageNode As System.Xml.XmlElement = myErrorNode.SelectSingleNode("Message")
                        If Not myMessageNode Is Nothing Then
                            myError = myError & vbNewLine & "Omschrijving: " & myMessageNode.InnerText
                        End If
                        myError = myError & vbNewLine & vbNewLine & "Technische details"
                        Dim myIdNode As System.Xml.XmlElement = myErrorNode.SelectSingleNode("Id")
                        If Not myIdNode Is Nothing Then
                            myError = myError & vbNewLine & "Foutcode: " & myIdNode.InnerText
                        End If
                        Dim myNameNode As System.Xml.XmlElement = myErrorNode.SelectSingleNode("Name")
                        If Not myNameNode Is Nothing Then
                            myError = myError & vbNewLine & "Naam: " & myNameNode.InnerText
                        End If
                        Dim myStacktraceNode As System.Xml.XmlElement = myErrorNode.SelectSingleNode("Stacktrace")
                        If Not myStacktraceNode Is Nothing Then
                            myError = myError & vbNewLine & "Stacktrace: " & myStacktraceNode.InnerText
                        End If
                        Dim myInnerErrorNode As System.Xml.XmlElement = myErrorNode.SelectSingleNode("InnerError")
                        If Not myInnerErrorNode Is Nothing Then
                            myError = myError & vbNewLine & "Interne fout: " & myInnerErrorNode.InnerText
                        End If
                    End If
                    ' Without an Error element, only the generic key-fetch sentence is returned.
                    Om_Error = myError

                End If

            End If
        End If
        ' Returns "" when the document has no root, when the reply layout does not match, or when
        ' the service value is unknown.
        Return Om_Error
    End Function


End Class
End Namespace
