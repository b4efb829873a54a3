' Event ID constants and one routine that writes an entry to the Windows Application log. The IDs
' are grouped by thousands, and OutputMelding in modCopy passes its code here when it runs
' silently.
Imports System.Diagnostics

Public Module modLogging
    ''' <summary>
    ''' All of these are positive and below 10000, inside the 0 to 65535 range that
    ''' EventLog.WriteEntry accepts for event IDs. Being Int16, they widen to the Integer parameter
    ''' of LogEvent.
    ''' </summary>
    Public Const LOGCODE_FOUTREADKLANTCODE As Int16 = 2003
    Public Const LOGCODE_HETUITTEPAKKENBESTANDISNIETAANWEZIG As Int16 = 5001
    Public Const LOGCODE_FOUTBIJUITVOERENPROGAMMA As Int16 = 5002
    Public Const LOGCODE_BEZIGMETINSTALLERENUPDATES_1 As Int16 = 6001
    Public Const LOGCODE_DOWNLOADENVOLTOOID As Int16 = 6002
    Public Const LOGCODE_GEENVERBINDINGMETUPDATESERVER_1 As Int16 = 7001
    Public Const LOGCODE_BEZIGMETZOEKENUPDATES As Int16 = 8001
    Public Const LOGCODE_UPDATESGEVONDEN_1 As Int16 = 8002
    Public Const LOGCODE_UPDATEGEVONDEN As Int16 = 8003
    Public Const LOGCODE_UPDATESGEVONDEN_2 As Int16 = 8004
    Public Const LOGCODE_GEENUPDATESGEVONDEN_1 As Int16 = 8005
    Public Const LOGCODE_UPDATESGEVONDEN_3 As Int16 = 8006
    Public Const LOGCODE_GEENUPDATESGEVONDEN_2 As Int16 = 8007
    Public Const LOGCODE_UPDATESGEVONDEN_4 As Int16 = 8008
    Public Const LOGCODE_GEENVERBINDINGMETUPDATESERVER_2 As Int16 = 8009
    Public Const LOGCODE_BEZIGMETINSTALLERENUPDATES_2 As Int16 = 8010
    Public Const LOGCODE_BEZIGMETINSTALLERENUPDATES_3 As Int16 = 8011
    Public Const LOGCODE_BEZIGMETINSTALLERENUPDATES_4 As Int16 = 8013
    Public Const LOGCODE_BEZIGMETDOWNLOADENUPDATES As Int16 = 8014
    Public Const LOGCODE_GENERIEK As Int16 = 9001
    Public Const LOGCODE_HETDOWNLOADENISMISLUKT As Int16 = 9002
    Public Const LOGCODE_REGISTERDATA As Int16 = 9003
    Public Const LOGCODE_PROCESSCOMPONENTEN As Int16 = 9004
    Public Const LOGCODE_EXTRACTISNIETAANWEZIG As Int16 = 9005
    Public Const LOGCODE_FOUTREGISTRERENCOMPONENT As Int16 = 9991
    Public Const LOGCODE_FOUTSHUTDOWNBRIRALIA As Int16 = 9992
    Public Const LOGCODE_EXCEPTIONREGISTRERENCOMPONENT As Int16 = 9993
    Public Const LOGCODE_EXCEPTIONVERWERKENRENTE As Int16 = 9994
    Public Const LOGCODE_FOUTINSTALLERENWINDOWSSERVICE As Int16 = 9995
    Public Const LOGCODE_EXCEPTIONINSTALLERENWINDOWSSERVICE As Int16 = 9996
    ''' <summary>
    ''' These codes follow the 999x failure codes in declaration order but are numbered with the
    ''' 8xxx progress codes.
    ''' </summary>
    Public Const LOGCODE_BEZIGREGISTRERENDOWNLOADS As Int16 = 8100
    Public Const LOGCODE_BEZIGREGISTRERENALLEBESTANDEN As Int16 = 8101
    Public Const LOGCODE_BESTANDENREGISTRERENVOLTOOID As Int16 = 8102
    Public Const LOGCODE_BEZIGVERWERKENRENTES As Int16 = 8103
    Public Const LOGCODE_RENTESVERWERKENVOLTOOID As Int16 = 8104
    Public Const LOGCODE_INSTALLERENVOLTOOID As Int16 = 8105
    Public Const LOGCODE_INSTALLERENVOLTOOIDMETFOUTEN As Int16 = 8106
    Public Const LOGCODE_INSTALLERENMISLUKT As Int16 = 8107
    Public Const LOGCODE_INSTALLERENAFGEBROKEN As Int16 = 8108
    Public Const LOGCODE_NIETGEREGISTREERDBESTAND As Int16 = 8109
    Public Const LOGCODE_NIETGEREGISTREERDBESTANDMELDING As Int16 = 8110
    Public Const LOGCODE_INSTALLERENWINDOWSSERVICEVOLTOOID As Int16 = 8111

    ''' <summary>
    ''' Writes to the Application log under the source "Briralia". Any failure is swallowed, so
    ''' logging never stops the caller, but a message can be lost without trace.
    ''' </summary>
    Public Sub LogEvent(ByVal cd_EventType As EventLogEntryType, _
                        ByVal om_Message As String, _
                        ByVal cd_EventId As Integer)
        Dim Ex As Exception

        Try
            ' Creating a source needs administrative rights, and SourceExists can throw when some
            ' logs cannot be read. Either failure lands in the empty Catch, so the entry below is
            ' skipped.
            If Not EventLog.SourceExists("Briralia") Then EventLog.CreateEventSource("Briralia", "Application")
            ' The static call keeps no EventLog instance. A message longer than the log allows, or
            ' an event ID outside 0 to 65535, makes it throw, and that is swallowed as well.
            EventLog.WriteEntry("Briralia", om_Message, cd_EventType, cd_EventId)
        Catch Ex
        End Try

    End Sub

End Module
