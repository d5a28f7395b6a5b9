' Decides whether a Reply To All should go ahead by examining a message's recipients and asking
' the user when the reply looks risky. Two recursive searches walk distribution lists member by
' member and pass each non-list member to IsMyName. One reads an ADO recordset over the list's
' MAPI table and the other uses the Members collection. The BCC, multiple-recipient and
' distribution-list checks each return True only when the user answers No to their prompt. When
' the SelfRemovalEnabled setting is non-zero, the click handler cancels the built-in action and
' runs HandleReplyToAll, which creates the reply and hands it to RemoveMyself, for each selected
' item or for the open item.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ElnetoInterfaceEngine
Imports Microsoft.Office.Interop
Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports ElnetoShared
Imports System.Collections.Generic
Imports ADODB
Imports Microsoft.VisualBasic.ApplicationServices
Imports Redemption

Partial Public Class CReplyToAllMonitor

    Implements ElnetoInterfaceEngine.IModuleAPI

    ''' <summary>
    ''' Walks the members of the address entry with the given ID. Distribution lists are searched
    ''' recursively, and every other member is compared with IsMyName. The search stops at the first
    ''' match.
    ''' </summary>
    Private Function SearchForMeInListOfAddressEntries(myRDOSession As Redemption.RDOSession,
                                                       ByVal myEntryId As String,
                                                       ByVal ReceivedByEmailName As String,
                                                       ByVal ReceivedByEmailAddress As String) As Boolean

        Dim rdoAddressEntry As Redemption.RDOAddressEntry
        Dim myRDOAddressEntries As Redemption.RDOAddressEntries
        Dim resultsTable As Redemption.MAPITable
        Dim ado As Object
        Dim recipientRecord As Object
        ' This is a step marker reported by the error handler. Its values are labels set before
        ' each stage, not source positions.
        Dim currentLine As Integer

        Dim keywordsToLookFor = New CKeywords ' Specify the instance of CKeywords to use.

        On Error GoTo ErrorHandler

        currentLine = 2

        ' Setup the CKeyword instance with the email addresses we care about.
        keywordsToLookFor.KeywordListDelimiter = "; "
        keywordsToLookFor.KeywordList = ReceivedByEmailName & "; " & ReceivedByEmailAddress

        Dim foundMe As Boolean = False

        currentLine = 4

        ' The entry ID can name a list at any nesting level. When no entry comes back, the warning
        ' branch below logs it and the result stays False.
        rdoAddressEntry = myRDOSession.GetAddressEntryFromID(myEntryId)
        If rdoAddressEntry IsNot Nothing Then

            currentLine = 6

            Dim aliasName As String = rdoAddressEntry.Name
            myRDOAddressEntries = rdoAddressEntry.Members

            WriteToLog("SearchforMeInListOfAddressEntries", "Working on " & aliasName & " with " & CStr(myRDOAddressEntries.Count) & " members")

            If myRDOAddressEntries IsNot Nothing Then

                currentLine = 8

                resultsTable = myRDOAddressEntries.MAPITable

                currentLine = 11

                ' ExecSQL returns an ADO recordset with four columns per member. The loop reads
                ' them by position as full name, address, a numeric list type and entry ID.
                ado = resultsTable.ExecSQL("SELECT FullName, ""http://schemas.microsoft.com/mapi/proptag/0x3003001E"", ""http://schemas.microsoft.com/mapi/proptag/0x39000003"", EntryID FROM AddressEntries")
                Dim recipFullName As String
                Dim recipAddress As String
                Dim recipAddressListType As Integer
                Dim recipEntryId As String

                currentLine = 12

                ' RecordCount fixes the number of passes up front, and MoveNext advances the
                ' cursor at the end of each pass. An Exit For therefore skips the advance.
                For i As Integer = 1 To ado.RecordCount
                    currentLine = 14
                    ' Appending an empty string stores a null text field as an empty string. The
                    ' list type column is assigned without that guard.
                    recipFullName = ado.Fields(0).Value & ""
                    recipAddress = ado.Fields(1).Value & ""
                    recipAddressListType = ado.Fields(2).Value
                    recipEntryId = ado.Fields(3).Value & ""

                    currentLine = 16
                    ' rdoAddressEntry.AddressListType - Sender: olList = 3 (DL = 1; Contact = 5)
                    '                                 - Recipient: olList = 0 
                    '                                 - olList = 5 = Contact (a pain in the neck as the next address entry to check is often an Exchange legacydn address belonging to the contact)
                    '                                 - olList = 1 = dl (good without any pains)
                    If recipAddressListType = Outlook.OlDisplayType.olDistList Or recipAddressListType = Outlook.OlDisplayType.olPrivateDistList Then
                        WriteToLog("SearchForMeInListOfAddressEntries", "Found DL to check")

                        ' Public and private lists both recurse with the nested list's entry ID.
                        ' The loop leaves on the first True, so a match is never overwritten by a
                        ' later member.
                        foundMe = SearchForMeInListOfAddressEntries(myRDOSession, recipEntryId, ReceivedByEmailName, ReceivedByEmailAddress)
                        If foundMe Then
                            Exit For
                        End If
                    Else
                        WriteToLog("SearchForMeInListOfAddressEntries", "Checking RecipFullName: " & recipFullName & "; Checking RecipAddress: " & recipAddress)
                        ' Every other display type, contacts included, is judged only by IsMyName
                        ' on this row's address and full name.
                        If IsMyName(recipAddress, recipFullName) Then
                            WriteToLog("SearchForMeInListOfAddressEntries", "Found my name in " & aliasName)

                            foundMe = True
                            Exit For
                        End If
                    End If

                    currentLine = 18
                    ado.MoveNext()
                Next

                ado = Nothing
                resultsTable = Nothing
            End If

            myRDOAddressEntries = Nothing
        Else
            ' Most likely due to an empty legacyExchangDN for the Organizational Units on the domain.
            WriteToLog("SearchForMeInListOfAddressEntries", "Warning: Did not find AddressEntry for Entry Id: " & myEntryId)
        End If

        ' The result is set only on the normal path, and the COM references are released after it.
        SearchForMeInListOfAddressEntries = foundMe
        myRDOAddressEntries = Nothing
        recipientRecord = Nothing
        ado = Nothing
        resultsTable = Nothing
        rdoAddressEntry = Nothing
        Exit Function

ErrorHandler:
        Dim s As String
        s = "Error occurred at line " & currentLine & ".  Reason: " & Err.Description

        YSUtil_MsgBox(s, , "ReplyToAllMonitor.SearchForMeInListOfAddressEntries")

        ' Any error is shown in a message box and the function returns True, so a failed search
        ' counts the same as finding the user.
        SearchForMeInListOfAddressEntries = True
    End Function

    ''' <summary>
    ''' Warns that the user may have been BCC'ed when neither the recipients nor any list among them
    ''' contain the user. askedUser becomes True only when the prompt is shown. The result is True
    ''' only on a No answer.
    ''' </summary>
    Private Function CheckForBCCWarningSlow(ByVal RDOmail As Redemption.RDOMail, ByRef askedUser As Boolean) As Boolean

        On Error GoTo ErrorHandler

        Dim answer As MsgBoxResult
        Dim currentLine As Integer

        currentLine = 2

        If RDOmail IsNot Nothing Then

            currentLine = 4

            currentLine = 6

            WriteToLog("CheckForBCCWarningSlow", "SafeItem.Subject: " & RDOmail.Subject)

            ' CC entries are included in the recipients list, so no need to include it in the seperate CheckforBCCWarning.
            currentLine = 8

            Dim recipients As Redemption.RDORecipients = RDOmail.Recipients

            WriteToLog("CheckForBCCWarningSlow", "SafeItem.Recipients.Count: " & recipients.Count)

            WriteToLog("CheckForBCCWarningSlow", "Phrase Count: " & m_addresses.PhraseCount())

            ' check starts True, and any sign that the user is among the recipients clears it.
            ' Nothing sets it back to True.
            Dim check = True

            currentLine = 10

            Dim nIndex As Integer

            ' Recipients are walked from last to first. IsMe on a direct recipient ends the loop
            ' at once, while a list containing the user only clears check and the walk goes on.
            For nIndex = recipients.Count To 1 Step -1

                currentLine = 12
                ' recipient.DisplayType - Recipient Type: olList = 0
                '                       - Sender Type:    olList = 3
                '                       - olList = 1 = dl

                Dim recipient = recipients.Item(nIndex)

                currentLine = 14

                If IsMe(recipient) Then
                    currentLine = 16

                    WriteToLog("CheckForBCCWarningSlow", "Found myself: " & recipient.Name)

                    currentLine = 18

                    check = False

                    recipient = Nothing
                    Exit For
                Else
                    currentLine = 20

                    ' Lists are expanded only while a network is reported available. Offline, only
                    ' IsMe can clear check, so a user reached only through a list gets the
                    ' warning.
                    If My.Computer.Network.IsAvailable Then
                        ' Only olDistList is expanded here; other display types are skipped.
                        If recipient.DisplayType = Redemption.rdoDisplayTypes.olDistList Then
                            Dim addressEntry = recipient.AddressEntry

                            Dim searchSuccess = SearchForMeInDL(addressEntry)

                            addressEntry = Nothing

                            ' A list holding the user clears check, and a later list without the
                            ' user does not set it again.
                            If searchSuccess Then check = False

                        End If

                        recipient = Nothing
                    End If
                End If
            Next

            ' Example: with two recipients, neither IsMe and one a list without the user, check
            ' stays True and the prompt appears. Yes then returns False and No returns True.
            If check Then

                askedUser = True

                ' The prompt wording comes from this module's registry section, falling back to
                ' the built-in text.
                Dim warningText As String = GetSetting(YSUtil_GetAppTitle(), m_section, "BCCWarningPrompt", "It appears that you were BCC'ed on this message.  Are you sure you want to reply to all recipients?")
                answer = MsgBox(warningText, MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, m_friendlyName)

                If answer = MsgBoxResult.No Then
                    CheckForBCCWarningSlow = True
                End If


            End If

            recipients = Nothing
        End If
        Exit Function

