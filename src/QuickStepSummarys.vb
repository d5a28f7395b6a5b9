' Caches a summary of each message-creating action in the default store's quick steps and tests
' whether an outgoing message matches one of them. Load must run first to store the Outlook
' version and Redemption session. The first Compare call then triggers LoadAllQuickSteps, which
' fills the collection once. Compare walks the cached summaries and hands each recipient check to
' IsOnList. Errors are shown in a message box instead of being thrown, and progress is logged
' through WriteToLog under one fixed section.
Imports System.Collections.ObjectModel
Imports ElnetoShared
Imports ElnetoShared.CYSUtil

''' <summary>
''' Holds one quick step action, not one quick step: a quick step with several qualifying actions
''' yields several entries that share the same Name.
''' </summary>
Public Class CQuickStepSummary
    Private m_name As String
    Private m_subject As String
    ''' <summary>
    ''' The recipients collection is stored exactly as the action returned it and is read later,
    ''' when Compare runs.
    ''' </summary>
    Private m_recipientsList As Redemption.RDORecipients
    Public Property Name As String
        Get
            Return m_name
        End Get
        Set(value As String)
            m_name = value
        End Set
    End Property
    Public Property Subject As String
        Get
            Return m_subject
        End Get
        Set(value As String)
            m_subject = value
        End Set
    End Property
    Public Property RecipientsList As Redemption.RDORecipients
        Get
            Return m_recipientsList
        End Get
        Set(value As Redemption.RDORecipients)
            m_recipientsList = value
        End Set
    End Property
