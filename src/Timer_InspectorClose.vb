Option Strict On
Option Explicit On
#Disable Warning BC42021 ' Interop type 'Application' cannot be embedded.
#Disable Warning BC42021 ' Interop type 'Explorer' cannot be embedded.
#Disable Warning BC42021 ' Interop type 'Inspector' cannot be embedded.
''' <summary>
''' Holds one inspector and one timer. Calling SetApplicationTimer again stops the timer and
''' replaces both.
''' </summary>
Module Timer_InspectorClose

    Private Const m_section As String = "ReplyToAllMonitor"
    Private Const m_friendlyName As String = "Reply To All Monitor"

    Private WithEvents m_timer As ElnetoTimers.COutlookTimer
    Private m_olInsp As Microsoft.Office.Interop.Outlook.Inspector

    Public Function SetApplicationTimer(ByRef olInsp As Microsoft.Office.Interop.Outlook.Inspector, ByRef refreshFrequency As Integer) As Boolean
        Dim functionName As String = "Timer.StartTimer"
        Dim msg As String = "Timer starting..."
        WriteToLog(functionName, msg)

        m_olInsp = Nothing
        Call KillApplicationTimer()
        m_olInsp = olInsp

        m_timer = New ElnetoTimers.COutlookTimer
        m_timer.CallerSection = m_section
        m_timer.CallerFriendlyName = m_friendlyName
        m_timer.Interval = refreshFrequency
        m_timer.StartTimer()
        SetApplicationTimer = True
    End Function

    Public Function KillApplicationTimer() As Boolean
        Dim functionName As String
        Dim msg As String
        ' The inspector is cleared first, so a tick that still arrives after this point closes
        ' nothing.
        m_olInsp = Nothing

        If Not m_timer Is Nothing Then
            m_timer.StopTimer()
            functionName = "RefreshTimer.KillTimer"
            msg = "Timer stopped"
            WriteToLog(functionName, msg)
            m_timer = Nothing
        End If
        KillApplicationTimer = True
    End Function

    Private Sub m_timer_TimerTick() Handles m_timer.TimerTick
        TimerOccurred()
    End Sub

    Sub TimerOccurred()
        On Error GoTo error_handler

        Dim functionName As String
        Dim msg As String
        If Not m_olInsp Is Nothing Then
            ' olDiscard closes the message window without saving, so unsaved edits are lost with
            ' no prompt.
            m_olInsp.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
            functionName = "Timer.TimerOccurred"
            msg = "Closing inspector"
            WriteToLog(functionName, msg)
        End If

        ' Stopping the timer after the first tick that reaches here makes the close one-shot.
        Call KillApplicationTimer()

        Exit Sub

error_handler:

        msg = "Error occurred.  Reason: " & Err.Description
        ' Stopped before the box, whose wait would let the timer tick into the error again.
        Call KillApplicationTimer()
        ElnetoShared.CYSUtil.YSUtil_MsgBox(msg, Nothing, "ReplyToAllMonitorTimerOccurred")

    End Sub

    ''' <summary>
    ''' Private, so calls in this module log under m_section rather than going through
    ''' GlobalShared.WriteToLog.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        Dim goCLog As New ElnetoShared.CLog
        Call goCLog.SaveMessage(m_section, functionName, msg, False)
        goCLog = Nothing
    End Sub

End Module
#Enable Warning BC42021 ' Interop type 'Application' cannot be embedded.
#Enable Warning BC42021 ' Interop type 'Explorer' cannot be embedded.
#Enable Warning BC42021 ' Interop type 'Inspector' cannot be embedded.
