''' <summary>
''' Drives the EvvaVik.Encryption class through its ProgId with late binding. Encrypt is tested as
''' its own inverse that keeps the length. ReadLicense is tested as reading back a Unicode file
''' written from Encrypt's output. A missing license file must show a non-critical error dialog,
''' handled by RunWithDialogs, and give an empty string. Each instance works in its own fresh temp
''' folder.
''' </summary>
Public Class EncryptionTests

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "evvavik" & Guid.NewGuid().ToString("N"))
    ' Created by its ProgId and called late-bound, as the COM client does.
    Private ReadOnly Encryption As Object = CreateObject("EvvaVik.Encryption")

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    <Fact>
    Public Sub Encrypt_TwiceGivesTheTextBack()
        Dim text = "Hypotheek € 250.000, rente 3,8%"

        Dim encrypted As String = Encryption.Encrypt(text)

        Assert.NotEqual(text, encrypted)
        Assert.Equal(text.Length, encrypted.Length)
        Assert.Equal(text, Encryption.Encrypt(encrypted))
    End Sub

    <Fact>
    Public Sub ReadLicense_DecodesAFileWrittenByEncrypt()
        Dim file = Path.Combine(Dir, "licentie.lic")
        ' Written as UTF-16 through Encoding.Unicode, the form in which ReadLicense is expected to
        ' read it.
        IO.File.WriteAllText(file, Encryption.Encrypt("Klant 1234; modules A, B"), Encoding.Unicode)

        Assert.Equal("Klant 1234; modules A, B", Encryption.ReadLicense(file))
    End Sub

    <Fact>
    Public Sub ReadLicense_MissingFile_ShowsTheErrorAndGivesEmpty()
        Dim result = "x", title = "", melding = "", details = ""

        RunWithDialogs(Sub() result = Encryption.ReadLicense(Path.Combine(Dir, "missing.lic")),
            Sub(form)
                title = form.Text
                melding = form.Controls("lblMeldingGebruiker").Text
                details = form.Controls("lblDetails").Text
                Click(form, "cmdOk")
            End Sub)

        ' result starts as "x", so this shows that ReadLicense really returned an empty string
        ' once the dialog closed.
        Assert.Equal("", result)
        Assert.Equal("Niet kritieke fout", title)
        Assert.Equal("Er is een fout opgetreden, controleer de invoer...", melding)
        Assert.StartsWith("Project: EvvaVik" & vbNewLine & "Component: Encryption.vb" & vbNewLine, details)
        Assert.Contains("missing.lic", details)
        Assert.EndsWith("Nummer: 53" & vbNewLine, details)
    End Sub

End Class