' The error is shown and cleared, and the function returns the result set so far, which is False
' unless a No was recorded.
ErrorHandler:
        Dim s As String
        s = "Error occurred at line " & currentLine & ".  Reason: " & Err.Description

        YSUtil_MsgBox(s, MsgBoxResult.Ok, "ReplyToAllMonitor.CheckForBCCWarningSlow")

        Err.Clear()
    End Function

    ''' <summary>
    ''' Recursively searches a list's Members for the user and returns True on the first match. An
    ''' entry with no members returns False, as does any error, which is also shown in a message
    ''' box.
    ''' </summary>
    Private Function SearchForMeInDL(ByVal RDOAddressEntry As Redemption.RDOAddressEntry) As Boolean

        Dim nIndex As Integer

        On Error GoTo ErrorHandler

        Dim currentLine As Integer = 2

        SearchForMeInDL = False

        If RDOAddressEntry IsNot Nothing Then

            If RDOAddressEntry.Members IsNot Nothing Then
                ' Count is read once when the loop starts, and Members.Item is 1-based.
                For nIndex = 1 To RDOAddressEntry.Members.Count
                    Dim addressEntry As Redemption.RDOAddressEntry
                    Dim emailAddress As String
                    Dim emailName As String

                    currentLine = 10

                    addressEntry = RDOAddressEntry.Members.Item(nIndex)
                    emailAddress = addressEntry.SMTPAddress
                    emailName = addressEntry.Name

                    WriteToLog("SearchforMeInDL", "Checking: " & emailName & " (" & emailAddress & ")")

                    ' The branch depends only on whether Members is non-Nothing, not on a display
                    ' type. Any entry exposing a member collection is searched as a nested list.
                    If addressEntry.Members IsNot Nothing Then

                        currentLine = 14

                        If SearchForMeInDL(addressEntry) Then
                            currentLine = 16
                            WriteToLog("SearchforMeInDL", "Found myself in nested DL: " & emailName)

                            SearchForMeInDL = True

                            addressEntry = Nothing
                            Exit For
                        End If

                    Else

                        currentLine = 20

                        ' Leaf members are compared by SMTP address and display name.
                        If IsMyName(emailAddress, emailName) Then
                            currentLine = 22
                            WriteToLog("SearchforMeInDL", "Found myself: " & emailAddress)

                            SearchForMeInDL = True
                            addressEntry = Nothing
                            Exit For

                        End If
                    End If

                    addressEntry = Nothing
                Next
            End If
        End If

        ' This clears only the method's own reference to the ByVal parameter.
        RDOAddressEntry = Nothing
        Exit Function

ErrorHandler:
        Dim s As String
        s = "Error occurred at line & " & currentLine & ".  Reason: " & Err.Description

        YSUtil_MsgBox(s, , "ReplyToAllMonitor.SearchForMeInDL")

    End Function

    ''' <summary>
    ''' Asks before replying to more than one recipient, or to a single recipient that
    ''' IsRecipientADLSafeMail treats as a list. Returns True only when the user answers No.
    ''' </summary>
    Private Function CheckForMultipleRecipients(ByVal RDOmail As Redemption.RDOMail) As Boolean

        Dim currentLine As Integer = 2

        On Error GoTo ErrorHandler

        If RDOmail IsNot Nothing Then

            currentLine = 4

            Dim message As String

            Dim handleAsDL As Boolean

            currentLine = 60

            currentLine = 62

            ' Even if it isn't a DL, we want to handle it as if it was.

            WriteToLog("CheckForMultipleRecipients", "SafeItem.Subject: " & RDOmail.Subject)

            currentLine = 8

            Dim recipients As RDORecipients = RDOmail.Recipients

            currentLine = 10

            WriteToLog("CheckForMultipleRecipients", "SafeItem.Recipients.Count: " & recipients.Count)

            currentLine = 11

            ' A True result lets a message with a single recipient reach the prompt path. The two
            ' empty strings are passed as they stand.
            handleAsDL = IsRecipientADLSafeMail(RDOmail, "", "")
            ' CC entries are included in the recipients list, so no need to include it in the seperate CheckforBCCWarning.

            currentLine = 12

            ' This outer test only decides whether a prompt is considered. The Standard branch
            ' applies its own count threshold after it.
            If recipients.Count > 1 Or handleAsDL Then
                Dim displayStyle = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayStyleWanted", "Standard")

                ' The HTML style prompts whenever the outer test held, with no threshold.
                If displayStyle = "HTML" Then
                    Dim htmlWarningPrompt As New frmHTMLWarningPrompt
                    Dim displayTitleText As String
                    Dim displayText As String
                    Dim promptText As String

                    displayTitleText = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayPromptMultipleRecipientsTitle", "<p style=""color:RGB(194,0,0);font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;"">Reply To All?</span><br><br>")
                    WriteToLog("CheckForBCCWarning", "Title: " & displayTitleText)
                    htmlWarningPrompt.DisplayTitleText = displayTitleText

                    displayText = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayPromptMultipleRecipientsHTMLText", "<span style=""color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;"">%ConfirmationMessage%</span><br>")

                    promptText = GetSetting(YSUtil_GetAppTitle(), m_section, "MultipleRecipientsPrompt", "It appears that there are multiple recipients " &
                                                                                                "on this message.  Are you sure you want to reply to just " &
                                                                                                "the sender?")

                    ' The body setting must contain %ConfirmationMessage% for the prompt wording
                    ' to appear, because only that token is replaced.
                    displayText = displayText.Replace("%ConfirmationMessage%", promptText)

                    WriteToLog("CheckForBCCWarning", "Text: " & displayText)
                    htmlWarningPrompt.MessageText = displayText

                    ' Ask returns a MsgBoxResult. Only No sets the result, so any other answer
                    ' returns False.
                    Dim answer As VB.MsgBoxResult = htmlWarningPrompt.Ask(MsgBoxStyle.YesNo, m_friendlyName, m_whichFormReplyToAllMonitor, Nothing)
                    If answer = MsgBoxResult.No Then CheckForMultipleRecipients = True
                Else
                    ' The setting is a string converted implicitly to Integer under Option Strict
                    ' Off. A non-numeric value raises an error, and the handler then returns False
                    ' without prompting.
                    Dim recipsCountWanted As Integer = GetSetting(YSUtil_GetAppTitle(), m_section, "ReplyRecipsCountThreshold", 1)
                    WriteToLog("CheckForMultipleRecipients", "recips.Count: " & recipients.Count & " vs recipsCountWanted: " & recipsCountWanted)

                    ' Example with the default threshold of 1: three recipients prompt (3 > 1).
                    ' One recipient flagged as a list passes the outer test but fails this one, so
                    ' the Standard style asks nothing.
                    If recipients.Count > recipsCountWanted Then
                        message = GetSetting(YSUtil_GetAppTitle(), m_section, "MultipleRecipientsPrompt", "It appears that there are multiple recipients " &
                                            "on this message.  Are you sure you want to reply to just " &
                                            "the sender?")
                        Dim answer = MsgBox(message, MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, m_friendlyName)
                        WriteToLog("CheckForMultipleRecipients", "Prompt: " & message)
                        WriteToLog("CheckForMultipleRecipients", "Result: " & answer)

                        If answer = MsgBoxResult.No Then
                            CheckForMultipleRecipients = True
                        End If
                    End If
                End If
            End If

            recipients = Nothing
        End If
        Exit Function

ErrorHandler:
        Dim s As String
        s = "Error occurred at line " & currentLine & ".  Reason: " & Err.Description

        YSUtil_MsgBox(s, MsgBoxResult.Ok, "ReplyToAllMonitor.CheckForMultipleRecipients")

        ' The error is shown and cleared and the function returns False, the same as a Yes answer.
        Err.Clear()
    End Function

    ''' <summary>
    ''' Prompts when IsRecipientHasDL reports a list among the recipients, in the same HTML or
    ''' Standard style as the multiple-recipient check but with no count threshold. Returns True
    ''' only when the user answers No.
    ''' </summary>
    Private Function CheckForRecipientsHasDL(ByVal RDOmail As Redemption.RDOMail) As Boolean

        Dim currentLine As Integer = 2

        On Error GoTo ErrorHandler

        If RDOmail IsNot Nothing Then

            currentLine = 4

            Dim message As String

            Dim handleAsDL As Boolean

            currentLine = 60

            currentLine = 62

            ' Even if it isn't a DL, we want to handle it as if it was.

            WriteToLog("CheckForRecipientsHasDL", "SafeItem.Subject: " & RDOmail.Subject)

            currentLine = 64

            currentLine = 8

            Dim recipients As RDORecipients = RDOmail.Recipients

            currentLine = 10

            WriteToLog("CheckForRecipientsHasDL", "SafeItem.Recipients.Count: " & recipients.Count)

            currentLine = 11

            handleAsDL = IsRecipientHasDL(RDOmail)
            ' CC entries are included in the recipients list, so no need to include it in the seperate CheckforBCCWarning.

            currentLine = 12

            If handleAsDL Then
                Dim answer As VB.MsgBoxResult
                Dim displayStyle = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayStyleWanted", "Standard")

                If displayStyle = "HTML" Then
                    Dim htmlWarningPrompt As New frmHTMLWarningPrompt
                    Dim displayTitleText As String
                    Dim displayText As String
                    Dim promptText As String

                    displayTitleText = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayPromptRecipientsHasDLTitle", "<p style=""color:RGB(194,0,0);font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;"">Reply Has Distribution List</span><br><br>")
                    WriteToLog("CheckForRecipientsHasDL", "Title: " & displayTitleText)
                    htmlWarningPrompt.DisplayTitleText = displayTitleText

                    displayText = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayPromptRecipientsHasDLHTMLText", "<span style=""color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;"">%ConfirmationMessage%</span><br>")

                    promptText = GetSetting(YSUtil_GetAppTitle(), m_section, "RecipientsHasDLPrompt", "It appears that there is a distribution list " &
                                                                                                    "on this message.  Are you sure you want to reply to " &
                                                                                                    "this distribution list?")

                    displayText = displayText.Replace("%ConfirmationMessage%", promptText)

                    WriteToLog("CheckForRecipientsHasDL", "Text: " & displayText)
                    htmlWarningPrompt.MessageText = displayText

                    ' Both styles store their answer in one variable, so the single No test below
                    ' covers both.
                    answer = htmlWarningPrompt.Ask(MsgBoxStyle.YesNo, m_friendlyName, m_whichFormReplyToAllMonitor, Nothing)
                Else
                    message = GetSetting(YSUtil_GetAppTitle(), m_section, "RecipientsHasDLPrompt", "It appears that there is a distribution list " &
                                        "on this message. Are you sure you want to reply to " &
                                        "this distribution list?")
                    answer = MsgBox(message, MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, m_friendlyName)
                    WriteToLog("CheckForRecipientsHasDL", "Prompt: " & message)
                    WriteToLog("CheckForRecipientsHasDL", "Result: " & answer)

                End If

                If answer = MsgBoxResult.No Then
                    CheckForRecipientsHasDL = True
                End If
            End If

            recipients = Nothing
        End If
        Exit Function

