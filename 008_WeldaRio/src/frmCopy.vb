' Installs a downloaded update over the local installation, or re-registers the installed
' components. The Load handler reads paths and flags from the registry and the command line, and
' checks that the main application, its report templates and the advice database are not in use.
' It then calls CopyDirectory to mirror the download tree onto the install folder, sending
' database files to their own folders. ActionsAfterCopy then registers the collected components,
' installs services, clears the download folder and restarts programs. The fields are shared
' state: m_TeRegistrerenBestandenCollection is filled during the copy and read during
' registration, and m_In_Afbreken stops the copy and delete walks. Registry values "UpdateStatus"
' and "DownloadComplete" record how far a run got.
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Runtime.InteropServices

Public Class frmCopy

#Region " Declaraties "

    ''' <summary>
    ''' Count of all nested subfolders of the scanned tree, from Get_AantalDirectories; Load adds it
    ''' to the file count to size the progress bar.
    ''' </summary>
    Private m_An_Directories As Integer = 0
    Private m_An_TotaalTeVerwerkenDirectories As Integer = 0
    Private m_An_TeVerwerkenUpdatedirectories As Integer = 0
    ''' <summary>
    ''' Read from the registry value "Debug". When True, the executable folder is a fixed path and
    ''' ActionsAfterCopy skips installing services.
    ''' </summary>
    Private m_In_DebugActive As Boolean = False
    ''' <summary>
    ''' Folder of the installed executables, read from the registry value "ExecutableDir". Load and
    ''' Check_AdviezenDatabaseIsLocked cut its last four characters to get the install root, so it
    ''' must end in "\Bin".
    ''' </summary>
    Private m_Om_ExecutablePath As String = ""
    Private m_RB_Rentes As New Collection
    ''' <summary>
    ''' Target paths of every .dll, .ocx and .exe that CopyDirectory meets, filled even in
    ''' register-all mode; ActionsAfterCopy walks this list to register components and install
    ''' services.
    ''' </summary>
    Private m_TeRegistrerenBestandenCollection As ArrayList = New ArrayList
    ''' <summary>
    ''' Declared as a string but given an integer count by Load; the progress maximum converts it
    ''' back with CDbl before adding the folder count.
    ''' </summary>
    Private m_An_Files As String = ""
    ''' <summary>
    ''' Abort flag: CopyDirectory and Delete_Files return at once when it is set. Load sets it from
    ''' its in-use checks and dialogs, and cmdClose_Click sets it on a confirmed cancel.
    ''' </summary>
    Private m_In_Afbreken As Boolean = False
    Private m_In_StartWelrivia As Boolean = False
    ''' <summary>
    ''' True while one of the report templates listed in Check_OpenRapport is held open. While set,
    ''' CopyDirectory skips .dot entries and ActionsAfterCopy keeps .dot files in the download bin
    ''' folder instead of deleting it whole.
    ''' </summary>
    Private m_In_RapportOpen As Boolean = False
    ''' <summary>
    ''' Set by the "-h" argument: Load skips the in-use checks, and ActionsAfterCopy starts
    ''' VelneVan.exe instead of the main application.
    ''' </summary>
    Private m_In_VelneVan As Boolean = False
    ''' <summary>
    ''' Set by "-s" and cleared by "-h". Messages then go through OutputMelding in silent form
    ''' instead of dialogs, and any question that would need an answer aborts the run.
    ''' </summary>
    Private m_In_Silence As Boolean = False
    Private m_In_ForceShutdownBriralia As Boolean = False
    ''' <summary>
    ''' Register-all mode, requested by the registry value "Register", by "-r", or forced when
    ''' Check_BasisComponenten fails. CopyDirectory then walks the installed bin folder in place,
    ''' copying nothing and only collecting files to register.
    ''' </summary>
    Private m_In_RegisterAll As Boolean = False
    ''' <summary>
    ''' Set together with m_Cd_LogLevel by an argument "-l1" to "-l5"; both are passed to the
    ''' RenteInserter.
    ''' </summary>
    Private m_In_LogRenteInserter As Boolean = False
    Private m_Cd_LogLevel As ENUM_LogLevel
    ''' <summary>
    ''' Folder for database files from the download data folder that are not advice databases; also
    ''' the last fallback for m_Om_AdviezenDatabasePath.
    ''' </summary>
    Private m_Om_DatabasePath As String = ""
    Private m_Om_AdviezenDatabasePath As String = ""
    Private m_Om_AdviezenDatabasePath_2 As String = ""
    ''' <summary>
    ''' Advice database folder that users actually work in: the first folder, or the second one when
    ''' the registry choice is "1". It is read only by the lock check.
    ''' </summary>
    Private m_Om_AdviezenDatabasePathActive As String = ""
    ''' <summary>
    ''' Paths relative to the bin folder, in lower case with backslashes. ActionsAfterCopy builds
    ''' the same lower-cased relative path for each file and skips registration on an exact match.
    ''' </summary>
    Private m_Om_DontRegisterFiles() As String = {"bbx\er\eol3.dll", "bbx\er\offdata.dll", _
                                                  "bbx\fl\reken\aovcalculatorex.dll", "bbx\fl\reken\ip\aovcalculatorex.dll", "bbx\fl\ip\bin\aovcalculatorex.dll", _
                                                  "bbx\ov\ros.dll", "bbx\go\rekenkernrouter.dll", "bbx\go\jet rt\xkrn3154.dll", _
                                                  "bbx\ht\generali.dll", "bbx\ht\apgen01.dll", "bbx\ht\htleven.dll", "bbx\ht\interop.verzekeraar.dll", "bbx\ht\interop.verzekeraargenerali.dll", _
                                                  "bbx\wu\borlndmm.dll", "bbx\wu\wuvaltxt.dll", _
                                                  "welriviarbinserter.exe", "briraliarenteinserter.dll", "bbx\in\raserverdll.dll", _
                                                  "acfpdfuiia64.dll", "acfpdfuia64.dll", "acfpdf.dll", "briraliaziplibrary.dll", _
                                                  "bbx\lg\ssleay32.dll"}
    ''' <summary>
    ''' Executable names of Windows services, in lower case. ActionsBeforeCopy stops each one found
    ''' in the download bin folder; ActionsAfterCopy installs them with InstallUtil instead of
    ''' registering them.
    ''' </summary>
    Private m_Om_WindowsServices() As String = {"briraliahdnservice.exe"}
    ''' <summary>
    ''' Folders relative to bin, without a trailing backslash. The match is exact, so files in a
    ''' subfolder below a listed folder are still registered.
    ''' </summary>
    Private m_Om_DontRegisterFolders() As String = {"bbx\az\jet rt"}

    ''' <summary>
    ''' 64 or 32, from IsPlatformX64; it selects the registry root in m_Om_RegisterRootKey.
    ''' </summary>
    Private m_Cd_ProcessorVersie As Integer
    ''' <summary>
    ''' Registry path below a hive, such as "\Software\WOW6432NODE\Welrivia" on 64-bit Windows. All
    ''' registry reads and writes append it to the hive name, so it must be set before any of them.
    ''' </summary>
    Private m_Om_RegisterRootKey As String
    Private m_Error As ApplicationError = New ApplicationError

    ''' <summary>
    ''' Full path to RegAsm.exe, built by Load from the .NET Framework v4.0.30319 folder under
    ''' WINDIR, or else from the executable folder.
    ''' </summary>
    Private m_RegAsmPath As String = ""
    ''' <summary>
    ''' Lists from BriraliaFiles for the bin folder, filled after the copy. ActionsAfterCopy tests
    ''' them with ArrayList.Contains, an exact and case-sensitive match against lower-cased paths.
    ''' </summary>
    Private m_BriraliaFilesToRegister As ArrayList = New ArrayList
    Private m_BriraliaFilesToRegisterWithoutPrefix As ArrayList = New ArrayList

    ''' <summary>
    ''' Runtime folder of the running CLR, normally ending in a backslash. InstallWindowsService
    ''' calls GetParent and then Parent on it to reach the Framework folder, then appends
    ''' "\v4.0.30319" to find InstallUtil.exe.
    ''' </summary>
    Private m_Om_NetFrameworkRuntimeDir As String = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory

    Private Const IN_RENTEBOX As Boolean = False
    Private Const DB_DATBASEPW As String = "<DATABASE_PASSWORD>"

    ''' <summary>
    ''' Managed copy of the Win32 SYSTEM_INFO structure. Sequential layout keeps the field order the
    ''' native call writes to, and the pointer-sized IntPtr fields keep offsets right in both 32-bit
    ''' and 64-bit processes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SYSTEM_INFO
        Public wProcessorArchitecture As Short
        Public wReserved As Short
        Public dwPageSize As Integer
        Public lpMinimumApplicationAddress As IntPtr
        Public lpMaximumApplicationAddress As IntPtr
        Public dwActiveProcessorMask As IntPtr
        Public dwNumberOfProcessors As Integer
        Public dwProcessorType As Integer
        Public dwAllocationGranularity As Integer
        Public wProcessorLevel As Short
        Public wProcessorRevision As Short
    End Structure

    ''' <summary>
    ''' GetNativeSystemInfo reports the machine's real processor architecture even when a 32-bit
    ''' process runs under WOW64, which IsPlatformX64 relies on.
    ''' </summary>
    <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Sub GetNativeSystemInfo(ByRef lpSystemInfo As SYSTEM_INFO)
    End Sub

    ''' <summary>
    ''' Values of wProcessorArchitecture as defined by the Windows API; IsPlatformX64 treats IA64
    ''' and AMD64 as 64-bit.
    ''' </summary>
    Private Const PROCESSOR_ARCHITECTURE_INTEL = 0
    Private Const PROCESSOR_ARCHITECTURE_IA64 = 6
    Private Const PROCESSOR_ARCHITECTURE_AMD64 = 9
    Private Const PROCESSOR_ARCHITECTURE_UNKNOWN = &HFFFF

#End Region

#Region " Procedure: Form_Load "

    ''' <summary>
    ''' Drives the whole run: it resolves paths, parses the arguments, checks what is in use,
    ''' copies, registers and then ends the process with End. It may call itself again while a
    ''' report stays open, and each pass repeats every check and dialog.
    ''' </summary>
    Private Sub frmCopy_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim In_WelriviaMainIsRunning As Boolean
        Dim WelriviaRootDir, DownloadDir As String
        Dim Om_DownloadSourceDir As String = ""
        Dim Om_WelriviaRootDir As String = ""
        Dim proc_Current As New System.Diagnostics.Process
        Dim Om_Melding As String = ""
        Dim theProcess As New System.Diagnostics.Process

        Try

            ' The bitness must be known first, because every registry path below is built from
            ' m_Om_RegisterRootKey.
            m_Cd_ProcessorVersie = IIf(IsPlatformX64() = True, 64, 32)
            m_Om_RegisterRootKey = IIf(m_Cd_ProcessorVersie = 64, "\Software\WOW6432NODE\Welrivia", "\Software\Welrivia")

            ' UpdateStatus goes from E_usCopyStart here to E_usCopyDone after the copy and
            ' E_usUpdateReady after registration. A run that stops earlier leaves the last status
            ' written.
            Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", CStr(ENUM_UpdateStatus.E_usCopyStart))

            ' Runs before any HKCU value is read, so the advice database values exist for the
            ' current user before the paths below are resolved.
            Copy_LocalMachine_to_CurrentUser()

            ' The stored string "True" or "False" is converted to Boolean implicitly. A value that
            ' cannot be converted throws, and the outer Catch ends the load.
            m_In_DebugActive = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "Debug", "False")

            If m_In_DebugActive = True Then
                m_Om_ExecutablePath = "C:\Source\Welrivia\Bin"
            Else
                m_Om_ExecutablePath = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "ExecutableDir", "")
            End If

            ' Advice database folder: the HKCU value "AdviezenDatabaseMap", then the HKLM value
            ' "AdviezenDir", then the general database folder. For example, with no HKCU value and
            ' an empty "AdviezenDir", "Databasedir" = "D:\Data" becomes the advice folder.
            m_Om_DatabasePath = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "Databasedir", "")
            m_Om_AdviezenDatabasePath = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseMap", "nietgevonden")
            ' Copied before the fallbacks below run, so when the HKCU value is missing it holds
            ' the marker "nietgevonden". The lock check then looks for "nietgevonden\Adviezen.ldb"
            ' and finds nothing.
            m_Om_AdviezenDatabasePathActive = m_Om_AdviezenDatabasePath


            ' A second advice folder is used only when "AdviezenDatabase2" is the string "True".
            ' CopyDirectory copies advice database files to both folders. "AdviezenDatabaseKeuze"
            ' = "1" only moves the lock check to the second folder.
            If Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabase2", "") = "True" Then
                m_Om_AdviezenDatabasePath_2 = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabase2Map", "")
                If Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseKeuze", "") = "1" Then
                    m_Om_AdviezenDatabasePathActive = m_Om_AdviezenDatabasePath_2
                End If
            End If

            If m_Om_AdviezenDatabasePath = "nietgevonden" Or m_Om_AdviezenDatabasePath = "" Then
                m_Om_AdviezenDatabasePath = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "AdviezenDir", "")
            End If

            If m_Om_AdviezenDatabasePath = "" Then
                m_Om_AdviezenDatabasePath = m_Om_DatabasePath
            End If

            ' RegAsm is looked up as WINDIR\Microsoft.NET\Framework\v4.0.30319, and Framework64 is
            ' tried only when the 32-bit Framework folder is missing. For example, WINDIR
            ' "C:\Windows" gives "C:\Windows\Microsoft.NET\Framework\v4.0.30319\RegAsm.exe".
            If Directory.Exists(System.Environment.GetEnvironmentVariable("WINDIR")) Then
                WelriviaRootDir = System.Environment.GetEnvironmentVariable("WINDIR")
                Om_DownloadSourceDir = ""
                If WelriviaRootDir.EndsWith("\") = False Then
                    WelriviaRootDir = WelriviaRootDir & "\"
                End If

                If Directory.Exists(WelriviaRootDir & "Microsoft.NET" & _
                    "\Framework") Then
                    Om_DownloadSourceDir = WelriviaRootDir & "Microsoft.NET" & _
                        "\Framework"
                Else
                    If Directory.Exists(WelriviaRootDir & "Microsoft.NET" & _
                        "\Framework64") Then
                        Om_DownloadSourceDir = WelriviaRootDir & "Microsoft.NET" & _
                            "\Framework64"
                    End If
                End If

                If Om_DownloadSourceDir <> "" Then
                    If Om_DownloadSourceDir.EndsWith("\") = False Then
                        Om_DownloadSourceDir = Om_DownloadSourceDir & "\"
                    End If
                    If Directory.Exists(Om_DownloadSourceDir & "v4.0.30319") Then
                        m_RegAsmPath = Om_DownloadSourceDir & "v4.0.30319"
                    End If
                End If
            End If

            ' With no framework folder found, RegAsm.exe is expected next to the installed
            ' executables.
            If m_RegAsmPath = "" Then
                m_RegAsmPath = m_Om_ExecutablePath
            End If

            If Not m_RegAsmPath.EndsWith("\") Then
                m_RegAsmPath = m_RegAsmPath & "\"
            End If

            m_RegAsmPath = m_RegAsmPath & "RegAsm.exe"

            ' Refresh and DoEvents paint the form before the long scans below, which run on the UI
            ' thread.
            lblStatus.Text = "Bezig met het voorbereiden van de installatie..."
            lblVan.Text = ""
            lblNaar.Text = ""
            lblAantal.Text = ""
            Me.Refresh()
            Application.DoEvents()

            ' By default the main application is started after a successful run; "-s" and "-h"
            ' turn this off.
            m_In_StartWelrivia = True

            ' The registry request is consumed: it is read and then reset to "False" at once, so
            ' one request causes at most one full registration, even if this run aborts.
            m_In_RegisterAll = (Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "Register", "False") = "True")
            Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "Register", "False")

            ' Arguments match on a case-insensitive prefix, so "-silent" counts as "-s", and they
            ' apply in order. A "-h" after "-s" turns silence off again; a "-s" after "-h" turns
            ' it back on but leaves m_In_VelneVan set.
            For Each Om_Arg As String In My.Application.CommandLineArgs
                If Om_Arg.ToLower.StartsWith("-s") Then
                    m_In_StartWelrivia = False
                    m_In_Silence = True
                ElseIf Om_Arg.ToLower.StartsWith("-r") Then
                    m_In_RegisterAll = True
                ElseIf Om_Arg.ToLower.StartsWith("-h") Then
                    m_In_VelneVan = True
                    m_In_StartWelrivia = False
                    m_In_Silence = False
                ElseIf Om_Arg.ToLower.StartsWith("-f") Then
                    m_In_ForceShutdownBriralia = True
                ElseIf Om_Arg.ToLower.StartsWith("-l") Then
                    ' The log level is the single character after "-l". "-l3" gives level 3, while
                    ' "-l0", "-l7" and "-lx" are ignored. A bare "-l" has no third character, so
                    ' Substring throws and the outer Catch ends the load.
                    If IsNumeric(Om_Arg.ToLower.Substring(2, 1)) Then
                        Dim loglevel As Short = Om_Arg.ToLower.Substring(2, 1)
                        If loglevel >= 1 And loglevel <= 5 Then
                            m_In_LogRenteInserter = True
                            m_Cd_LogLevel = loglevel
                        End If
                    End If
                End If
            Next

            ' If any of the base COM classes is not registered, the run turns into a full
            ' registration of the installed bin folder.
            If Not m_In_RegisterAll Then
                m_In_RegisterAll = Not Check_BasisComponenten()
            End If

            ' The install root is the executable folder minus its last four characters, so
            ' ExecutableDir must end in "\Bin". For example, "C:\Welrivia\Bin" gives "C:\Welrivia"
            ' and a download folder of "C:\Welrivia\download\".
            WelriviaRootDir = Strings.Left(m_Om_ExecutablePath, Len(m_Om_ExecutablePath) - 4)
            ' DownloadDir ends in a backslash. CopyDirectory and the cleanup in ActionsAfterCopy
            ' append "bin\" and "data\" to it directly.
            DownloadDir = WelriviaRootDir & "\download\"

            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
            ' Windows shows the form here, during Load; Mono maps it only when it is made visible.
            Me.Visible = False : Me.Visible = True
            ' A running VelneVan process gets three seconds to exit and is then killed. Exit For
            ' ends the scan there, so processes later in the array are not checked for
            ' WelriviaMain on that pass.
            Dim allProcesses() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
            For Each proc_Current In allProcesses

                If proc_Current.ProcessName = "VelneVan" Then
                    System.Threading.Thread.Sleep(3000)
                    If Not proc_Current.HasExited Then
                        proc_Current.Kill()
                        proc_Current = Nothing
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(1000)
                        Exit For
                    End If
                End If

                If proc_Current.ProcessName = "WelriviaMain" Then
                    In_WelriviaMainIsRunning = True
                End If

                Application.DoEvents()
            Next

            Try
                ' With "-f", every WelriviaMain process is killed without asking. Then the process
                ' list is read again by name, so the running flag reflects only processes that
                ' survived.
                If m_In_ForceShutdownBriralia Then
                    For Each proc_Current In allProcesses
                        If proc_Current.ProcessName = "WelriviaMain" Then
                            If Not proc_Current.HasExited Then
                                proc_Current.Kill()
                                proc_Current = Nothing
                                Application.DoEvents()
                                System.Threading.Thread.Sleep(1000)
                            End If
                        End If

                        Application.DoEvents()
                    Next
                    In_WelriviaMainIsRunning = False
                    allProcesses = System.Diagnostics.Process.GetProcessesByName("WelriviaMain")
                    In_WelriviaMainIsRunning = (allProcesses.Length > 0)
                End If
            Catch ex As Exception
                modCopy.OutputMelding("Procedure Shutdown Briralia niet geslaagd. Reden: " & ex.Message, m_In_Silence, LOGCODE_FOUTSHUTDOWNBRIRALIA, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' Check_OpenRapport also clears read-only flags on the templates before testing them,
            ' so this call can change file attributes.
            m_In_RapportOpen = Check_OpenRapport(WelriviaRootDir)

            ' A locked advice database aborts the run even in "-h" mode, because the checks below
            ' would not catch it.
            If Check_AdviezenDatabaseIsLocked() Then
                modCopy.OutputMelding("Voor de installatie van de updates is een databaseconversie noodzakelijk. Hiervoor is het noodzakelijk dat alle gebruikers uit Briralia zijn uitgelogd. De Briraliacopytool wordt afgesloten.", m_In_Silence, 1000, MessageBoxButtons.OK, MessageBoxIcon.Error)
                m_In_Afbreken = True
            ElseIf Not m_In_VelneVan Then

                Dim downloadFilesExist As Boolean = False
                ' The download counts as present when there is a .dot file anywhere under
                ' download, or any file directly in download\bin. For example, a download holding
                ' only data\Tabellen.mdb gives False, so an open report alone does not stop it.
                downloadFilesExist = (Get_AantalFiles(DownloadDir, FileIO.SearchOption.SearchAllSubDirectories, True) > 0 Or (Get_AantalFiles(DownloadDir & "\bin", FileIO.SearchOption.SearchTopLevelOnly) > 0))

                m_In_Afbreken = False

                ' Three cases are handled: the application running with reports open and downloads
                ' waiting; the application running alone; and reports open with downloads waiting.
                ' A dialog answered Yes continues, No sets m_In_Afbreken. In silent mode each case
                ' aborts.
                If In_WelriviaMainIsRunning And m_In_RapportOpen And downloadFilesExist Then
                    If m_In_Silence Then
                        modCopy.OutputMelding("Briralia is nog actief en er staan een of meer Briraliarapporten open. De Briraliacopytool wordt afgesloten", True, 1000, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        m_In_Afbreken = True
                    Else
                        m_In_Afbreken = (MessageBox.Show("Briralia en of Word-documenten zijn in gebruik. Sla uw advies en Word-documenten op en sluit de applicaties af." & vbNewLine & vbNewLine & _
                                                         "Kies Ja, dan sluiten wij Briralia voor u af. Niet opgeslagen gegevens gaan dan verloren!" & vbNewLine & _
                                                         "Kies Nee, dn wordt de installatie van de updates afgebroken.", _
                                                         "Briralia is in gebruik", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.No)

                        ' After the kill the templates are checked again. If one is still open,
                        ' Load runs again from the top; that inner run ends the process through
                        ' End on both abort and success.
                        If Not m_In_Afbreken Then
                            allProcesses = System.Diagnostics.Process.GetProcessesByName("WelriviaMain")
                            If allProcesses.Length >= 1 Then
                                For Each theProcess In allProcesses
                                    theProcess.Kill()
                                    Application.DoEvents()
                                Next
                            End If

                            m_In_RapportOpen = Check_OpenRapport(WelriviaRootDir)
                            If m_In_RapportOpen Then
                                frmCopy_Load(sender, e)
                            End If

                        End If
                    End If

                Else
                    ' The application running without the report condition: the user may let it be
                    ' killed; open reports alone are not rechecked on this path.
                    If In_WelriviaMainIsRunning Then
                        If m_In_Silence Then
                            modCopy.OutputMelding("Briralia is nog actief. De Briraliacopytool wordt afgesloten", True, 1001, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            m_In_Afbreken = True
                        Else
                            m_In_Afbreken = (MessageBox.Show("Briralia moet eerst gesloten worden om verder te gaan." & vbNewLine & _
                                                             "Indien u voor Ja kiest zal Briralia gesloten worden. " & vbNewLine & _
                                                             "Let op: sla uw eventueel openstaande adviezen op!" & vbNewLine & _
                                                             "Indien u voor Nee kiest zal de installatie van updates afgebroken worden." & vbNewLine & vbNewLine & _
                                                             "Wilt u Briralia afsluiten?", _
                                                             "Briralia is in gebruik", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.No)

                            If Not m_In_Afbreken Then
                                allProcesses = System.Diagnostics.Process.GetProcessesByName("WelriviaMain")
                                If allProcesses.Length >= 1 Then
                                    For Each theProcess In allProcesses
                                        theProcess.Kill()
                                        Application.DoEvents()
                                    Next
                                End If
                            End If

                        End If
                    Else
                        ' Only open reports with downloads waiting; in register-all mode nothing
                        ' is copied, so this case is skipped. Yes means the user says the report
                        ' is closed, which is then checked again.
                        If m_In_RapportOpen And downloadFilesExist Then
                            If Not m_In_RegisterAll Then
                                If m_In_Silence Then
                                    modCopy.OutputMelding("Er staan een of meer Briraliarapporten open. De Briraliacopytool wordt afgesloten", True, 1002, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    m_In_Afbreken = True
                                Else
                                    m_In_Afbreken = (MessageBox.Show("Er is een Briralia rapport geopend." & vbNewLine & _
                                                                     "U dient dit rapport eerst te sluiten om verder te gaan. " & vbNewLine & vbNewLine & _
                                                                     "Is het Briralia rapport gesloten?", _
                                                                     "Briralia is in gebruik", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.No)

                                    If Not m_In_Afbreken Then
                                        m_In_RapportOpen = Check_OpenRapport(WelriviaRootDir)
                                        If m_In_RapportOpen Then
                                            frmCopy_Load(sender, e)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If


            ' On abort, "DownloadComplete" is set to "True", the abort is logged and End stops the
            ' process at once, so nothing after this block runs.
            If m_In_Afbreken Then
                Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DownloadComplete", "True")
                LogEvent(EventLogEntryType.Information, "Het installeren van updates is afgebroken.", LOGCODE_INSTALLERENAFGEBROKEN)
                Me.Close()
                End
            End If

            ' Checked again after any kills and dialogs; CopyDirectory and ActionsAfterCopy read
            ' the fresh value.
            m_In_RapportOpen = Check_OpenRapport(WelriviaRootDir)

            ' Register-all counts the installed bin folder, which CopyDirectory then walks in
            ' place; otherwise the download folder is counted.
            If m_In_RegisterAll Then

                Application.DoEvents()
                m_An_Files = Get_AantalFiles(WelriviaRootDir & "\bin\", FileIO.SearchOption.SearchAllSubDirectories)
                Application.DoEvents()
                m_An_Directories = Get_AantalDirectories(WelriviaRootDir & "\bin\")
                Application.DoEvents()
                m_An_TeVerwerkenUpdatedirectories = m_An_Directories
                m_An_TotaalTeVerwerkenDirectories = m_An_TeVerwerkenUpdatedirectories
            Else

                Application.DoEvents()
                m_An_Files = Get_AantalFiles(WelriviaRootDir & "\download")
                Application.DoEvents()
                m_An_Directories = Get_AantalDirectories(WelriviaRootDir & "\download")
                Application.DoEvents()

                ' Sized for setFileAttr, which adds one step per folder it visits; the maximum is
                ' reset below before the copy.
                pbarVoortgang.Maximum = m_An_Directories

                ' Clears the attributes of the install targets so the copy can overwrite read-only
                ' files.
                setFileAttr(WelriviaRootDir & "\download")
                Me.Refresh()
                ' Disabled so the copy cannot be cancelled halfway through.
                cmdClose.Enabled = False

                ' Stops the services being updated and deletes outdated files before the copy; the
                ' download is counted again afterwards.
                Call ActionsBeforeCopy(DownloadDir, WelriviaRootDir)
                Application.DoEvents()

                m_An_Files = Get_AantalFiles(DownloadDir)
                m_An_Directories = 0
                Application.DoEvents()
                m_An_Directories = Get_AantalDirectories(DownloadDir)
                m_An_TeVerwerkenUpdatedirectories = m_An_Directories
                m_An_TotaalTeVerwerkenDirectories = m_An_TeVerwerkenUpdatedirectories
            End If

            ' CopyDirectory adds one step per file or folder it visits, so files plus nested
            ' folders fill the bar. For example, 10 files in 3 subfolders give a maximum of 13.
            pbarVoortgang.Value = 0
            pbarVoortgang.Minimum = 0
            pbarVoortgang.Maximum = CInt(CDbl(m_An_Files) + m_An_Directories)

            ' In register-all mode, source and target are both the bin folder. Each file's target
            ' path is then the file itself, which CopyDirectory collects without copying.
            If m_In_RegisterAll Then
                lblStatus.Text = "Bezig met scannen van bestanden..."
                Om_DownloadSourceDir = WelriviaRootDir & "\bin"
                Om_WelriviaRootDir = Om_DownloadSourceDir
            Else
                Om_DownloadSourceDir = DownloadDir
                Om_WelriviaRootDir = WelriviaRootDir
            End If

            If m_In_RegisterAll Then lblStatus.Text = "Bezig met scannen van bestanden...."

            ' CopyDirectory returns False only when the abort flag is set. Copy errors throw and
            ' reach the Catch below.
            If CopyDirectory(Om_DownloadSourceDir, Om_WelriviaRootDir) Then

                lblStatus.Text = "Bezig met samenstellen lijst van te registreren bestanden."

                ' Built after the copy so that newly installed files are included in the lists
                ' ActionsAfterCopy checks.
                m_BriraliaFilesToRegister = BriraliaFiles.Get_BriraliaFilesToRegister(WelriviaRootDir & "\bin")
                m_BriraliaFilesToRegisterWithoutPrefix = BriraliaFiles.Get_BriraliaFilesWithoutPrefix(WelriviaRootDir & "\bin")

                Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", CStr(ENUM_UpdateStatus.E_usCopyDone))

                ' In register-all mode both arguments are the install root; ActionsAfterCopy uses
                ' the first one only for cleanup, which that mode skips.
                If m_In_RegisterAll Then
                    ActionsAfterCopy(WelriviaRootDir, WelriviaRootDir, Om_Melding)
                Else
                    Call ActionsAfterCopy(Om_DownloadSourceDir, Om_WelriviaRootDir, Om_Melding)
                End If

                Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", CStr(ENUM_UpdateStatus.E_usUpdateReady))

                ' ActionsAfterCopy appends one text per failed step to Om_Melding, so a non-empty
                ' text turns the completion log into a warning.
                If Om_Melding <> "" Then
                    LogEvent(EventLogEntryType.Warning, "Het installeren van updates is voltooid met fouten." & vbNewLine & vbNewLine & _
                             "Details:" & vbNewLine & _
                              Om_Melding, LOGCODE_INSTALLERENVOLTOOIDMETFOUTEN)

                Else
                    LogEvent(EventLogEntryType.Information, "Het installeren van updates is voltooid.", LOGCODE_INSTALLERENVOLTOOID)
                End If
                Me.Close()
                End
            Else
                ' Reached only when the copy returned False after an abort; the form stays open.
                OutputMelding("Fout bij het kopieren van bestanden", m_In_Silence, 2000, MessageBoxButtons.OK, MessageBoxIcon.Error)
                LogEvent(EventLogEntryType.Error, "Het installeren van updates is mislukt.", LOGCODE_INSTALLERENMISLUKT)
            End If

        Catch ex As Exception
            ' Silent runs log the error only. Otherwise HandleError shows it with this procedure's
            ' name and a critical level.
            If m_In_Silence Then
                OutputMelding("Fout in de procedure Load. Reden: " & ex.Message.ToString, True, 3000, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Me.m_Error.Om_Functie = "frmCopy_Load"
                Me.m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elKritiek
                HandleError(ex)
            End If

            LogEvent(EventLogEntryType.Error, "Het installeren van updates is mislukt.", LOGCODE_INSTALLERENMISLUKT)
        End Try
    End Sub

#End Region

#Region " Function: Check_BasisComponenten "

    ''' <summary>
    ''' Returns True only if all four ProgIDs resolve. GetTypeFromProgID with throwOnError True
    ''' throws a COMException for the first one that is not registered, and the remaining ones are
    ''' not tried. Any other error is reported and also gives False, so Load switches to full
    ''' registration.
    ''' </summary>
    Private Function Check_BasisComponenten() As Boolean

        Try
            Dim t As Type = Type.GetTypeFromProgID("WelriviaTarief.TTarieven", True)

            t = Type.GetTypeFromProgID("WelriviaType.TAdvies", True)
            t = Type.GetTypeFromProgID("WelriviaApplication.TApplication", True)
            t = Type.GetTypeFromProgID("WelriviaADO.TDatabase", True)

            Return True

        Catch objCOMException As COMException
            ' If we get here, the class doesn't
            ' exist in the registry.
            Return False

        Catch ex As Exception
            If m_In_Silence Then
                OutputMelding("Fout in de procedure Check_BasisComponenten. Reden: " & ex.Message.ToString, True, 4000, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show("Fout bij het controleren van de Briralia-basiscomponenten: " & vbNewLine & "Bron: " & ex.Message.ToString, "Fout bij controle basiscomponenten", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Return False
        End Try

    End Function

#End Region

#Region " Function: CopyDirectory "

    ''' <summary>
    ''' Mirrors one folder level and recurses into subfolders, routing advice database and data
    ''' files to their own folders. In register-all mode it only collects component paths. The
    ''' bQuiet argument is passed on recursion but not read.
    ''' </summary>
    Public Function CopyDirectory(ByVal DownloadDir As String, _
                                  ByVal WelriviaRootDir As String, _
                                  Optional ByVal bQuiet As Boolean = False) _
      As Boolean

        Dim SubFiles() As String
        Dim DownloadSubFiles As String = ""
        Dim dir As IO.DirectoryInfo
        Dim ReferentieBestand As String = ""

        ' Once the abort flag is set, every pending recursion level returns here.
        If m_In_Afbreken Then
            Return False
        End If

        ' A missing source folder ends the whole process through End, not just this call.
        If Not Directory.Exists(DownloadDir) Then
            End
        End If

        ' The target must end in a separator, because names are appended to it directly below.
        If Not WelriviaRootDir.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            WelriviaRootDir = WelriviaRootDir & System.IO.Path.DirectorySeparatorChar
        End If

        If Not Directory.Exists(WelriviaRootDir) Then
            Directory.CreateDirectory(WelriviaRootDir)
        End If

        ' Clears attributes such as read-only on the target folder so files can be written into
        ' it.
        dir = New DirectoryInfo(WelriviaRootDir)
        dir.Attributes = FileAttributes.Normal

        lblStatus.Text = "Bezig met scannen: " & DownloadDir

        ' Files and subfolders of this level only; deeper levels are reached through recursion
        ' below.
        SubFiles = System.IO.Directory.GetFileSystemEntries(DownloadDir)

        For Each DownloadSubFiles In SubFiles

            ' Entries ending in ".dot" are skipped entirely while a report is open, including the
            ' progress step; otherwise every entry is handled.
            If (UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".DOT" And m_In_RapportOpen) = False Then

                If Directory.Exists(DownloadSubFiles) Then

                    dir = New DirectoryInfo(DownloadSubFiles)
                    dir.Attributes = FileAttributes.Normal

                    If Directory.Exists(WelriviaRootDir & System.IO.Path.GetFileName(DownloadSubFiles)) Then
                        dir = New DirectoryInfo(WelriviaRootDir & System.IO.Path.GetFileName(DownloadSubFiles))
                        dir.Attributes = FileAttributes.Normal
                    End If

                    ' And binds tighter than Or, so this reads (path ends in DATA and name starts
                    ' with ADVIEZEN and ends in .MDB) or name ends in .MD_. A folder matching it
                    ' is copied into the advice folder and, when its drive and folder exist, into
                    ' the second advice folder. Errors for the second folder are ignored.
                    If UCase(Strings.Right(DownloadSubFiles, 4)) = "DATA" And _
                        UCase(Strings.Left(System.IO.Path.GetFileName(DownloadSubFiles), 8)) = "ADVIEZEN" And _
                        UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MDB" Or _
                        UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MD_" Then
                        CopyDirectory(DownloadSubFiles, m_Om_AdviezenDatabasePath, True)
                        Try
                            If Not m_Om_AdviezenDatabasePath_2 = "" Then
                                Dim rootPath As String = System.IO.Path.GetPathRoot(m_Om_AdviezenDatabasePath_2)
                                If IO.Directory.Exists(rootPath) Then
                                    If Directory.Exists(m_Om_AdviezenDatabasePath_2) Then
                                        CopyDirectory(DownloadSubFiles, m_Om_AdviezenDatabasePath_2, True)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    ElseIf UCase(Strings.Right(DownloadSubFiles, 4)) = "DATA" And _
                        UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MDB" Or _
                        UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MD_" Then
                        ' Other folders ending in DATA with a .MDB name, or any .MD_ name, go to
                        ' the general database folder; other folders are mirrored by name under
                        ' the target.
                        CopyDirectory(DownloadSubFiles, m_Om_DatabasePath, True)
                    Else
                        CopyDirectory(DownloadSubFiles, WelriviaRootDir & System.IO.Path.GetFileName(DownloadSubFiles), True)
                    End If

                Else

                    ' An entry with this name is neither copied nor collected for registration.
                    If UCase(System.IO.Path.GetFileName(DownloadSubFiles)) <> "WELDARIO.EXE" Then
                        dir = New DirectoryInfo(System.IO.Path.GetDirectoryName(DownloadSubFiles))
                        ' Path the file gets under the target folder. It is also what gets
                        ' collected for registration, even when the file itself goes to a database
                        ' folder.
                        ReferentieBestand = WelriviaRootDir & System.IO.Path.GetFileName(DownloadSubFiles)

                        ' Both copies are set to Normal so File.Copy can overwrite a read-only
                        ' target.
                        If System.IO.File.Exists(ReferentieBestand) Then
                            System.IO.File.SetAttributes(DownloadSubFiles, FileAttributes.Normal)
                            System.IO.File.SetAttributes(ReferentieBestand, FileAttributes.Normal)
                        End If

                        If Not m_In_RegisterAll Then
                            ' Files are routed by their parent folder. For example,
                            ' "C:\W\download\data\Adviezen.md_" is copied into the advice folder
                            ' and, if it exists, the second advice folder. Because Or binds
                            ' loosest, any .md_ file takes this branch, whatever folder it is in.
                            If UCase(Strings.Right(System.IO.Path.GetDirectoryName(DownloadSubFiles), 4)) = "DATA" And _
                                UCase(Strings.Left(System.IO.Path.GetFileName(DownloadSubFiles), 8)) = "ADVIEZEN" And _
                                UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MDB" Or _
                                UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MD_" Then
                                System.IO.File.Copy(DownloadSubFiles, m_Om_AdviezenDatabasePath & "\" & System.IO.Path.GetFileName(DownloadSubFiles), True)
                                If Not m_Om_AdviezenDatabasePath_2 = "" Then
                                    Dim rootPath As String = System.IO.Path.GetPathRoot(m_Om_AdviezenDatabasePath_2)
                                    If IO.Directory.Exists(rootPath) Then
                                        If Directory.Exists(m_Om_AdviezenDatabasePath_2) Then
                                            System.IO.File.Copy(DownloadSubFiles, m_Om_AdviezenDatabasePath_2 & "\" & System.IO.Path.GetFileName(DownloadSubFiles), True)
                                        End If
                                    End If
                                End If
                            ElseIf UCase(Strings.Right(System.IO.Path.GetDirectoryName(DownloadSubFiles), 4)) = "DATA" And _
                                    UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MDB" Or _
                                    UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MD_" Then

                                ' For example, "C:\W\download\data\Tabellen.mdb" goes to
                                ' m_Om_DatabasePath & "\Tabellen.mdb"; every other file is copied
                                ' to the mirrored target path.
                                System.IO.File.Copy(DownloadSubFiles, m_Om_DatabasePath & "\" & System.IO.Path.GetFileName(DownloadSubFiles), True)
                            Else
                                System.IO.File.Copy(DownloadSubFiles, WelriviaRootDir & System.IO.Path.GetFileName(DownloadSubFiles), True)
                            End If
                        End If

                        ' Only these three extensions are collected; ActionsAfterCopy decides
                        ' later how, or whether, each one is registered.
                        If System.IO.Path.GetExtension(ReferentieBestand).ToLower = ".dll" Or _
                            System.IO.Path.GetExtension(ReferentieBestand).ToLower = ".ocx" Or _
                            System.IO.Path.GetExtension(ReferentieBestand).ToLower = ".exe" Then

                            m_TeRegistrerenBestandenCollection.Add(ReferentieBestand)
                        End If
                    End If
                End If

                ' Progress and labels update only while copying. For example, value 5 of maximum
                ' 20 shows "25%". The label shows the same routing rule as the copy above.
                If Not m_In_RegisterAll Then
                    lblStatus.Text = "Bezig met kopiëren van bestanden..."

                    lblVan.Text = "Van: " & System.IO.Path.GetDirectoryName(DownloadSubFiles)
                    If UCase(Strings.Right(System.IO.Path.GetDirectoryName(DownloadSubFiles), 4)) = "DATA" And _
                                UCase(Strings.Left(System.IO.Path.GetFileName(DownloadSubFiles), 8)) = "ADVIEZEN" And _
                                UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MDB" Or _
                                UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MD_" Then
                        lblNaar.Text = "Naar: " & m_Om_AdviezenDatabasePath
                    Else
                        If UCase(Strings.Right(System.IO.Path.GetDirectoryName(DownloadSubFiles), 4)) = "DATA" And _
                            UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MDB" Or _
                            UCase(Strings.Right(System.IO.Path.GetFileName(DownloadSubFiles), 4)) = ".MD_" Then
                            lblNaar.Text = "Naar: " & m_Om_DatabasePath
                        Else
                            lblNaar.Text = "Naar: " & WelriviaRootDir
                        End If
                    End If
                    ' The value is checked against the maximum first, because a value above the
                    ' maximum would throw.
                    If pbarVoortgang.Value < pbarVoortgang.Maximum Then
                        pbarVoortgang.Value = pbarVoortgang.Value + 1
                        lblAantal.Text = CStr(Math.Round(pbarVoortgang.Value * 100 / pbarVoortgang.Maximum + 0)) & "%"
                    End If

                End If
            End If

            ' Processes pending window messages after each entry so the form repaints during the
            ' long recursive walk.
            Application.DoEvents()
            Me.Refresh()
        Next
        Return True

    End Function

#End Region

#Region " Procedura Get_AantalDirectories "

    ''' <summary>
    ''' Counts every nested subfolder, not the root itself. A missing folder makes GetDirectories
    ''' throw instead of returning zero.
    ''' </summary>
    Private Function Get_AantalDirectories(ByVal rootDir As String) As Integer
        Dim i As Collections.ObjectModel.ReadOnlyCollection(Of String)

        i = My.Computer.FileSystem.GetDirectories(rootDir, _
                                        FileIO.SearchOption.SearchAllSubDirectories)

        Return i.Count
    End Function

#End Region

#Region " Procedure Get_AantalFiles "
    ''' <summary>
    ''' Returns 0 for a missing folder. With In_DotBestanden it counts only "*.dot" files, which
    ''' Load uses to detect report templates in the download.
    ''' </summary>
    Private Function Get_AantalFiles(ByVal rootDir As String, Optional ByVal searchtype As FileIO.SearchOption = FileIO.SearchOption.SearchAllSubDirectories, Optional ByVal In_DotBestanden As Boolean = False) As Integer
        Dim o_Files As Collections.ObjectModel.ReadOnlyCollection(Of String)

        If My.Computer.FileSystem.DirectoryExists(rootDir) Then
            If In_DotBestanden Then
                o_Files = My.Computer.FileSystem.GetFiles(rootDir, searchtype, "*.dot")
            Else
                o_Files = My.Computer.FileSystem.GetFiles(rootDir, searchtype)
            End If
            Return o_Files.Count
        Else
            Return 0
        End If
    End Function
#End Region

#Region " Function: UnRegisterFile "

    ''' <summary>
    ''' Starts regsvr32 to unregister silently and returns at once without waiting, so the result is
    ''' True whatever regsvr32 does.
    ''' </summary>
    Public Function UnRegisterFile(ByVal Filename As String) As Boolean

        Shell("""RegSvr32"" /s /u " & """" & Filename & """", AppWinStyle.MinimizedFocus)

        Return True

    End Function

#End Region

#Region " Procedure ActionsBeforeCopy "

    ''' <summary>
    ''' Prepares the install folder before the copy: it removes components that the update replaces
    ''' or drops, and stops the Windows services whose executables are in the download. It always
    ''' returns True; a service that fails to stop throws back to Load.
    ''' </summary>
    Private Function ActionsBeforeCopy(ByVal DownloadDir As String, ByVal WelriviaRootDir As String) As Boolean
        Dim Om_Bestand As String = ""
        Dim In_IllustratePlusEXeExist As Boolean
        Dim In_FalconIPFolderExist As Boolean
        Dim I_Teller As Integer
        Dim i_Aantal As Integer

        ActionsBeforeCopy = True

        ' When the installed IP\Bin folder exists and the download brings a new
        ' IllustratePlus.exe, the whole installed BBX\FL folder is deleted and the user is asked
        ' to run the update again later.
        If Directory.Exists(WelriviaRootDir & "\Bin\BBX\FL\IP\Bin") Then
            In_IllustratePlusEXeExist = File.Exists(WelriviaRootDir & _
            "\Download\Bin\BBX\FL\IP\Bin\IllustratePlus.exe")

            If In_IllustratePlusEXeExist Then
                In_FalconIPFolderExist = Directory.Exists(WelriviaRootDir & _
                "\Bin\BBX\FL")
                If In_FalconIPFolderExist Then
                    Directory.Delete(WelriviaRootDir & _
                    "\Bin\BBX\FL", True)
                    modCopy.OutputMelding("Er is een nieuwe versie van de Falcon Rekenmodule beschikbaar." & vbNewLine & _
                                          "Uw oude versie is reeds verwijderd." & vbNewLine & _
                                          "Voer de update nogmaals uit als Briralia is opgestart.", _
                                          m_In_Silence, 5000, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If

        ' Each removal below first checks that its folder and file exist, so a missing file is
        ' skipped without error.
        If Directory.Exists(WelriviaRootDir & "\Bin\DLA") Then
            If File.Exists(WelriviaRootDir & "\Bin\DLA\AlgemeneVoorwaarden.pdf") Then
                File.Delete(WelriviaRootDir & "\Bin\DLA\AlgemeneVoorwaarden.pdf")
            End If
        End If

        'verwijderen DBVSpaarInvest uit folder \Bin\BO
        If Directory.Exists(WelriviaRootDir & "\Bin\BO") Then
            ' Fixed list of outdated component files, deleted from their bin subfolders before the
            ' new files arrive.
            Om_Bestand = WelriviaRootDir & "\Bin\BO\DBVSpaarInvest.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
        End If

        'verwijderen DBV componenten uit folder \Bin\DV
        If Directory.Exists(WelriviaRootDir & "\Bin\DV") Then
            Om_Bestand = WelriviaRootDir & "\Bin\DV\DBVSpaarInvest.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
            Om_Bestand = WelriviaRootDir & "\Bin\DV\DBVTradIs.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
        End If

        'verwijderen EOL3.dll uit folder \Bin\ER
        If Directory.Exists(WelriviaRootDir & "\Bin\ER") Then
            Om_Bestand = WelriviaRootDir & "\Bin\ER\EOL3.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
        End If

        'verwijderen DBVSpaarInvest uit folder \Bin\GM
        If Directory.Exists(WelriviaRootDir & "\Bin\GM") Then
            Om_Bestand = WelriviaRootDir & "\Bin\GM\DBVSpaarInvest.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
        End If

        'verwijderen APGEN01.dll en generali.dll uit folder \Bin\HT
        If Directory.Exists(WelriviaRootDir & "\Bin\HT") Then
            Om_Bestand = WelriviaRootDir & "\Bin\HT\APGEN01.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
            Om_Bestand = WelriviaRootDir & "\Bin\HT\Generali.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
        End If

        'Verwijderen IOASYS_INTERSOFT.dll uit Bin\PB
        If Directory.Exists(WelriviaRootDir & "\Bin\PB") Then
            Om_Bestand = WelriviaRootDir & "\Bin\PB\IOASYS_INTERSOFT.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
        End If

        'Verwijderen PalActX01.dll uit Bin\PY
        If Directory.Exists(WelriviaRootDir & "\Bin\PY") Then
            Om_Bestand = WelriviaRootDir & "\Bin\PY\PalActX01.dll"
            If File.Exists(Om_Bestand) Then
                File.Delete(Om_Bestand)
            End If
        End If

        ' GetUpperBound(0) is the last index, so a list with one service gives a single pass with
        ' index 0.
        I_Teller = 0
        i_Aantal = m_Om_WindowsServices.GetUpperBound(0)

        For I_Teller = 0 To i_Aantal
            ' A service is stopped only when the download brings a new copy of its executable, so
            ' the running one does not block File.Copy.
            Om_Bestand = DownloadDir & "\Bin\" & m_Om_WindowsServices(I_Teller)

            If File.Exists(Om_Bestand) Then
                StopWindowsService(Om_Bestand)
            End If
        Next

    End Function

#End Region
#Region " Procedure ActionsAfterCopy "

    ''' <summary>
    ''' Registers collected components, installs missing services, updates the logo setting, cleans
    ''' the download folder, starts follow-up programs and sets "DownloadComplete" to "False".
    ''' Errors are appended to the ByRef Om_Melding instead of being thrown, and the function always
    ''' returns True.
    ''' </summary>
    Private Function ActionsAfterCopy(ByVal DownloadDir As String, ByVal WelriviaRootDir As String, ByRef Om_Melding As String) As Boolean
        Dim In_Success As Boolean = True
        Dim FileName As String
        Dim RegisterResult As Integer
        Dim REntry As Integer = 0
        Dim Om_DirName As String = ""
        Dim Om_FileName As String = ""
        Dim Om_Mij_Klacode As String = ""
        Dim In_DotNetFile As Boolean = False
        Dim Om_Mij_Naam As String = ""
        Dim Om_Melding_Extra As String = ""
        Dim obj_RentesRS As Object
        Dim fv_Info As FileVersionInfo

        ' ---- Registreren van gedownloade bestanden ----

        If m_TeRegistrerenBestandenCollection.Count >= 1 Then

            ' The registration step runs only when CopyDirectory collected at least one .dll, .ocx
            ' or .exe.
            If m_In_RegisterAll Then
                lblStatus.Text = "Bezig met registreren van bestanden..."
                LogEvent(EventLogEntryType.Information, "Bezig met registreren van alle bestanden. Aantal = " & m_TeRegistrerenBestandenCollection.Count, LOGCODE_BEZIGREGISTRERENALLEBESTANDEN)
            Else
                lblStatus.Text = "Bezig met registreren van gedownloade bestanden..."
                LogEvent(EventLogEntryType.Information, "Bezig met registreren van gedownloade bestanden. Aantal = " & m_TeRegistrerenBestandenCollection.Count, LOGCODE_BEZIGREGISTRERENDOWNLOADS)
            End If

            lblAantal.Text = ""
            lblNaar.Text = ""
            lblVan.Text = ""
            lblAantal.Text = ""

            ' The bar is reused with one step per collected file.
            pbarVoortgang.Value = 0
            Dim an_Registers As Long = 0
            pbarVoortgang.Maximum = m_TeRegistrerenBestandenCollection.Count

            For Each FileName In m_TeRegistrerenBestandenCollection

                ' Paths are lower-cased so the list and exclusion comparisons below match
                ' regardless of how the files are named on disk.
                FileName = FileName.ToLower
                Dim Om_FileNameCheck = Path.GetFileName(FileName).ToLower
                Dim In_Welrivia As Boolean
                Dim In_WindowsService As Boolean = modCopy.In_Array(Om_FileNameCheck, m_Om_WindowsServices)

                ' In_Welrivia starts as the opposite of In_WindowsService, so every file that is
                ' not a listed service is already marked for registration; the later checks change
                ' the flag only for service files.
                In_Welrivia = Not In_WindowsService
                If Not In_Welrivia Then
                    In_Welrivia = (Om_FileNameCheck.Contains("welrivia")) And (m_BriraliaFilesToRegister.Contains(FileName))
                End If
                If Not In_Welrivia Then
                    In_Welrivia = Path.GetFileName(FileName).ToLower.Contains("briralia") And (m_BriraliaFilesToRegister.Contains(FileName))
                End If

                If Not In_Welrivia Then
                    In_Welrivia = (In_BriraliaRootFolder(WelriviaRootDir, FileName) And (m_BriraliaFilesToRegisterWithoutPrefix.Contains(FileName)))
                End If

                If Not In_Welrivia Then
                    In_Welrivia = (Not Path.GetFileName(FileName).ToLower.Contains("welrivia"))
                End If

                ' Every collected file is logged under event id 8109 before it is handled.
                LogEvent(EventLogEntryType.Information, "Bestand: " & Om_FileNameCheck, 8109)

                ' A service is installed only outside debug mode and only when no service with the
                ' executable's name exists. An existing service is left stopped from
                ' ActionsBeforeCopy and is not started here.
                If In_WindowsService Then
                    If Not m_In_DebugActive Then
                        If GetWindowsService(Om_FileNameCheck.Replace(".exe", "")) Is Nothing Then
                            InstallWindowsService(FileName)
                        End If
                    End If
                ElseIf In_Welrivia Then
                    ' The folder is made relative to bin, with backslashes, for the exclusion lists. For
                    ' example, "c:\welrivia\bin\bbx\er\eol3.dll" with root "C:\Welrivia" gives "bbx\er\"
                    ' and the key "bbx\er\eol3.dll"; "c:\welrivia\bin\acfpdf.dll" gives "" and "acfpdf.dll".
                    Dim om_BestandDir As String = Replace(Path.GetDirectoryName(FileName) & "\", "/", "\")
                    om_BestandDir = Replace(om_BestandDir, Replace(LCase(WelriviaRootDir & "\bin\"), "/", "\"), "")

                    ' A file is skipped when its relative path is in m_Om_DontRegisterFiles, or
                    ' its relative folder is in m_Om_DontRegisterFolders.
                    If Not In_Array(LCase(om_BestandDir & Path.GetFileName(FileName)), m_Om_DontRegisterFiles) _
                        And Not In_Array(om_BestandDir.TrimEnd("\"c), m_Om_DontRegisterFolders) Then

                        lblVan.Text = "Bestand: " & Path.GetFileName(FileName)
                        Me.Refresh()
                        Try
                            In_DotNetFile = False
                            ' Assemblies are detected from their version info: CompanyName equal
                            ' to the fixed value in the code (case-insensitive) and ProductName
                            ' ending in ".NET" sends the file to RegAsm, everything else to
                            ' regsvr32. Files without either field go to regsvr32.
                            fv_Info = FileVersionInfo.GetVersionInfo(FileName)
                            If Not (fv_Info.CompanyName Is Nothing) And Not (fv_Info.ProductName Is Nothing) Then
                                In_DotNetFile = UCase(fv_Info.CompanyName) = UCase("Cyrilia") And UCase(Strings.Right(fv_Info.ProductName, 4)) = UCase(".NET")
                            End If

                            ' RegisterResult is assigned only when the process exits in time, so
                            ' after a timeout it keeps the previous file's value.
                            RegisterFile(FileName, In_DotNetFile, RegisterResult)

                            ' Both 0 and 9999 take the Else branch and are counted. RegisterFile
                            ' has already logged the exception that produced 9999.
                            If (RegisterResult <> 0) And (RegisterResult <> 9999) Then
                                LogEvent(EventLogEntryType.Warning, "Fout bij registeren van component: " & System.IO.Path.GetFileName(FileName) & _
                                         "." & vbNewLine & "Het resultaat van de registratie was: " & RegisterResult & ".", LOGCODE_FOUTREGISTRERENCOMPONENT)
                            Else ' Registratie geslaagd. Tel aantal geregistreerde bestanden op
                                an_Registers = an_Registers + 1
                            End If
                        Catch exp As Exception
                            ' Err.Description carries the caught exception's message; Om_Melding
                            ' grows with each failure and is logged as a warning by Load.
                            Om_Melding = Om_Melding & "Fout tijdens installeren van " & FileName & ": " & Err.Description
                            LogEvent(EventLogEntryType.Warning, "Tijdens het registeren van component " & System.IO.Path.GetFileName(FileName) & " is een uitzondering opgetreden." & _
                                      vbNewLine & vbNewLine & "Details:" & vbNewLine & _
                                      exp.ToString, LOGCODE_EXCEPTIONREGISTRERENCOMPONENT)
                        End Try
                    End If

                Else
                    LogEvent(EventLogEntryType.Information, "Niet geregistreerd bestand: " & FileName, LOGCODE_NIETGEREGISTREERDBESTAND)
                End If

                ' One step per collected file, whether it was registered, installed or skipped.
                If pbarVoortgang.Value < pbarVoortgang.Maximum Then
                    pbarVoortgang.Value = pbarVoortgang.Value + 1
                    lblAantal.Text = CStr(Math.Round(pbarVoortgang.Value * 100 / pbarVoortgang.Maximum)) & "%"
                End If

                Me.Refresh()

            Next

            LogEvent(EventLogEntryType.Information, "Het registreren van bestanden is voltooid. Aantal geregistreerd: " & an_Registers.ToString, LOGCODE_BESTANDENREGISTRERENVOLTOOID)
        End If

        ' ---- Verwerken gedownloade rentes ----

        If m_RB_Rentes.Count > 0 And False Then

            Dim DB As New OleDb.OleDbConnection

            Try
                DB.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                    "Data Source=" & m_Om_DatabasePath & "\Tabellen.mdb;Jet OLEDB:Database Password=" & DB_DATBASEPW & ""
                DB.Open()
            Catch exp As Exception
                Om_Melding = Om_Melding & "Fout tijdens openen van Tabellen.mdb: " & Err.Description
            End Try

            pbarVoortgang.Value = 0
            pbarVoortgang.Maximum = m_RB_Rentes.Count
            lblStatus.Text = "Bezig met verwerken van rentes..."

            LogEvent(EventLogEntryType.Information, "Bezig met verwerken van rentes.", LOGCODE_BEZIGVERWERKENRENTES)

            lblAantal.Text = "0%"
            lblNaar.Text = ""
            lblVan.Text = "Maatschappij: "

            For Each obj_RentesRS In m_RB_Rentes
                Application.DoEvents()

                REntry = InStrRev(CStr(obj_RentesRS), "\", Len(obj_RentesRS), CompareMethod.Binary)

                If REntry > 0 Then
                    Om_FileName = Strings.Right(obj_RentesRS, Len(obj_RentesRS) - REntry)
                End If

                REntry = InStrRev(Om_FileName, "_", Len(Om_FileName), CompareMethod.Binary)
                Om_Mij_Klacode = Strings.Right(Om_FileName, Len(Om_FileName) - REntry)
                Om_Mij_Klacode = Strings.Left(Om_Mij_Klacode, Len(Om_Mij_Klacode) - 4)
                Try
                    Dim Om_SQL As String = "SELECT * FROM Tbl_Mij_Info WHERE Cd_Mij = ?"
                    Dim CMD As New OleDbCommand(Om_SQL, DB)
                    CMD.Parameters.AddWithValue("@Cd_Mij", Om_Mij_Klacode)
                    Dim RS As OleDbDataReader
                    RS = CMD.ExecuteReader
                    Do While RS.Read
                        Om_Mij_Naam = RS("Om_Naam")
                        lblVan.Text = "Maatschappij: " & Om_Mij_Naam
                        Me.Refresh()
                    Loop
                Catch exp As Exception
                    Om_Melding = Om_Melding & "Fout tijdens ophalen van maatschappijnaam " & Om_Mij_Klacode & ": " & Err.Description
                End Try
                Try
                    Try
                        Dim Om_Melding_ri As String = ""

                        Dim objRenteInserter As New RenteInserter
                        objRenteInserter.EnableLogging = m_In_LogRenteInserter
                        objRenteInserter.LogLevel = m_Cd_LogLevel

                        If Not objRenteInserter.InsertRenteXml(obj_RentesRS, m_Om_DatabasePath, Om_Melding_ri) Then
                            Om_Melding = Om_Melding & "Fout tijdens verwerken van rente " & Om_Mij_Klacode & ": " & Om_Melding_ri
                        End If

                        objRenteInserter = Nothing
                    Catch exp As Exception
                        Om_Melding = Om_Melding & "Fout in aanroep RenteInserter tijdens verwerken van rente " & Om_Mij_Klacode
                    End Try
                Catch exp As Exception
                    Om_Melding = Om_Melding & "Fout tijdens verwerken van rente " & Om_Mij_Klacode
                    LogEvent(EventLogEntryType.Warning, "Tijdens het van rente " & Om_Mij_Klacode & " is een uitzondering opgetreden." & _
                              vbNewLine & vbNewLine & "Details:" & vbNewLine & _
                              exp.ToString, LOGCODE_EXCEPTIONVERWERKENRENTE)
                End Try
                If pbarVoortgang.Value < pbarVoortgang.Maximum Then
                    pbarVoortgang.Value = pbarVoortgang.Value + 1
                    lblAantal.Text = CStr(Math.Round(pbarVoortgang.Value * 100 / pbarVoortgang.Maximum)) & "%"
                End If
                Me.Refresh()
            Next
            DB.Close()
            DB = Nothing

            LogEvent(EventLogEntryType.Information, "Het verwerken van rentes is voltooid.", LOGCODE_RENTESVERWERKENVOLTOOID)
        End If

        If Not m_In_RegisterAll Then
            ' The logo setting in the advice database is refreshed only after a real copy, not in
            ' register-all mode.
            CheckLogoFile()

            ' ---- Verwijderen directories uit kopieermap
            If Directory.Exists(DownloadDir & "bin\") Then
                ' With a report open, Delete_Files removes the download bin folder except folders
                ' holding .dot files; otherwise the whole folder is deleted. Failures are recorded
                ' in Om_Melding and the run goes on.
                Try
                    If m_In_RapportOpen Then
                        Delete_Files(DownloadDir & "bin\")
                    Else
                        Directory.Delete(DownloadDir & "bin\", True)
                    End If
                Catch exp As Exception
                    Om_Melding = Om_Melding & "Fout tijdens verwijderen van map 'Download\Bin': " & Err.Description
                End Try
            End If

            ' The download data folder is always removed after a copy; its files were already
            ' routed to the database folders.
            If Directory.Exists(DownloadDir & "data\") Then
                Try
                    Directory.Delete(DownloadDir & "data\", True)
                Catch exp As Exception
                    Om_Melding = Om_Melding & "Fout tijdens verwijderen van map 'Download\Data': " & Err.Description
                End Try
            End If
        End If

        ' Shell returns at once, so the main application starts while this form is still closing.
        If m_In_StartWelrivia Then
            Shell("""" & m_Om_ExecutablePath & "\Welriviamain.exe""", AppWinStyle.MinimizedFocus)
        End If

        ' "-h" starts VelneVan.exe with "-s" when silent and "-a" otherwise. Because the arguments
        ' apply in order, silence here depends on whether "-s" came after "-h".
        If m_In_VelneVan Then
            If m_In_Silence Then
                Shell("""" & m_Om_ExecutablePath & "\VelneVan.exe"" -s", AppWinStyle.MinimizedFocus)
            Else
                Shell("""" & m_Om_ExecutablePath & "\VelneVan.exe"" -a", AppWinStyle.MinimizedFocus)
            End If
        End If

        ' "False" marks a finished install; the abort paths in Load and cmdClose_Click write
        ' "True" instead.
        Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DownloadComplete", "False")

        Return In_Success
    End Function

#End Region

#Region " Functie: In_BriraliaRootFolder "
    ''' <summary>
    ''' True when the file sits directly in the root's bin folder. For example, root "C:\Welrivia"
    ''' and "c:\welrivia\bin\x.dll" leave "" and give True, while "c:\welrivia\bin\bbx\x.dll" leaves
    ''' "\bbx" and gives False. Replace removes every occurrence, not just the leading one.
    ''' </summary>
    Private Function In_BriraliaRootFolder(ByVal BriraliaRootFolder As String, _
                                            ByVal Filename As String) As Boolean
        Dim Bestand As String = Replace(Filename, "\" & Path.GetFileName(Filename), "")
        Bestand = Replace(LCase(Bestand), LCase(BriraliaRootFolder & "\bin"), "")

        Return (Bestand = "")
    End Function
#End Region
#Region " Procedure MakeDir "

    ''' <summary>
    ''' Creates each missing ancestor in turn, starting after the first part. For example, "C:\a\b"
    ''' creates "C:\a" and then "C:\a\b". Empty parts from doubled separators are skipped, and a
    ''' path without a separator does nothing.
    ''' </summary>
    Private Sub MakeDir(ByVal DirName As String)
        Dim Parts() As String
        Dim RN1 As Integer = 0


        Parts = Split(Replace(DirName, "/", "\"), "\")
        If UBound(Parts) >= 1 Then
            DirName = Parts(0)
            For RN1 = 1 To UBound(Parts)
                If Parts(RN1) <> "" Then
                    DirName = DirName & "\" & Parts(RN1)
                    If Dir(DirName, FileAttribute.Directory) = "" Then
                        MkDir(DirName)
                    End If
                End If
            Next
        End If

    End Sub

#End Region

#Region "  handlers: cmdClose_Click "

    ''' <summary>
    ''' The button text decides the action: "&amp;Afbreken" means a run is in progress, and any
    ''' other text simply closes and ends the process. In silent mode the abort is only logged and
    ''' the form stays open.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                Handles cmdClose.Click

        If Me.cmdClose.Text = "&Afbreken" Then

            If m_In_Silence Then
                OutputMelding("Briralia Copytool afgebroken.", True, 6000, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Cancelling a registration closes the program without setting "DownloadComplete".
                If m_In_RegisterAll Then
                    If MessageBox.Show("Wilt u de registratie van componenten afbreken?" & vbNewLine & _
                                        "Indien u voor 'Ja' kiest zal de registratie onderbroken worden." & vbNewLine & _
                                        "Indien u voor 'Nee' kiest zal de registratie verder gaan.", _
                                        "Registratie afbreken?", MessageBoxButtons.YesNo, _
                                        MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                        Me.Close()
                        End
                    End If
                Else
                    If MessageBox.Show("Wilt u de installatie afbreken?" & vbNewLine & _
                                       "Indien u voor Ja kiest zal de vorige versie van Briralia worden teruggezet." & vbNewLine & _
                                       "Indien u voor Nee kiest zal de installatie van updates verder gaan.", _
                                       "Installatie afbreken?", MessageBoxButtons.YesNo, _
                                       MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

                        ' Cancelling an install sets the abort flag and "DownloadComplete" =
                        ' "True", the same markers Load writes when it aborts, and then ends the
                        ' process.
                        m_In_Afbreken = True
                        Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DownloadComplete", "True")
                        Me.Close()
                        End
                    End If

                End If
            End If

        Else
            Me.Close()
            End
        End If

    End Sub

#End Region

#Region " Procedure: CheckLogoFile "

    ''' <summary>
    ''' Stores the name of the first normal file in the Logo folder in the Instellingen table of
    ''' Adviezen.mdb. Dir returns only the file name, not its path, and "" for an empty folder, in
    ''' which case nothing is written. The UPDATE has no WHERE clause, so it sets the column in
    ''' every row. Errors are reported in silent form whatever the run mode.
    ''' </summary>
    Private Sub CheckLogoFile()
        Dim Dbo As OleDbConnection

        Try

            Dbo = New OleDbConnection
            Dbo.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_Om_AdviezenDatabasePath & "\Adviezen.mdb;Jet OLEDB:Database Password=" & DB_DATBASEPW & ""
            Dbo.Open()

            Dim Om_ExePath As String = m_Om_ExecutablePath
            Dim Om_LogoPath As String

            Om_LogoPath = Dir(Om_ExePath & "\Logo\", FileAttribute.Normal)

            If Not Om_LogoPath = "" Then

                Dim Om_SQL As String
                Dim Rs As OleDbDataReader

                Om_SQL = "UPDATE Instellingen SET [Om_LogoFileLocation] = ?;"
                With New OleDbCommand(Om_SQL, Dbo)
                    .Parameters.AddWithValue("@Om_LogoFileLocation", Om_LogoPath)
                    Rs = .ExecuteReader
                    .Connection.Close()
                End With

            End If

        Catch exp As Exception
            OutputMelding("Fout in procedure CheckLogoFile. Reden: " & exp.Message, True, 7000, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Dbo = Nothing
        End Try

    End Sub

#End Region

#Region " Procedure: Check_AdviezenDatabaseIsLocked "

    ''' <summary>
    ''' Reports a lock only when the download brings a new data\adviezen.md_ and the active advice
    ''' folder holds Adviezen.ldb that cannot be opened exclusively. A missing lock file, or no new
    ''' database, gives False.
    ''' </summary>
    Private Function Check_AdviezenDatabaseIsLocked() As Boolean
        Dim Om_AdviezenLockFilePath As String = m_Om_AdviezenDatabasePathActive & "\Adviezen.ldb"
        Dim In_HasLocks As Boolean = False
        Dim Om_DownloadMap As String

        ' Same root rule as in Load: the executable folder minus its last four characters, plus
        ' "\download\".
        Om_DownloadMap = Strings.Left(m_Om_ExecutablePath, Len(m_Om_ExecutablePath) - 4) & "\download\"

        ' Kijken of download-set een nieuwe versie van adviezen.mdb bevat
        If File.Exists(Om_DownloadMap & "\data\adviezen.md_") Then

            ' Opening with FileShare.None fails while another process holds the lock file, and
            ' that failure is what marks the database as locked.
            If File.Exists(Om_AdviezenLockFilePath) Then
                Try
                    Using Filestream As FileStream = New FileStream(Om_AdviezenLockFilePath, _
                                                      IO.FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                    End Using
                Catch
                    In_HasLocks = True
                End Try
            End If

            Return In_HasLocks

        Else
            Return False

        End If


    End Function

#End Region

#Region " Procedure: Check_OpenRapport "

    ''' <summary>
    ''' Tests a fixed list of report templates under the bin folder and returns True if any existing
    ''' one cannot be opened exclusively. Missing templates are skipped, and any exception makes the
    ''' function return True, treating the reports as open.
    ''' </summary>
    Private Function Check_OpenRapport(ByVal Om_WelriviaRootPath As String) As Boolean
        Dim rapporten() As String = {Om_WelriviaRootPath & "\bin\XX\WelriviaInventarisatie.dot", _
                                     Om_WelriviaRootPath & "\bin\XX\WelriviaWFTGespreksverslag.dot", _
                                     Om_WelriviaRootPath & "\bin\XX\AanvraagformulierKoopsubsidie.dot", _
                                     Om_WelriviaRootPath & "\bin\ML\OpdrachtTotDienstverleningNationaleNotaris.dot", _
                                     Om_WelriviaRootPath & "\bin\NBG\FinancieelPlan.dot", _
                                     Om_WelriviaRootPath & "\bin\HPD\FinancieelPlan.dot", _
                                     Om_WelriviaRootPath & "\bin\HPD\WelriviaHPDRapport.dot", _
                                     Om_WelriviaRootPath & "\bin\XX\FinancieelPlan.dot"}
        Dim In_RapportOpen As Boolean = False
        Dim rapport As String
        Dim eigenschappen As FileAttributes

        Try
            For Each rapport In rapporten
                If File.Exists(rapport) Then
                    eigenschappen = File.GetAttributes(rapport)
                    ' The read-only flag is removed first, because an exclusive read-write open of
                    ' a read-only file would fail and look like a template in use.
                    If (eigenschappen And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        eigenschappen = RemoveAttribute(eigenschappen, FileAttributes.ReadOnly)
                        File.SetAttributes(rapport, eigenschappen)
                    End If
                    In_RapportOpen = In_RapportOpen Or CheckFileOpen(rapport)
                End If
            Next
            Check_OpenRapport = In_RapportOpen
        Catch exp As Exception
            Check_OpenRapport = True
        End Try

    End Function

#End Region

#Region " Function: CheckFileOpen "

    ''' <summary>
    ''' Opens the file for binary read-write with LockReadWrite and closes it again. Any failure,
    ''' such as another process holding the file, returns True.
    ''' </summary>
    Private Function CheckFileOpen(ByVal om_bestand As String) As Boolean

        Try
            Dim filenummer As Integer = FreeFile()
            FileOpen(filenummer, om_bestand, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
            FileClose(filenummer)
            CheckFileOpen = False
        Catch exp As Exception
            CheckFileOpen = True
        End Try

    End Function

#End Region

#Region " Procedure: RegisterFile "

    ''' <summary>
    ''' Registers one component and returns the tool's exit code through cd_Result. The attribute
    ''' demands write access to HKEY_CLASSES_ROOT before the method runs.
    ''' </summary>
    <System.Security.Permissions.RegistryPermissionAttribute( _
    System.Security.Permissions.SecurityAction.Demand, _
    Write:="HKEY_CLASSES_ROOT")> _
    Public Sub RegisterFile(ByVal Filename As String, _
                               ByVal In_DotNet As Boolean, _
                               ByRef cd_Result As Integer)


        Try
            Dim theProcess As New System.Diagnostics.Process

            ' Assemblies go through RegAsm with a type library and codebase entries; other files
            ' go through regsvr32 in silent mode.
            If In_DotNet Then
                theProcess.StartInfo.FileName = m_RegAsmPath
                theProcess.StartInfo.Arguments = """" & Filename & """ /tlb /codebase /silent"
            Else
                theProcess.StartInfo.FileName = "Regsvr32.exe"
                theProcess.StartInfo.Arguments = "/s " & """" & Filename & """"
            End If

            theProcess.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
            theProcess.Start()
            ' Waits at most five seconds. If the process is still running, its exit code is not
            ' read and cd_Result keeps its value from the caller.
            theProcess.WaitForExit(5000)
            If theProcess.HasExited Then cd_Result = theProcess.ExitCode
            ' For regsvr32, exit code 4 is treated as success, so ActionsAfterCopy counts it as
            ' registered.
            If Not In_DotNet And cd_Result = 4 Then cd_Result = 0


        Catch exp As Exception
            ' 9999 tells ActionsAfterCopy that the failure is already logged here, under event id
            ' 9992.
            cd_Result = 9999

            LogEvent(EventLogEntryType.Warning, "Fout bij registeren van component: " & Filename & _
                                                "." & vbNewLine & "Foutmelding: " & exp.Message, 9992)
        End Try

    End Sub

#End Region

#Region " Procedure: InstallWindowsService "

    ''' <summary>
    ''' Installs a service executable with InstallUtil from the v4.0.30319 folder next to the
    ''' running runtime. It waits up to 30 seconds and logs success only for exit code 0 within that
    ''' time; failures are logged, not thrown.
    ''' </summary>
    Public Sub InstallWindowsService(ByVal Filename As String)
        Dim Location As String = Path.GetFileName(Filename)
        Dim Result As Boolean

        Try
            lblVan.Text = "Bestand: " & Location
            Me.Refresh()

            Dim NetFrameWorkVers20InstallUtilLoc As String = _
            System.IO.Directory.GetParent(Me.m_Om_NetFrameworkRuntimeDir).Parent.FullName.ToString & "\v4.0.30319"

            Dim Om_Melding As String = "Bezig met installeren van Windows Service: " & Location & _
                                                vbNewLine & _
                                                "InstallUtil map: " & NetFrameWorkVers20InstallUtilLoc

            LogEvent(EventLogEntryType.Information, Om_Melding, 8109)

            Dim theProcess As New System.Diagnostics.Process
            theProcess.StartInfo.FileName = NetFrameWorkVers20InstallUtilLoc & "\InstallUtil.exe"
            theProcess.StartInfo.Arguments = """" & Filename & """"
            theProcess.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
            ' The "runas" verb needs UseShellExecute; it asks Windows to run InstallUtil elevated,
            ' which may show a consent prompt.
            theProcess.StartInfo.UseShellExecute = True
            theProcess.StartInfo.Verb = "runas"
            theProcess.Start()
            theProcess.WaitForExit(30000)

            If theProcess.HasExited Then
                Result = (theProcess.ExitCode = 0)
            End If

            If Not Result Then
                LogEvent(EventLogEntryType.Warning, "Installeren van Windows Service mislukt: " & Location & ".", LOGCODE_FOUTINSTALLERENWINDOWSSERVICE)
            Else
                LogEvent(EventLogEntryType.Information, "Installeren van Windows Service voltooid: " & Location & ".", LOGCODE_INSTALLERENWINDOWSSERVICEVOLTOOID)
            End If

        Catch ex As Exception
            LogEvent(EventLogEntryType.Warning, "Fout bij installeren van Windows Service: " & Location & "." & vbNewLine & "Foutmelding: " & ex.Message, LOGCODE_EXCEPTIONINSTALLERENWINDOWSSERVICE)

        End Try
    End Sub

#End Region

#Region " Procedure: StopWindowsService "

    ''' <summary>
    ''' Stops the service named after the executable without ".exe" and waits until it reports
    ''' Stopped; WaitForStatus without a timeout blocks until then. A missing service is ignored,
    ''' and errors are rethrown to ActionsBeforeCopy and from there to Load.
    ''' </summary>
    Public Sub StopWindowsService(ByVal FilePath As String)
        Try
            Dim serviceName As Object = Path.GetFileName(FilePath)
            ' serviceName is declared as Object, so Replace is resolved at run time; it removes
            ' every ".exe" in the name, not only the extension.
            Dim serviceController As ServiceProcess.ServiceController = GetWindowsService(serviceName.Replace(".exe", ""))

            If Not serviceController Is Nothing Then
                If serviceController.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
                    serviceController.Stop()
                    serviceController.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped)
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region " Procedure: GetWindowsService "

    ''' <summary>
    ''' Looks through all installed services for one whose name matches. It returns Nothing when
    ''' none matches or when listing the services fails.
    ''' </summary>
    Private Function GetWindowsService(ByVal serviceName As String) As ServiceProcess.ServiceController
        Try
            Dim service As ServiceProcess.ServiceController = Nothing

            Dim services() As ServiceProcess.ServiceController = ServiceProcess.ServiceController.GetServices

            For Each currentService As ServiceProcess.ServiceController In services
                ' The service name is matched case-insensitively against the executable name
                ' without ".exe". For example, "briraliahdnservice.exe" must be installed as
                ' service "briraliahdnservice".
                If currentService.ServiceName.ToLower = serviceName.ToLower Then
                    service = currentService
                    Exit For
                End If
            Next

            Return service
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " Procedure: setFileAttr "

    ''' <summary>
    ''' Walks the download tree and clears the attributes of the matching installed files and
    ''' folders so the copy can overwrite them. It adds one progress step per folder visited.
    ''' </summary>
    Public Sub setFileAttr(ByVal welriviaRootDir As String)
        Dim subFilesSource() As String
        Dim subFileSource As String = ""
        Dim subFileTarget As String = ""
        Dim targetDir As System.IO.DirectoryInfo

        subFilesSource = System.IO.Directory.GetFileSystemEntries(welriviaRootDir)

        For Each subFileSource In subFilesSource

            ' The install path is derived by removing "\download" from the source path, and
            ' Replace is case-sensitive. For example, "C:\Welrivia\download\bin\x.dll" becomes
            ' "C:\Welrivia\bin\x.dll".
            subFileTarget = Replace(subFileSource, "\download", "")

            ' Lets the form process messages between entries during the recursive walk.
            Application.DoEvents()

            If Not subFileTarget = "" Then
                If Directory.Exists(subFileTarget) Then

                    targetDir = New DirectoryInfo(subFileTarget)

                    ' The walk goes into a subfolder only when the installed folder's attributes
                    ' were not already Normal, so files under a folder that is already Normal keep
                    ' their attributes.
                    If Not targetDir.Attributes = FileAttributes.Normal Then
                        targetDir.Attributes = FileAttributes.Normal

                        setFileAttr(subFileSource)
                    End If
                Else
                    If File.Exists(subFileTarget) Then
                        ' Only targets that already exist are changed; new files in the download
                        ' have nothing to clear.
                        System.IO.File.SetAttributes(subFileTarget, FileAttributes.Normal)
                    End If
                End If
            Else
                setFileAttr(subFileSource)
            End If
        Next

        If pbarVoortgang.Value < pbarVoortgang.Maximum Then
            pbarVoortgang.Value = pbarVoortgang.Value + 1
        End If

        Me.Refresh()
    End Sub

#End Region

#Region " Procedure: Copy_LocalMachine_to_CurrentUser "

    ''' <summary>
    ''' Copies the advice database settings from HKLM to the current user, but only when all four
    ''' HKCU values are missing, shown by the marker "SNA". If even one exists, nothing is copied.
    ''' An empty database name becomes "Adviezen.mdb" and an empty provider becomes "MSACC".
    ''' </summary>
    Private Sub Copy_LocalMachine_to_CurrentUser()

        Dim Om_AdviezenDatabaseMap As String = ""
        Dim Om_AdviezenDatabaseName As String = ""
        Dim Om_AdviezenDatabaseProvider As String = ""
        Dim Om_AdviezenDatabaseSource As String = ""
        Dim In_FoutRegistrySleutel As Boolean = False

        Try
            Om_AdviezenDatabaseMap = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseMap", "SNA")
            Om_AdviezenDatabaseProvider = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseProvider", "SNA")
            Om_AdviezenDatabaseSource = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseSource", "SNA")
            Om_AdviezenDatabaseName = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseName", "SNA")

            In_FoutRegistrySleutel = (Om_AdviezenDatabaseMap = "SNA") And (Om_AdviezenDatabaseProvider = "SNA") And (Om_AdviezenDatabaseSource = "SNA") And (Om_AdviezenDatabaseName = "SNA")
            If In_FoutRegistrySleutel Then
                Om_AdviezenDatabaseMap = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DatabaseDir", "")
                Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseMap", Om_AdviezenDatabaseMap)

                Om_AdviezenDatabaseName = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DatabaseName", "")
                If Om_AdviezenDatabaseName = "" Then
                    Om_AdviezenDatabaseName = "Adviezen.mdb"
                End If
                Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseName", Om_AdviezenDatabaseName)

                Om_AdviezenDatabaseProvider = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DatabaseProv", "")
                If Om_AdviezenDatabaseProvider = "" Then
                    Om_AdviezenDatabaseProvider = "MSACC"
                End If
                Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseProvider", Om_AdviezenDatabaseProvider)

                Om_AdviezenDatabaseSource = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "ServerName", "")
                Microsoft.Win32.Registry.SetValue(Microsoft.Win32.Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseSource", Om_AdviezenDatabaseSource)
            End If
        Catch exp As Exception
            OutputMelding("Fout in procedure Copy_LocalMachine_to_CurrentUser. Reden: " & exp.Message, m_In_Silence, 7050, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region


#Region " Converteer Database "

    ''' <summary>
    ''' Copies the rows of Adviezen.mdb into the empty database Adviezen.md_ in the same folder when
    ''' the latter's VERSIE date is later, writing progress to conversie.log. It returns False when
    ''' Adviezen.ldb exists, and True otherwise.
    ''' </summary>
    Private Function ConverteerAccess() As Boolean
        Dim Dbo As OleDb.OleDbConnection
        Dim oldDatabase As String = ""
        Dim newDatabase As String
        Dim Dbn As OleDb.OleDbConnection
        Dim Om_Lock As String = ""
        Dim newTableName() As String
        Dim Om_Versiedatum As String = ""
        Dim NewVersiedatum As String = ""
        Dim i_Oud As Integer = 0
        Dim i_Nieuw As Integer = 0
        Dim Om_TabelNaam As String = ""
        Dim oldTableName() As String
        Dim Om_ConvertFile As String = ""
        Dim Om_Veldnaam As String = ""
        Dim i_Veldraadpleeg As Integer = 0
        Dim i_Veldschrijf As Integer = 0
        Dim i_RecordsActief As Integer = 0
        Dim i_Aantal_RecordsActief As Integer = 0
        Dim sw_Log As StreamWriter
        Dim Om_OudVeldnamen As String = ""
        Dim Om_NieuwVeldnamen As String = ""
        Dim In_Bussy As Boolean = False
        Dim obj_oldRS As OleDb.OleDbDataReader
        Dim obj_oldCMD As OleDb.OleDbCommand
        Dim new_CMD As OleDb.OleDbCommand
        Dim obj_newRS As OleDb.OleDbDataReader
        Dim obj_cmd As OleDb.OleDbCommand

        If m_Om_AdviezenDatabasePath <> "" Then

            sw_Log = New StreamWriter(m_Om_AdviezenDatabasePath & "\conversie.log")
            oldDatabase = m_Om_AdviezenDatabasePath & "\Adviezen.mdb"
            sw_Log.WriteLine("Start conversie " & oldDatabase)

            Om_Lock = m_Om_AdviezenDatabasePath & "\Adviezen.ldb"
            sw_Log.WriteLine("Controle op lockfile " & Om_Lock)
            newDatabase = m_Om_AdviezenDatabasePath & "\Adviezen.md_"
            sw_Log.WriteLine("Lege database " & newDatabase)
            If File.Exists(Om_Lock) Then
                sw_Log.WriteLine("Adviezen database in gebruik. Het bestand Adviezen.ldb bestaat.")
                Return False
            Else
                'Actieve db openenen
                sw_Log.WriteLine("Open connectie" & oldDatabase)
                lblStatus.Text = "Openen database Adviezen.mdb"
                Dbo = New OleDb.OleDbConnection
                Dbo.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                    "Data Source=" & m_Om_AdviezenDatabasePath & "\Adviezen.mdb" & _
                    ";Jet OLEDB:Database Password=" & DB_DATBASEPW & ""
                Dbo.Open()
                sw_Log.WriteLine("Open connectie" & oldDatabase & " gelukt!")
                'inactive database openen
                sw_Log.WriteLine("Open connectie" & newDatabase)
                lblStatus.Text = "Openen database Adviezen.md_"
                Dbn = New OleDb.OleDbConnection
                Dbn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                    "Data Source=" & m_Om_AdviezenDatabasePath & "\Adviezen.md_" & _
                    ";Jet OLEDB:Database Password=" & DB_DATBASEPW & ""
                Dbn.Open()
                sw_Log.WriteLine("Open connectie" & newDatabase & " gelukt!")
                sw_Log.WriteLine("Ophalen tabelnamen database Adviezen.mdb")
                lblStatus.Text = "Ophalen tabelnamen database Adviezen.mdb"
                ReDim oldTableName(1)
                Get_TableNames(Dbo, oldTableName)
                sw_Log.WriteLine("Ophalen tabelnamen database Adviezen.md_")
                lblStatus.Text = "Ophalen tabelnamen database Adviezen.md_"
                ReDim newTableName(1)
                Get_TableNames(Dbn, newTableName)
                obj_cmd = New OleDb.OleDbCommand("SELECT Ver_Dt FROM VERSIE", Dbo)
                obj_oldRS = obj_cmd.ExecuteReader
                While obj_oldRS.Read
                    Om_Versiedatum = obj_oldRS("Ver_Dt")
                End While
                obj_cmd.Cancel()
                obj_cmd.Dispose()
                obj_oldRS.Close()

                obj_cmd = New OleDb.OleDbCommand("SELECT Ver_Dt FROM VERSIE", Dbn)
                obj_newRS = obj_cmd.ExecuteReader
                While obj_newRS.Read
                    NewVersiedatum = obj_newRS("Ver_Dt")
                End While

                obj_cmd.Cancel()
                obj_cmd.Dispose()
                obj_newRS.Close()

                sw_Log.WriteLine("Versiedatum oud=" & Format(Om_Versiedatum, "dd-mm-yyyy") & " nieuw=" & Format(NewVersiedatum, "dd-mm-yyyy"))
                ' Both Ver_Dt values are held as strings, so this is a text comparison in
                ' character order.
                If NewVersiedatum > Om_Versiedatum Then

                    lblVan.Text = "Oude versiedatum: " & Format(Om_Versiedatum, "dd-mm-yyyy")
                    lblNaar.Text = "Nieuwe versiedatum: " & Format(NewVersiedatum, "dd-mm-yyyy")
                    ' Only tables that exist in both databases are copied, and VERSIE is skipped
                    ' so the new version date stays.
                    For i_Nieuw = 0 To UBound(newTableName) - 1
                        Om_TabelNaam = newTableName(i_Nieuw)
                        If Not Om_TabelNaam = "VERSIE" And TabelBestaat(Om_TabelNaam, oldTableName) Then
                            lblStatus.Text = "Conversie tabel " & Om_TabelNaam
                            obj_oldCMD = New OleDb.OleDbCommand("SELECT * FROM [" & Om_TabelNaam & "]", Dbo)
                            obj_oldRS = obj_oldCMD.ExecuteReader
                            new_CMD = New OleDb.OleDbCommand("SELECT * FROM " & Om_TabelNaam, Dbn)
                            obj_cmd = New OleDb.OleDbCommand
                            Dim new_RS As OleDb.OleDbDataReader = new_CMD.ExecuteReader
                            sw_Log.WriteLine("Recordsets voor tabel " & Om_TabelNaam & " geopend")
                            Dim Bf_Nieuw As Boolean
                            Do While obj_oldRS.Read
                                Om_OudVeldnamen = ""
                                Om_NieuwVeldnamen = ""
                                Bf_Nieuw = False
                                ' Values are taken in the new table's column order by looking up
                                ' each column name in the old row. Booleans become '0' or '1', and
                                ' other values are quoted with single quotes doubled.
                                For i_Veldraadpleeg = 0 To new_RS.FieldCount - 1
                                    i_Veldschrijf = VeldNummer(obj_oldRS, new_RS.GetName(i_Veldraadpleeg))
                                    If i_Veldschrijf >= 0 Then

                                        If Not Bf_Nieuw Then
                                            Om_OudVeldnamen = Om_OudVeldnamen & new_RS.GetName(i_Veldraadpleeg) & IIf(Not i_Veldschrijf = new_RS.FieldCount - 1, ", ", "")

                                            If UCase(obj_oldRS(i_Veldschrijf).ToString) = "FALSE" Then
                                                Om_NieuwVeldnamen = Om_NieuwVeldnamen & "'0'" & IIf(Not i_Veldschrijf = new_RS.FieldCount - 1, ", ", "")
                                            Else
                                                If UCase(obj_oldRS(i_Veldschrijf).ToString) = "TRUE" Then
                                                    Om_NieuwVeldnamen = Om_NieuwVeldnamen & "'1'" & IIf(Not i_Veldschrijf = new_RS.FieldCount - 1, ", ", "")
                                                Else
                                                    Om_NieuwVeldnamen = Om_NieuwVeldnamen & "'" & obj_oldRS(i_Veldschrijf).ToString.Replace("'", "''") & "'" & IIf(Not i_Veldschrijf = new_RS.FieldCount - 1, ", ", "")

                                                End If
                                            End If

                                        End If

                                    End If
                                Next

                                With obj_cmd
                                    .CommandText = "INSERT INTO " & Om_TabelNaam & " VALUES(" & Om_NieuwVeldnamen & ")"
                                    .Connection = Dbn
                                    .ExecuteNonQuery()
                                    .Dispose()
                                End With
                                i_Aantal_RecordsActief = i_Aantal_RecordsActief + 1

                            Loop

                            obj_oldCMD.Dispose()
                            obj_oldRS.Close()

                        End If

                    Next

                End If

            End If

        End If

        Return True

    End Function

    Private Function ConverteerSQL() As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Collects the user table names of a connection in upper case, skipping names starting with
    ''' "MSys", or "SYS" in any case, and repeats of the name just stored.
    ''' </summary>
    Private Sub Get_TableNames(ByVal Db As OleDb.OleDbConnection, ByRef TableName() As String)
        Dim rowIdx As Integer = 0
        Dim OldTableName As String = ""
        Dim i_TabNaamTeller As Integer = 0
        Dim Tbls As DataTable

        Tbls = Db.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, _
                                          New Object() {Nothing, Nothing, Nothing, Nothing})
        OldTableName = ""
        For rowIdx = 0 To Tbls.Rows.Count - 1
            If OldTableName <> Tbls.Rows(rowIdx).Item("TABLE_NAME").ToString And _
                Strings.Left(Tbls.Rows(rowIdx).Item("TABLE_NAME").ToString, 4) <> "MSys" And _
                UCase(Strings.Left(Tbls.Rows(rowIdx).Item("TABLE_NAME").ToString, 3)) <> "SYS" Then
                OldTableName = Tbls.Rows(rowIdx).Item("TABLE_NAME").ToString
                If rowIdx = 0 Then
                    ReDim TableName(1)
                Else
                    ReDim Preserve TableName(i_TabNaamTeller)
                End If

                TableName(i_TabNaamTeller) = UCase(OldTableName)
                i_TabNaamTeller = i_TabNaamTeller + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Linear search; the comparison is exact and case-sensitive, which works because
    ''' Get_TableNames stores names in upper case.
    ''' </summary>
    Private Function TabelBestaat(ByVal Tabelnaam As String, ByVal TableName() As String) As Boolean
        Dim i_Teller As Integer = 0
        TabelBestaat = False
        i_Teller = LBound(TableName)
        Do While Not TabelBestaat And i_Teller <= UBound(TableName)
            TabelBestaat = (Tabelnaam = TableName(i_Teller))
            i_Teller = i_Teller + 1
        Loop
    End Function

    ''' <summary>
    ''' Returns the index of the first column whose name equals Veldnaam exactly, or -1 when none
    ''' does. For example, columns "Id", "Naam" and Veldnaam "Naam" give 1.
    ''' </summary>
    Private Function VeldNummer(ByVal Rs As OleDb.OleDbDataReader, ByVal Veldnaam As String) As Integer
        Dim i_Teller As Integer = 0
        Dim i_veldNummer As Integer = -1

        VeldNummer = -1
        i_Teller = 0
        Do While i_veldNummer < 0 And i_Teller < Rs.FieldCount
            If Rs.GetName(i_Teller) = Veldnaam Then
                i_veldNummer = i_Teller
            End If
            i_Teller = i_Teller + 1
        Loop

        Return i_veldNummer

    End Function

#End Region

#Region " Function: Delete_Files "

    ''' <summary>
    ''' Deletes the download contents while keeping .dot files: a folder with a .dot file directly
    ''' in it is recursed into, any other folder is deleted whole. Nothing is deleted when
    ''' m_In_RapportOpen is False, and a missing folder ends the process through End.
    ''' </summary>
    Private Function Delete_Files(ByVal DownloadDir As String) As Boolean
        Dim Bestand As String = ""
        Dim Dir_OnderliggendeBestanden() As String
        Dim Dir_SubBestanden() As String
        Dim SubFile As String = ""
        Dim Bf_DotBestand As Boolean = False

        Delete_Files = False

        If m_In_Afbreken Then
            Exit Function
        End If

        If Not Directory.Exists(DownloadDir) Then
            End
        End If

        Dir_OnderliggendeBestanden = System.IO.Directory.GetFileSystemEntries(DownloadDir)
        For Each Bestand In Dir_OnderliggendeBestanden
            If UCase(Strings.Right(System.IO.Path.GetFileName(Bestand), 4)) <> ".DOT" And m_In_RapportOpen = True Then
                If Directory.Exists(Bestand) Then
                    Dir_SubBestanden = System.IO.Directory.GetFileSystemEntries(Bestand)
                    Bf_DotBestand = False
                    For Each SubFile In Dir_SubBestanden
                        If UCase(Strings.Right(System.IO.Path.GetFileName(SubFile), 4)) = ".DOT" Then
                            Bf_DotBestand = True
                        End If
                    Next
                    If Bf_DotBestand = True Then
                        Delete_Files(Bestand)
                    Else
                        Directory.Delete(Bestand, True)
                    End If
                Else
                    If File.Exists(Bestand) Then
                        File.Delete(Bestand)
                    End If
                End If
            End If

        Next
        Return True

    End Function

#End Region

#Region " Procedure: Read_RegisterKey "

    ''' <summary>
    ''' Reads a setting, translating an HKLM value name to its HKCU name when RootKey is
    ''' CurrentUser. With In_FallBack, a missing HKCU value is read from HKLM under the original
    ''' name. An empty or missing result gives Om_DefaultValue.
    ''' </summary>
    Private Function Read_RegisterKey(ByVal RootKey As Microsoft.Win32.RegistryKey, _
                                      ByVal Om_Key As String, _
                                      ByVal Om_DefaultValue As String, _
                                      Optional ByVal In_FallBack As Boolean = False) As String

        Dim Om_Waarde As String = ""
        Dim Om_TmpKey As String = ""

        ' Is compares references, which works because Registry.CurrentUser returns the same
        ' instance each time. A key not listed below leaves Om_TmpKey empty, which reads the key's
        ' default value.
        If RootKey Is Microsoft.Win32.Registry.CurrentUser Then
            Select Case LCase(Om_Key)
                Case "adviezendir"
                    Om_TmpKey = "AdviezenDatabaseMap"
                Case "databasedir"
                    Om_TmpKey = "AdviezenDatabaseMap"
                Case "servername"
                    Om_TmpKey = "AdviezenDatabaseSource"
                Case "databaseprov"
                    Om_TmpKey = "AdviezenDatabaseProvider"
                Case "databasename"
                    Om_TmpKey = "AdviezenDatabaseName"
            End Select
        Else
            Om_TmpKey = Om_Key
        End If

        Om_Waarde = Microsoft.Win32.Registry.GetValue(RootKey.ToString & m_Om_RegisterRootKey, Om_TmpKey, "nietgevonden")

        If Om_Waarde = "nietgevonden" And In_FallBack Then
            Om_Waarde = Microsoft.Win32.Registry.GetValue(Microsoft.Win32.Registry.LocalMachine.ToString & m_Om_RegisterRootKey, Om_Key, Om_DefaultValue)
        End If

        ' A missing registry key makes GetValue return Nothing, which VB treats as equal to "", so
        ' it also falls back to the default.
        If Om_Waarde = "" Or Om_Waarde = "nietgevonden" Then
            Om_Waarde = Om_DefaultValue
        End If

        Return Om_Waarde
    End Function

#End Region

#Region " Function: IsPlatformX64 "

    ''' <summary>
    ''' Windows 5.1 and later have GetNativeSystemInfo; older versions are treated as 32-bit without
    ''' calling it. An IA64 or AMD64 processor counts as 64-bit.
    ''' </summary>
    Private Function IsPlatformX64() As Boolean
        Dim SysInfo As SYSTEM_INFO
        Dim osVersion As OperatingSystem = System.Environment.OSVersion

        If (osVersion.Version.Major > 5) Or ((osVersion.Version.Major = 5) And _
        (osVersion.Version.Minor >= 1)) Then
            GetNativeSystemInfo(SysInfo)
            Return (SysInfo.wProcessorArchitecture = PROCESSOR_ARCHITECTURE_IA64 Or _
            SysInfo.wProcessorArchitecture = PROCESSOR_ARCHITECTURE_AMD64)
        End If
        Return False
    End Function

#End Region

#Region " Error Handling "

    ''' <summary>
    ''' Fills the shared ApplicationError from the exception and from VB's Err object, then shows
    ''' it, or in silent mode logs it. Callers set Om_Functie and the error level first, because
    ''' those are not filled here.
    ''' </summary>
    Private Sub HandleError(ByVal ex As Exception)
        Me.Cursor = System.Windows.Forms.Cursors.Default

        With m_Error
            .Om_Project = Application.ProductName
            .Om_Component = Me.Name
            .Om_Maatschappij = "Briralia"
            .Om_ProduktNaam = "Briralia Installer"
            .Om_MeldingGebruiker = "Er is een fout opgetreden, controleer de invoer..."
            .Om_Nummer = Err.Number
            .Om_Omschrijving = Err.Description
            .Om_Source = Err.Source
            .ExceptionInfo = ex
        End With
        If m_In_Silence Then
            OutputMelding("Algemene foutmelding. Functie: " & m_Error.Om_Functie & " Melding: " & m_Error.Om_Omschrijving, True, 999, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            m_Error.ShowError()
        End If
    End Sub

#End Region

End Class
