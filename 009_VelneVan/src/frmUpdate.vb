Imports Microsoft.Win32
Imports System.Xml

''' <summary>
''' Tray-resident update form: it reads settings from the registry, exchanges license and update XML
''' with a server, downloads the returned components one at a time, unpacks and registers them, and
''' then starts a separate installer executable. The work starts in frmUpdate_Load. It continues
''' through UpdateLicense, ProcessComponenten and Fill_Listview, and then runs as a chain of
''' asynchronous downloads driven by m_WebClient_DownloadFileCompleted.
''' </summary>
Public Class frmUpdate

#Region "Declarations"

    ''' <summary>
    ''' DownloadFromServer replaces this instance for every file. Because the field is WithEvents,
    ''' the completed and progress handlers then follow the newest client, and the download chain
    ''' relies on this.
    ''' </summary>
    Private WithEvents m_WebClient As System.Net.WebClient

    '##############################################################################
    '# Enumeration of modes can be switched on at a startup time.
    '##############################################################################
    Private Enum ENUM_StartupMode
        ''' <summary>
        ''' frmUpdate_Load fills this value from the command line. A later -s, -t or -a switch
        ''' overrides any startupmode= value, because the switch loop runs after the startupmode
        ''' loop.
        ''' </summary>
        E_smOnbekend = 0
        E_smSilenceMode = 1
        E_smWelrivia = 2
        E_smGebruiker = 3
        E_smSilenceDownload = 4
        E_smAutoDownload = 5
    End Enum

    ''' <summary>
    ''' Set from /add, /refresh, /delete or /new. Only the first three count as license management
    ''' (m_In_Licentiebeheer). E_lbNieuw still goes through the normal update path, but Load stops
    ''' after the license call when a license file exists.
    ''' </summary>
    Public Enum ENUM_LicentieBeheer
        E_lbOnbekend = 0
        E_lbToevoegen = 1
        E_lbVerwijderen = 2
        E_lbVernieuwen = 3
        E_lbNieuw = 4
    End Enum

    ' Database password
    Private Const DB_DATBASEPW As String = "<DATABASE_PASSWORD>"

    ''' <summary>
    ''' Load uses this as a first connectivity check only. When it returns 0 (False), a ping to the
    ''' update host decides whether the form goes on or throws the no-Internet error.
    ''' </summary>
    Private Declare Function InternetGetConnectedState _
       Lib "wininet.dll" _
         (
           ByRef lpdwFlags As Integer,
           ByVal dwReserved As Integer
         ) As Integer

    ''' <summary>
    ''' The API writes connection flags back through lpdwFlags. This value only initialises the
    ''' variable passed by reference.
    ''' </summary>
    Private Const INTERNETCONNECTIONISCONFIGURED = &H40

#End Region

#Region "Properties & variables for this module"

    ' Licensing 
    Private m_Om_ExecutablePath As String = ""
    ''' <summary>
    ''' Built in Load by dropping the last five characters of m_Om_ExecutablePath and appending the
    ''' Download folder. DownloadFromServer, GetAantalFiles and MoveAndRegister all work below it.
    ''' </summary>
    Private m_Om_DownloadPath As String = ""
    Private m_Om_DatabasePath As String = ""
    Private m_Om_SystemPath As String = ""
    ''' <summary>
    ''' Created fresh by Make_Updaterequest on each call. UpdateLicense then sends it to the server,
    ''' so the two must run in that order.
    ''' </summary>
    Private m_DocUpdate As XmlDocument
    ''' <summary>
    ''' Filled by ReadKlantcode with ReDim Preserve from index 0 and read by Make_Updaterequest. It
    ''' stays Nothing until at least one code has been read. A later read that keeps at least one
    ''' code rebuilds it from the start, because the first ReDim Preserve shrinks it to one element.
    ''' </summary>
    Private m_Om_Klantcodes() As String
    ''' <summary>
    ''' Receives the parsed license through modLicense.SetupLicense in ReadKlantcode. The gebruiker
    ''' elements are read from it.
    ''' </summary>
    Private m_DocLicentie As XmlDocument
    ''' <summary>
    ''' Read from the URLServer registry value, with the default update host used when that value is
    ''' empty. Every server path used in this form is appended to it.
    ''' </summary>
    Private m_Om_ServerURL As String = ""

    'Download
    Private m_ComponentUpdate As New modComponentUpdate
    ''' <summary>
    ''' One-based VB Collection of component objects, set through the CollectieToDownload property
    ''' by ProcessComponenten. In the per-user branch of Load it is replaced with a merged,
    ''' de-duplicated collection.
    ''' </summary>
    Private m_CollectieToDownload As Collection
    ''' <summary>
    ''' One-based position of the file being downloaded. ProcessDownloadCollection sets it to 1, and
    ''' each completed download advances it until it equals the collection count.
    ''' </summary>
    Private m_File_Id As Integer = 0
    ''' <summary>
    ''' Full local path of the file being downloaded. WriteFileToDisk reads it, writes a .cab next
    ''' to it and expands the .cab back onto this path.
    ''' </summary>
    Private m_DownloadFile As String = ""
    ''' <summary>
    ''' Target folder for the current file. DownloadFromServer sets it with a trailing backslash,
    ''' and WriteFileToDisk strips that backslash.
    ''' </summary>
    Private m_DownloadPath As String = ""
    Private m_Cd_Mode As ENUM_StartupMode
    ''' <summary>
    ''' List of user elements that ProcessComponenten takes from the license. Write_Updatedatum
    ''' reports the update date for these users.
    ''' </summary>
    Private m_NodelistGebruikers As XmlNodeList
    ''' <summary>
    ''' When True, cmdClose_Click closes without asking for confirmation. Load sets it once a result
    ''' is shown, cmdDownload_Click clears it, and the final download handler sets it again.
    ''' </summary>
    Private m_In_DownloadComplete As Boolean = False
    ''' <summary>
    ''' Number of files found below the download folder by GetAantalFiles. Load uses it to decide
    ''' whether already downloaded updates wait for installation.
    ''' </summary>
    Private m_An_Files As Integer = 0

    ' Screen
    Private m_In_Minimized As Boolean = False
    ''' <summary>
    ''' New license code taken from the argument after /new or /add, or typed in frmKlantcode. A
    ''' non-empty value makes Make_Updaterequest add a new gebruiker element.
    ''' </summary>
    Private m_Om_NieuweKlantcode As String = ""

    ' Gen
    Private m_In_DebugActive As Boolean = False
    ''' <summary>
    ''' Starts as True, so the start-up tooltip in Load can show before the license file has been
    ''' checked. Load then sets it from File.Exists on the chosen license path.
    ''' </summary>
    Private m_In_LicentiebestandBestaat As Boolean = True
    ''' <summary>
    ''' Code given after /delete. ReadKlantcode leaves a matching code out of m_Om_Klantcodes, so
    ''' the next update request no longer contains it.
    ''' </summary>
    Private m_Om_VerwijderKlantcode As String = ""

    ' Database
    Private m_Om_AdviezenDatabaseProvider As String = ""
    ''' <summary>
    ''' Folder of the database that the Jet connection in MakeGebruiksInfoXml and
    ''' Delete_GebruikGegevens opens. It comes from the per-user AdviezenDatabaseMap value, or else
    ''' from the machine DatabaseDir value.
    ''' </summary>
    Private m_Om_AdviezenDatabasePath As String = ""
    Private m_Om_AdviezenDatabaseSource As String = ""
    Private m_Om_AdviezenDatabaseName As String = ""
    ''' <summary>
    ''' Chooses the integrated-security form of m_Om_SqlConnectionString. It is only read from the
    ''' registry when the provider is MSSQL.
    ''' </summary>
    Private m_In_WindowsAuthenticatie As Boolean = False
    ''' <summary>
    ''' Built in Load only for the MSSQL provider. For other providers it stays empty, and the Jet
    ''' connection string is used instead.
    ''' </summary>
    Private m_Om_SqlConnectionString As String = ""

    ' Errorstack
    Private m_Error As New ApplicationError

    ' SystemTrayIcon
    Private m_IconThread As New Threading.Thread(AddressOf Me.StartIconTimer)
    ''' <summary>
    ''' True when the DownloadComplete registry value is absent or empty. cmdDownload_Click then
    ''' keeps the window open instead of minimising it to the tray.
    ''' </summary>
    Private m_In_EersteDownload As Boolean = False
    ''' <summary>
    ''' Set in FormClosing. StartIconTimer checks it on every cycle and stops animating once it is
    ''' True.
    ''' </summary>
    Private m_In_End As Boolean = False
    ''' <summary>
    ''' Command-line license action, exposed read-only through the Licentiebeheer property.
    ''' </summary>
    Private m_LicentieBeheer As ENUM_LicentieBeheer = ENUM_LicentieBeheer.E_lbOnbekend
    ''' <summary>
    ''' True only for /add, /refresh and /delete. While it is True, Load skips the registry copy,
    ''' the status values and the download flow.
    ''' </summary>
    Private m_In_Licentiebeheer As Boolean
    ''' <summary>
    ''' Read from the machine LicenseCurrentUser value. It chooses between a per-user license path
    ''' (and the all-profiles loop) and the license file in the executable folder.
    ''' </summary>
    Private m_In_LicenseCurrentUser As Boolean = False
    ''' <summary>
    ''' Field initialisers run in declaration order, so this must come before m_Om_RegisterRootKey,
    ''' which compares it with "64".
    ''' </summary>
    Private m_Cd_ProcessorVersie As String = CStr(Get_Is64bit())
    ''' <summary>
    ''' Every registry access in this form appends this relative path to a hive name. On a 64-bit
    ''' result it points into the WOW6432Node view.
    ''' </summary>
    Private m_Om_RegisterRootKey As String = CStr(IIf(m_Cd_ProcessorVersie = "64",
                                                 "\Software\WOW6432NODE\Welrivia",
                                                 "\Software\Welrivia"))
    ''' <summary>
    ''' Set by -ru. ProcessComponenten then keeps only the Rentebox.mdb component, and the user
    ''' messages gain a "rente-" prefix.
    ''' </summary>
    Private m_In_AlleenRenteWijzigingen As Boolean = False
#End Region