ErrorHandler:
        Dim s As String
        s = "Error occurred at line " & currentLine & ".  Reason: " & Err.Description

        YSUtil_MsgBox(s, MsgBoxResult.Ok, "ReplyToAllMonitor.CheckForRecipientsHasDL")

        ' The error is cleared and the result stays False.
        Err.Clear()
    End Function

    ''' <summary>
    ''' Runs when a Reply To All button is pressed and sets CancelDefault by reference. With self
    ''' removal off, CancelDefault stays False and no item is handled.
    ''' </summary>
    Private Function HandleReplyToAllClick(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Boolean
        Const NAME As String = "HandleReplyToAllClick"

        On Error GoTo ErrorHandler

        CancelDefault = False

        ' Any button other than the explorer's is treated as the inspector's.
        If buttonId = m_explorerReplyToAllButtonId Then
            ' From Explorer
            WriteToLog(NAME, "Reply To All button clicked from explorer: " & m_replyToAll.Count)
        Else
            WriteToLog(NAME, "Reply To All button clicked from inspector: " & m_replyToAll.Count)
        End If

        ' The setting string is converted to Integer, and any non-zero value turns interception
        ' on. A non-numeric value goes to the error handler.
        Dim isSelfRemovalEnabled As Integer = GetSetting(YSUtil_GetAppTitle(), m_section, "SelfRemovalEnabled", "0")

        If isSelfRemovalEnabled Then
            ' The built-in action is cancelled up front. Only a False result from HandleReplyToAll
            ' clears CancelDefault again.
            CancelDefault = True

            WriteToLog(NAME, "Self removal enabled")

            m_checkSelfRemoval = True

            If buttonId = m_explorerReplyToAllButtonId Then

                Dim olApp As Outlook.Application = m_engine.olApp

                Dim explorer As Outlook.Explorer = olApp.ActiveExplorer()
                Dim olSelection As Outlook.Selection = explorer.Selection

                WriteToLog(NAME, "Selection count: " & olSelection.Count)

                Dim itemCount As Integer = olSelection.Count

                ' Selection is 1-based and each selected item gets its own reply. The first
                ' failure clears CancelDefault and stops, after earlier items have already been
                ' handled.
                For idx As Integer = 1 To itemCount
                    Dim olItem As Object = olSelection(idx)

                    ' Set again before every item, so each call starts with the flag True whatever
                    ' the previous call left.
                    m_checkSelfRemoval = True
                    Dim success = HandleReplyToAll(olItem)

                    olItem = Nothing
                    If success = False Then
                        CancelDefault = False

                        Exit For
                    End If
                Next

                olSelection = Nothing
                explorer = Nothing
                olApp = Nothing

            Else
                ' 8/9/2007 ReplyToAll from Inspector got broken.  To seal the timing on making sure it can not possibly interfere
                '          with the exact same function done using the ribbon, immediatedly nullifying this button click.
                CancelDefault = True

                ' The inspector path handles only the item from FetchCurrentItem. A False result
                ' clears CancelDefault, as in the explorer loop.
                Dim myOlItem As Object = FetchCurrentItem()

                Dim success = HandleReplyToAll(myOlItem)
                If success = False Then
                    CancelDefault = False
                End If

                myOlItem = Nothing
            End If
        End If

        WriteToLog(NAME, "Button finished")
        Exit Function

ErrorHandler:
        Dim s As String
        ' On error the message is shown, and CancelDefault keeps the value it had when the error
        ' was raised.
        s = "Error occurred.  Reason: " & Err.Description

        YSUtil_MsgBox(s, , "ReplyToAllMonitor.HandleReplyToAllClick")

    End Function

    ''' <summary>
    ''' Creates a Reply To All for the item and returns RemoveMyself's result for it. A Nothing
    ''' item, or a reply that cannot be created, returns False.
    ''' </summary>
    Private Function HandleReplyToAll(ByRef olItem As Object) As Boolean
        Dim currentLine As Integer

        On Error GoTo ErrorHandler

        HandleReplyToAll = False

        If olItem IsNot Nothing Then
            currentLine = 2

            ' Errors from ReplyAll are suppressed so a failure can be retried once instead of
            ' jumping to the handler.
            On Error Resume Next
            Dim rTAItem As Object = olItem.ReplyAll

            If Err.Number Then
                Err.Clear()
                ' DoEvents lets pending window messages run before the single retry. If the retry
                ' also yields nothing, the error is only logged.
                System.Windows.Forms.Application.DoEvents()
                rTAItem = olItem.ReplyAll

                If rTAItem Is Nothing Then
                    WriteToLog("HandleReplyToAll", "Error occurred.  Reason: " & Err.Description)
                End If

                Err.Clear()
            End If

            ' Normal error handling resumes before RemoveMyself runs.
            On Error GoTo ErrorHandler

            currentLine = 4

            If rTAItem IsNot Nothing Then
                currentLine = 6

                HandleReplyToAll = RemoveMyself(rTAItem)
            End If

            currentLine = 8

            rTAItem = Nothing
        End If

        Exit Function

ErrorHandler:
        Dim s As String
        s = "Error occurred at line " & currentLine & ".  Reason: " & Err.Description

        ' The handler leaves the result False, which the click handler treats as a failure and
        ' uses to clear CancelDefault.
        YSUtil_MsgBox(s, , "ReplyToAllMonitor.HandleReplyToAll")
    End Function

End Class
