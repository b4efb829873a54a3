' Converts between a tab-separated HBX text format and XML, taking the direction and paths from
' command-line arguments or, if there are none, from file dialogs. OpenSaveFile picks the
' direction through the open dialog's FilterIndex. With index 1 it reads the source into
' Read_File, HBXToXML builds xmlDoc from it, and the result is saved as XML. With index 2 XMLToHBX
' loads the XML into xmlDoc and writes the text that ConvertToHbx builds. xmlDoc and the parser
' state Cd_Status are instance fields that nothing resets between calls.
Imports System.Text
Imports System.IO
Imports System.Xml

Public Class WelriviaConversie

    ''' <summary>
    ''' Built by HBXToXML and saved by OpenSaveFile, or loaded by XMLToHBX and changed in place by
    ''' ConvertToHbx.
    ''' </summary>
    Private xmlDoc As XmlDocument = New XmlDocument

    Private myReader As StreamReader
    ''' <summary>
    ''' Whole HBX source text; it stays Nothing when no source path was given, and HBXToXML's loop
    ''' then runs zero times.
    ''' </summary>
    Private Read_File As String
    ''' <summary>
    ''' HBXToXML parser state: 0 reads the top-level group name, 1 is between fields, 2 reads a
    ''' field value, 3 an opening group name, 4 a closing marker. Starts at 0 and is never reset.
    ''' </summary>
    Private Cd_Status As Short

    Public Sub OpenSaveFile()

        ' Deklarieren von Variablen'
        Dim openFile As New OpenFileDialog
        Dim sourceFile As String = ""

        Dim result As DialogResult

        Dim saveXML As New SaveFileDialog
        Dim saveFile As String = ""

        Dim saveHbxDialog As New SaveFileDialog
        Dim saveHbx As String = ""

        ' Prefixes are matched against the lower-cased argument, but the path is cut from the
        ' original, so its case is kept; sourcexml= does not match source= because the seventh
        ' character differs.
        Dim Source As String = "source="
        Dim Source_XML As String = "sourcexml="
        Dim Destination_xml As String = "destination="
        Dim Destination_hbx As String = "destinationhbx="

        'Ueberprüfen ob Hbx als Quelle gewaehlt wurde'
        For Each param As String In My.Application.CommandLineArgs
            ' Each loop overwrites FilterIndex on a match and the loops run in this order, so the
            ' last matching prefix decides the direction: source= together with destinationhbx=
            ' ends at 2, which is XML to HBX.
            If param.ToLower.StartsWith(Source) Then
                sourceFile = param.Remove(0, Source.Length)
                openFile.FilterIndex = 1
            End If

        Next

        'Ueberprüfen ob Xml als Quelle gewaehlt wurde'
        For Each param As String In My.Application.CommandLineArgs
            If param.ToLower.StartsWith(Source_XML) Then
                sourceFile = param.Remove(0, Source_XML.Length)
                openFile.FilterIndex = 2
            End If
        Next

        'Ueberprüfen ob Xml als Ziel gewaehlt wurde'
        For Each param As String In My.Application.CommandLineArgs
            If param.ToLower.StartsWith(Destination_xml) Then
                saveFile = param.Remove(0, Destination_xml.Length)
                openFile.FilterIndex = 1
            End If
        Next

        'Ueberprüfen ob Hbx als Ziel gewaehlt wurde'
        For Each param As String In My.Application.CommandLineArgs
            If param.ToLower.StartsWith(Destination_hbx) Then
                saveHbx = param.Remove(0, Destination_hbx.Length)
                openFile.FilterIndex = 2
            End If
        Next

        'Öffnen des Dialogs zur Auswahl des Files, fall keine Parameter übergeben wurden'
        If My.Application.CommandLineArgs.Count = 0 Then
            With openFile
                ' The position of the chosen filter entry becomes FilterIndex: 1 for an HBX source
                ' and 2 for an XML source.
                openFile.Filter = "HBX files (*.hbx)|*.hbx|XML files(*.xml)|*.xml"
                result = openFile.ShowDialog()
                Select Case result
                    Case System.Windows.Forms.DialogResult.OK
                        sourceFile = openFile.FileName
                    ' Cancelling ends the whole program at once.
                    Case System.Windows.Forms.DialogResult.Cancel
                        End
                End Select
            End With
        End If

        ' Falls keine Parameter übergeben wurden, Zieldatei für Hbx auswählen
        If (My.Application.CommandLineArgs.Count = 0) Then
            ' An XML source needs an HBX target; if this dialog is cancelled, saveHbx stays empty
            ' and no conversion runs.
            If (openFile.FilterIndex = 2) Then
                With saveHbxDialog
                    saveHbxDialog.Filter = "HBX files(*.hbx)|*.hbx"
                    If saveHbxDialog.ShowDialog = DialogResult.OK Then
                        saveHbx = saveHbxDialog.FileName
                    End If
                End With
            End If
        End If

        'Laden des File, fall nur Xml Bearbeitet wird'
        If (openFile.FilterIndex = 1) Then
            ' VB string comparison treats an empty string as equal to Nothing, so an empty path
            ' skips the read.
            If (sourceFile = Nothing) Then

            Else
                ' File.OpenText reads the file as UTF-8 text, and the whole content is held in
                ' memory before parsing.
                myReader = File.OpenText(sourceFile)
                Read_File = myReader.ReadToEnd()
                myReader.Close()
            End If
        End If

        'Einlesen der Variablen aus des Hbx Files'
        If (openFile.FilterIndex = 1) Then
            ' Runs even without source text; the loop then does nothing and xmlDoc gets only the
            ' declaration.
            HBXToXML()
        Else
            'Umwandeln des Xml Files in die Interne Hbx Files'
            If saveHbx <> "" Then XMLToHBX(saveHbx, sourceFile)
        End If

        'Falls nur umgewandelt werden soll muss ein Zielort gesetzt werden'
        If (openFile.FilterIndex = 1) Then
            If (sourceFile = Nothing) Then

            Else
                myReader = Nothing
            End If

            ' The save dialog appears only without arguments; otherwise the destination= path is
            ' used, and an empty path means nothing is written.
            If (My.Application.CommandLineArgs.Count = 0) Then
                If (openFile.FilterIndex = 1) Then
                    With saveXML
                        saveXML.Filter = "XML files (*.xml)|*.xml"
                        If saveXML.ShowDialog = DialogResult.OK Then
                            saveFile = saveXML.FileName
                        End If
                    End With
                End If
            End If
            If saveFile <> "" Then xmlDoc.Save(saveFile)
        End If
    End Sub

    ''' <summary>
    ''' Parses Read_File one character at a time with the Cd_Status state machine. A field is
    ''' Name=Value ended by a tab. A group opens with &gt;&gt;Name and a tab and closes with
    ''' &lt;&lt; and a tab. lastepxml tracks the group being filled. For example, NUL&gt;&gt;Root
    ''' TAB A=1 TAB NUL&gt;&gt;Sub TAB B=2 TAB NUL&lt;&lt; TAB gives &lt;Root
    ''' type="C"&gt;&lt;A&gt;1&lt;/A&gt;&lt;Sub
    ''' type="C"&gt;&lt;B&gt;2&lt;/B&gt;&lt;/Sub&gt;&lt;/Root&gt;.
    ''' </summary>
    Public Sub HBXToXML()

        'Deklaration Variable'
        Dim Char_Read As String
        Dim Node_Name As String = ""
        Dim Node_Value As String = ""
        Dim string_Container As String = ""
        Dim Counter As Integer = 0
        Dim xmlelem As XmlElement
        Dim parentXmlElem As XmlElement
        Dim lastepxml As XmlElement
        Dim childXmlElem As XmlElement
        Dim isGroup As Boolean = False

        ' While the document is still empty, DocumentElement is Nothing, so the declaration
        ' becomes the first node.
        Dim hbxHead = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
        xmlDoc.InsertBefore(hbxHead, xmlDoc.DocumentElement)

        'Auslesen der einzelnen Kürzen aus dem HBX Block'

        For i = 1 To Len(Read_File)

            ' Counter is the zero-based index into the string; i only counts iterations.
            Char_Read = Read_File(Counter)
            Counter = Counter + 1

            ' Auslesen des Kürzels'

            If Cd_Status = 0 Then
                ' Spaces are skipped and > marks the name as a group; the NUL that ConvertToHbx
                ' writes before each marker is ignored in this state.
                If Char_Read = ">" Or Char_Read = " " Then

                    If Char_Read = ">" Then
                        isGroup = True
                    End If

                ElseIf Asc(Char_Read) = 9 Then
                    'Sub Element setzen'
                    parentXmlElem = xmlDoc.CreateElement(Node_Name)

                    'Falls der Elemente Type auf einfaches Array gesetzt'
                    If isGroup = True Then
                        parentXmlElem.SetAttribute("type", "C")
                        isGroup = False

                    End If

                    lastepxml = parentXmlElem

                    ' Becomes the document's root; XmlDocument allows only one root element, so
                    ' the source must have a single top-level group.
                    xmlDoc.AppendChild(parentXmlElem)


                    Node_Name = ""
                    Cd_Status = 1
                ElseIf Char_Read <> "" And Asc(Char_Read) <> 0 Then

                    If Node_Name = "" Then
                        Node_Name = Char_Read
                    Else
                        Node_Name = Node_Name + Char_Read

                    End If

                End If

            ElseIf Cd_Status = 1 Then
                'Strings ueberspringen'
                If Asc(Char_Read) = 9 Or Char_Read = " " Then

                ElseIf Char_Read = "=" Then
                    ' The element name is everything gathered since the last tab; the value
                    ' follows.
                    xmlelem = xmlDoc.CreateElement(Node_Name)
                    Node_Name = ""
                    Cd_Status = 2

                ElseIf Char_Read = ">" Then
                    ' Text gathered before the marker, such as the NUL that ConvertToHbx writes in
                    ' front of >> and <<, is discarded here and in the < branch.
                    isGroup = True
                    Node_Name = ""
                    Cd_Status = 3

                ElseIf Char_Read = "<" Then
                    Node_Name = ""
                    Cd_Status = 4

                Else
                    Node_Name = Node_Name + Char_Read

                End If

            ElseIf Cd_Status = 2 Then

                ' Only a tab ends a value, so spaces, = and angle brackets inside it are kept as
                ' text.
                If Asc(Char_Read) = 9 Then

                    ' An Om_Vragen field is left out: its collected text is cleared and nothing
                    ' is appended, so every other field stays where it stood.
                    If string_Container = "Om_Vragen" And Asc(Char_Read) = 9 Then
                        string_Container = ""
                        Node_Value = ""
                        Cd_Status = 1
                    Else
                        'An den Xml File anhaengen'
                        If Node_Value <> "" Then
                            ' With an empty value the element gets no text.
                            xmlelem.InnerText = Node_Value
                        End If

                        ' Fields go to the innermost open group.
                        lastepxml.AppendChild(xmlelem)
                    End If
                    Node_Value = ""

                    'Setzen der Status Variable'
                    Cd_Status = 1
                Else
                    Node_Value = Node_Value + Char_Read
                End If

            ElseIf Cd_Status = 3 Then

                If Char_Read = ">" Or Char_Read = " " Then
                Else

                    If Asc(Char_Read) = 9 Or Char_Read = " " Then
                        ' The nested group is attached to the current group and receives the
                        ' following fields until its << moves lastepxml back up.
                        childXmlElem = xmlDoc.CreateElement(Node_Name)

                        If isGroup = True Then
                            childXmlElem.SetAttribute("type", "C")
                            isGroup = False

                        End If

                        lastepxml.AppendChild(childXmlElem)
                        lastepxml = childXmlElem

                        Node_Name = ""

                        Cd_Status = 1
                    Else
                        Node_Name = Node_Name + Char_Read
                    End If
                End If

            ElseIf Cd_Status = 4 Then

                If Char_Read = "<" Or Char_Read = " " Then
                Else

                    If Asc(Char_Read) = 9 Or Char_Read = " " Then

                        ' At the root nothing moves, so an extra << has no effect.
                        If lastepxml IsNot parentXmlElem Then
                            lastepxml = lastepxml.ParentNode

                        End If


                        Node_Name = ""

                        'Setzen der Struktur Variable'
                        Cd_Status = 1
                    Else
                        Node_Name = Node_Name + Char_Read
                    End If
                End If
            End If

            ' Checked after every character, so the name is caught as soon as its last letter is
            ' read, before its =. That = and the value are then gathered in state 2 and dropped at
            ' the next tab.
            If Node_Name = "Om_Vragen" Then
                string_Container = Node_Name
                Node_Name = ""
                Cd_Status = 2
            End If

        Next

    End Sub

    ''' <summary>
    ''' saveFile is the HBX target and openFile the XML source; the whole tree is written as one
    ''' line of tab-separated text.
    ''' </summary>
    Sub XMLToHBX(ByVal saveFile As String, ByVal openFile As String)
        Dim xe As XmlElement
        Dim wr As StreamWriter

        ' With no resolver, Load does not fetch external DTDs or entities.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(openFile)

        ' StreamWriter writes UTF-8 and replaces any existing file.
        wr = New StreamWriter(saveFile)

        xe = xmlDoc.DocumentElement


        wr.Write(ConvertToHbx(xe))

        wr.Close()

    End Sub

    ''' <summary>
    ''' Walks node and each following sibling and returns their HBX text. A node with more than
    ''' minNodeCount children becomes a group: NUL, &gt;&gt;, the name and a tab, then its children,
    ''' then NUL, &lt;&lt; and a tab. Any other node becomes Name=InnerText and a tab after
    ''' clean-up, which also changes xmlDoc. An element that holds only text has one child and
    ''' counts as a field, and so does an element with a single child element, which is written with
    ''' its concatenated text.
    ''' </summary>
    Private Function ConvertToHbx(ByVal node As XmlNode, Optional ByVal minNodeCount As Integer = 1) As String
        Dim result As New StringBuilder

        While node IsNot Nothing
            'For subnodes, check if there are any (sub)subnodes
            If node.ChildNodes.Count > minNodeCount Then
                Debug.WriteLine(node.Name)
                result.Append(Convert.ToChar(0).ToString() + ">>" + node.Name + vbTab)
                node = node.FirstChild
                result.Append(ConvertToHbx(node))
                ' After the recursion node is back at the group, so the group's next sibling is
                ' taken next.
                node = node.ParentNode
                result.Append(Convert.ToChar(0).ToString() + "<<" + vbTab)
            Else
                'handling of special cases
                'handle empty dt fields (should be 0)'
                If (node.Name.ToUpper().StartsWith("DT_")) Then
                    If (node.InnerText.Trim() = String.Empty) Then
                        node.InnerText = "0"
                    End If
                End If
                'handle empty pc and bd fields (should be 0)
                If (node.Name.StartsWith("Pc_") Or node.Name.StartsWith("Bd_")) Then
                    If (node.InnerText.Trim() = String.Empty) Then
                        node.InnerText = "0"
                    End If
                End If

                ' Example: true, TRUE or -1 become -1; anything else, including 1 or an empty
                ' value, becomes 0.
                If (node.Name.StartsWith("In_")) Then
                    'handle in_ as boolean, only needs to return -1/0 because Welrivia doesn't use false/true
                    node.InnerText = IIf(node.InnerText.ToLower() = "true" Or node.InnerText = "-1", "-1", "0")
                End If

                If (node.Name.StartsWith("Cd_")) Then
                End If

                ' A six-character value such as 1234AB becomes 1234 AB; any other length is kept
                ' as it is.
                If (node.Name.Contains("Postcode")) Then
                    'When postcode found, check if spaces need to be filled in
                    If (node.InnerText.Length = 6) Then node.InnerText = node.InnerText.Substring(0, 4) + " " + node.InnerText.Substring(4, 2)
                End If

                ' Matched anywhere in the name, not only as a prefix.
                If (node.Name.Contains("Plaats") Or node.Name.Contains("Gemeente")) Then
                    node.InnerText = node.InnerText.ToUpper()
                End If

                'default (all other) nodes'
                result.Append(node.Name + "=" + node.InnerText + vbTab)
            End If
            If node IsNot Nothing Then
                node = node.NextSibling
            End If
        End While
        Return result.ToString()
    End Function

End Class