#Region "Eventhandlers & Subs"

    ' Is this the only copy running?
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        ' Runs before Load. It lists every process that shares this executable's name.
        Dim pcsDoppelganger() As Process = Process.GetProcessesByName _
                                           (Process.GetCurrentProcess().ProcessName())

        ' GetUpperBound(0) > 0 means at least two entries, so another copy is already running. The
        ' tray icon is hidden before End, so it does not stay behind after the process stops
        ' abruptly.
        If pcsDoppelganger.GetUpperBound(0) > 0 Then
            ' Gotta clean up here 
            SysTray.Visible = False
            End
        End If
    End Sub

    ''' <summary>
    ''' A suspended icon thread never reaches its m_In_End check. It is resumed here first, so it
    ''' can leave its loop once the flag is set.
    ''' </summary>
    Private Sub frmUpdate_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '#########################################################################################
        '# Start Icon animation if thread is in suspended state.
        '#########################################################################################
        If m_IconThread.ThreadState = Threading.ThreadState.Suspended Then
            m_IconThread.Resume()
        End If
        m_In_End = True
    End Sub

    ''' <summary>
    ''' Writes a marker value into both the LocalMachine and CurrentUser keys. Each
    ''' SecurityException appends the key that failed to Om_Melding, separated by a comma, and the
    ''' result is True only when both writes succeed. Example: LocalMachine is denied and
    ''' CurrentUser is allowed, so Om_Melding holds just the LocalMachine path and the function
    ''' returns False. Other exception types propagate.
    ''' </summary>
    Private Function Check_RegistryWritePermitted(ByRef Om_Melding As String) As Boolean
        '#########################################################################################
        '# Check if we have enough permission to write to the registry. Function also sets
        '# 'CreateModifyPermitted' variabe in this and currentuser hive.
        '#########################################################################################
        Om_Melding = ""
        Try
            Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "CreateModifyPermitted", True)
        Catch e As System.Security.SecurityException
            Om_Melding = Registry.LocalMachine.ToString & m_Om_RegisterRootKey
        End Try
        Try
            Registry.SetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "CreateModifyPermitted", True)
        Catch e As System.Security.SecurityException
            If Om_Melding <> "" Then
                Om_Melding = Om_Melding & ", " & Registry.CurrentUser.ToString & m_Om_RegisterRootKey
            Else
                Om_Melding = Registry.CurrentUser.ToString & m_Om_RegisterRootKey
            End If
        End Try

        Return Om_Melding = ""
    End Function

    ''' <summary>
    ''' Finds the license folder the same way Load does: a fixed development folder when Debug is
    ''' set, otherwise ExecutableDir. It then returns the read-only attribute of the "license" file
    ''' in that folder, or False when no such file exists.
    ''' </summary>
    Private Function Check_LicensefileReadOnly() As Boolean
        '#########################################################################################
        '# Check if we have enough permission to update the licensefile
        '#########################################################################################
        Dim In_Debug = CBool(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "Debug", False))
        Dim Om_LicensePad As String = ""

        If In_Debug Then
            Om_LicensePad = "c:\source\welrivia\bin"
        Else
            Om_LicensePad = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "ExecutableDir", ""))
        End If
        ' Guarantees the separator before "license" is appended, because ExecutableDir may be
        ' stored without a trailing backslash.
        If Not Om_LicensePad.EndsWith("\") Then
            Om_LicensePad = Om_LicensePad & "\"
        End If
        If IO.File.Exists(Om_LicensePad & "license") Then
            Dim FileInfo = New System.IO.FileInfo(Om_LicensePad & "license")

            Return FileInfo.IsReadOnly
        Else
            Return False
        End If
    End Function

    Private Sub frmUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Prefix of the startup mode argument. The text after the prefix chooses the mode.
        Dim Cd_Param As String = "startupmode="
        Dim Om_Melding As String = ""
        Dim Om_LicensePad As String = ""
        Dim NewCollectieToDownload As Collection

        '##############################################################################
        '# startup for this form. Sets all main values.
        '##############################################################################
        ' Commandline toevoegingen
        For Each argString In My.Application.CommandLineArgs
            ' The prefix test is case-insensitive, but the value after it is compared exactly.
            ' "startupmode=user" selects E_smGebruiker, while "startupmode=User" or any other
            ' value falls to E_smWelrivia.
            If argString.ToLower.StartsWith(Cd_Param) Then
                Select Case argString.Remove(0, Cd_Param.Length)
                    Case "user"
                        m_Cd_Mode = ENUM_StartupMode.E_smGebruiker
                    Case "welrivia"
                        m_Cd_Mode = ENUM_StartupMode.E_smWelrivia
                    Case Else
                        m_Cd_Mode = ENUM_StartupMode.E_smWelrivia
                End Select
            End If
        Next

        ' Prefix tests, so "-silent" also counts as -s. If several mode switches are present, the
        ' last one wins. -ru only sets the rates-only flag and leaves the mode alone.
        For Each argString In My.Application.CommandLineArgs
            If argString.ToLower.StartsWith("-s") Then
                '###########################################################################
                '# -s is an optional parameter, if set a silent mode enabled silencemode
                '###########################################################################
                m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode
            ElseIf argString.ToLower.StartsWith("-t") Then
                '###########################################################################
                '# -t is an optional parameter, if set a silent download mode
                '###########################################################################
                m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload
            ElseIf argString.ToLower.StartsWith("-a") Then
                '###########################################################################
                '# -a is an optional parameter, if set a autoDownload mode
                '###########################################################################
                m_Cd_Mode = ENUM_StartupMode.E_smAutoDownload
            ElseIf argString.ToLower.StartsWith("-ru") Then
                '###########################################################################
                '# -ru is an optional parameter, if set only interest rate updates
                '###########################################################################
                m_In_AlleenRenteWijzigingen = True
            End If
        Next

        ' After /add or /new, every later argument that is not one of these four switches becomes
        ' the new code; after /delete it becomes the code to remove. The last such argument wins.
        ' Example: "/add ABC1" sets m_Om_NieuweKlantcode to "ABC1", but "/add ABC1 -s" ends with
        ' "-s" as the code.
        For Each argString In My.Application.CommandLineArgs
            If argString.ToLower.StartsWith("/add") Then
                '#########################################################################################
                '# /add is an optional parameter, if set a klantcode is added to the licensefile.
                '#########################################################################################
                m_LicentieBeheer = ENUM_LicentieBeheer.E_lbToevoegen
            ElseIf argString.ToLower.StartsWith("/refresh") Then
                '#########################################################################################
                '# /refresh is an optional parameter, if set the licensefile is updated.
                '#########################################################################################
                m_LicentieBeheer = ENUM_LicentieBeheer.E_lbVernieuwen
            ElseIf argString.ToLower.StartsWith("/delete") Then
                '#########################################################################################
                '# /delete is an optional parameter, if set a klantcode is removed from the licensefile.
                '#########################################################################################
                m_LicentieBeheer = ENUM_LicentieBeheer.E_lbVerwijderen
            ElseIf argString.ToLower.StartsWith("/new") Then
                '#########################################################################################
                '# /new is an optional parameter, if set a new klantcode is added to the licensefile.
                '#########################################################################################
                m_LicentieBeheer = ENUM_LicentieBeheer.E_lbNieuw
            ElseIf (m_LicentieBeheer = ENUM_LicentieBeheer.E_lbNieuw Or m_LicentieBeheer = ENUM_LicentieBeheer.E_lbToevoegen) Then
                m_Om_NieuweKlantcode = argString.ToString
            ElseIf m_LicentieBeheer = ENUM_LicentieBeheer.E_lbVerwijderen Then
                m_Om_VerwijderKlantcode = argString.ToString
            End If
        Next

        ' Both modules receive the final mode before any license or update call, so their own
        ' silent checks match this form.
        modUpdate.Cd_Mode = m_Cd_Mode
        modLicense.Cd_Mode = m_Cd_Mode

        ' The first "=" assigns and the others compare. Comparison binds tighter than Or, so the
        ' flag is True only for Toevoegen, Vernieuwen or Verwijderen.
        m_In_Licentiebeheer = m_LicentieBeheer = ENUM_LicentieBeheer.E_lbToevoegen Or m_LicentieBeheer = ENUM_LicentieBeheer.E_lbVernieuwen Or m_LicentieBeheer = ENUM_LicentieBeheer.E_lbVerwijderen

        ' A license action needs a writable license file. A read-only one stops the program at
        ' once with a message, before any network or registry work.
        If m_In_Licentiebeheer Then
            If Check_LicensefileReadOnly() Then
                MsgBox("Het licentiebestand is niet te wijzigen. Zorg voor voldoende rechten op alle bestanden in de Briralia programma directory." & Om_Melding, MsgBoxStyle.Critical, "Onvoldoende rechten")
                End
            End If
        End If

        ' Reset, because Om_Melding now collects errors from the registry copy and from
        ' UpdateLicense.
        Om_Melding = ""

        Try
            '##############################################################################
            '# Make screen invisible, hide taskbar
            '##############################################################################
            ' Take Screen / Taskbar out of sight
            Me.Visible = False
            ' The form starts hidden and un-minimised. Later branches make it visible only when
            ' there is something to show.
            m_In_Minimized = False

            Dim flags As Integer = INTERNETCONNECTIONISCONFIGURED
            ' InternetGetConnectedState returns 0 when offline, which compares equal to False. The
            ' ping is only a second opinion: a non-success reply or a PingException becomes the
            ' same user-facing exception, and the outer Catch treats it as critical, so the
            ' process ends.
            If InternetGetConnectedState(flags, 0) = False Then
                Dim T_ping As New System.Net.NetworkInformation.Ping
                Try
                    Dim T_reply As System.Net.NetworkInformation.PingReply
                    T_reply = T_ping.Send("www.updateserver.example")
                    If T_reply.Status <> Net.NetworkInformation.IPStatus.Success Then
                        Throw New Exception("Er is geen verbinding met Internet." + vbCrLf +
                                            "U heeft een verbinding met Internet nodig om de Briralia Update Manager te kunnen uitvoeren.")
                    End If
                Catch ex As System.Net.NetworkInformation.PingException
                    Throw New Exception("Er is geen verbinding met Internet." + vbCrLf +
                                        "U heeft een verbinding met Internet nodig om de Briralia Update Manager te kunnen uitvoeren.", ex)
                End Try
            End If

            '##############################################################################
            '# Retrieve Exe & Database pathnames
            '##############################################################################

            m_IconThread.Start()
            ' An absent or empty DownloadComplete value marks this as the first download. The icon
            ' thread started just above animates the tray icon from here on.
            m_In_EersteDownload = Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DownloadComplete", "") = ""

            ' An empty URLServer value falls back to the built-in update host.
            m_Om_ServerURL = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "URLServer", ""))
            If m_Om_ServerURL = "" Then
                m_Om_ServerURL = "http://www.updateserver.example"
            End If

            ' In debug mode the executable folder is a fixed development folder instead of the
            ' installed ExecutableDir.
            m_In_DebugActive = CBool(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "Debug", False))
            If m_In_DebugActive Then
                m_Om_ExecutablePath = "c:\source\welrivia\bin"
            Else
                m_Om_ExecutablePath = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "ExecutableDir", ""))
            End If

            ' The trailing backslash added here is what the Download path derivation depends on.
            ' It drops the last five characters, so a path ending in "\Bin\" becomes its parent
            ' folder followed by "\Download\".
            If Not m_Om_ExecutablePath.EndsWith("\") Then
                m_Om_ExecutablePath = m_Om_ExecutablePath & "\"
            End If

            '#########################################################################################
            '# If programstate is not a License control function, copy neeeded variables from
            '# localmachine to currentuser.
            '#########################################################################################
            If Not m_In_Licentiebeheer Then
                ' Fills missing per-user database settings from the machine hive before they are
                ' read below. Any registry error it reports becomes an exception, and the outer
                ' Catch treats it as critical.
                Copy_LocalMachineToCurrentUser(Om_Melding)
                If Om_Melding <> "" Then
                    Throw New Exception("Fout bij het bijwerken van het register." + vbCrLf + "Foutmelding: " + Om_Melding)
                End If
            End If

            m_Om_DatabasePath = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DatabaseDir", ""))
            ' Read_RegisterKey maps "AdviezenDir" to the per-user AdviezenDatabaseMap value. If
            ' that value is empty, the machine DatabaseDir value is used.
            If (Read_RegisterKey(Registry.CurrentUser, "AdviezenDir", "", False)) <> "" Then
                m_Om_AdviezenDatabasePath = Read_RegisterKey(Registry.CurrentUser, "AdviezenDir", "", False)
            Else
                m_Om_AdviezenDatabasePath = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "Databasedir", ""))
            End If

            ' A missing per-user provider value falls back to "MSACC". Only the exact text "MSSQL"
            ' selects the SQL Server branch.
            m_Om_AdviezenDatabaseProvider = Read_RegisterKey(Registry.CurrentUser, "DatabaseProv", "MSACC", False)
            If m_Om_AdviezenDatabaseProvider = "MSSQL" Then
                m_Om_AdviezenDatabaseSource = Read_RegisterKey(Registry.CurrentUser, "ServerName", "", False)
                m_Om_AdviezenDatabaseName = Read_RegisterKey(Registry.CurrentUser, "DatabaseName", "Adviezen.mdb", False)
                m_In_WindowsAuthenticatie = Read_RegisterKey(Registry.CurrentUser, "AdviezenDatabaseWindowsAuthenticatie", "False", False) = "True"
                ' Example: with Windows authentication, database "Adviezen" and source "SRV", the
                ' string becomes "Integrated Security=SSPI;Initial Catalog=Adviezen;Data
                ' Source=SRV". Without Windows authentication, the fixed SQL login part is used in
                ' place of the first segment.
                m_Om_SqlConnectionString = IIf(m_In_WindowsAuthenticatie, "Integrated Security=SSPI;", "Persist Security Info=True;Password=<SQL_PASSWORD>;User ID=welrivia_sql;") &
                                                "Initial Catalog=" & m_Om_AdviezenDatabaseName & ";" &
                                                "Data Source=" & m_Om_AdviezenDatabaseSource
            End If

            ' Fill m_Om_DownloadPath by stripping \Bin\ from m_Om_ExecutablePath
            m_Om_DownloadPath = Strings.Left(m_Om_ExecutablePath, Len(m_Om_ExecutablePath) - 5) & "\Download\"
            ' The Windows system folder, which MoveAndRegister uses to receive shared libraries
            ' and RegisterFile uses to locate RegSvr32.
            m_Om_SystemPath = Environment.GetFolderPath(Environment.SpecialFolder.System)

            '#########################################################################################
            '# Load Componenten. Hier worden de paden via de interface meegegeven aan de 
            '# componenten-klasse
            '#########################################################################################
            With m_ComponentUpdate
                ' The component updater must have these paths before UpdateLicense runs, because
                ' ProcessComponenten hands it the server response.
                .ExePath = m_Om_ExecutablePath
                .SystemDir = m_Om_SystemPath & "\"
                .DataDir = m_Om_DatabasePath
                .AdviezenDataDir = m_Om_AdviezenDatabasePath
                .DatabaseProvider = m_Om_AdviezenDatabaseProvider
                .SqlServerName = m_Om_AdviezenDatabaseSource
                .DatabaseName = m_Om_AdviezenDatabaseName
                .In_WindowsAuthenticatie = m_In_WindowsAuthenticatie
            End With

            If m_Cd_Mode <> ENUM_StartupMode.E_smSilenceMode Then
                ' The "searching" tooltip appears only for an interactive, non-silent update run.
                ' m_In_LicentiebestandBestaat is still at its initial True here. ToolTip shows a
                ' modal form, so Load waits until the tooltip closes.
                If m_Cd_Mode <> ENUM_StartupMode.E_smSilenceDownload And m_LicentieBeheer = ENUM_LicentieBeheer.E_lbOnbekend And m_In_LicentiebestandBestaat Then
                    ToolTip("Briralia is bezig met het zoeken naar " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates", "Even geduld a.u.b.", True)
                End If
            End If

            ' For a plain update run or /add, the tray text and event log get the search message,
            ' and the progress labels are cleared.
            If Not m_In_Licentiebeheer And (m_LicentieBeheer = ENUM_LicentieBeheer.E_lbOnbekend Or m_LicentieBeheer = ENUM_LicentieBeheer.E_lbToevoegen) Then
                SysTray.Text = "Briralia is bezig met het zoeken naar " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates."
                LogEvent(EventLogEntryType.Information, SysTray.Text, 8001)
                lblComponent.Text = ""
                lblComponenten.Text = ""
            End If

            If Not m_In_Licentiebeheer Then
                ' LastUpdate and UpdateStatus (5) are written only for update runs, never for
                ' license management.
                Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "LastUpdate", DateTime.Today.ToString("dd-MM-yyyy"))
            End If

            If Not m_In_Licentiebeheer Then
                Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", CStr(5))
            End If

            ' A missing LicenseCurrentUser value is created as False, so the read below always
            ' finds a value on update runs.
            If Not m_In_Licentiebeheer And Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "LicenseCurrentUser", "") = "" Then
                Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "LicenseCurrentUser", False)
            End If
            m_In_LicenseCurrentUser = CBool(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "LicenseCurrentUser", False))

            ' Per-user licensing: the license path comes from the current user's hive, and the
            ' update is repeated for every user profile found below.
            If m_In_LicenseCurrentUser Then
                Om_LicensePad = CStr(Registry.GetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "LicensePath", ""))

                '##############################################################################
                '# Set modLicense vars
                '##############################################################################
                modLicense.ExePath = m_Om_ExecutablePath

                ' On update runs without a stored per-user LicensePath, the executable folder
                ' becomes that path and is saved for later runs.
                If Not m_In_Licentiebeheer And Om_LicensePad = "" Then
                    '#########################################################################################
                    '#   If In_Licentiebeheer is False and no LicensePath is known:
                    '#   - Write the executable path as LicensePath to registry
                    '#########################################################################################
                    Om_LicensePad = m_Om_ExecutablePath
                    If Strings.Right(Om_LicensePad, 1) <> "\" Then
                        Om_LicensePad = Om_LicensePad & "\"
                    End If
                    Registry.SetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "LicensePath", Om_LicensePad)
                End If

                If Strings.Right(Om_LicensePad, 1) <> "\" Then
                    Om_LicensePad = Om_LicensePad & "\"
                End If
                ' modLicense reads and writes the license at this path, so the path must be set
                ' before ReadKlantcode or UpdateLicense runs.
                modLicense.LicensePath = Om_LicensePad

                ' From here on this flag reflects the chosen license file. It decides whether a
                ' code is asked for and whether downloads start automatically.
                m_In_LicentiebestandBestaat = IO.File.Exists(Om_LicensePad & "license")

                '#########################################################################################
                '#   Ask for Klantcode if:
                '#   - license file does not exist OR
                '#   - function parameter = E_lbToevoegen AND Klantcode = ""
                '#########################################################################################
                If (Not m_In_LicentiebestandBestaat Or m_LicentieBeheer = ENUM_LicentieBeheer.E_lbToevoegen) And m_Om_NieuweKlantcode = "" Then
                    ' A code is asked for when there is no license file yet or /add was given
                    ' without a code. The dialog ends the program when left blank.
                    Add_Klantcode(False)
                End If

                '#########################################################################################
                '#   Read Klantcode from Licensefile.
                '#########################################################################################
                If m_In_Licentiebeheer Then
                    ' License management updates only the current user's license, and only when
                    ' that license file exists.
                    If m_In_LicentiebestandBestaat Then
                        ReadKlantcode()
                        UpdateLicense(Om_Melding)
                    End If
                Else
                    If m_In_LicentiebestandBestaat Then
                        ' Reads the current user's codes first. The profile loop below reads them
                        ' again for each profile it visits.
                        ReadKlantcode()
                    End If

                    ' ProfileList has one subkey per user profile. Each subkey name is used as a
                    ' hive name under HKEY_USERS to find that user's LicensePath.
                    Dim LMRegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\ProfileList")
                    Dim Key As String

                    ' Collects the components of all profiles. Each UpdateLicense call in the loop
                    ' overwrites m_CollectieToDownload, so the results are merged here.
                    NewCollectieToDownload = New Collection
                    NewCollectieToDownload.Clear()

                    For Each Key In LMRegistryKey.GetSubKeyNames
                        Dim KeyPath As String

                        Using SubKey As RegistryKey = LMRegistryKey.OpenSubKey(Key)
                            ' Registry.GetValue returns Nothing when that user's hive is not
                            ' loaded, and the check below then skips the profile.
                            Om_LicensePad = CStr(Registry.GetValue(Registry.Users.ToString & "\" & Key & m_Om_RegisterRootKey, "LicensePath", ""))

                            If Not Om_LicensePad Is Nothing Then
                                If Not Om_LicensePad.EndsWith("\") Then
                                    Om_LicensePad = Om_LicensePad + "\"
                                End If
                                ' An empty path has become "\" after the separator was added. Such
                                ' profiles, and profiles without a license file, are skipped.
                                If Not (Om_LicensePad = "" Or Om_LicensePad = "\") And IO.File.Exists(Om_LicensePad & "license") Then
                                    modLicense.LicensePath = Om_LicensePad
                                    ReadKlantcode()
                                    ' Each profile's license is read and renewed against the
                                    ' server in turn. The resulting component collection is merged
                                    ' below.
                                    UpdateLicense(Om_Melding)
                                    If Not m_CollectieToDownload Is Nothing Then
                                        For Each oComponent As Object In m_CollectieToDownload
                                            ' Merge key. A ".md_" name is keyed without its folder
                                            ' as .mdb, so it matches the same database from any
                                            ' profile. Any other name is keyed by folder and name.
                                            ' Example: "Rente.MD_" gives "|rente.mdb", and folder
                                            ' "HDN\X" with name "A.exe" gives "hdn\x|a.exe". The
                                            ' first component seen for a key is kept.
                                            If InStr(LCase(oComponent.Name), ".md_") > 0 Then
                                                KeyPath = "|" & Replace(LCase(oComponent.Name), ".md_", ".mdb")
                                            Else
                                                KeyPath = LCase(oComponent.MijDir & "|" & oComponent.Name)
                                            End If
                                            If Not NewCollectieToDownload.Contains(KeyPath) Then NewCollectieToDownload.Add(oComponent, KeyPath)
                                        Next
                                    End If
                                End If
                            End If
                        End Using
                    Next

                    ' The merged collection replaces the last profile's collection. This only
                    ' happens when that last call left a collection, so a Nothing result stays
                    ' Nothing.
                    If Not m_CollectieToDownload Is Nothing Then
                        m_CollectieToDownload.Clear()
                        m_CollectieToDownload = NewCollectieToDownload
                    End If
                End If
            Else
                ' Machine-wide licensing: the license file lives in the executable folder, and
                ' only that license is updated.
                modLicense.ExePath = m_Om_ExecutablePath
                modLicense.LicensePath = m_Om_ExecutablePath

                m_In_LicentiebestandBestaat = IO.File.Exists(m_Om_ExecutablePath & "license")

                If (Not m_In_LicentiebestandBestaat Or m_LicentieBeheer = ENUM_LicentieBeheer.E_lbToevoegen) And m_Om_NieuweKlantcode = "" Then
                    Add_Klantcode(False)
                End If

                If m_In_LicentiebestandBestaat Then
                    ReadKlantcode()
                End If

                ' UpdateLicense is retried while it fails and no license file existed. Each retry
                ' asks for the code again, with the contact button shown. With an existing license
                ' the loop stops after the first failure. A blank code ends the program inside
                ' Add_Klantcode.
                Do While Not UpdateLicense(Om_Melding)
                    If Not m_In_LicentiebestandBestaat Then
                        Add_Klantcode(True)
                    Else
                        Exit Do
                    End If
                Loop
            End If

            ' Equivalent to: license management, or an explicit action while a license file
            ' exists. Example: /new on a machine that already has a license updates the license
            ' and closes here. A first install without a license file continues to the download
            ' part.
            If m_In_Licentiebeheer Or Not (m_LicentieBeheer = ENUM_LicentieBeheer.E_lbOnbekend Or Not m_In_LicentiebestandBestaat) Then
                If Not m_In_Licentiebeheer Then
                    Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", CStr(50))
                End If
                ' Close only posts the close, so Exit Sub is needed to keep Load from running on
                ' into the update UI.
                Me.Close()
                Exit Sub
            End If

            If Not m_CollectieToDownload Is Nothing Then
                ' Builds the details list before any message or download, using the final
                ' collection.
                Fill_Listview()
            End If

            '#########################################################################################
            '# Stop watch icon and set icon to normal mode
            '#########################################################################################
            m_IconThread.Suspend()
            ' The animation thread is suspended just above this line, so the static image at index
            ' 8 stays in the tray while the results are shown.
            SysTray.Icon = System.Drawing.Icon.FromHandle(CType(ImgList.Images(8), Bitmap).GetHicon())

            If m_Cd_Mode <> ENUM_StartupMode.E_smSilenceMode Then
                If m_Cd_Mode <> ENUM_StartupMode.E_smSilenceDownload Then
                    If Not m_CollectieToDownload Is Nothing Then
                        If m_CollectieToDownload.Count >= 1 Then
                            ' When the component updater sets In_VelneVan, the download starts at
                            ' once, without showing the found-updates texts.
                            If m_ComponentUpdate.In_VelneVan Then
                                cmdDownload_Click(sender, e)
                                Exit Sub

                                '##############################################################################
                                '# If Autodownload, then start downloading componenten
                                '##############################################################################
                            ElseIf m_Cd_Mode = ENUM_StartupMode.E_smAutoDownload Or m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload Or m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode Or Not m_In_LicentiebestandBestaat Then

                                ' Automatic branch, taken for -a or when there was no license
                                ' file: the texts announce that downloading starts now, and the
                                ' download begins without user action.
                                If m_CollectieToDownload.Count = 1 Then
                                    lblTekst.Text = "Er is een " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "update gevonden. " &
                                                                "De update wordt nu gedownload. De update is " &
                                                                "van kracht nadat Briralia opnieuw is opgestart."
                                Else
                                    lblTekst.Text = "Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates gevonden. " &
                                                                "De updates worden nu gedownload. De updates worden " &
                                                                "van kracht nadat Briralia opnieuw is opgestart."
                                End If
                                LogEvent(EventLogEntryType.Information, "Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates voor Briralia gevonden.", 8002)
                                ' The progress hint tooltip appears only for -a runs on a machine
                                ' without a license file.
                                If m_In_LicentiebestandBestaat = False And m_Cd_Mode = ENUM_StartupMode.E_smAutoDownload Then ToolTip("Briralia is bezig met het downloaden van updates", "Klik op het icoon in de taakbalk om de voortgang te bekijken", True)
                                Me.Visible = True
                                ' 320 is the compact width. cmdDetails_Click widens the form to
                                ' 580 to show the download list.
                                Me.Width = 320

                                ' Set before the download starts, but cmdDownload_Click clears it
                                ' again. It only matters if the download call fails early.
                                m_In_DownloadComplete = True
                                cmdDownload_Click(sender, e)
                            Else
                                ' Interactive branch: show the message and tooltip, then wait for
                                ' the user to press Download.
                                If m_CollectieToDownload.Count = 1 Then
                                    SysTray.Text = "Er is een " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "update gevonden."
                                    lblTekst.Text = "Er is een " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "update gevonden. " &
                                                                "Klik op 'Downloaden' om de update binnen te halen. De update is " &
                                                                "van kracht nadat Briralia opnieuw is opgestart."
                                    LogEvent(EventLogEntryType.Information, SysTray.Text, 8003)
                                    ToolTip("Er is een " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "update gevonden", "Klik hier om verder te gaan")
                                    Me.Visible = True
                                    Me.Width = 320
                                    WindowState = FormWindowState.Normal
                                    m_In_DownloadComplete = True
                                Else
                                    SysTray.Text = "Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates voor Briralia gevonden."
                                    lblTekst.Text = "Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates gevonden. " &
                                                                "Klik op 'Downloaden' om de updates binnen te halen. De updates worden " &
                                                                "van kracht nadat Briralia opnieuw is opgestart."
                                    LogEvent(EventLogEntryType.Information, SysTray.Text, 8004)
                                    ToolTip("Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates gevonden", "Klik hier om verder te gaan")
                                    Me.Visible = True
                                    Me.Width = 320
                                    WindowState = FormWindowState.Normal
                                    m_In_DownloadComplete = True
                                End If
                            End If
                        End If
                    Else
                        '##############################################################################
                        '# If no updates available, exit program. UNLESS unzipped files are waiting
                        '# for installation.
                        '##############################################################################
                        GetAantalFiles(m_Om_DownloadPath)
                        ' With no new updates, files still in the download folder mean an earlier
                        ' download waits for installation, so the Install button is enabled. With
                        ' none, the run logs that nothing was found, writes status 50 and ends.
                        If m_An_Files = 1 Then
                            lblTekst.Text = "Klik op 'Updates Installeren' om het beschikbare update te installeren."
                            ToolTip("Er is een " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "update beschikbaar", "Klik hier om verder te gaan")
                            cmdInstall.Enabled = True
                        ElseIf m_An_Files > 1 Then
                            lblTekst.Text = "Klik op 'Updates Installeren' om de beschikbare updates te installeren."
                            ToolTip("Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates beschikbaar", "Klik hier om verder te gaan")
                            cmdInstall.Enabled = True
                        Else
                            lblTekst.Text = "Briralia heeft geen updates gevonden."
                            LogEvent(EventLogEntryType.Information, lblTekst.Text, 8005)
                            ToolTip("Er zijn geen " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates voor Briralia gevonden.", "Briralia Update Manager zal worden gesloten.", True)
                            Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", "50")
                            Me.Close()
                            End

                        End If
                        ' Reached only when files wait for installation, because the no-files case
                        ' ended the process above.
                        SysTray.Text = "Er zijn geen updates gevonden"

                        cmdDownload.Enabled = False
                        cmdDetails.Enabled = False
                        Me.Visible = True
                        WindowState = FormWindowState.Normal
                        Me.Width = 320

                        m_In_DownloadComplete = True
                    End If
                Else
                    ' Silent-download mode (-t): with at least one update the download starts
                    ' without showing the form, otherwise status 50 is written and the program
                    ' ends.
                    If Not m_CollectieToDownload Is Nothing Then
                        If m_CollectieToDownload.Count >= 1 Then
                            LogEvent(EventLogEntryType.Information, "Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates voor Briralia gevonden.", 8006)
                            cmdDownload_Click(sender, e)
                        Else
                            LogEvent(EventLogEntryType.Information, "Briralia heeft geen " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates gevonden.", 8007)
                            Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", "50")
                            Me.Close()
                            End

                        End If
                    Else
                        Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", "50")
                        Me.Close()
                        End

                    End If
                End If
            Else
                ' Silent mode (-s): the label text is still set for the form, which stays hidden,
                ' and the download starts or the program ends with status 50.
                If Not m_CollectieToDownload Is Nothing Then
                    If m_CollectieToDownload.Count = 1 Then
                        lblTekst.Text = "Er is een " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "update gevonden. " &
                                                    "De update wordt nu gedownload. De update is " &
                                                    "van kracht nadat Briralia opnieuw is opgestart."
                    Else
                        lblTekst.Text = "Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates gevonden. " &
                                                    "De updates worden nu gedownload. De updates worden " &
                                                    "van kracht nadat Briralia opnieuw is opgestart."
                    End If
                    LogEvent(EventLogEntryType.Information, "Er zijn " & CStr(IIf(m_In_AlleenRenteWijzigingen, "rente-", "")) & "updates voor Briralia gevonden.", 8008)
                    If m_CollectieToDownload.Count >= 1 Then
                        cmdDownload_Click(sender, e)
                    Else
                        Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", "50")
                        Me.Close()
                        End

                    End If
                Else
                    Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", "50")
                    Me.Close()
                    End

                End If
            End If
            ' Releases the merged collection built in the per-user branch. m_CollectieToDownload
            ' may still reference it.
            NewCollectieToDownload = Nothing
        Catch ex As Exception
            m_Error.Om_Functie = "frmUpdate_Load"
            ' Load errors are marked critical, so Handle_Error shows or logs them and then ends
            ' the process.
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elKritiek
            Handle_Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a license code in frmKlantcode. In_Contact shows that form's contact button. A
    ''' blank answer ends the program, and a non-blank one is stored in upper case.
    ''' </summary>
    Private Sub Add_Klantcode(ByVal In_Contact As Boolean)
        ' Lets pending UI messages, such as the hidden form's state changes, be processed before
        ' the modal dialog opens.
        Call Windows.Forms.Application.DoEvents()
        frmKlantcode.cmdContact.Visible = In_Contact   ' Update button
        frmKlantcode.ShowDialog()

        m_Om_NieuweKlantcode = UCase(frmKlantcode.txtKlantcode.Text)
        '#########################################################################################
        '# If Klantcode is blank, close program
        '#########################################################################################
        If m_Om_NieuweKlantcode = "" Then
            Me.Close()
            End
        Else
            ' Only a first install without a license file gets the "searching" tooltip after the
            ' code is entered.
            If Not m_In_LicentiebestandBestaat Then
                ToolTip("Briralia is bezig met het zoeken naar updates", "Even geduld a.u.b.", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on m_IconThread and cycles the tray icon through images 5, 6 and 7 until m_In_End is
    ''' set, then shows image 8. It sets the icon from this non-UI thread. Any exception, including
    ''' the one caused by the Abort after the last download, ends in the empty Catch.
    ''' </summary>
    Sub StartIconTimer()
        Dim N_count As Integer = 0

        '#########################################################################################
        '# Wait for thread to be cancelled. Then stop animating Icon. Scince we cannot from a 
        '# different thread, we'll set a global variable.
        '#########################################################################################
        Try
            Do While Not m_In_End
                ' One cycle shows images 5, 6 and 7 with 250 ms before each, so a full turn takes
                ' 750 ms before the m_In_End check repeats.
                N_count = 5
                Do While N_count <= 7
                    System.Threading.Thread.Sleep(250)
                    SysTray.Icon = System.Drawing.Icon.FromHandle(CType(ImgList.Images(N_count), Bitmap).GetHicon())
                    N_count = N_count + 1
                Loop
            Loop

            SysTray.Icon = System.Drawing.Icon.FromHandle(CType(ImgList.Images(8), Bitmap).GetHicon())
        Catch ex As Exception
            ' Do Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts the download chain, either from the button or directly from Load. Load suspends the
    ''' animation thread before calling this, so Resume restarts the spinning icon.
    ''' </summary>
    Private Sub cmdDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownload.Click
        '##############################################################################
        '# Start downloading componenten
        '##############################################################################
        Try
            m_IconThread.Resume()

            ' The status is written before the chain starts. The E_usDownloadDone value below is
            ' written as soon as the first asynchronous request is queued, while the remaining
            ' files are still handled by DownloadFileCompleted.
            Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", CStr(ENUM_UpdateStatus.E_usDownloadStart))
            cmdDownload.Enabled = False
            m_In_DownloadComplete = False

            ' The first download keeps the window normal, so progress is visible. Later runs
            ' minimise, and the Resize handler then hides the form to the tray.
            If m_In_EersteDownload Then
                WindowState = FormWindowState.Normal
                m_In_Minimized = False
            Else
                WindowState = FormWindowState.Minimized
                m_In_Minimized = True
            End If

            LogEvent(EventLogEntryType.Information, "Briralia is bezig met het downloaden van updates.", LOGCODE_BEZIGMETDOWNLOADENUPDATES)

            ' Starts only the first file, from index 1. Each later file is started by
            ' m_WebClient_DownloadFileCompleted.
            ProcessDownloadCollection()

            Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "UpdateStatus", CStr(ENUM_UpdateStatus.E_usDownloadDone))
        Catch ex As Exception
            m_Error.Om_Functie = "cmdDownload_Click"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the window between 320 and 580 pixels by looking at the caption. "Details &gt;&gt;"
    ''' ends in "&gt;" and widens the form, and "&lt;&lt; Details" starts with "&lt;" and narrows
    ''' it.
    ''' </summary>
    Private Sub cmdDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetails.Click
        Try
            If Strings.Right(cmdDetails.Text, 1) = ">" Then
                Me.Width = 580

                cmdDetails.Text = "<< Details"
            ElseIf Strings.Left(cmdDetails.Text, 1) = "<" Then
                Me.Width = 320

                cmdDetails.Text = "Details >>"
            End If
        Catch ex As Exception
            m_Error.Om_Functie = "cmdDetails_Click"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Three cases: when a result or completed download is shown, it closes at once. With the
    ''' "Sluiten" caption it asks before cancelling. Any other caption closes directly. Every close
    ''' path ends the process with End.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim In_Antwoord As Boolean = False

        Try
            If m_In_DownloadComplete Then
                Me.Close()
                End
            ElseIf cmdClose.Text = "Sluiten" Then
                If MsgBox("Wilt u de BriraliaUpdate annuleren?" & vbCrLf & _
                                          "Indien u voor Ja kiest zal de BriraliaUpdate stoppen met downloaden. Indien u voor Nee kiest zal de BriraliaUpdate verder gaan.", MsgBoxStyle.YesNo, "BriraliaUpdate annuleren?") = MsgBoxResult.Yes Then
                    In_Antwoord = True

                    If In_Antwoord Then
                        Me.Close()
                        End

                    End If
                End If
            Else
                Me.Close()
                End

            End If
        Catch ex As Exception
            m_Error.Om_Functie = "cmdClose_Click"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears DownloadComplete, makes sure no instance of the main application is running, then
    ''' starts the installer executable from the executable folder and ends this process. Answering
    ''' No restores DownloadComplete to True and ends without installing.
    ''' </summary>
    Private Sub cmdInstal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInstall.Click
        Dim oProcess As New Process
        Dim oProcesses() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
        Dim In_Met_PopUp As Boolean = False
        Dim cd_EventId As Short = 0
        Dim Antwoord As MsgBoxResult

        Try
            Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DownloadComplete", "False")

            For Each oProcess In oProcesses
                ' The comparison is exact and case-sensitive against the main application's
                ' process name.
                If oProcess.ProcessName = "WelriviaMain" Then
                    ' Waits one second per matching process, giving an instance that is already
                    ' closing the chance to exit before the user is asked.
                    Threading.Thread.Sleep(1000)
                    If Not oProcess.HasExited Then
                        ' The question is asked once. After a Yes, any further matching instances
                        ' are killed without a new prompt, because Antwoord keeps its Yes value.
                        If Not In_Met_PopUp Then
                            Antwoord = (MsgBox(
                                 "Briralia moet eerst gesloten worden om verder te gaan." & vbCrLf &
                                 "Indien u voor Ja kiest zal Briralia gesloten worden. " & vbCrLf &
                                 "Indien u voor Nee kiest zal de installatie van updates afgebroken worden." & vbCrLf & vbCrLf &
                                  "Wilt u Briralia afsluiten?", CType(MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, MsgBoxStyle), _
                                  "Briralia is in gebruik"))
                        End If

                        If Antwoord = MsgBoxResult.No Then
                            Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DownloadComplete", "True")
                            Me.Close()
                            End

                        Else
                            In_Met_PopUp = True
                            If Not oProcess.HasExited Then
                                oProcess.Kill()
                            End If

                            cmdInstall.Enabled = False
                            cd_EventId = LOGCODE_BEZIGMETINSTALLERENUPDATES_2

                        End If
                    End If
                Else
                    ' Runs for every non-matching process. The event code becomes _3 unless a
                    ' killed instance already set _2, and a later kill overwrites _3 with _2. So
                    ' the log shows _2 whenever an instance was closed.
                    cmdInstall.Enabled = False
                    If cd_EventId = 0 Then
                        cd_EventId = LOGCODE_BEZIGMETINSTALLERENUPDATES_3
                    End If
                End If
            Next
            LogEvent(EventLogEntryType.Information, "De Briralia Installer is bezig met het installeren van de updates.", cd_EventId)

            ' The installer path is quoted so that folders with spaces stay one argument. Shell
            ' does not wait, and End follows right after.
            Shell("""" & m_Om_ExecutablePath & "weldario.exe" & """")

            '##############################################################################
            '# Quit Program
            '##############################################################################
            Me.Close()
            End
        Catch ex As Exception
            m_Error.Om_Functie = "cmdInstal_Click"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the license through modLicense.SetupLicense and collects the code of every gebruiker
    ''' element under the root, except the code given with /delete. Any failure is logged with event
    ''' 2003 and raised again as a generic error to the caller.
    ''' </summary>
    Private Sub ReadKlantcode()
        Dim xmlGebruiker As XmlElement
        Dim Nodelist As XmlNodeList
        Dim Om_Klantcode As String = ""
        Dim N_Teller As Integer = 0
        Dim xmlLic As XmlElement

        Try
            m_DocLicentie = New XmlDocument()

            modLicense.SetupLicense(m_DocLicentie)

            ' A license without the expected root element makes xmlLic Nothing. The next call then
            ' throws, and the failure is reported through the Catch.
            xmlLic = CType(m_DocLicentie.SelectSingleNode("welrivia_licentie"), XmlElement)
            Nodelist = xmlLic.SelectNodes("gebruiker")
            For Each xmlGebruiker In Nodelist
                Om_Klantcode = modLicense.Read_XML_Klantcode(xmlGebruiker)

                If Om_Klantcode <> m_Om_VerwijderKlantcode Then
                    ' The array grows by one slot per kept code. Example: codes A, B and C end as
                    ' indexes 0, 1 and 2.
                    ReDim Preserve m_Om_Klantcodes(N_Teller)
                    m_Om_Klantcodes(N_Teller) = Om_Klantcode
                    N_Teller = N_Teller + 1
                End If

            Next
        Catch ex As Exception
            LogEvent(EventLogEntryType.Error, "Fout in ReadKlantcode: " & ex.Message, 2003)
            Err.Raise(vbObjectError + 1, "ReadKlantcode", "Fout in ReadKlantcode")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the update request, posts it to the server, saves the XML response as the license
    ''' through Save, and processes the returned components when this run updates. It returns True
    ''' only when no message was collected. Other failures are raised again with a fixed error
    ''' number.
    ''' </summary>
    Private Function UpdateLicense(ByRef Melding As String) As Boolean
        Dim Om_Url As String
        Dim Om_Object As String

        '#########################################################################################
        '# We will update the license for all customers at once.
        '#########################################################################################
        Om_Url = m_Om_ServerURL & "/Update/Updater.asp"
        Try
            '#########################################################################################
            '# Make Updaterequest xml document
            '#########################################################################################
            If Not Make_Updaterequest(Melding, Not m_Om_NieuweKlantcode = "", m_Om_NieuweKlantcode) Then
                Err.Raise(vbObjectError + 1, Err.Source, "Het maken van een update request is mislukt.")
            End If

            '##############################################################################
            '# Send xml to server
            '##############################################################################
            If Om_Url.Contains("http://www.updateserver.example") Then
                ' Requests to the default update host go over https.
                Om_Url = Om_Url.Replace("http", "https")
            End If
            ' SendXml receives the license management flag next to the document and address, and
            ' returns the server's answer as an XmlDocument.
            Dim xDocResponse As XmlDocument = SendXml(m_DocUpdate, Om_Url, m_In_Licentiebeheer)

            '#########################################################################################
            '# get full xml response string
            '#########################################################################################
            Om_Object = xDocResponse.OuterXml

            '#########################################################################################
            '# Save response to license file.
            '#########################################################################################
            If Not Save(Om_Object, Melding) Then
                ' Save failures are shown in a message box unless the mode is silent. The function
                ' then returns False, which lets the retry loop in Load ask for a new code.
                If Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload And Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode Then
                    MessageBox.Show(Melding, "Briralia Update Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If

            ' A first install shows frmGeduld non-modally while the components are being
            ' processed.
            If Not m_In_LicentiebestandBestaat Then
                frmGeduld.Show()
            End If

            ' Components are only processed on update runs, and only for no explicit action, /add,
            ' or when no license file existed before. License management and /new with an existing
            ' license stop after saving the license.
            If _
                 Not m_In_Licentiebeheer And
                 (m_LicentieBeheer = ENUM_LicentieBeheer.E_lbOnbekend Or m_LicentieBeheer = ENUM_LicentieBeheer.E_lbToevoegen _
                 Or Not m_In_LicentiebestandBestaat) _
             Then
                '#########################################################################################
                '# Process componenten
                '#########################################################################################
                If Not ProcessComponenten(xDocResponse, Melding) Then
                    ' A component failure is only reported. Melding stays non-empty, so the
                    ' function still returns False below.
                    If Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload And Not _
                             m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode Then
                        MessageBox.Show(Melding, "Briralia Update Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If

            If Melding = "" Then
                Return True
            End If
        Catch ex As Exception
            ' Any exception here becomes an error with a fixed number and the current Melding. For
            ' Load this ends in its critical handler.
            Err.Raise(-2147221503, "UpdateLicense", "Fout in UpdateLicense: " & Melding)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads every row of the GebruiksInfo table into an XML document and passes it to
    ''' RegisterData. The rows are deleted only when RegisterData returns an empty string. It
    ''' returns whether rows existed, and False when the table is absent. The SQL Server and Jet
    ''' branches do the same steps against the configured database.
    ''' </summary>
    Private Function MakeGebruiksInfoXml() As Boolean
        Dim xDoc As New XmlDocument
        Dim xmlrow, xmlelm As XmlElement
        Dim I_col As Integer = 0
        Dim In_Recordexists As Boolean = False
        Dim cnSql As SqlClient.SqlConnection
        Dim cnDb As OleDb.OleDbConnection

        Try
            If m_Om_AdviezenDatabaseProvider = "MSSQL" Then
                cnSql = New SqlClient.SqlConnection
                cnSql.ConnectionString = m_Om_SqlConnectionString
                cnSql.Open()
                ' Restrictions are catalog, schema and table, so the result lists the columns of a
                ' table named GebruiksInfo. Zero rows means the table does not exist.
                Dim RestrictionsSchemaColumns() As String = {Nothing, Nothing, "GebruiksInfo"}
                Dim SchemaColumn As DataTable = cnSql.GetSchema("Columns", RestrictionsSchemaColumns)
                If SchemaColumn.Rows.Count = 0 Then
                    '#########################################################################################
                    '# Table does not exist 
                    '#########################################################################################
                    Return False
                Else
                    '#########################################################################################
                    '# Check if table has records
                    '#########################################################################################
                    Dim Om_Query As String = "SELECT * FROM " & "GEBRUIKSINFO"
                    Dim cmdSql As New SqlClient.SqlCommand(Om_Query, cnSql)
                    Dim r As SqlClient.SqlDataReader = cmdSql.ExecuteReader()

                    ' HasRows is checked before reading, so an empty table returns False without
                    ' building or sending any XML.
                    In_Recordexists = r.HasRows()
                    If Not In_Recordexists Then
                        '#########################################################################################
                        '# Table has no records 
                        '#########################################################################################
                        Return In_Recordexists
                    Else
                        '#########################################################################################
                        '# Table has records, start retrieving records and construct xml
                        '#########################################################################################
                        Call CreateProcessingInstruction(xDoc)
                        xmlrow = xDoc.CreateElement("GebruiksInfo")

                        With r
                            While r.Read
                                '#########################################################################################
                                '# Start retrieving record data and write xml
                                '#########################################################################################
                                xmlelm = xDoc.CreateElement(.GetName(0))
                                ' Each row becomes one element named after the first column, with
                                ' that column's value as the Nr attribute. Every other column's
                                ' name and value are passed to AppendNode on that element.
                                xmlelm.SetAttribute("Nr", CStr(.Item(0)))
                                For I_col = 1 To r.FieldCount - 1
                                    '#########################################################################################
                                    '# Include next field in xml
                                    '#########################################################################################
                                    Call AppendNode(xDoc, xmlelm, .GetName(I_col), CStr(.Item(I_col)))
                                Next

                                xmlrow.AppendChild(xmlelm)
                            End While
                            xDoc.AppendChild(xmlrow)
                        End With
                    End If
                    ' The reader is closed before the DELETE command, because a connection cannot
                    ' run a second command while a reader is still open on it.
                    cmdSql.Cancel()
                    r.Close()

                    ' An empty return from RegisterData counts as success. Only then are the rows
                    ' deleted and the connection closed.
                    If RegisterData(xDoc.OuterXml) = "" Then
                        cmdSql = New SqlClient.SqlCommand("DELETE FROM GebruiksInfo", cnSql)
                        cmdSql.ExecuteNonQuery()
                        ' Clean up
                        cmdSql = Nothing
                        cnSql.Close()
                    End If
                End If

            Else
                cnDb = New OleDb.OleDbConnection
                ' The Jet provider opens Adviezen.mdb in the advice data folder, with a database
                ' password in the connection string.
                cnDb.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_Om_AdviezenDatabasePath & "\Adviezen.mdb" & _
                                        ";Jet OLEDB:Database Password=<DATABASE_PASSWORD>"
                cnDb.Open()
                ' Column schema for the Jet database, restricted to the table GebruiksInfo. As in
                ' the SQL branch, no rows means the table is absent.
                Dim SchemaColumn As DataTable = cnDb.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "GebruiksInfo"})
                If SchemaColumn.Rows.Count = 0 Then
                    '#########################################################################################
                    '# Table does not exist 
                    '#########################################################################################
                    Return False
                Else
                    '#########################################################################################
                    '# Check if table has records
                    '#########################################################################################
                    Dim Om_Query As String = "SELECT * FROM " & "GebruiksInfo"
                    Dim cmdDb As New OleDb.OleDbCommand(Om_Query, cnDb)
                    Dim r As OleDb.OleDbDataReader = cmdDb.ExecuteReader()

                    In_Recordexists = r.HasRows()
                    If Not In_Recordexists Then
                        '#########################################################################################
                        '# Table has no records 
                        '#########################################################################################
                        Return In_Recordexists
                    Else
                        '#########################################################################################
                        '# Table has records, start retrieving records and construct xml
                        '#########################################################################################
                        Call CreateProcessingInstruction(xDoc)
                        xmlrow = xDoc.CreateElement("GebruiksInfo")

                        With r
                            While r.Read
                                '#########################################################################################
                                '# Start retrieving record data and write xml
                                '#########################################################################################
                                xmlelm = xDoc.CreateElement(.GetName(0))
                                xmlelm.SetAttribute("Nr", CStr(.Item(0)))
                                For I_col = 1 To r.FieldCount - 1
                                    '#########################################################################################
                                    '# Include next field in xml
                                    '#########################################################################################
                                    Call AppendNode(xDoc, xmlelm, .GetName(I_col), CStr(.Item(I_col)))
                                Next

                                xmlrow.AppendChild(xmlelm)
                            End While
                            xDoc.AppendChild(xmlrow)
                        End With
                    End If
                    ' The Jet reader is closed before the DELETE for the same reason as in the SQL
                    ' branch.
                    cmdDb.Cancel()
                    r.Close()

                    If RegisterData(xDoc.OuterXml) = "" Then
                        cmdDb = New OleDb.OleDbCommand("DELETE FROM GebruiksInfo", cnDb)
                        cmdDb.ExecuteNonQuery()
                        ' Clean up
                        cmdDb = Nothing
                        cnDb.Close()
                    End If
                End If

            End If
            Return In_Recordexists
        Catch ex As Exception
            ' Errors are raised again with Err.Description, which holds the message of the caught
            ' exception.
            Err.Raise(-2147221503, "Make_GebruiksInfoXML", "Fout in Make_GebruiksInfoXML: " & Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Deletes all rows from GebruiksInfo without sending them anywhere. It does nothing when the
    ''' table is missing or already empty.
    ''' </summary>
    Private Sub Delete_GebruikGegevens()
        Dim In_Recordexists As Boolean
        Dim cnSql As SqlClient.SqlConnection
        Dim cnDb As OleDb.OleDbConnection

        Try
            If m_Om_AdviezenDatabaseProvider = "MSSQL" Then
                cnSql = New SqlClient.SqlConnection
                cnSql.ConnectionString = m_Om_SqlConnectionString
                cnSql.Open()
                Dim RestrictionsSchemaColumns() As String = {Nothing, Nothing, "GebruiksInfo"}
                Dim SchemaColumn As DataTable = cnSql.GetSchema("Columns", RestrictionsSchemaColumns)
                If SchemaColumn.Rows.Count = 0 Then
                    '#########################################################################################
                    '# Table does not exist 
                    '#########################################################################################
                    Exit Sub
                Else
                    '#########################################################################################
                    '# Check if table has records
                    '#########################################################################################
                    Dim Om_Query As String = "SELECT * FROM " & "GEBRUIKSINFO"
                    Dim cmdSql As New SqlClient.SqlCommand(Om_Query, cnSql)
                    Dim r As SqlClient.SqlDataReader = cmdSql.ExecuteReader()

                    In_Recordexists = r.HasRows()
                    If Not In_Recordexists Then
                        '#########################################################################################
                        '# Table has no records 
                        '#########################################################################################
                        Exit Sub
                    End If
                    ' The reader must be closed before the DELETE command can run on the same
                    ' connection.
                    cmdSql.Cancel()
                    r.Close()

                    cmdSql = New SqlClient.SqlCommand("DELETE FROM GebruiksInfo", cnSql)
                    cmdSql.ExecuteNonQuery()
                    ' Clean up
                    cmdSql = Nothing
                    cnSql.Close()
                End If

            Else
                cnDb = New OleDb.OleDbConnection
                cnDb.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_Om_AdviezenDatabasePath & "\Adviezen.mdb" & _
                                        ";Jet OLEDB:Database Password=<DATABASE_PASSWORD>"
                cnDb.Open()
                Dim SchemaColumn As DataTable = cnDb.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "GebruiksInfo"})
                If SchemaColumn.Rows.Count = 0 Then
                    '#########################################################################################
                    '# Table does not exist 
                    '#########################################################################################
                    Exit Sub
                Else
                    '#########################################################################################
                    '# Check if table has records
                    '#########################################################################################
                    Dim Om_Query As String = "SELECT * FROM " & "GebruiksInfo"
                    Dim cmdDb As New OleDb.OleDbCommand(Om_Query, cnDb)
                    Dim r As OleDb.OleDbDataReader = cmdDb.ExecuteReader()

                    In_Recordexists = r.HasRows()
                    If Not In_Recordexists Then
                        '#########################################################################################
                        '# Table has no records 
                        '#########################################################################################
                        Exit Sub
                    End If
                    ' Same order for Jet: the reader is closed before the DELETE is executed.
                    cmdDb.Cancel()
                    r.Close()

                    cmdDb = New OleDb.OleDbCommand("DELETE FROM GebruiksInfo", cnDb)
                    cmdDb.ExecuteNonQuery()
                    ' Clean up
                    cmdDb = Nothing
                    cnDb.Close()
                End If
            End If

        Catch ex As Exception
            Err.Raise(-2147221503, "Delete_GebruikGegevens", "Fout in Delete_GebruikGegevens: " & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Builds m_DocUpdate. The velnevan root holds a sender element with code and MAC address, the
    ''' file version of the main executable, the current date and time, then one gebruiker element
    ''' for the new code (when requested) followed by one for each known code. A new code that is
    ''' already in the license shows a message (unless silent) and ends the program.
    ''' </summary>
    Private Function Make_Updaterequest(ByRef Melding As String, ByVal In_InclusiefNieuweLicentie As Boolean, Optional ByVal Om_Klantcode As String = "") As Boolean
        Dim N_Counter As Integer = 0
        Dim xmlElm As XmlElement
        Dim xmlRoot As XmlElement
        Dim Om_pad As String = ""

        Try
            ' The version numbers sent to the server come from the main executable in the
            ' executable folder.
            Om_pad = m_Om_ExecutablePath & "welriviamain.exe"

            '#########################################################################################
            '# Creating main xml document
            '#########################################################################################
            m_DocUpdate = New XmlDocument
            Call CreateProcessingInstruction(m_DocUpdate)

            '#########################################################################################
            '# Create Root node "velnevan"
            '#########################################################################################
            xmlRoot = m_DocUpdate.CreateElement("velnevan")

            '#########################################################################################
            '# Adding subnodes "afzender"
            '#########################################################################################
            xmlElm = m_DocUpdate.CreateElement("afzender")
            ' The sender element carries the new code as its code attribute. When no new code was
            ' given, the optional parameter's default is used.
            xmlElm.SetAttribute("code", Om_Klantcode)
            Call AppendNode(m_DocUpdate, xmlElm, "macadres", GetMACAddress())
            xmlRoot.AppendChild(xmlElm)

            xmlElm = m_DocUpdate.CreateElement("welriviaversie")
            ' Four separate calls read major, minor, revision and build of the same file, one
            ' value per child node.
            Call AppendNode(m_DocUpdate, xmlElm, "major", GetFileVersion_Item(Om_pad, ENUM_FileversionItem.E_fviMajor))
            Call AppendNode(m_DocUpdate, xmlElm, "minor", GetFileVersion_Item(Om_pad, ENUM_FileversionItem.E_fviMinor))
            Call AppendNode(m_DocUpdate, xmlElm, "revision", GetFileVersion_Item(Om_pad, ENUM_FileversionItem.E_fviRevision))
            Call AppendNode(m_DocUpdate, xmlElm, "build", GetFileVersion_Item(Om_pad, ENUM_FileversionItem.E_fviBuild))
            xmlRoot.AppendChild(xmlElm)

            xmlElm = m_DocUpdate.CreateElement("datum")
            Call AppendNode(m_DocUpdate, xmlElm, "dag", CStr(DateAndTime.Day(Now())))
            Call AppendNode(m_DocUpdate, xmlElm, "maand", CStr(Month(Now())))
            Call AppendNode(m_DocUpdate, xmlElm, "jaar", CStr(Year(Now())))
            xmlRoot.AppendChild(xmlElm)

            xmlElm = m_DocUpdate.CreateElement("tijd")
            Call AppendNode(m_DocUpdate, xmlElm, "uur", CStr(Hour(Now())))
            Call AppendNode(m_DocUpdate, xmlElm, "minuut", CStr(Minute(Now())))
            Call AppendNode(m_DocUpdate, xmlElm, "seconde", CStr(Second(Now())))
            xmlRoot.AppendChild(xmlElm)

            ' Duplicate check: when the new code equals any code already read from the license,
            ' the request is not sent at all.
            If Not m_Om_Klantcodes Is Nothing Then
                For N_Counter = LBound(m_Om_Klantcodes) To UBound(m_Om_Klantcodes)
                    If Not Om_Klantcode = "" Then
                        If Om_Klantcode = m_Om_Klantcodes(N_Counter) Then
                            If m_Cd_Mode <> ENUM_StartupMode.E_smSilenceDownload And
                                     m_Cd_Mode <> ENUM_StartupMode.E_smSilenceMode Then _
                                 MessageBox.Show("De licentie met licentiecode " & Om_Klantcode & " is reeds toegevoegd.", "Briralia Update Manager", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Me.Close()
                            End
                        End If
                    End If
                Next
            End If

            ' The new code is listed first, before the existing codes.
            If In_InclusiefNieuweLicentie Then
                xmlElm = m_DocUpdate.CreateElement("gebruiker")
                xmlElm.SetAttribute("code", Om_Klantcode)
                xmlRoot.AppendChild(xmlElm)
            End If
            If Not m_Om_Klantcodes Is Nothing Then
                For N_Counter = LBound(m_Om_Klantcodes) To UBound(m_Om_Klantcodes)
                    xmlElm = m_DocUpdate.CreateElement("gebruiker")
                    xmlElm.SetAttribute("code", m_Om_Klantcodes(N_Counter))
                    xmlRoot.AppendChild(xmlElm)
                Next
            End If

            m_DocUpdate.AppendChild(xmlRoot)

            Return True
        Catch ex As Exception
            ' The caller raises its own error when this returns False, using this text.
            Melding = "Fout in Melding, reden: " & Err.Description
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Selects the component elements from the server response (only Rentebox.mdb when -ru is set)
    ''' and hands them, together with the collected modules, to the component updater. When the
    ''' updater returns a non-empty download collection, the user list and the collection are stored
    ''' through the form's properties. A failure reported by the updater is output but does not
    ''' change the True result.
    ''' </summary>
    Private Function ProcessComponenten(ByRef xDocResponse As XmlDocument, ByRef Result As String) As Boolean
        Dim Om_Melding As String = ""
        Dim Nodelist As XmlNodeList
        Dim xRoot As XmlElement

        ' Without a velnevan root the function returns False with a message, and UpdateLicense
        ' then shows that message unless silent.
        xRoot = CType(xDocResponse.SelectSingleNode("velnevan"), XmlElement)
        If xRoot Is Nothing Then
            Result = "Geen Root element in antwoord server."
            Return False
        End If

        If m_In_AlleenRenteWijzigingen Then
            ' The predicate keeps only component elements whose naam child has exactly the text
            ' Rentebox.mdb.
            Nodelist = xRoot.SelectNodes("component[naam = 'Rentebox.mdb']")
        Else
            Nodelist = xRoot.SelectNodes("component")
        End If

        If Nodelist Is Nothing Then
            Result = "Geen componenten in antwoord server."
            Return False
        End If

        '#########################################################################################
        '# Collect the XmlNode for Maatschappijen and send to update componenten classes
        '#########################################################################################
        With m_ComponentUpdate
            ' The modules document must be set before UpdateComponenten is called, so the updater
            ' sees the modules of all users.
            .XmlMaatschappijen = CollectMaatschappijen(xDocResponse, Om_Melding)
            If Not .UpdateComponenten(Nodelist, Om_Melding) Then
                ' The second argument tells OutputMelding whether the mode is silent. 9004 is the
                ' event code used for this message.
                Call OutputMelding(Om_Melding,
                                   m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload Or m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode,
                                   9004, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            If Not .CollectionToDownload Is Nothing Then
                If .CollectionToDownload.Count <> 0 Then
                    '#########################################################################################
                    '# Get Nodelist of all users in current license.
                    '#########################################################################################
                    NodelistGebruikers = Get_NodelistGebruikers(Om_Melding)
                    CollectieToDownload = .CollectionToDownload
                End If
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Builds a modules document with one module element per distinct code found under any
    ''' gebruiker element of the response. Each module element carries its naam. Example: two users
    ''' who both have module code "XY" give a single module element.
    ''' </summary>
    Private Function CollectMaatschappijen(ByRef xDocResponse As XmlDocument, ByRef Melding As String) As XmlDocument
        Dim xDoc As New XmlDocument
        Dim xGebruiker As XmlElement
        Dim xGeb As XmlElement
        Dim xRoot As XmlElement
        Dim Nodelist As XmlNodeList
        Dim xMod As XmlElement
        Dim xModulesCreated As XmlElement
        Dim Om_Code, Maatschappij As String
        Dim ModuleNodelist As XmlNodeList

        xRoot = CType(xDocResponse.SelectSingleNode("velnevan"), XmlElement)

        '#########################################################################################
        '# Create hoofd-node
        '#########################################################################################
        xModulesCreated = xDoc.CreateElement("modules")

        '#########################################################################################
        '# copy Modules from the response
        '#########################################################################################
        Nodelist = xRoot.SelectNodes("gebruiker")
        For Each xGeb In Nodelist
            ' ModuleNodelist is reassigned inside this loop. For Each has already taken its
            ' enumerator, so the iteration still runs over the user's own module list.
            ModuleNodelist = xGeb.SelectNodes("module")
            If Not ModuleNodelist Is Nothing Then
                For Each xGebruiker In ModuleNodelist
                    Om_Code = GetNodeValue(xGebruiker, "code")
                    Maatschappij = GetNodeValue(xGebruiker, "naam")

                    ' Duplicate check by XPath against the modules built so far. Only the first
                    ' occurrence of a code is copied, including its naam.
                    ModuleNodelist = xModulesCreated.SelectNodes("//module[@code='" & Om_Code & "']")
                    If ModuleNodelist.Count = 0 Then
                        xMod = xDoc.CreateElement("module")
                        xMod.SetAttribute("code", Om_Code)
                        Call AppendNode(xDoc, xMod, "naam", Maatschappij)
                        xModulesCreated.AppendChild(xMod)
                    End If
                Next
            End If
        Next

        Dim xReturnDoc As XmlDocument
        xDoc.AppendChild(xModulesCreated)
        xReturnDoc = xDoc
        xDoc = Nothing
        Return xReturnDoc
    End Function

    ''' <summary>
    ''' Fills the download list in two passes. The first adds one entry per run of adjacent CONTROL,
    ''' TEMPLATE or SCHEMA items of the same module; the second adds one entry per rates database
    ''' file by name. Any error is raised again as a generic error.
    ''' </summary>
    Private Sub Fill_Listview()
        Dim oItem As Object
        Dim Om_Module As String = ""
        Dim N_numFiles As Integer
        Dim Om_CurrKey As String = ""
        Dim Om_ScreenName As String = ""
        Dim N_Teller As Integer = 0
        Dim ControlFiles() As String = {"CONTROL", "TEMPLATE", "SCHEMA"}
        ' Only files named in this list appear in the second pass. Other data files are
        ' downloaded, but they are not listed.
        Dim RenteFiles() As String = {"ADVIEZEN.MD_", "RENTE.MD_", "TARIEVEN.MDB", "TABELLEN.MDB", "VOORWAARDENBOX.MDB", "RENTEKORTING.MD_", "RENTEKORTING.MDB", "KREDIETRENTES.MDB", "RENTEBOX.MDB"}
        Try
            '###
            '# First include the modules, then the databases
            '###
            lvwDownload.Items.Clear()
            N_Teller = 1
            For Each oItem In m_CollectieToDownload
                If In_Array(UCase(oItem.Code), ControlFiles) Then
                    ' Grouping compares each item with the previous module code only. So the items
                    ' of one module must be adjacent in the collection to share one entry.
                    If Om_Module <> oItem.Cd_Module Then
                        Om_Module = CStr(oItem.Cd_Module)
                        Om_CurrKey = Om_Module
                        Om_ScreenName = ScreenName(oItem)
                        N_numFiles = 1
                        ' The module code is the entry's key, so later files of the same module
                        ' can find the entry. ImageIndex 0 then replaces the image key passed in
                        ' the third argument.
                        lvwDownload.Items.Add(Om_CurrKey, Om_ScreenName, Om_ScreenName)
                        lvwDownload.Items(Om_CurrKey).ImageIndex = 0
                        N_Teller = N_Teller + 1
                    Else
                        Om_CurrKey = Om_Module
                        N_numFiles += 1
                        ' A second file of the same module makes the caption plural. Example:
                        ' "Planningbox component" becomes "Planningbox componenten". The caption
                        ' is rebuilt from the stored screen name, so "en" is never added twice.
                        lvwDownload.Items(Om_CurrKey).Text = Om_ScreenName & "en"
                    End If
                End If
            Next

            For Each oItem In m_CollectieToDownload
                If In_Array(UCase(oItem.Name), RenteFiles) Then
                    ' The file name serves as key and text, and the screen name is passed as the
                    ' image key. ImageIndex 0 is set right after.
                    lvwDownload.Items.Add(oItem.Name, oItem.Name, ScreenName(oItem))
                    lvwDownload.Items(oItem.Name).ImageIndex = 0
                    N_Teller = N_Teller + 1
                End If
            Next

        Catch ex As Exception
            Err.Raise(vbObjectError + 1, "Fill_Listview", "Fout in Fill_Listview")
        End Try
    End Sub

    Public Function ScreenName(ByRef FileToDownload As Object) As String
        Dim ControlFiles() As String = {"CONTROL", "TEMPLATE", "SCHEMA"}

        If In_Array(UCase(FileToDownload.Code), ControlFiles) Then
            If FileToDownload.Cd_Module = "PL" Then
                ScreenName = "Planningbox component"
            ElseIf FileToDownload.Cd_Module = "HB" Then
                ScreenName = "Briralia basiscomponent"
            Else
                ScreenName = FileToDownload.MijDescr & " component"
            End If
        Else
            ScreenName = Strings.Left(FileToDownload.Name, InStr(FileToDownload.Name, ".") - 1)
            ScreenName = (UCase(Strings.Left(ScreenName, 1)) & LCase(Mid(ScreenName, 2))) & "database (" & FileToDownload.VersionMajor & _
                      "." & FileToDownload.VersionMinor & "." & FileToDownload.VersionRevision & "." & FileToDownload.VersionBuild & ")"
        End If
    End Function

#End Region

#Region "Downloadgedeelte"

    ''' <summary>
    ''' Starts the download chain at the first item. The collection must hold at least one item,
    ''' because index 1 is read directly. The progress maximum equals the item count.
    ''' </summary>
    Public Sub ProcessDownloadCollection()

        pgbComponenten.Maximum = m_CollectieToDownload.Count()
        m_File_Id = 1
        DownloadFromServer(m_CollectieToDownload(m_File_Id))
    End Sub

    ''' <summary>
    ''' Downloads one component asynchronously into the Download folder. It chooses the local
    ''' subfolder and the server's relative path from the component's Code, passes the file details
    ''' as query-string values, and updates the progress texts. Failures raised while starting the
    ''' request are shown as a connection problem.
    ''' </summary>
    Private Sub DownloadFromServer(ByVal FileData As Object)
        Dim UrlParams As New System.Collections.Specialized.NameValueCollection

        m_WebClient = New Net.WebClient
        With FileData

            ' If it is not an Executable or template or schema component, then change directory to "DATA".
            Dim Om_MapNaam As String
            Dim HDNMap() As String

            ' CONTROL and SCHEMA go to BIN\<folder>\. Example: folder "HDN\ABC" gives local
            ' "BIN\HDN\ABC\" and relative path "\bin\hdn\abc". For module "HB" the local folder is
            ' BIN\ itself, while the relative path still includes the folder.
            If .Code = "CONTROL" Or .Code = "SCHEMA" Then
                If .Cd_Module <> "HB" Then
                    m_DownloadPath = m_Om_DownloadPath & "BIN\" & .MijDir & "\"
                    If .Mijdir = "" Then
                        Om_MapNaam = "\BIN"
                    Else
                        Om_MapNaam = "\BIN\" & .MijDir
                    End If
                Else
                    ' If welrivia base componenent, then use the bin dir
                    m_DownloadPath = m_Om_DownloadPath & "BIN\"
                    If .Mijdir = "" Then
                        Om_MapNaam = "\BIN"
                    Else
                        Om_MapNaam = "\BIN\" & .MijDir
                    End If
                End If
            ' Templates use the same BIN\<folder> structure as control files.
            ElseIf .Code = "TEMPLATE" Then
                ' If thePath is a Template path, use the right structure
                m_DownloadPath = m_Om_DownloadPath & "BIN\" & .MijDir & "\"
                If .Mijdir = "" Then
                    Om_MapNaam = "\BIN"
                Else
                    Om_MapNaam = "\BIN\" & .MijDir
                End If
            Else
                ' Briralia-database components.
                m_DownloadPath = m_Om_DownloadPath & "DATA\"
                Om_MapNaam = "\DATA"
            End If

            ' Dir on a folder path with a trailing backslash returns the first file in that
            ' folder. An empty result, for a missing or empty folder, calls MakeDir, which creates
            ' only the levels that are missing.
            If Dir(m_DownloadPath, FileAttribute.Normal) = "" Then
                Call MakeDir(m_DownloadPath)
            End If

            Om_MapNaam = LCase(Om_MapNaam)
            '##############################################################################
            '# Download the files here
            '##############################################################################

            Try
                m_DownloadFile = m_DownloadPath & .Name
                ' Spaces in query values are sent as the token "[space]". KLANTCODE is always sent
                ' empty by this method.
                UrlParams.Add("BESTANDSNAAM", Replace(.name, " ", "[space]"))
                UrlParams.Add("MODULECODE", CStr(.Cd_Module))
                UrlParams.Add("KLANTCODE", "")
                UrlParams.Add("RELPATH", Replace(Om_MapNaam, " ", "[space]"))
                ' A folder of at least six characters that starts with "HDN" also sends the part
                ' after the first backslash as CD_HDN. Example: "HDN\ABC" sends "ABC". The folder
                ' therefore needs a backslash, otherwise index 1 does not exist.
                If Len(.MijDir) >= 6 Then
                    If UCase(Strings.Left(CStr(.MijDir), 3)) = "HDN" Then
                        HDNMap = Split(.MijDir, "\")
                        UrlParams.Add("CD_HDN", UCase(HDNMap(1)))
                    End If
                End If

                m_WebClient.QueryString.Add(UrlParams)
                ' The proxy is used only when proxy use is on and the proxy object has an address.
                If In_Proxy And Not ProxyServer Is Nothing Then
                    If Not (ProxyServer.Address Is Nothing) Then
                        m_WebClient.Proxy = ProxyServer
                    End If
                End If
                Dim Om_DownloadUrl As String = m_Om_ServerURL & "/Update/Download_WithoutStatistics.asp"
                If Om_DownloadUrl.Contains("http://www.updateserver.example") Then
                    Om_DownloadUrl = Om_DownloadUrl.Replace("http://", "https://")
                End If
                ' Returns as soon as the request is queued. Completion arrives in
                ' m_WebClient_DownloadFileCompleted, and this Catch only covers errors raised
                ' while the request is being started.
                m_WebClient.DownloadFileAsync(New Uri(Om_DownloadUrl), m_DownloadFile)

                lblComponent.Text = "Downloaden " & ScreenName(m_CollectieToDownload(m_File_Id)) & "..."
                ' Overall percentage is Value*100/Maximum + 1. Example: the third of five files
                ' starts with Value 2, giving 2*100/5 + 1 = 41, so "41%". The first file shows
                ' "1%".
                lblComponenten.Text = CStr((pgbComponenten.Value * 100) / (pgbComponenten.Maximum) + 1) & "%"
                SysTray.Text = CStr((pgbComponenten.Value * 100) / (pgbComponenten.Maximum) + 1) & "%"

                pgbComponent.Refresh()
            Catch ex As Exception
                SysTray.Text = "Briralia update kan geen verbinding maken met de updateserver."
                lblTekst.Text = "Mogelijk geen verbinding met INET/Werkzaamheden aan server."
                LogEvent(EventLogEntryType.Warning, SysTray.Text, LOGCODE_GEENVERBINDINGMETUPDATESERVER_1)
                ToolTip("Briralia update kan geen verbinding maken met de updateserver", "Klik hier voor meer informatie")
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Runs when a file download finishes. It unpacks the file, then either starts the next item
    ''' or, after the last one, stops the animation, reports the update date, moves and registers
    ''' shared files, and finishes according to the startup mode. This includes starting the
    ''' installer in silent mode or when In_VelneVan is set.
    ''' </summary>
    Private Sub m_WebClient_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles m_WebClient.DownloadFileCompleted
        Dim Om_Melding As Object = ""
        Try
            '#########################################################################################
            '# If File download succesfull then process file.
            '# If not processed latest item then download next
            '#########################################################################################
            Call WriteFileToDisk()

            ' Example with three items: after items 1 and 2 the index advances and the next
            ' download starts. After item 3 the index equals the count and the finishing branch
            ' runs.
            If m_File_Id <> m_CollectieToDownload.Count Then
                pgbComponenten.Value = m_File_Id
                m_File_Id = m_File_Id + 1

                Call DownloadFromServer(m_CollectieToDownload(m_File_Id))

            ElseIf m_File_Id = m_CollectieToDownload.Count Then
                '#########################################################################################
                '# Stop watch icon and set icon to normal mode
                '#########################################################################################
                m_IconThread.Abort()
                ' The animation thread was aborted just above, so the idle image 8 is set here.
                SysTray.Icon = System.Drawing.Icon.FromHandle(CType(ImgList.Images(8), Bitmap).GetHicon())

                '#########################################################################################
                '# If latest file processed, register
                '#########################################################################################

                If Not m_ComponentUpdate.In_VelneVan Then
                    ' When In_VelneVan is off and the updater's DownloadedFiles count is not zero,
                    ' the run is logged as failed and the program ends.
                    If m_ComponentUpdate.DownloadedFiles.Count <> 0 Then
                        ToolTip("Het downloaden van de updates is mislukt", "U kunt het later nogmaals proberen of contact opnemen met de helpdesk")
                        LogEvent(EventLogEntryType.Error, "Het downloaden van de updates is mislukt.", LOGCODE_HETDOWNLOADENISMISLUKT)
                        Me.Close()
                        End

                    End If
                End If

                If m_Cd_Mode <> ENUM_StartupMode.E_smSilenceMode Then
                    If m_Cd_Mode <> ENUM_StartupMode.E_smSilenceDownload Then
                        ' With In_VelneVan set, the installer is started minimised with -h after
                        ' the form is closed. Close does not stop execution, so the lines below
                        ' still run.
                        If (m_ComponentUpdate.In_VelneVan) Then
                            LogEvent(EventLogEntryType.Information, "De Briralia Installer is bezig met het installeren van de updates.", LOGCODE_BEZIGMETINSTALLERENUPDATES_1)
                            Me.Close()
                            Shell("""" & m_Om_ExecutablePath & "WeldaRio.exe"" -h", AppWinStyle.MinimizedNoFocus)
                        End If

                        cmdDownload.Enabled = False

                        ' The update date is reported for the licensed users, and the shared files
                        ' are moved, before the completion texts are shown.
                        Call Write_Updatedatum(m_NodelistGebruikers, Om_Melding)
                        MoveAndRegister()

                        lblComponent.Text = "Het downloaden van de updates is voltooid."
                        lblComponenten.Text = "100%"
                        SysTray.Text = "Het downloaden van de updates is voltooid."
                        LogEvent(EventLogEntryType.Information, SysTray.Text, LOGCODE_DOWNLOADENVOLTOOID)

                        pgbComponenten.Value = m_File_Id

                        ' After -a or a first install: without a license file the installer starts
                        ' at once through cmdInstal_Click, which ends the process. Otherwise the
                        ' window is restored.
                        If m_Cd_Mode = ENUM_StartupMode.E_smAutoDownload Or Not m_In_LicentiebestandBestaat Then
                            If m_In_LicentiebestandBestaat = False Then
                                cmdInstal_Click(Me, Nothing)
                            Else
                                WindowState = FormWindowState.Normal
                            End If
                        Else
                            If WindowState = FormWindowState.Minimized Then
                                ToolTip("Het downloaden van de updates is voltooid", "Klik hier om verder te gaan.")
                            End If
                        End If

                        ' DownloadComplete = True makes the next run treat this as a later
                        ' download, and cmdInstal_Click clears it again.
                        Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DownloadComplete", "True")
                        m_In_DownloadComplete = True
                        SysTray.Text = ""
                        cmdInstall.Enabled = True

                        Me.Show()
                        WindowState = FormWindowState.Normal
                    Else
                        ' Silent-download mode finishes the file work without any UI and closes,
                        ' leaving the installation for later.
                        Call Write_Updatedatum(m_NodelistGebruikers, Om_Melding)
                        MoveAndRegister()
                        lblComponenten.Text = "100%"

                        Me.Close()
                    End If
                Else
                    ' Silent mode marks the download complete and starts the installer minimised:
                    ' with -h when In_VelneVan is set, otherwise with -s.
                    Call Write_Updatedatum(m_NodelistGebruikers, Om_Melding)
                    MoveAndRegister()
                    lblComponenten.Text = "100%"

                    Registry.SetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DownloadComplete", "True")
                    LogEvent(EventLogEntryType.Information, "De Briralia Installer is bezig met het installeren van de updates.", LOGCODE_BEZIGMETINSTALLERENUPDATES_4)
                    If m_ComponentUpdate.In_VelneVan Then
                        Me.Close()
                        Shell("""" & m_Om_ExecutablePath & "WeldaRio.exe"" -h", AppWinStyle.MinimizedNoFocus)
                    Else
                        Shell("""" & m_Om_ExecutablePath & "WeldaRio.exe"" -s", AppWinStyle.MinimizedNoFocus)
                        Me.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            m_Error.Om_Functie = "m_WebClient_DownloadFileCompleted"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    Private Sub m_WebClient_DownloadProgressChanged(sender As Object, e As Net.DownloadProgressChangedEventArgs) Handles m_WebClient.DownloadProgressChanged
        pgbComponent.Visible = True
        ' Scales the percentage to the bar's own maximum. Example: 37% on a bar with maximum 200
        ' gives 74.
        pgbComponent.Value = CInt(Math.Round(pgbComponent.Maximum * e.ProgressPercentage / 100))
    End Sub

    Private Sub WriteFileToDisk()
        Dim DownloadBytes As Byte()
        Dim Om_Melding As String
        Dim Om_Commando As String = ""

        ' Om_Melding serves here as the executable folder that contains extract.exe.
        Om_Melding = m_Om_ExecutablePath

        DownloadBytes = IO.File.ReadAllBytes(m_DownloadFile)
        EncryptCAB(DownloadBytes)
        IO.File.WriteAllBytes(m_DownloadFile & ".cab", DownloadBytes)

        '#########################################################################################
        '# If Pathname ends on a backslash, then remove it.
        '#########################################################################################
        If Strings.Right(m_DownloadPath, 1) = "\" Then
            m_DownloadPath = Strings.Left(m_DownloadPath, Len(m_DownloadPath) - 1)
        End If

        If Not Om_Melding.EndsWith("\") Then
            Om_Melding = Om_Melding & "\"
        End If

        ' Without the extractor no download can be unpacked, so the program stops after the
        ' message.
        If Not IO.File.Exists(Om_Melding & "extract.exe") Then
            Call OutputMelding("Het programma om gedownloade bestanden uit te pakken (" & Om_Melding & "extract.exe) is niet aanwezig.",
                               m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload Or m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode, 9005, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If
        ' A missing cab is only logged as a warning, and the extract command still runs.
        If Not IO.File.Exists(m_DownloadFile & ".cab") Then
            Call LogEvent(EventLogEntryType.Warning, "Het uit te pakken bestand '" & m_DownloadFile & ".cab' is niet aanwezig.", LOGCODE_HETUITTEPAKKENBESTANDISNIETAANWEZIG)
        End If
        Try
            ' Example command: "C:\App\Bin\extract.exe" "C:\App\Download\DATA\x.md_.cab"
            ' "C:\App\Download\DATA\x.md_" /Y. Every path is quoted so that spaces survive.
            Om_Commando = """" & Om_Melding & "extract.exe"" """ &
                                      m_DownloadFile & ".cab" &
                                      """ """ & m_DownloadFile & """ /Y"
            ' Wait = True blocks until extract.exe exits, so the cab is not deleted while it is
            ' still in use.
            Shell(Om_Commando, AppWinStyle.Hide, True)
        Catch ex As Exception
            Call OutputMelding("Er is een fout ontstaan bij het uitpakken van het bestand '" & m_DownloadFile & ".cab'",
                                m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload Or m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode,
                                5002, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End
        End Try


        IO.File.Delete(m_DownloadFile & ".cab")

    End Sub

    ''' <summary>
    ''' Builds a licentie_gebruikers document with one gebruiker element for each user whose license
    ''' type is "evaluatie" or "licentie", and posts it to the server's update-date page. Any error,
    ''' including a Nothing user list, only sets Melding.
    ''' </summary>
    Private Sub Write_Updatedatum(ByVal NodelistGebruikers As XmlNodeList, ByRef Melding As String)
        Dim xmlkantoor, xmlcurr As XmlElement
        Dim xmlLicentie As XmlElement
        Dim xDoc As XmlDocument
        Dim Om_Type As String
        Dim Om_Klantcode As String

        Try
            xDoc = New Xml.XmlDocument()
            CreateProcessingInstruction(xDoc)

            'Creeer de hoofd-node "licentie_gebruikers"
            xmlcurr = xDoc.CreateElement("licentie_gebruikers")

            '#########################################################################################
            '# Create node for licentie's
            '#########################################################################################
            For Each xmlkantoor In NodelistGebruikers
                '#########################################################################################
                '# Read type of license. Only process evaluatie and licentie types
                '#########################################################################################
                xmlLicentie = CType(xmlkantoor.SelectSingleNode("licentie"), XmlElement)

                ' Users of any other license type are left out of the report.
                Om_Type = GetNodeValue(xmlLicentie, "type")
                If Om_Type = "evaluatie" Or Om_Type = "licentie" Then
                    '#########################################################################################
                    '# Create klantinfo node
                    '#########################################################################################
                    Om_Klantcode = xmlkantoor.Attributes(0).InnerText
                    xmlLicentie = xDoc.CreateElement("gebruiker")
                    xmlLicentie.SetAttribute("code", Om_Klantcode)

                    '#Append Klantinfo node to licentie_gebruikers
                    xmlcurr.AppendChild(xmlLicentie)
                End If
            Next

            xDoc.AppendChild(xmlcurr)

            ' Verstuur Xml
            Dim Om_UpdatedatumUrl As String = m_Om_ServerURL & "/Update/Update_Updatedatum.asp"
            ' The default update host is switched to https here as well.
            If Om_UpdatedatumUrl.Contains("http://www.updateserver.example") Then
                Om_UpdatedatumUrl = Om_UpdatedatumUrl.Replace("http://", "https://")
            End If
            SendXml(xDoc, Om_UpdatedatumUrl, m_In_Licentiebeheer)
        Catch ex As Exception
            ' The error text goes back to the caller through Melding, and no exception leaves this
            ' method.
            Melding = Err.Description
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Copies a downloaded installer executable over the one in the executable folder. It then
    ''' handles a fixed list of shared libraries from Download\Bin: each is unregistered there, and
    ''' moved to the system folder and registered only when the system folder does not have it yet.
    ''' A library already present in the system folder stays in the download folder.
    ''' </summary>
    Private Sub MoveAndRegister()
        Dim Om_pad As String = ""

        ' The system path is given a trailing backslash, because the library names below are
        ' appended to it directly.
        Om_pad = m_Om_SystemPath
        If Not Om_pad.EndsWith("\") Then
            Om_pad = Om_pad + "\"
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\WeldaRio.exe") Then
            ' The attribute of the existing installer is reset first, so a read-only copy can be
            ' overwritten. SetAttr expects that file to exist already.
            SetAttr(m_Om_ExecutablePath & "WeldaRio.exe", FileAttribute.Normal)
            IO.File.Copy(m_Om_DownloadPath & "Bin\WeldaRio.exe", m_Om_ExecutablePath & "WeldaRio.exe", True)
            IO.File.Delete(m_Om_DownloadPath & "Bin\WeldaRio.exe")
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\VSPrint8.ocx") Then
            ' Unregisters the downloaded copy in the download folder before deciding whether to
            ' move it. Every library below follows the same sequence.
            UnRegisterFile(m_Om_DownloadPath & "Bin\VSPrint8.ocx")
            ' An existing system copy is never replaced. Only missing libraries are moved and
            ' registered.
            If Not IO.File.Exists(Om_pad & "VSPrint8.ocx") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\VSPrint8.ocx", Om_pad & "VSPrint8.ocx")
                Call RegisterFile(Om_pad & "VSPrint8.ocx")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\VSPDF8.ocx") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\VSPDF8.ocx")
            If Not IO.File.Exists(Om_pad & "VSPDF8.ocx") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\VSPDF8.ocx", Om_pad & "VSPDF8.ocx")
                Call RegisterFile(Om_pad & "VSPDF8.ocx")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\VSDRAW8.OCX") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\VSDRAW8.OCX")
            If Not IO.File.Exists(Om_pad & "VSDRAW8.OCX") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\VSDRAW8.OCX", Om_pad & "VSDRAW8.OCX")
                Call RegisterFile(Om_pad & "VSDRAW8.OCX")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\PEGOCL.OCX") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\PEGOCL.OCX")
            If Not IO.File.Exists(Om_pad & "PEGOCL.OCX") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\PEGOCL.OCX", Om_pad & "PEGOCL.OCX")
                Call RegisterFile(Om_pad & "PEGOCL.OCX")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\PEGRPCL.DLL") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\PEGRPCL.DLL")
            If Not IO.File.Exists(Om_pad & "PEGRPCL.DLL") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\PEGRPCL.DLL", Om_pad & "PEGRPCL.DLL")
                Call RegisterFile(Om_pad & "PEGRPCL.DLL")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\PESGOCL.OCX") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\PESGOCL.OCX")
            If Not IO.File.Exists(Om_pad & "PESGOCL.OCX") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\PESGOCL.OCX", Om_pad & "PESGOCL.OCX")
                Call RegisterFile(Om_pad & "PESGOCL.OCX")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\msxml4.dll") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\msxml4.dll")
            If Not IO.File.Exists(Om_pad & "msxml4.dll") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\msxml4.dll", Om_pad & "msxml4.dll")
                Call RegisterFile(Om_pad & "msxml4.dll")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\msxml4a.dll") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\msxml4a.dll")
            If Not IO.File.Exists(Om_pad & "msxml4a.dll") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\msxml4a.dll", Om_pad & "msxml4a.dll")
                Call RegisterFile(Om_pad & "msxml4a.dll")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\msxml4r.dll") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\msxml4r.dll")
            If Not IO.File.Exists(Om_pad & "msxml4r.dll") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\msxml4r.dll", Om_pad & "msxml4r.dll")
                Call RegisterFile(Om_pad & "msxml4r.dll")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\msxml6.dll") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\msxml6.dll")
            If Not IO.File.Exists(Om_pad & "msxml6.dll") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\msxml6.dll", Om_pad & "msxml6.dll")
                Call RegisterFile(Om_pad & "msxml6.dll")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\msxml6r.dll") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\msxml6r.dll")
            If Not IO.File.Exists(Om_pad & "msxml6r.dll") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\msxml6r.dll", Om_pad & "msxml6r.dll")
                Call RegisterFile(Om_pad & "msxml6r.dll")
            End If
        End If

        If IO.File.Exists(m_Om_DownloadPath & "Bin\msvcr71.dll") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\msvcr71.dll")
            If Not IO.File.Exists(Om_pad & "msvcr71.dll") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\msvcr71.dll", Om_pad & "msvcr71.dll")
                Call RegisterFile(Om_pad & "msvcr71.dll")
            End If
        End If

        ' Last entry of the fixed list. Each further library needs the same unregister, existence
        ' check, move and register sequence.
        If IO.File.Exists(m_Om_DownloadPath & "Bin\msvcp71.dll") Then
            UnRegisterFile(m_Om_DownloadPath & "Bin\msvcp71.dll")
            If Not IO.File.Exists(Om_pad & "msvcp71.dll") Then
                IO.File.Move(m_Om_DownloadPath & "Bin\msvcp71.dll", Om_pad & "msvcp71.dll")
                Call RegisterFile(Om_pad & "msvcp71.dll")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs RegSvr32 from the system folder silently on the given file. Shell does not wait for it
    ''' to finish, so True is returned before registration is complete.
    ''' </summary>
    Public Function RegisterFile(Filename As String) As Boolean
        '##########################################################################################################
        '# Register file
        '##########################################################################################################
        Shell("""" & m_Om_SystemPath & "\RegSvr32"" /s """ & Filename & """", AppWinStyle.MinimizedFocus)

        Return True
    End Function

    ''' <summary>
    ''' Unregisters silently. Unlike RegisterFile, RegSvr32 is found through the normal program
    ''' search path here, and Shell does not wait.
    ''' </summary>
    Public Function UnRegisterFile(Filename As String) As Boolean
        '##########################################################################################################
        '# UnRegister file
        '##########################################################################################################
        Shell("""RegSvr32"" /s /u """ & Filename & """", AppWinStyle.MinimizedFocus)

        Return True
    End Function

#End Region

#Region "Output gedeelte"

    ''' <summary>
    ''' Creates every missing folder level of a path. Example: "C:\App\Download\BIN\X\" splits into
    ''' "C:", "App", "Download", "BIN", "X" and "", and the empty last part is skipped. A path
    ''' without any separator creates nothing.
    ''' </summary>
    Private Sub MakeDir(ByVal DirName As String)
        Dim I_Teller As Integer
        Dim Paths() As String

        Paths = Split(Replace(DirName, "/", "\"), "\")
        If UBound(Paths) >= 1 Then
            DirName = Paths(0)
            For I_Teller = 1 To UBound(Paths)
                If Not (Paths(I_Teller) = "") Then
                    DirName = DirName & "\" & Paths(I_Teller)
                    ' Dir with the Directory attribute returns the name when that folder exists,
                    ' so existing levels are left alone.
                    If Dir(DirName, FileAttribute.Directory) = "" Then
                        MkDir(DirName)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows frmToolTip modally, so the caller waits until it closes. AutoClose is handed to that
    ''' form to decide whether it closes by itself.
    ''' </summary>
    Private Sub ToolTip(ByVal Titel As String, ByVal Tekst As String, Optional AutoClose As Boolean = False)
        With frmToolTip
            .AutoClose = AutoClose
            .lblTitel.Text = Titel
            .lblTekst.Text = Tekst
            .ShowDialog()
        End With
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' ProcessComponenten sets this with an XmlNodeList. A value of another type fails in the cast.
    ''' </summary>
    Public WriteOnly Property NodelistGebruikers As Object
        Set(value As Object)
            m_NodelistGebruikers = CType(value, XmlNodeList)
        End Set
    End Property

    ''' <summary>
    ''' Assigns the download collection used by Fill_Listview and the download chain. The value must
    ''' be a VB Collection.
    ''' </summary>
    Public WriteOnly Property CollectieToDownload() As Object
        Set(value As Object)
            m_CollectieToDownload = CType(value, Collection)
        End Set
    End Property

    ''' <summary>
    ''' Exposes the license action parsed in Load, boxed as Object.
    ''' </summary>
    Public ReadOnly Property Licentiebeheer() As Object
        Get
            Return m_LicentieBeheer
        End Get
    End Property


#End Region

#Region "Oude versie zonder webserviceupdater"

    ''' <summary>
    ''' Counts all files below the folder, subfolders included, into m_An_Files. A missing folder
    ''' throws, and in Load that ends in the critical handler.
    ''' </summary>
    Private Sub GetAantalFiles(ByVal RootDir As String)
        Dim collReadOnlyCol As Collections.ObjectModel.ReadOnlyCollection(Of String)

        collReadOnlyCol = My.Computer.FileSystem.GetFiles(RootDir, FileIO.SearchOption.SearchAllSubDirectories)
        m_An_Files = collReadOnlyCol.Count

    End Sub

#End Region

#Region "Oude versie Updater"

    '##############################################################################
    '#  De volgende functies komen uit de oude Updater en zijn onderstaand
    '#  toegevoegd zodat ze geupdate en onderhouden kunnen worden.
    '##############################################################################

    Private Sub SysTray_BalloonTipClicked(sender As Object, e As EventArgs) Handles SysTray.BalloonTipClicked
        Try
            ' Restores the form only when it was minimised to the tray. Clicking the balloon of a
            ' visible form changes nothing.
            If m_In_Minimized Then
                Me.Visible = True
                Me.WindowState = FormWindowState.Normal
                Me.TopMost = True
            End If
        Catch ex As Exception
            m_Error.Om_Functie = "SysTray_BalloonTipClicked"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    Private Sub SysTray_Click(sender As Object, e As EventArgs) Handles SysTray.Click
        Try
            ' Same restore for a click on the tray icon. TopMost brings the form in front of other
            ' windows.
            If m_In_Minimized Then
                Me.Visible = True
                Me.WindowState = FormWindowState.Normal
                Me.TopMost = True
            End If
        Catch ex As Exception
            m_Error.Om_Functie = "SysTray_Click"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Minimising hides the form to the tray and records that in m_In_Minimized, which the tray
    ''' click handlers check. Any other size change keeps the form on top.
    ''' </summary>
    Private Sub frmUpdate_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            Me.TopMost = False
            Me.Visible = False
            m_In_Minimized = True
        Else
            Me.TopMost = True
            m_In_Minimized = False
        End If
    End Sub

    Private Sub SysTray_MouseClick(sender As Object, e As MouseEventArgs) Handles SysTray.MouseClick
        Try
            ' Only a right click attaches the context menu, after pending messages have been
            ' processed.
            If e.Button = MouseButtons.Right Then
                Call Windows.Forms.Application.DoEvents()
                SysTray.ContextMenuStrip = SystemTrayMenu
            End If
        Catch ex As Exception
            m_Error.Om_Functie = "SysTray_MouseClick"
            m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elNietKritiek
            Handle_Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The tray menu's close item ends the whole process, including any download that is still
    ''' running.
    ''' </summary>
    Private Sub SluitenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SluitenToolStripMenuItem.Click
        Me.Close()
        End
    End Sub

    Private Sub LogError()
        Dim Types As System.Diagnostics.EventLogEntryType

        ' Maps the stored error level to an event log type. The entry is always written with event
        ' code 9001.
        Select Case m_Error.Cd_ErrorNiveau
            Case ApplicationError.ErrorLevelType.E_elImportant, ApplicationError.ErrorLevelType.E_elOnbekend
                Types = EventLogEntryType.Information
            Case ApplicationError.ErrorLevelType.E_elNietKritiek
                Types = EventLogEntryType.Warning
            Case ApplicationError.ErrorLevelType.E_elKritiek
                Types = EventLogEntryType.Error
        End Select

        LogEvent(Types, m_Error.ToString, 9001)
    End Sub

    ''' <summary>
    ''' Reads a value below the root key. For CurrentUser, some machine-style names are first mapped
    ''' to their per-user names, and a missing value can fall back to the machine hive under the
    ''' original name. A missing or empty result gives the default. Example: ("DatabaseProv",
    ''' "MSACC") on CurrentUser reads AdviezenDatabaseProvider and returns "MSACC" when it is
    ''' missing.
    ''' </summary>
    Private Function Read_RegisterKey(ByVal RootKey As RegistryKey, ByVal Om_Key As String, ByVal Om_DefaultValue As String, Optional ByVal In_FallBack As Boolean = False) As String
        Dim Om_Value As String = ""
        Dim Om_RegKey As String = ""

        ' Registry.CurrentUser always returns the same key object, so the identity test recognises
        ' it.
        If RootKey Is Registry.CurrentUser Then
            Select Case LCase(Om_Key)
                Case "adviezendir"
                    Om_RegKey = "AdviezenDatabaseMap"
                Case "databasedir"
                    Om_RegKey = "AdviezenDatabaseMap"
                Case "servername"
                    Om_RegKey = "AdviezenDatabaseSource"
                Case "databaseprov"
                    Om_RegKey = "AdviezenDatabaseProvider"
                Case "databasename"
                    Om_RegKey = "AdviezenDatabaseName"
                Case Else
                    Om_RegKey = Om_Key
            End Select
        Else
            Om_RegKey = Om_Key
        End If

        ' "nietgevonden" marks a missing value. A key that does not exist makes GetValue return
        ' Nothing, which Visual Basic treats as equal to "" below.
        Om_Value = CStr(Registry.GetValue(RootKey.ToString & m_Om_RegisterRootKey, Om_RegKey, "nietgevonden"))
        ' The fallback only runs when asked for. It uses the caller's original name and default,
        ' because the machine hive keeps the unmapped names.
        If Om_Value = "nietgevonden" And In_FallBack Then
            Om_Value = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, Om_Key, Om_DefaultValue))
        End If

        If Om_Value = "" Or Om_Value = "nietgevonden" Then
            Om_Value = Om_DefaultValue
        End If

        Return Om_Value
    End Function

    ''' <summary>
    ''' Fills the error object from Err and the exception, shows it unless the mode is silent, and
    ''' writes it to the event log. A critical error then ends the process.
    ''' </summary>
    Private Sub Handle_Error(ByVal ex As Exception)
        Me.Cursor = Cursors.Default

        With m_Error
            .Om_Project = Application.ProductName
            .Om_Component = Me.Name
            .Om_Maatschappij = "Briralia Generiek"
            .Om_ProduktNaam = "Briralia Update Manager"
            .Om_MeldingGebruiker = "Er is een fout opgetreden, controleer de invoer..."
            ' Inside a Catch block Visual Basic fills Err from the caught exception, so number,
            ' description and source match ex.
            .Om_Nummer = CStr(Err.Number)
            .Om_Omschrijving = Err.Description
            .Om_Source = Err.Source
            .ExceptionInfo = ex
        End With

        If Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceDownload And Not m_Cd_Mode = ENUM_StartupMode.E_smSilenceMode Then _
            m_Error.ShowError()

        Call LogError()

        If m_Error.Cd_ErrorNiveau = ApplicationError.ErrorLevelType.E_elKritiek Then
            End
        End If
    End Sub

    ''' <summary>
    ''' For four per-user database settings (folder, provider, source and name), a value missing
    ''' from CurrentUser is copied from the machine hive and written to CurrentUser, with fixed
    ''' fallbacks. Values that already exist for the user are left untouched. Errors come back as
    ''' text in Om_Melding.
    ''' </summary>
    Private Sub Copy_LocalMachineToCurrentUser(ByRef Om_Melding As String)
        Dim Om_AdviezenDatabaseMap As String = ""
        Dim Om_AdviezenDatabaseName As String = ""
        Dim Om_AdviezenDatabaseSource As String = ""
        Dim Om_AdviezenDatabaseProvider As String = ""
        Dim In_AdviezenDatabaseWindowsAuthenticatie As Boolean = False
        ' OpenSubKey and CreateSubKey take a path relative to the hive, so the leading backslash
        ' of the root key is dropped.
        Dim Om_RegisterRootKey As String = m_Om_RegisterRootKey.Substring(1)

        Try
            ' Makes sure the user's key exists before any value is read from it or written to it.
            If Registry.CurrentUser.OpenSubKey(Om_RegisterRootKey, False) Is Nothing Then Registry.CurrentUser.CreateSubKey(Om_RegisterRootKey)

            Om_AdviezenDatabaseMap = CStr(Registry.GetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseMap", "SNA"))
            ' "SNA" marks a missing value. The folder comes from the machine AdviezenDir value,
            ' then from DatabaseDir, and may end up empty.
            If Om_AdviezenDatabaseMap = "SNA" Then
                Om_AdviezenDatabaseMap = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "AdviezenDir", ""))
                If Om_AdviezenDatabaseMap = "" Then
                    Om_AdviezenDatabaseMap = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DatabaseDir", ""))
                End If
                Call Registry.SetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseMap", Om_AdviezenDatabaseMap)
            End If

            Om_AdviezenDatabaseProvider = CStr(Registry.GetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseProvider", "SNA"))
            ' A provider missing from both hives becomes "MSACC", the Jet path used elsewhere in
            ' this form.
            If Om_AdviezenDatabaseProvider = "SNA" Then
                Om_AdviezenDatabaseProvider = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DatabaseProv", ""))
                If Om_AdviezenDatabaseProvider = "" Then
                    Om_AdviezenDatabaseProvider = "MSACC"
                End If
                Call Registry.SetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseProvider", Om_AdviezenDatabaseProvider)
            End If

            Om_AdviezenDatabaseSource = CStr(Registry.GetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseSource", "SNA"))
            ' The server name has no further fallback. An empty machine value is stored as empty
            ' for the user.
            If Om_AdviezenDatabaseSource = "SNA" Then
                Om_AdviezenDatabaseSource = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "ServerName", ""))
                Call Registry.SetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseSource", Om_AdviezenDatabaseSource)
            End If

            Om_AdviezenDatabaseName = CStr(Registry.GetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseName", "SNA"))
            ' A database name missing from both hives becomes "Adviezen.mdb".
            If Om_AdviezenDatabaseName = "SNA" Then
                Om_AdviezenDatabaseName = CStr(Registry.GetValue(Registry.LocalMachine.ToString & m_Om_RegisterRootKey, "DatabaseName", ""))
                If Om_AdviezenDatabaseName = "" Then
                    Om_AdviezenDatabaseName = "Adviezen.mdb"
                End If
                Call Registry.SetValue(Registry.CurrentUser.ToString & m_Om_RegisterRootKey, "AdviezenDatabaseName", Om_AdviezenDatabaseName)
            End If

            ' An empty message tells Load that the copy succeeded. Any text makes Load raise a
            ' critical error.
            Om_Melding = ""
        Catch ex As Exception
            Om_Melding = ex.Message()
        End Try
    End Sub

#End Region
End Class
