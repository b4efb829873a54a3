Imports System.Diagnostics

Public Class ConversionTests

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named with a fresh GUID, so
    ''' files with the same name in different tests do not collide.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "conv" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' The folder must exist before WriteHbx or the converter write into it.
        Directory.CreateDirectory(Dir)
    End Sub

    ' Starts WelriviaConversie.exe with its switches, as a user does, and waits for it to end.
    Private Function RunConverter(ParamArray args As String()) As Integer
        ' The converter is expected to sit next to the test assembly, in the same output folder.
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WelriviaConversie.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args)) With {.UseShellExecute = False, .RedirectStandardError = True}
        Using p = Process.Start(info)
            ' Standard error is read to its end before waiting, so a full pipe cannot block the
            ' child while the test waits for it to exit. The text then becomes the failure message
            ' when the exit code is not zero.
            Dim errors = p.StandardError.ReadToEnd()
            Assert.True(p.WaitForExit(60000), "converter did not end")
            Assert.True(p.ExitCode = 0, errors)
            ' The assertion above has already passed at this point, so this always returns 0.
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Writes the HBX sample without a byte order mark. Each "|" becomes a tab and each "~" becomes
    ''' a NUL character, so "~&gt;&gt;Adres|" is written as NUL, "&gt;&gt;Adres", TAB.
    ''' </summary>
    Private Function WriteHbx(name As String, tokens As String) As String
        Dim file = Path.Combine(Dir, name)
        IO.File.WriteAllText(file, tokens.Replace("|", vbTab).Replace("~", ChrW(0)), New UTF8Encoding(False))
        Return file
    End Function

    <Fact>
    Public Sub HbxToXml_BuildsGroupsAndFields()
        ' A group opens with ">>name" and closes with "<<", each preceded by NUL. Fields are
        ' name=value pairs, and "Dt_Ingang=" carries an empty value.
        Dim source = WriteHbx("in.hbx", "~>>Aanvraag|Cd_Soort=1|Om_Naam=Jansen|Dt_Ingang=|~>>Adres|Postcode=1234 AB|Plaats=AMSTERDAM|~<<|~>>Lening|Bd_Lening=250000|~<<|~<<|")
        Dim target = Path.Combine(Dir, "out.xml")

        Assert.Equal(0, RunConverter("source=" & source, "destination=" & target))

        Dim doc As New Xml.XmlDocument
        doc.Load(target)
        Assert.Equal("Aanvraag", doc.DocumentElement.Name)
        ' The root group is expected to come out carrying type="C".
        Assert.Equal("C", doc.DocumentElement.GetAttribute("type"))
        Assert.Equal("Jansen", doc.SelectSingleNode("/Aanvraag/Om_Naam").InnerText)
        Assert.Equal("", doc.SelectSingleNode("/Aanvraag/Dt_Ingang").InnerText)
        Assert.Equal("1234 AB", doc.SelectSingleNode("/Aanvraag/Adres/Postcode").InnerText)
        Assert.Equal("250000", doc.SelectSingleNode("/Aanvraag/Lening/Bd_Lening").InnerText)
    End Sub

    <Fact>
    Public Sub XmlToHbx_WritesGroupsAndRewritesValues()
        Dim source = Path.Combine(Dir, "in.xml")
        IO.File.WriteAllText(source, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf &
            "<Aanvraag type=""C"">" & vbCrLf &
            "  <Cd_Soort>1</Cd_Soort><Dt_Ingang></Dt_Ingang><Pc_Rente/><In_NHG>true</In_NHG>" & vbCrLf &
            "  <Adres type=""C""><Postcode>1234AB</Postcode><Plaats>amsterdam</Plaats></Adres>" & vbCrLf &
            "  <Extra><Bd_Kosten>100</Bd_Kosten></Extra>" & vbCrLf &
            "</Aanvraag>")
        Dim target = Path.Combine(Dir, "out.hbx")

        ' These switch names choose the XML to HBX direction.
        Assert.Equal(0, RunConverter("sourcexml=" & source, "destinationhbx=" & target))

        ' The expected output shows these rewrites: an empty element or <Pc_Rente/> becomes 0, and
        ' true becomes -1. "1234AB" gains a space and "amsterdam" is upper-cased. Extra, which has
        ' no type attribute, comes out as one field with its inner text 100, not as a group.
        Dim expected = "~>>Aanvraag|Cd_Soort=1|Dt_Ingang=0|Pc_Rente=0|In_NHG=-1|~>>Adres|Postcode=1234 AB|Plaats=AMSTERDAM|~<<|Extra=100|~<<|"
        Assert.Equal(expected.Replace("|", vbTab).Replace("~", ChrW(0)), IO.File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub HbxToXml_LeavesOutOmVragenInsideAGroup()
        ' Om_Vragen appears both inside Adres and at the top level, and both must be dropped
        ' without losing the fields around them.
        Dim source = WriteHbx("vragen.hbx", "~>>Aanvraag|Cd_Soort=1|~>>Adres|Om_Vragen=regel een|Postcode=1234 AB|~<<|Om_Vragen=x|Om_Naam=Jansen|~<<|")
        Dim target = Path.Combine(Dir, "vragen.xml")

        Assert.Equal(0, RunConverter("source=" & source, "destination=" & target))

        Dim doc As New Xml.XmlDocument
        doc.Load(target)
        Assert.Null(doc.SelectSingleNode("//Om_Vragen"))
        Assert.Equal("1", doc.SelectSingleNode("/Aanvraag/Cd_Soort").InnerText)
        Assert.Equal(1, doc.SelectSingleNode("/Aanvraag/Adres").ChildNodes.Count)
        Assert.Equal("1234 AB", doc.SelectSingleNode("/Aanvraag/Adres/Postcode").InnerText)
        Assert.Equal("Jansen", doc.SelectSingleNode("/Aanvraag/Om_Naam").InnerText)
    End Sub

    <Fact>
    Public Sub HbxToXml_LeavesOutOmVragenAsFirstField()
        Dim source = WriteHbx("eerste.hbx", "~>>Aanvraag|Om_Vragen=x|Cd_Soort=1|~<<|")
        Dim target = Path.Combine(Dir, "eerste.xml")

        Assert.Equal(0, RunConverter("source=" & source, "destination=" & target))

        Dim doc As New Xml.XmlDocument
        doc.Load(target)
        ' Only Cd_Soort should remain once the leading Om_Vragen is skipped.
        Assert.Equal(1, doc.DocumentElement.ChildNodes.Count)
        Assert.Equal("1", doc.SelectSingleNode("/Aanvraag/Cd_Soort").InnerText)
    End Sub

End Class
