''' <summary>
''' Builds the list of component paths to register from one install folder.
''' Get_BriraliaFilesToRegister starts with the fixed library list from
''' Get_BriraliaFilesWithoutPrefix and appends a fixed set of application components. It then walks
''' each subfolder through Add_BriraliaFilesToRegister, which recurses to any depth and adds
''' matching executables. Every path is lower-case, and duplicates are not removed. Nothing here
''' checks that the fixed entries exist on disk.
''' </summary>
Public Module BriraliaFiles


    Public Function Get_BriraliaFilesWithoutPrefix(ByVal RootFolder As String) As ArrayList
        Dim AddToBriraliaFilesList As New ArrayList

        ' Appending the separator first means the folder can be passed with or without a trailing
        ' backslash; "C:\Apps" yields entries such as "c:\apps\commonlibrary.dll". A Nothing
        ' folder throws on EndsWith.
        If Not RootFolder.EndsWith("\") Then RootFolder &= "\"
        ' Lower-casing the folder here, and each literal with ToLower, keeps the whole list in one
        ' case, so entries can be compared by plain string equality.
        RootFolder = RootFolder.ToLower

        '- Extra libraries
        AddToBriraliaFilesList.Add(RootFolder & "CommonLibrary.dll".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "DynamicsLibrary.dll".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "NhgLibary.dll".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "RenteLibrary.dll".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "RestSharp.dll".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "TariefLibrary.dll".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "PEGOCL.OCX".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "Pegodl.ocx".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "PEGRPDL.DLL".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "Pesgocl.ocx".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "Pesgodl.ocx".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "vsdraw8.ocx".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "vspdf8.ocx".ToLower)
        AddToBriraliaFilesList.Add(RootFolder & "vsprint8.ocx".ToLower)

        ' Fourteen entries, in the order added.
        Return AddToBriraliaFilesList
    End Function

    Public Function Get_BriraliaFilesToRegister(ByVal RootFolder As String) As ArrayList
        Dim BriraliaFilesList As New ArrayList
        Dim DirEntry As String

        ' Repeats the normalisation because this method is public too; applying it to an already
        ' normalised folder changes nothing, so the nested call below gets the same prefix.
        If Not RootFolder.EndsWith("\") Then RootFolder &= "\"
        RootFolder = RootFolder.ToLower

        ' The library entries come first in the returned list, followed by the application
        ' components and then the scanned files.
        BriraliaFilesList.AddRange(Get_BriraliaFilesWithoutPrefix(RootFolder))

        '- DraleRio
        BriraliaFilesList.Add(RootFolder & "DraleRio.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "BriraliaWsElements.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaAanvraag.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaAbonnement.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaAcceptatie.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaAdo.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaAdvisering.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaApplication.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaBasic.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaCalculated.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriViaCommonCtrl.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaControl.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaDiagnostics.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaDocumenten.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "EvvaVik.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaEnergie.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "BelroLix.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaFinanciering.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaFDNEDI.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaHDN6.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaHdn.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaHdnBerichten.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaInkomsten.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaInstellingen.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaMainTab.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaNhg.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaNibud.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaNote.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaOpenAdvies.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaOverzicht.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaOverzichten.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaPensioen.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaPersonalia.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaRapporten.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaRentemutatie.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaRente.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaSneltoets.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaTarief.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaTelecom.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaToetsing.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaType.dll".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaVoorstel.ocx".ToLower)
        BriraliaFilesList.Add(RootFolder & "WelriviaVrijeKolom.ocx".ToLower)

        '- Gd Advies libraries
        For Each DirEntry In IO.Directory.GetDirectories(RootFolder)
            Add_BriraliaFilesToRegister(RootFolder, DirEntry, BriraliaFilesList)
        Next

        Return BriraliaFilesList
    End Function

    ''' <summary>
    ''' Adds the files under RootFolder (here a subfolder of the install folder) whose path contains
    ''' "welrivia" followed by that folder's name and whose extension is .ocx, .dll or .exe. For a
    ''' folder "Nhg", "welrivianhg.dll" and "welrivianhgx.ocx" both match.
    ''' </summary>
    Private Sub Add_BriraliaFilesToRegister(ByVal BriraliaBinFolder As String,
                                             ByVal RootFolder As String,
                                             ByRef BriraliaFilesList As ArrayList)
        ' At each level of the recursion, the required pattern is set by the name of the current
        ' folder, not the install folder.
        Dim oDirectoryInfo As New IO.DirectoryInfo(RootFolder)
        Dim FileEntry As String
        Dim Padcode As String = ""
        Dim SubDirEntry As String

        For Each FileEntry In IO.Directory.GetFiles(RootFolder)
            ' This is a substring test on the full lower-cased path, so the pattern may occur
            ' anywhere in it. In "c:\apps\rente\sub" a file must contain "welriviasub", while a
            ' file in "rente" itself needs "welriviarente".
            If FileEntry.ToLower.Contains("welrivia" & oDirectoryInfo.Name.ToLower) _
                And (IO.Path.GetExtension((FileEntry)).ToLower = ".ocx" _
              Or IO.Path.GetExtension((FileEntry)).ToLower = ".dll" _
              Or IO.Path.GetExtension((FileEntry)).ToLower = ".exe") Then
                BriraliaFilesList.Add(FileEntry.ToLower)
            End If
        Next

        ' Depth-first, so a folder's own matches are added before those of its subfolders, all
        ' into the same shared list.
        For Each SubDirEntry In IO.Directory.GetDirectories(RootFolder)
            Add_BriraliaFilesToRegister(BriraliaBinFolder, SubDirEntry, BriraliaFilesList)
        Next
    End Sub
End Module
