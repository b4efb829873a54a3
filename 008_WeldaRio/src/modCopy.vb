' Small helpers for the copy tool: an array membership test, a file version string, an attribute
' mask, and OutputMelding. In silent mode OutputMelding writes to the event log through LogEvent
' instead of showing a message box, so nothing waits for a user.
Imports System.Windows.Forms
Imports System.ServiceProcess
Imports System.IO

Public Module modCopy
    Public Enum ENUM_LogLevel
        E_llVerbose = 1
        E_llInformation = 2
        E_llWarning = 3
        E_llError = 4
        E_llCritical = 5
    End Enum
    ''' <summary>
    ''' Values rise from start through download and copy to ready, with gaps between the steps.
    ''' </summary>
    Public Enum ENUM_UpdateStatus
        E_usOnbekend = 0
        E_usUpdateStart = 5
        E_usDownloadStart = 10
        E_usDownloadDone = 15
        E_usCopyStart = 20
        E_usCopyDone = 25
        E_usUpdateReady = 50
    End Enum

    ''' <summary>
    ''' Linear scan from LBound to UBound that stops at the first equal element; for 3 in {1, 3, 5}
    ''' it checks indices 0 and 1 and returns True. For an empty array UBound is below LBound, so
    ''' the loop never runs and the result is False.
    ''' </summary>
    Public Function In_Array(ByVal Value, ByVal Value_Array) As Boolean
        Dim l_iCounter_Array As Integer
        l_iCounter_Array = 0
        In_Array = False
        l_iCounter_Array = LBound(Value_Array)
        Do Until (l_iCounter_Array > (UBound(Value_Array)) Or (In_Array = True))
            In_Array = (Value = Value_Array(l_iCounter_Array))
            l_iCounter_Array = l_iCounter_Array + 1
        Loop
    End Function

    Public Function GetFileVersion(ByVal Om_FileName As String) As String
        GetFileVersion = ""
        Dim myFileVersionInfo As FileVersionInfo

        myFileVersionInfo = FileVersionInfo.GetVersionInfo(Om_FileName)
        GetFileVersion = myFileVersionInfo.FileMajorPart & "." & myFileVersionInfo.FileMinorPart & "." & myFileVersionInfo.FileBuildPart & "." & myFileVersionInfo.FilePrivatePart
    End Function

    Public Function RemoveAttribute(ByVal attributes As FileAttributes, _
                                    ByVal attributesToRemove As FileAttributes) _
        As FileAttributes
        ' Clears only the given bits: ReadOnly Or Archive (33) with ReadOnly removed gives Archive
        ' (32).
        Return attributes And Not attributesToRemove
    End Function

    Public Function OutputMelding(ByVal meldingTekst As String, _
                                  ByVal silenceMode As Boolean, _
                                  Optional ByVal meldingCode As Integer = 0, _
                                  Optional ByVal messageboxButton As MessageBoxButtons = MessageBoxButtons.OK, _
                                  Optional ByVal messageboxIcon As MessageBoxIcon = MessageBoxIcon.Error) As Boolean
        Dim meldingResult As Boolean
        Dim eventType As EventLogEntryType
        Dim messageboxResult As DialogResult

        '- Output message
        If silenceMode = True Then
            ' Hand and Stop share the Error value and Exclamation shares Warning, so they map the
            ' same way; Question, Information and None are logged as information.
            Select Case messageboxIcon
                Case MessageBoxIcon.Error
                    eventType = EventLogEntryType.Error
                Case MessageBoxIcon.Warning
                    eventType = EventLogEntryType.Warning
                Case Else
                    eventType = EventLogEntryType.Information
            End Select
            LogEvent(eventType, meldingTekst, meldingCode)
        Else
            messageboxResult = MessageBox.Show( _
                meldingTekst, _
                "Briralia Copytool", _
                messageboxButton, _
                messageboxIcon _
            )
            meldingResult = (messageboxResult = Windows.Forms.DialogResult.OK Or _
                                   messageboxResult = Windows.Forms.DialogResult.Yes)
        End If

        ' In silent mode this is always False; when a box is shown it is True only if the user
        ' chose OK or Yes.
        Return meldingResult
    End Function

End Module