End Class
Public Class CQuickStepSummarys
    ''' <summary>
    ''' Section name passed with every log message written by this class.
    ''' </summary>
    Private Const m_section As String = "ReplyToAllMonitor"
    ''' <summary>
    ''' Filled only by LoadAllQuickSteps and never cleared, so it reflects the quick steps that
    ''' existed when Compare was first called.
    ''' </summary>
    Private m_quickStepSummaryList As Collection(Of ReplyToAllMonitor.CQuickStepSummary) = New Collection(Of CQuickStepSummary)
    ''' <summary>
    ''' Outlook major version; quick steps are read only when this is 14 or higher.
    ''' </summary>
    Private m_olVersion As Int32
    Private m_rdoSession As Redemption.RDOSession
    ''' <summary>
    ''' Set True at the start of loading, even when loading later stops for being offline or for an
    ''' error, so loading is tried at most once per instance.
    ''' </summary>
    Private m_isLoaded As Boolean = False


    Public Function Count() As Int32
        Return m_quickStepSummaryList.Count()
    End Function
    ''' <summary>
    ''' Collection(Of T) indexes from zero, unlike the Outlook and Redemption collections used
    ''' below, which start at one.
    ''' </summary>
    Public Function Item(index As Int32) As ReplyToAllMonitor.CQuickStepSummary
        Return m_quickStepSummaryList.Item(index)
    End Function
    ''' <summary>
    ''' Returns True for the first summary whose subject equals the message subject and whose
    ''' recipient count equals the message's. Each message recipient must also match one of its
    ''' recipients. Any error is shown in a message box and False is returned.
    ''' </summary>
    Public Function Compare(ByRef emailSubject As String,
                            ByRef olRecipients As Microsoft.Office.Interop.Outlook.Recipients) As Boolean

        ' Any runtime error jumps to PROC_ERR, which reports lineNumber: the last checkpoint value
        ' reached, not a source line.
        On Error GoTo PROC_ERR

        Dim retVal As Boolean = False
        Dim i As Int32
        Dim r As Int32

        ' If Load never supplied a version of 14 or higher, the list stays empty and Compare
        ' returns False for every message.
        If Not m_isLoaded Then
            Call LoadAllQuickSteps()
        End If

        'First, find the QuickStep that matches, then check that the recipient list matches.
        Dim qssItem As CQuickStepSummary
        Dim qssRecipientList As Redemption.RDORecipients
        Dim myRecipient As Microsoft.Office.Interop.Outlook.Recipient
        Dim recipientName As String
        Dim allRecipientsFound As Boolean

        ' The values 2 through 14 given to lineNumber are checkpoints that narrow down where an
        ' error happened.
        Dim lineNumber As Int32 = 2

        Call WriteToLog("QuickStepSummarys.Compare", "QuickSteps.Count: " & m_quickStepSummaryList.Count)
        For i = 0 To m_quickStepSummaryList.Count() - 1
            lineNumber = 4
            qssItem = m_quickStepSummaryList.Item(i)
            Call WriteToLog("QuickStepSummarys.Compare", "QuickStep " & i & ": " & qssItem.Name)
            ' Subjects must be equal as whole strings, so a message whose subject has extra text
            ' in front of the quick step subject does not match.
            If qssItem.Subject = emailSubject Then
                Call WriteToLog("QuickStepSummary.Compare", "QuickStep Subject: " & qssItem.Subject)
                lineNumber = 6
                qssRecipientList = qssItem.RecipientsList
                Call WriteToLog("QuickStepSummary.Compare", "QuickStep Recipients.Count: " & qssRecipientList.Count)
                ' Equal counts plus each message recipient finding some match do not force a
                ' one-to-one pairing: two message recipients may both match the same quick step
                ' recipient.
                If qssRecipientList.Count = olRecipients.Count Then
                    ' retVal is set True in advance and reset to False when a recipient is
                    ' missing, after which the outer loop moves on to the next summary.
                    retVal = True
                    allRecipientsFound = True
                    ' Outlook's Recipients collection starts at one.
                    For r = 1 To olRecipients.Count
                        lineNumber = 10
                        myRecipient = olRecipients.Item(r)
                        recipientName = myRecipient.Name
                        lineNumber = 12
                        Call WriteToLog("QuickStepSummary.Compare", "Outlook Recipient: " & recipientName)
                        lineNumber = 14
                        'Check that the recipient is in the quick step list.
                        If Not IsOnList(recipientName, qssRecipientList) Then
                            allRecipientsFound = False
                            Exit For
                        End If
                        myRecipient = Nothing
                    Next
                    If Not allRecipientsFound Then
                        Call WriteToLog("QuickStepSummary.Compare", "Not All Outlook Recipients Found")
                        retVal = False
                    Else
                        Call WriteToLog("QuickStepSummary.Compare", "All Outlook Recipients Found")
                        ' Leaves the outer summary loop at the first full match, so later
                        ' summaries are not checked.
                        Exit For
                    End If
                End If
            End If
        Next

Exit_Proc:
        Return retVal

PROC_ERR:
        ' The message box shows the checkpoint value together with the error description.
        Dim myMsg As String = "Error occurred at line " & lineNumber & ".  Reason: " & Err.Description
        YSUtil_MsgBox(myMsg, MsgBoxResult.Ok, "QuickStepSummarys.Compare")
        retVal = False
        GoTo Exit_Proc

    End Function
    ''' <summary>
    ''' Matching is containment, not equality. It returns True when the Outlook recipient name
    ''' contains any quick step recipient name, ignoring case because of CompareMethod.Text. For
    ''' example, "Ann Lee" contains "ann" at position 1. Because InStr finds an empty search string
    ''' at position 1, an empty quick step recipient name matches any non-empty name.
    ''' </summary>
    Private Function IsOnList(ByVal outlookRecipientName As String, ByVal quickStepSummaryRecipientList As Redemption.RDORecipients) As Boolean

        On Error GoTo PROC_ERR

        Dim retVal As Boolean = False
        Dim i As Int32
        Dim myRecipient As Redemption.RDORecipient
        Dim recipientName As String
        Dim pos As Int32
        Dim lineNumber As Int32 = 2

        ' RDORecipients starts at one.
        For i = 1 To quickStepSummaryRecipientList.Count
            lineNumber = 4
            myRecipient = quickStepSummaryRecipientList.Item(i)
            lineNumber = 6
            recipientName = myRecipient.Name
            ' Logged under the Compare label because Compare is the only caller.
            Call WriteToLog("QuickStepSummary.Compare", "QuickStep Recipient " & i & ": " & recipientName)
            lineNumber = 8
            pos = InStr(outlookRecipientName, recipientName, CompareMethod.Text)
            Call WriteToLog("QuickStepSummary.Compare", "Compare Result: " & pos)
            If pos <> 0 Then
                Return True
            End If
            myRecipient = Nothing
        Next

Exit_Proc:
        Return retVal

PROC_ERR:
        ' retVal is never set True on this path, so an error inside the loop reports as not found.
        Dim myMsg As String = "Error occurred at line " & lineNumber & ".  Reason: " & Err.Description
        YSUtil_MsgBox(myMsg, MsgBoxResult.Ok, "QuickStepSummarys.IsOnList")
        GoTo Exit_Proc
    End Function
    ''' <summary>
    ''' Only stores the version and session; reading the quick steps waits until the first Compare
    ''' call. Always returns True.
    ''' </summary>
    Public Function Load(olVersion As Int32, myRDOSession As Redemption.RDOSession) As Boolean

        m_olVersion = olVersion
        m_rdoSession = myRDOSession
        Return True

    End Function
    ''' <summary>
    ''' Walks every quick step in the default store and every action within it. Each action of the
    ''' seven new-message, forward, reply, reply-all, forward-as-attachment, new-meeting or
    ''' reply-with-meeting kinds becomes a summary with the step's name and the action's subject and
    ''' recipients. Actions of other kinds are skipped. Returns True on success and False when
    ''' offline or after an error.
    ''' </summary>
    Private Function LoadAllQuickSteps() As Boolean

        On Error GoTo PROC_ERR

        Dim retVal As Boolean = False
        Dim rdoStore As Redemption.RDOStore2
        Dim i As Int32
        Dim rdoQuickSteps As Redemption.IRDOQuickSteps
        Dim rdoQuickStep As Redemption.IRDOQuickStep
        Dim j As Int32
        Dim rdoQuickStepActions As Redemption.IRDOQuickStepActions
        Dim rdoQuickStepAction As Redemption.IRDOQuickStepAction
        Dim rdoNewMessageAction As Redemption.RDOQuickStepActionNewMessage
        Dim rdoForwardAction As Redemption.RDOQuickStepActionForward
        Dim rdoReplyAction As Redemption.RDOQuickStepActionReply
        Dim rdoReplyAllAction As Redemption.RDOQuickStepActionReplyAll
        Dim rdoForwardAsAttachmentAction As Redemption.RDOQuickStepActionForwardAsAttachment
        Dim rdoNewMeetingAction As Redemption.RDOQuickStepActionNewMeeting
        Dim rdoReplyWithMeetingAction As Redemption.RDOQuickStepActionReplyWithMeeting

        Dim subject As String
        Dim recipients As Redemption.RDORecipients

        Dim quickStepSummary As CQuickStepSummary
        Dim myMsg As String

        ' Set before any work so that an offline start or a failure is not retried on later
        ' Compare calls.
        m_isLoaded = True
        ' With no network, the method returns False and leaves the list empty.
        If Not My.Computer.Network.IsAvailable Then
            GoTo Exit_Proc
        End If

        ' Below version 14 nothing is read and the method still returns True with an empty list.
        If m_olVersion >= 14 Then
            rdoStore = m_rdoSession.Stores.DefaultStore
            rdoQuickSteps = rdoStore.QuickSteps
            ' The quick steps and action collections both start at one.
            For i = 1 To rdoQuickSteps.Count
                rdoQuickStep = rdoQuickSteps.Item(i)
                Call WriteToLog("QuickStepSummarys.Load", "Loading QuickStep " & i & ": " & rdoQuickStep.Name)
                rdoQuickStepActions = rdoQuickStep.Actions
                For j = 1 To rdoQuickStepActions.Count
                    rdoQuickStepAction = rdoQuickStepActions.Item(j)
                    ' The seven branches differ only in the kind-specific type that the action is
                    ' assigned to before Subject and Recipients are read; supporting a new action
                    ' kind needs another branch of the same shape.
                    If rdoQuickStepAction.Kind = Redemption.rdoQuickStepActionKind.qakNewMessage Then
                        quickStepSummary = New CQuickStepSummary
                        quickStepSummary.Name = rdoQuickStep.Name
                        rdoNewMessageAction = rdoQuickStepAction
                        subject = rdoNewMessageAction.Subject
                        quickStepSummary.Subject = subject
                        recipients = rdoNewMessageAction.Recipients
                        quickStepSummary.RecipientsList = recipients
                        m_quickStepSummaryList.Add(quickStepSummary)
                        ' Clearing these locals drops only the local references; the summary added
                        ' to the list keeps its own reference to the recipients.
                        recipients = Nothing
                        quickStepSummary = Nothing
                        rdoNewMessageAction = Nothing
                    ElseIf rdoQuickStepAction.Kind = Redemption.rdoQuickStepActionKind.qakForward Then
                        quickStepSummary = New CQuickStepSummary
                        quickStepSummary.Name = rdoQuickStep.Name
                        rdoForwardAction = rdoQuickStepAction
                        subject = rdoForwardAction.Subject
                        quickStepSummary.Subject = subject
                        recipients = rdoForwardAction.Recipients
                        quickStepSummary.RecipientsList = recipients
                        m_quickStepSummaryList.Add(quickStepSummary)
                        recipients = Nothing
                        quickStepSummary = Nothing
                        rdoForwardAction = Nothing
                    ElseIf rdoQuickStepAction.Kind = Redemption.rdoQuickStepActionKind.qakReply Then
                        quickStepSummary = New CQuickStepSummary
                        quickStepSummary.Name = rdoQuickStep.Name
                        rdoReplyAction = rdoQuickStepAction
                        subject = rdoReplyAction.Subject
                        quickStepSummary.Subject = subject
                        recipients = rdoReplyAction.Recipients
                        quickStepSummary.RecipientsList = recipients
                        m_quickStepSummaryList.Add(quickStepSummary)
                        recipients = Nothing
                        quickStepSummary = Nothing
                        rdoReplyAction = Nothing
                    ElseIf rdoQuickStepAction.Kind = Redemption.rdoQuickStepActionKind.qakReplyAll Then
                        quickStepSummary = New CQuickStepSummary
                        quickStepSummary.Name = rdoQuickStep.Name
                        rdoReplyAllAction = rdoQuickStepAction
                        subject = rdoReplyAllAction.Subject
                        quickStepSummary.Subject = subject
                        recipients = rdoReplyAllAction.Recipients
                        quickStepSummary.RecipientsList = recipients
                        m_quickStepSummaryList.Add(quickStepSummary)
                        recipients = Nothing
                        quickStepSummary = Nothing
                        rdoReplyAllAction = Nothing
                    ElseIf rdoQuickStepAction.Kind = Redemption.rdoQuickStepActionKind.qakForwardMessageAsAttachment Then
                        quickStepSummary = New CQuickStepSummary
                        quickStepSummary.Name = rdoQuickStep.Name
                        rdoForwardAsAttachmentAction = rdoQuickStepAction
                        subject = rdoForwardAsAttachmentAction.Subject
                        quickStepSummary.Subject = subject
                        recipients = rdoForwardAsAttachmentAction.Recipients
                        quickStepSummary.RecipientsList = recipients
                        m_quickStepSummaryList.Add(quickStepSummary)
                        recipients = Nothing
                        quickStepSummary = Nothing
                        rdoForwardAsAttachmentAction = Nothing
                    ElseIf rdoQuickStepAction.Kind = Redemption.rdoQuickStepActionKind.qakNewMeeting Then
                        quickStepSummary = New CQuickStepSummary
                        quickStepSummary.Name = rdoQuickStep.Name
                        rdoNewMeetingAction = rdoQuickStepAction
                        subject = rdoNewMeetingAction.Subject
                        quickStepSummary.Subject = subject
                        recipients = rdoNewMeetingAction.Recipients
                        quickStepSummary.RecipientsList = recipients
                        m_quickStepSummaryList.Add(quickStepSummary)
                        recipients = Nothing
                        quickStepSummary = Nothing
                        rdoNewMeetingAction = Nothing
                    ElseIf rdoQuickStepAction.Kind = Redemption.rdoQuickStepActionKind.qakReplyWithMeeting Then
                        quickStepSummary = New CQuickStepSummary
                        quickStepSummary.Name = rdoQuickStep.Name
                        rdoReplyWithMeetingAction = rdoQuickStepAction
                        subject = rdoReplyWithMeetingAction.Subject
                        quickStepSummary.Subject = subject
                        recipients = rdoReplyWithMeetingAction.Recipients
                        quickStepSummary.RecipientsList = recipients
                        m_quickStepSummaryList.Add(quickStepSummary)
                        recipients = Nothing
                        quickStepSummary = Nothing
                        rdoReplyWithMeetingAction = Nothing
                    End If
                Next
                rdoQuickStep = Nothing
            Next
            rdoQuickSteps = Nothing
            rdoStore = Nothing
        End If
        ' Returning here skips Exit_Proc, whose retVal is still False; only the offline and error
        ' paths reach that label.
        Return True

Exit_Proc:
        Return retVal

PROC_ERR:
        ' Unlike the other handlers, this message carries no checkpoint, only the error
        ' description.
        myMsg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(myMsg, MsgBoxResult.Ok, "QuickStepSummarys.LoadAllQuickSteps")
        GoTo Exit_Proc


    End Function
    ''' <summary>
    ''' Each call creates a new CLog and writes under m_section, so every message from this class
    ''' lands in the same section whatever functionName says.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        Dim myLog As CLog = New CLog
        Call myLog.SaveMessage(m_section, functionName, msg, False)
        myLog = Nothing
    End Sub
End Class
