Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports System.Xml

Friend Module modLicense

    ''' <summary>
    ''' File name without a folder; it is always appended to m_LicensePath, which the LicensePath
    ''' setter ends with a backslash.
    ''' </summary>
    Public Const LICENTIEBESTAND As String = "license"
    ''' <summary>
    ''' Each character becomes one key byte through Asc in Encrypt and EncryptCAB.
    ''' </summary>
    Private Const SLEUTEL As String = "KEY_PLACEHOLDER!"      'versleutelingssleutel
    Private Const LICENTIEXML As Byte = 1
    Private Const UPDATEXML As Byte = 2

    Public Const LICENTIE_READ_OPTIE_ALLEGEBRUIKERS As Integer = 1
    Public Const LICENTIE_READ_OPTIE_SPECIFIEKEGEBRUIKER As Integer = 2
    Public Const LICENTIE_READ_OPTIE_SPECIFIEKEGEBRUIKERALLEENINSTELLINGEN As Integer = 3
    Private m_LicentieReadOpties As Integer = 0
    ''' <summary>
    ''' Set by Get_LicenseAsXmlDocument each time it checks whether the license file exists.
    ''' </summary>
    Private m_LicfileExists As Boolean = False
    Private m_LicentieString As String = ""
    ''' <summary>
    ''' Save compares this against the two silent startup modes to decide whether to show MsgBox
    ''' dialogs.
    ''' </summary>
    Private m_Cd_Mode As modUpdate.ENUM_StartupMode

    Private m_ExePath As String = ""
    ''' <summary>
    ''' Stays empty until LicensePath is set; until then the file name resolves against the current
    ''' directory.
    ''' </summary>
    Private m_LicensePath As String = ""

    ''' <summary>
    ''' Returns True and an empty result when processing ends with no pending message; otherwise
    ''' result holds the message or error. Users without a message are copied into a fresh license
    ''' document, which replaces the file. If there are none, but unknown users were counted, the
    ''' first such user is marked "inactief" in the existing file. Some single-user or adding cases
    ''' end the whole process with End.
    ''' </summary>
    Public Function Save(ByVal responseServer As String, ByRef result As String) As Boolean
        Dim returnvalue As Boolean
        Dim gebruiker As XmlElement
        Dim nodGebruiker As XmlElement
        Dim licentie As XmlElement
        Dim nodLicentie As XmlElement
        Dim kantoor As XmlElement
        Dim adviseur As XmlElement
        Dim module_ As XmlElement
        Dim licentieDocument As XmlDocument
        Dim voorletters As String = ""
        Dim achternaam As String = ""
        Dim klantcode As String = ""
        Dim nodErrorCode As XmlElement
        Dim nodMelding As XmlElement
        Dim melding As String = ""
        Dim strMelding As String = ""
        Dim adv_volleNaam As String = ""
        Dim array_adviseursNietActief As New List(Of String)
        Dim aantalGebrActief As Integer = 0
        Dim aantalGebrInactief As Integer = 0
        Dim layOver As String = "Neemt u s.v.p. contact op met telefoonnummer 0123 - 456 789."
        Dim response As XmlDocument

        Dim moetAfsluiten As Boolean

        ' Checked before LoadXml because an empty string cannot be parsed. Malformed XML is not
        ' caught here and makes LoadXml throw to the caller.
        If responseServer = "" Then
            result = "Het antwoord van de update-webservice is leeg"
            Return False
        End If
        response = New XmlDocument()
        response.LoadXml(responseServer)

        'licentieDocument aanmaken
        licentieDocument = New XmlDocument()
        Dim pi As XmlProcessingInstruction = licentieDocument.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")
        licentieDocument.AppendChild(pi)
        pi = Nothing
        ' Built up in memory and attached to the document only when at least one active user is
        ' copied into it.
        nodLicentie = licentieDocument.CreateElement("welrivia_licentie")

        'Check de code in node welrivia_xx in server-response
        nodErrorCode = response.SelectSingleNode("velnevan")
        If nodErrorCode Is Nothing Then
            result = "Het antwoord van de update-webservice is beschadigd."
            Return False
        End If

        ' A melding directly under the root means a service-wide error, so no user is processed.
        nodMelding = nodErrorCode.SelectSingleNode("melding")
        If Not nodMelding Is Nothing Then
            result = "Fout van de update-webservice" & vbCrLf & nodMelding.InnerText
            Return False
        End If

        'Foreach gebruiker in inkomende XML, correctie initialiseerbestand, XML-nodes filteren als te verwijderen gebruikers
        For Each gebruiker In nodErrorCode.SelectNodes("gebruiker")

            ' Reset for each user so one user's message or name cannot carry over to the next.
            melding = ""
            voorletters = ""
            achternaam = ""

            ' GetAttribute returns an empty string when the code attribute is missing.
            klantcode = gebruiker.GetAttribute("code")

            ' A user-level melding means the server rejected the user. Only text containing
            ' "bestaat niet" counts as an unknown user; any other text is kept as the message.
            If Not gebruiker.SelectSingleNode("melding") Is Nothing Then 'is gebruiker bekend?
                'lees melding van SOAP-server
                melding = gebruiker.SelectSingleNode("melding").InnerText

                'Juiste melding in schermtekst zetten
                If melding.Contains("bestaat niet") Then
                    aantalGebrInactief += 1
                    array_adviseursNietActief.Add(klantcode)
                    melding = "Gebruiker met de klantcode " & klantcode & " is niet bekend."
                End If

            Else
                If Not gebruiker.SelectNodes("licentie") Is Nothing Then 'zijn ze actief? 
                    For Each licentie In gebruiker.SelectNodes("licentie")
                        ' Each inactive license adds the code again. For example, two inactive
                        ' licenses for one user add that code twice, and melding holds the last
                        ' reason read.
                        If licentie.SelectSingleNode("actief").InnerText.ToLowerInvariant = "false" Then
                            array_adviseursNietActief.Add(klantcode)
                            melding = licentie.SelectSingleNode("reden_inactief").InnerText
                            ' The server's reason is reworded only when adding, when renewing, or
                            ' when the reply holds one user. pos is always True, so each branch
                            ' just tests the prefix. For example, "contract verlopen" starts with
                            ' CONTRACT and becomes the contract message.
                            If (frmUpdate.Licentiebeheer = frmUpdate.ENUM_LicentieBeheer.E_lbToevoegen Or frmUpdate.Licentiebeheer = frmUpdate.ENUM_LicentieBeheer.E_lbVernieuwen Or (nodErrorCode.SelectNodes("gebruiker").Count = 1)) Then
                                Dim pos As Boolean
                                pos = True
                                If pos = (Left(melding, 9).ToUpperInvariant = "GEBRUIKER") Then
                                    melding = "Gebruiker met de klantcode " & klantcode & " is niet meer actief."
                                ElseIf pos = (Left(melding, 14).ToUpperInvariant = "LICENTIEHOUDER") Then
                                    melding = "Uw licentiehouder is niet meer actief."
                                ElseIf pos = (Left(melding, 8).ToUpperInvariant = "CONTRACT") Then
                                    melding = "Uw contract is niet meer actief."
                                End If
                            End If
                            ' In a single-user reply, any inactive license shows the message
                            ' unless running silently, then closes the form. End terminates the
                            ' process at once, so nothing is saved.
                            If Not melding = "" And (nodErrorCode.SelectNodes("gebruiker").Count = 1) Then
                                If (Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload) And (Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode) Then
                                    MsgBox(melding & " " & layOver, MsgBoxStyle.Exclamation, "Briralia Update Manager")
                                End If
                                frmUpdate.Close()
                                End

                            End If
                        End If
                    Next licentie
                End If
            End If

            'One user in SOAP server-request
            If melding <> "" And frmUpdate.Licentiebeheer = frmUpdate.ENUM_LicentieBeheer.E_lbToevoegen Then
                ' When adding, any user message is shown unless running silently. An unknown user
                ' lets Save continue so the caller gets the result; any other message ends the
                ' process.
                If (Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload) And (Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode) Then
                    MsgBox(melding & " " & layOver, MsgBoxStyle.Exclamation, "Briralia Update Manager")
                End If
                If melding.Contains("bestaat niet") = False Then
                    frmUpdate.Close()
                    End
                End If

            Else
                ' In other modes, users with a message are skipped and only their names are
                ' collected for one summary dialog.
                If melding <> "" Then ' Message: collect inactive advisors
                    adviseur = gebruiker.SelectSingleNode("adviseur")
                    If Not adviseur Is Nothing Then
                        voorletters = adviseur.SelectSingleNode("voorletters").InnerText
                        achternaam = adviseur.SelectSingleNode("achternaam").InnerText
                        ' Builds one "- voorletters achternaam" line per user, joined by line
                        ' breaks. Entries without an achternaam are left out.
                        If adv_volleNaam = "" And achternaam <> "" Then
                            adv_volleNaam = "- " & voorletters & " " & achternaam
                        ElseIf achternaam <> "" Then
                            adv_volleNaam &= vbCrLf & "- " & voorletters & " " & achternaam
                        End If
                    End If

                ElseIf melding = "" Then ' No messages: insert user
                    ' Only users with no message reach the new license. A copy failure aborts
                    ' Save, with result set by Copy_Gebruikersnode and no file written.
                    nodGebruiker = licentieDocument.CreateElement("gebruiker")
                    nodGebruiker.SetAttribute("code", klantcode)
                    If Copy_Gebruikersnode(gebruiker, nodGebruiker, result) = True Then
                        nodLicentie.AppendChild(nodGebruiker)
                        aantalGebrActief += 1
                    Else
                        'Een fout in copy_Gebruikersnode
                        Return False
                    End If
                End If
            End If
        Next gebruiker


        ' The whole file is rewritten from the reply, so users who had a message drop out of the
        ' license.
        If aantalGebrActief > 0 Then
            'Update mogelijk
            licentieDocument.AppendChild(nodLicentie)
            strMelding = licentieDocument.OuterXml

            strMelding = Encrypt(strMelding)

            System.IO.File.WriteAllText(m_LicensePath & LICENTIEBESTAND, strMelding)

        ElseIf aantalGebrInactief > 0 Then
            'Licentie ongeldig, inactieve gebruiker in licentiebestand markeren
            Dim licentiebestand As New XmlDocument
            Dim strLicentie As String = ""
            ' Reached only when no user was active but at least one was unknown. The existing file
            ' is read and decoded; XOR undoes itself, so Encrypt serves as the decoder.
            strLicentie = System.IO.File.ReadAllText(m_LicensePath & modLicense.LICENTIEBESTAND)

            'Decode
            strLicentie = Encrypt(strLicentie)

            licentiebestand.LoadXml(strLicentie)
            ' Only the first collected code is marked; any further inactive codes are left as they
            ' are.
            If array_adviseursNietActief.Count > 0 Then
                Dim nodInactiefUser As XmlElement
                Dim nodLicType As XmlElement
                ' The XPath matches a gebruiker element at any depth whose code attribute equals
                ' the collected code.
                nodInactiefUser = licentiebestand.SelectSingleNode("//gebruiker[@code='" & array_adviseursNietActief(0) & "']")
                nodLicType = nodInactiefUser.SelectSingleNode("licentie/type")
                If Not nodLicType Is Nothing Then
                    nodLicType.InnerText = "inactief"
                End If
            End If
            ' InnerXml of the document includes the XML declaration, so the rewritten file keeps
            ' the same form as a freshly saved one.
            strLicentie = licentiebestand.InnerXml
            strLicentie = Encrypt(strLicentie)
            ' Overwrites the license file with the re-encrypted text.
            Dim sw As New StreamWriter(m_LicensePath & modLicense.LICENTIEBESTAND)
            sw.Write(strLicentie)
            sw.Close()

        End If

        ' The summary replaces the per-user message. Clearing melding makes Save return True even
        ' though users were dropped.
        If Not adv_volleNaam = "" Then
            If (Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload) And (Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode) Then
                MsgBox("De volgende gebruiker(s) is/zijn niet (meer) actief:" & vbCrLf & adv_volleNaam & vbCrLf & "Deze worden uit uw licentiebestand verwijderd." & vbCrLf & layOver, MsgBoxStyle.Exclamation, "Briralia Update Manager")
            End If
            melding = ""
        End If

        ' Without a name summary, the last processed user's message decides the outcome. For
        ' example, an unknown last user without an adviseur node makes Save return False with that
        ' text.
        returnvalue = (melding = "")
        result = melding
        Return returnvalue
    End Function 'Save


    ''' <summary>
    ''' Returns Nothing and sets Melding when the file is absent. It decodes with the Unicode pass
    ''' only, unlike SetupLicense. A decode or parse exception is passed on to the caller.
    ''' </summary>
    Private Function Get_LicenseAsXmlDocument(ByRef Melding As String) As XmlDocument
        Dim licDoc As New XmlDocument
        m_LicfileExists = System.IO.File.Exists(m_LicensePath & LICENTIEBESTAND)

        If Not m_LicfileExists Then
            Melding = "Licentiebestand niet aanwezig"
            Return Nothing
        End If


        ' Splitting into a char array and rebuilding the string yields the same text that
        ' ReadAllText returned.
        Dim arChars() As Char = System.IO.File.ReadAllText(m_LicensePath & LICENTIEBESTAND).ToCharArray
        Dim Data As String = Encrypt(New String(arChars))
        'Read all users from licentiebestand
        licDoc.LoadXml(Data)
        Return licDoc
    End Function

    ''' <summary>
    ''' Returns the gebruiker elements under the welrivia_licentie root. A missing root makes licEle
    ''' Nothing, and the resulting exception is caught like a parse error.
    ''' </summary>
    Public Function Get_NodelistGebruikers(ByRef Melding As String) As XmlNodeList
        Dim licDoc As XmlDocument
        Try

            licDoc = Get_LicenseAsXmlDocument(Melding)
            If licDoc Is Nothing Then
                Return Nothing
            End If
            Dim licEle As XmlElement = licDoc.SelectSingleNode("welrivia_licentie")
            Dim gebruikers_nodelist As XmlNodeList = licEle.SelectNodes("gebruiker")
            Return gebruikers_nodelist
        Catch ex As Exception
            ' Err.Description carries the message of the caught exception, so the caller receives
            ' it in Melding.
            Melding = Err.Description
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Encrypt string by XOR with the key.
    ''' </summary>
    ''' <param name="Data">The String to encrypt</param>
    ''' <param name="In_Unicode">True: Data as Byte-data will be treated as Unicode. False: Byte-data will be treated in the system default encoding</param>
    ''' <returns>Encrypted string</returns>
    Public Function Encrypt(ByVal Data As String, Optional ByVal In_Unicode As Boolean = True) As String
        ' The text is turned into bytes first, then each byte is XORed with the next key byte,
        ' wrapping around the key. With Unicode each character gives two bytes, so the key
        ' position advances twice per character.
        Dim i As Long
        Dim j As Int32
        Dim d(Len(SLEUTEL) - 1) As Byte
        Dim Value() As Byte

        For i = LBound(d) To UBound(d)
            ' Mid$ is 1-based, hence i + 1, while the key array is 0-based.
            d(i) = Asc(Mid$(SLEUTEL, i + 1, 1))
        Next i

        j = UBound(d)
        ' The key index starts at the first key byte for every call, which is why a second call
        ' with the same encoding restores the input.
        j = 0
        If In_Unicode Then
            Value = System.Text.Encoding.Unicode.GetBytes(Data)
        Else
            Value = System.Text.Encoding.Default.GetBytes(Data)
        End If
        For i = LBound(Value) To UBound(Value)
            ' Wraps after the last key byte. For example, the byte right after the last key byte's
            ' position is XORed with key byte 0 again.
            If j > UBound(d) Then j = 0
            Value(i) = Value(i) Xor d(j)
            j += 1
        Next i

        ' The XORed bytes are turned back into a string with the same encoding that produced them.
        If In_Unicode Then
            Encrypt = System.Text.Encoding.Unicode.GetString(Value)
        Else
            Encrypt = System.Text.Encoding.Default.GetString(Value)
        End If
    End Function

    ''' <summary>
    ''' Applies the same repeating-key XOR to the caller's array in place, so calling it twice
    ''' restores the bytes. An empty array has UBound -1, so the loop does not run.
    ''' </summary>
    Public Sub EncryptCAB(ByRef bytes() As Byte)
        Dim i As Long
        Dim intSleutel As Int32
        Dim d(Len(SLEUTEL) - 1) As Byte

        For i = LBound(d) To UBound(d)
            d(i) = Asc(Mid$(SLEUTEL, i + 1, 1))
        Next i

        intSleutel = UBound(d)
        intSleutel = 0
        For i = LBound(bytes) To UBound(bytes)
            If intSleutel > UBound(d) Then intSleutel = 0
            bytes(i) = bytes(i) Xor d(intSleutel)
            intSleutel += 1
        Next i
    End Sub

    Public WriteOnly Property ExePath() As String
        Set(ByVal value As String)
            m_ExePath = value
        End Set
    End Property

    ''' <summary>
    ''' Copies one user's license data from the server reply into destinationElement. Index 0 holds
    ''' the source element and index 1 the destination element. New elements are built in a scratch
    ''' document and imported with ImportNode, because a node from one XmlDocument cannot be
    ''' appended to another. Any exception ends in False with result describing it.
    ''' </summary>
    Private Function Copy_Gebruikersnode(ByRef sourceElement As XmlElement, ByRef destinationElement As XmlElement, ByRef result As String) As Boolean
        Dim doc As New XmlDocument
        Dim licentie(1) As XmlElement
        Dim block(1) As XmlElement
        Dim kantoor(1) As XmlElement
        Dim adviseur(1) As XmlElement
        Dim module_(1) As XmlElement
        Dim module_nodelist(1) As XmlNodeList
        Dim arraytelling As Integer = 0
        Try
            licentie(0) = sourceElement
            ' An existing licentie child is removed first so that a repeated copy does not leave
            ' two licentie elements.
            licentie(1) = destinationElement.SelectSingleNode("licentie")
            If Not licentie(1) Is Nothing Then
                destinationElement.RemoveChild(licentie(1))
            End If
            licentie(1) = doc.CreateElement("licentie")
            AppendNode(doc, licentie(1), "type", GetNodeValue(sourceElement, "type"))
            ' A license of type "onbekend" gets only its type element; dates, kantoor, adviseur
            ' and modules are copied only for other types.
            If Not GetNodeValue(sourceElement, "type") = "onbekend" Then
                block(1) = doc.CreateElement("uitgiftedatum")
                block(0) = licentie(0).SelectSingleNode("uitgiftedatum")
                ' If the reply has no uitgiftedatum, block(0) is Nothing and GetNodeValue returns
                ' its error text, which is then stored as the value of dag, maand and jaar.
                AppendNode(doc, block(1), "dag", GetNodeValue(block(0), "dag"))
                AppendNode(doc, block(1), "maand", GetNodeValue(block(0), "maand"))
                AppendNode(doc, block(1), "jaar", GetNodeValue(block(0), "jaar"))
                licentie(1).AppendChild(block(1))

                block(1) = doc.CreateElement("einddatum")
                block(0) = licentie(0).SelectSingleNode("einddatum")
                AppendNode(doc, block(1), "dag", GetNodeValue(block(0), "dag"))
                AppendNode(doc, block(1), "maand", GetNodeValue(block(0), "maand"))
                AppendNode(doc, block(1), "jaar", GetNodeValue(block(0), "jaar"))
                licentie(1).AppendChild(block(1))

                destinationElement.AppendChild(destinationElement.OwnerDocument.ImportNode(licentie(1), True))

                'Remove old kantoor data
                kantoor(0) = sourceElement.SelectSingleNode("kantoor")

                kantoor(1) = destinationElement.SelectSingleNode("kantoor")
                If Not kantoor(1) Is Nothing Then
                    destinationElement.RemoveChild(kantoor(1))
                End If
                kantoor(1) = doc.CreateElement("kantoor")

                ' kantoor is copied whole by cloning, replacing the element created on the line
                ' above. A missing source kantoor throws here and makes the function return False.
                kantoor(1) = CType(kantoor(0).Clone, XmlElement)
                destinationElement.AppendChild(destinationElement.OwnerDocument.ImportNode(kantoor(1), True))

                'remove old adviseurdata
                adviseur(0) = sourceElement.SelectSingleNode("adviseur")

                adviseur(1) = destinationElement.SelectSingleNode("adviseur")
                If Not adviseur(1) Is Nothing Then
                    destinationElement.RemoveChild(adviseur(1))
                End If
                adviseur(1) = doc.CreateElement("adviseur")

                ' As with kantoor, the adviseur subtree is copied whole. Save later reads
                ' voorletters and achternaam from the reply's adviseur element.
                adviseur(1) = CType(adviseur(0).Clone, XmlElement)
                destinationElement.AppendChild(destinationElement.OwnerDocument.ImportNode(adviseur(1), True))

                'modulecopy
                module_nodelist(0) = sourceElement.SelectNodes("module")

                ' Every existing module child is removed before the source modules are added, so
                ' the destination ends up holding exactly the reply's modules.
                module_nodelist(1) = destinationElement.SelectNodes("module")
                For Each module_(1) In module_nodelist(1)
                    destinationElement.RemoveChild(module_(1))
                Next
                For Each module_(0) In module_nodelist(0)

                    arraytelling += 1
                    ' Lets the form process pending events while long module lists are copied.
                    Application.DoEvents()

                    ' Each module is rebuilt in the order code, einddatum and type, keeping only
                    ' these children from the source.
                    module_(1) = doc.CreateElement("module")
                    AppendNode(doc, module_(1), "code", GetNodeValue(module_(0), "code"))

                    block(1) = doc.CreateElement("einddatum")
                    block(0) = module_(0).SelectSingleNode("einddatum")
                    AppendNode(doc, block(1), "dag", GetNodeValue(block(0), "dag"))
                    AppendNode(doc, block(1), "maand", GetNodeValue(block(0), "maand"))
                    AppendNode(doc, block(1), "jaar", GetNodeValue(block(0), "jaar"))
                    module_(1).AppendChild(block(1))

                    AppendNode(doc, module_(1), "type", GetNodeValue(module_(0), "type"))

                    destinationElement.AppendChild(destinationElement.OwnerDocument.ImportNode(module_(1), True))
                Next


            Else
                destinationElement.AppendChild(destinationElement.OwnerDocument.ImportNode(licentie(1), True))
            End If
            Return True
        Catch ex As Exception
            ' Err.Number and Err.Description reflect the exception caught here.
            result = "Fout in Copy_Gebruikersnode: " & Err.Number & ", " & Err.Description
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes the first attribute whatever its name and strips curly braces. For example, "{AB12}"
    ''' becomes "AB12". An element with no attributes throws.
    ''' </summary>
    Public Function Read_XML_Klantcode(ByVal ParentElement As XmlElement) As String
        Read_XML_Klantcode = ParentElement.Attributes(0).Value
        If Len(Read_XML_Klantcode) > 0 Then
            Read_XML_Klantcode = Replace(Read_XML_Klantcode, "{", "")
            Read_XML_Klantcode = Replace(Read_XML_Klantcode, "}", "")
        End If
    End Function

    ''' <summary>
    ''' Returns an empty string when the child is missing. When parentElement is Nothing, or the
    ''' match is not an element, the exception becomes the "Error: &lt;tag&gt; not found" text
    ''' instead of propagating.
    ''' </summary>
    Public Function GetNodeValue(ByVal parentElement As XmlElement, ByVal om_Tagname As String) As String
        Dim node As XmlElement
        Try
            node = parentElement.SelectSingleNode(om_Tagname)
            If node Is Nothing Then Return ""
            GetNodeValue = node.InnerText
        Catch ex As Exception
            GetNodeValue = "Error: <" & om_Tagname & "> not found"
        End Try
    End Function

    ''' <summary>
    ''' Loads the decoded license into the caller's document. If the Unicode decode does not give
    ''' parseable XML, the exception source is System.Xml, and a second XOR pass in the system
    ''' default encoding is applied to the text as it stands. All failures are logged and raised
    ''' again as COM-style errors.
    ''' </summary>
    Public Sub SetupLicense(ByRef licenseDocument As XmlDocument)
        Dim licentie As String = ""
        Dim orginalLic As String = ""
        Dim licentieLaden As String = ""

        Try
            licentieLaden = System.IO.File.ReadAllText(m_LicensePath & LICENTIEBESTAND)
            'Decode
            licentieLaden = Encrypt(licentieLaden)

            licenseDocument.LoadXml(licentieLaden)
        Catch ex As Exception

            Try

                ' ex.Source is the name of the assembly that threw. A read failure from System.IO
                ' skips the retry and goes straight to event 2006.
                If LCase(ex.Source) = "system.xml" Then
                    'Try in the system default encoding
                    licentieLaden = Encrypt(licentieLaden, False)
                    licenseDocument.LoadXml(licentieLaden)
                    Exit Sub
                End If


            Catch ex1 As Exception
                ' Reached when the default-encoding retry also fails. Err.Raise throws, so the
                ' Exit Sub after it is never reached.
                LogEvent(EventLogEntryType.Error, "Fout in SetupLicense. Melding: " & ex.Message & " Path: " & m_LicensePath & LICENTIEBESTAND, 2005)
                Err.Raise(&H80040201, "SetupLicense", "Licentiebestand is beschadigd en kan niet ingelezen worden (1). Path: " & m_LicensePath & LICENTIEBESTAND)
                Exit Sub
            End Try

            ' Reached for failures that do not come from System.Xml, or when the retry is not
            ' attempted.
            LogEvent(EventLogEntryType.Error, "Fout in SetupLicense. Melding: " & ex.Message & " Path: " & m_LicensePath & LICENTIEBESTAND, 2006)
            Err.Raise(&H80040202, "SetupLicense", "Licentiebestand is beschadigd en kan niet ingelezen worden (2). Path: " & m_LicensePath & LICENTIEBESTAND)

        End Try

    End Sub

    Public WriteOnly Property LicensePath() As String
        Set(ByVal value As String)
            m_LicensePath = value
            ' Ensures concatenation with LICENTIEBESTAND forms a path. For example, "C:\Data"
            ' becomes "C:\Data\", giving "C:\Data\license".
            If Not m_LicensePath.EndsWith("\") Then
                m_LicensePath &= "\"
            End If
        End Set
    End Property

    Public Property Cd_Mode() As modUpdate.ENUM_StartupMode
        Get
            Return m_Cd_Mode
        End Get
        Set(ByVal value As modUpdate.ENUM_StartupMode)
            m_Cd_Mode = value
        End Set
    End Property

End Module
