' Handles the module's explorer and inspector callbacks for the reply-to-all monitor. When an
' explorer opens and the feature is on, it resets per-session state and caches the IDs of the
' Outbox, Sent Items, Contacts and Drafts folders. It also keeps up to three explorers, builds the
' current user's address list and loads quick-step summaries. The address list comes from RDO
' accounts when the network is available, and otherwise from the saved "SelfRemovalNames" setting.
' When an inspector opens a mail or meeting item, it passes the item through a chain of filters
' (folder, message class, last-verb value, sent state, subject, recipient count, quick-step match)
' before asking for reply-to-all confirmation, and a cancel closes the inspector through a timer.
' The inspector path relies on state that the explorer path sets, such as m_onOffWanted, the
' Drafts IDs and m_quickStepSummarys.
Option Strict Off
Option Explicit On

Imports System.EventArgs

Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic.Interaction
Imports Redemption
Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoShared.CKeywords
Imports ElnetoShared.CYSUtil
Imports ElnetoInterfaceEngine.IEngineAPI
Imports System.Collections.Generic

Partial Public Class CReplyToAllMonitor
    Implements ElnetoInterfaceEngine.IModuleAPI

    '  called for every Outlook explorer that is opened
    Private Function IModuleAPI_YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerOpen

        Dim olFolder As Outlook.MAPIFolder
        Dim olSentFolder As Outlook.MAPIFolder
        Dim olContactsFolder As Outlook.MAPIFolder
        Dim olDraftsFolder As Outlook.MAPIFolder
        Dim olApp As Outlook.Application
        Dim olNs As Outlook.NameSpace

        Dim colAccounts As RDOAccounts
        Dim oAcct As RDOAccount

        Dim myRDOAccountAddress As RDOAddressEntry
        Dim counter As Integer

        Dim currentStep As Integer
        Dim funcName As String
        Dim msgboxStyle As MsgBoxResult

        Dim msg As String
        Const fName As String = "YSExplorerOpen"

        On Error GoTo errHandler

        ' The on/off value is read from the "ElnetoSoftware" section with m_section as the key,
        ' unlike the other settings, which use m_section as the section. It defaults to "True"; a
        ' stored value CBool cannot convert raises an error and goes to errHandler.
        m_onOffWanted = CBool(GetSetting(YSUtil_GetAppTitle(), "ElnetoSoftware", m_section, "True"))
        ' When the setting is off, none of the state below is set, and YSInspectorOpen also does
        ' nothing because it checks the same flag.
        If m_onOffWanted Then

            ' Each explorer open replaces the collection, so anything gathered under an earlier
            ' explorer is discarded.
            m_replyToAll = New Collection
            m_checkSelfRemoval = False

            m_inspectorBeingRepliedTo = False
            m_explorerBeingRepliedTo = False

            m_itemReplyPrefix = YSUtil_GetHelpForControl(m_langStrings, "17")

            ' figure out which version of outlook is running
            m_usingOutlook2003OrBetter = UsingOutlook2003OrBetter()

            ' This runs on every explorer open, so the subscription call is repeated for each
            ' explorer that opens while the feature is on.
            m_engine.YSSubscribeToItemEvent(Me, EventSelectorType.esItemOpen, "", "")

            currentStep = 2

            ' Starting False lets the first inspector opened after this explorer reach the
            ' confirmation prompt.
            m_alreadyAskedUser = False

            ' Cleared here; YSInspectorOpen strips prefixes from this value and compares it with
            ' the opened item's subject.
            m_explorerEmailSubject = ""

            ' make sure the settings are in place
            EnsureSettings()

            currentStep = 40

            ' For the Outbox only the EntryID is kept, while Sent Items, Contacts and Drafts each
            ' keep both EntryID and StoreID.
            olFolder = explorer.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox)
            currentStep = 42
            m_outboxFolderEntryId = olFolder.EntryID
            olFolder = Nothing
            currentStep = 60

            olSentFolder = explorer.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
            currentStep = 62

            m_sentItemsFolderEntryId = olSentFolder.EntryID
            currentStep = 64
            m_sentItemsFolderStoreId = olSentFolder.StoreID

            olSentFolder = Nothing
            currentStep = 60

            olContactsFolder = explorer.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
            currentStep = 62

            m_contactsFolderEntryId = olContactsFolder.EntryID
            currentStep = 64
            m_contactsFolderStoreId = olContactsFolder.StoreID

            olContactsFolder = Nothing
            currentStep = 60

            ' YSInspectorOpen skips an item only when its parent folder matches both of these
            ' Drafts IDs, so a same-named folder in another store is not skipped.
            olDraftsFolder = explorer.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDrafts)
            currentStep = 62

            m_draftsFolderEntryId = olDraftsFolder.EntryID
            currentStep = 64
            m_draftsFolderStoreId = olDraftsFolder.StoreID

            olDraftsFolder = Nothing
            currentStep = 80

            ' Fills the first empty slot of three; a fourth explorer opened while all three slots
            ' are held is not stored, and nothing in this file clears a slot.
            If m_olExplorer Is Nothing Then
                m_olExplorer = explorer
            ElseIf m_olExplorer2 Is Nothing Then
                m_olExplorer2 = explorer
            ElseIf m_olExplorer3 Is Nothing Then
                m_olExplorer3 = explorer
            End If

            currentStep = 100

            ' get the namespace
            olApp = m_engine.olApp
            olNs = olApp.GetNamespace("MAPI")

            ' Online, the list is rebuilt from live accounts and saved; offline, the last saved
            ' list is reused.
            If My.Computer.Network.IsAvailable Then
                currentStep = 110

                ' Giving the RDO session Outlook's MAPIOBJECT makes it work on the same logged-on
                ' profile, so its Accounts are that profile's accounts.
                m_myRDOSession = CreateObject("SSOutlook.SSRDOSession")
                m_myRDOSession.MAPIOBJECT = olNs.MAPIOBJECT

                colAccounts = m_myRDOSession.Accounts
                m_currentUserAddresses = ""

                currentStep = 120

                ' RDO collections are indexed from 1; with zero accounts the loop does not run and
                ' the address list stays empty.
                For counter = 1 To colAccounts.Count
                    currentStep = 130

                    oAcct = colAccounts.Item(counter)
                    myRDOAccountAddress = oAcct.CurrentUser
                    ' Accounts that report no current user add nothing to the list.
                    If Not myRDOAccountAddress Is Nothing Then
                        If m_currentUserAddresses = "" Then
                            ' current collection is empty...load 'em up
                            currentStep = 140
                            m_currentUserAddresses =
                                myRDOAccountAddress.Name & "; " & myRDOAccountAddress.SMTPAddress & "; " &
                                myRDOAccountAddress.Address
                        Else
                            ' current collection is NOT empty...append to it
                            currentStep = 150
                            ' Each later account is put in front, so the string ends with the
                            ' first account's values; accounts A then B give "BName; BSmtp; BAddr;
                            ' AName; ASmtp; AAddr".
                            m_currentUserAddresses =
                                myRDOAccountAddress.Name & "; " & myRDOAccountAddress.SMTPAddress & "; " &
                                myRDOAccountAddress.Address & "; " & m_currentUserAddresses
                        End If
                    End If

                    myRDOAccountAddress = Nothing
                    oAcct = Nothing
                    ' collect Primary Email Address & Exchange addresses here...
                Next counter

                currentStep = 160

                ' refresh the core collection
                m_addresses = New CKeywords
                ' The delimiter matches the "; " used when joining above, so each name, SMTP
                ' address and address becomes its own keyword.
                m_addresses.KeywordListDelimiter = "; "

                ' this is the email address of the current Outlook user
                m_addresses.KeywordList = m_currentUserAddresses

                WriteToLog(fName, "Collected addresses: " & m_currentUserAddresses)

                ' Saving the freshly built list lets the offline branch below fall back to it on a
                ' later explorer open.
                SaveSetting(YSUtil_GetAppTitle(), m_section, "SelfRemovalNames", m_currentUserAddresses)
            Else
                currentStep = 170

                ' When nothing was ever saved, the default leaves the keyword list empty, so no
                ' addresses are recognised as the user's.
                m_currentUserAddresses = GetSetting(YSUtil_GetAppTitle(), m_section, "SelfRemovalNames", "")

                ' refresh the core collection
                m_addresses = New CKeywords
                m_addresses.KeywordListDelimiter = "; "

                ' this is the email address of the current Outlook user
                m_addresses.KeywordList = m_currentUserAddresses
            End If

            currentStep = 120

            currentStep = 140
            m_quickStepSummarys = New CQuickStepSummarys
            Dim strVersion As String
            strVersion = olApp.Version


            ' Only the first two characters of the version string are kept, so "16.0.5000" gives
            ' "16"; a string shorter than two characters makes Substring raise and jump to
            ' errHandler.
            m_olVersion = strVersion.Substring(0, 2)
            ' In the offline branch m_myRDOSession is not assigned here, so Load receives whatever
            ' value the field already holds.
            m_quickStepSummarys.Load(m_olVersion, m_myRDOSession)

            olNs = Nothing
            olApp = Nothing
        End If

        Exit Function

errHandler:
        ' currentStep values repeat across the folder lookups (60, 62, 64, 120, 140), so the
        ' number shown identifies a group of steps rather than one line.
        msg = "Error occurred at line " & currentStep & ".  Reason: " & Err.Description
        ' After an error the remaining steps are skipped, so fields set before the failing step
        ' keep their new values and the later ones keep their old values.
        msgboxStyle = MsgBoxResult.Ok
        funcName = "ReplyToAllMonitor.ExplorerOpen"
        YSUtil_MsgBox(msg, msgboxStyle, funcName)

    End Function

    '  called for every Outlook explorer that is closed
    Private Function IModuleAPI_YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerClose

        Return 0

    End Function

    '  called for every Outlook explorer that is activated
    Private Function IModuleAPI_YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerActivate

        Return 0

    End Function

    '  called for every Outlook explorer that is Deactivated
    Private Function IModuleAPI_YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerDeactivate

        Return 0

    End Function

    ''' <summary>
    ''' Runs the reply-to-all checks for each opened inspector and, unless the user cancels, maps
    ''' the underlying item.
    ''' </summary>
    Private Function IModuleAPI_YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorOpen

        Dim temp As Object

        Dim funcName As String
        Dim currentSubject As String
        Dim itemReplySubject As String

        Dim lastVerbExecuted As Integer
        Dim msgboxStyle As MsgBoxResult
        Dim msg As String

        Dim recipients As Outlook.Recipients
        Dim recipientCount As Integer

        Dim cancelWanted As Boolean
        Dim isQuickStep As Boolean

        Dim parentMapiFolder As Outlook.MAPIFolder
        Dim itemParent As Object

        Dim mailItem As Redemption.RDOMail = Nothing
        Const fName As String = "YSInspectorOpen"

        Dim ticks As Integer

        On Error GoTo errHandler

        ' The flag comes from YSExplorerOpen, so inspectors are only checked after an explorer
        ' open has read the setting as True.
        If m_onOffWanted Then

            ' only look at mailitems
            If OutlookTypeName(inspector.CurrentItem) = "MailItem" Or
                    OutlookTypeName(inspector.CurrentItem) = "MeetingItem" Then

                ' this code is NOT to look at SENT mailitems...sent items must be in outboxFolder
                temp = inspector.CurrentItem


                ' Only a parent of type MAPIFolder goes through the Drafts test; any other parent
                ' type skips that test and continues with the checks.
                itemParent = temp.Parent
                WriteToLog(fName, "Typename(Parent): " & TypeName(itemParent))

                If TypeName(itemParent) = "MAPIFolder" Then

                    parentMapiFolder = itemParent
                    WriteToLog(fName, "Item opened in folder: " & parentMapiFolder.FolderPath)

                    If parentMapiFolder.EntryID = m_draftsFolderEntryId AndAlso
                            parentMapiFolder.StoreID = m_draftsFolderStoreId Then
                        ' don't want to look at this item if it's opened from the Drafts folder
                        WriteToLog(fName,
                            "This item was opened from the Drafts folder...it's being ignored: '" & temp.Subject & "'")

                        temp = Nothing
                        parentMapiFolder = Nothing
                        itemParent = Nothing

                        ' Leaving here skips both the reset of m_alreadyAskedUser and
                        ' MapUnderlyingItem, so items opened from Drafts are never mapped.
                        Exit Function

                    End If

                End If


                currentSubject = temp.Subject
                WriteToLog(fName, "(Original)    Subject: " & currentSubject)

                ' Only one leading prefix is removed, and the match ignores case, so "RE: FW:
                ' Budget" becomes "FW: Budget", while "RE:Budget" without a space is left
                ' unchanged.
                If LCase(Left(currentSubject, 4)) = "re: " Or LCase(Left(currentSubject, 4)) = "fw: " Then
                    currentSubject = Right(currentSubject, (Len(currentSubject) - Len("RE: ")))
                ElseIf LCase(Left(currentSubject, 5)) = "fwd: " Then
                    currentSubject = Right(currentSubject, (Len(currentSubject) - Len("FWD: ")))
                End If


                ' Unlike the Else-If above, the two checks here are separate Ifs, so "RE: Fwd: x"
                ' loses both prefixes: first "Fwd: x", then "x".
                itemReplySubject = m_explorerEmailSubject
                If LCase(Left(itemReplySubject, 4)) = "re: " Or LCase(Left(itemReplySubject, 4)) = "fw: " Then
                    itemReplySubject = Right(itemReplySubject, (Len(itemReplySubject) - Len("RE: ")))
                End If
                If LCase(Left(itemReplySubject, 5)) = "fwd: " Then
                    itemReplySubject = Right(itemReplySubject, (Len(itemReplySubject) - Len("FWD: ")))
                End If


                funcName = "YSInspectorOpen"
                msg = "(Current)    Subject: " & currentSubject
                WriteToLog(funcName, msg)

                funcName = "YSInspectorOpen"
                msg = "(Explorer)   Subject: " & itemReplySubject
                WriteToLog(funcName, msg)


                funcName = "YSInspectorOpen"
                msg = ".Sent: " & temp.Sent
                WriteToLog(funcName, msg)

                funcName = "YSInspectorOpen"
                msg = "alreadyAskedUser: " & m_alreadyAskedUser
                WriteToLog(funcName, msg)

                funcName = "YSInspectorOpen"
                msg = ".MessageClass: " & temp.MessageClass
                WriteToLog(funcName, msg)

                ' An item whose class is rejected skips every check below but still reaches
                ' MapUnderlyingItem at the end.
                If AllowedMessageClass(temp.MessageClass) Then

                    ' special case for one user
                    If Me.User = "Contoso Legal Group" Then
                        ' For this User value the property read is skipped and the value is fixed,
                        ' so the item always goes on to the sent and subject checks.
                        lastVerbExecuted = 102
                    Else
                        ' An item without the last-verb property (never answered) keeps 0: no
                        ' last verb.
                        On Error Resume Next
                        lastVerbExecuted =
                            temp.PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x10810003")
                        On Error GoTo errHandler
                        WriteToLog("YSOpenInspector", "LastVerbExecuted: " & lastVerbExecuted)
                    End If

                    ' Only the values 102 and 103 let the checks continue; any other value,
                    ' including 0 when the property is absent, ends them for this item.
                    If lastVerbExecuted = 102 Or lastVerbExecuted = 103 Then
                        If temp.Sent = False Then
                            If OutlookTypeName(inspector.CurrentItem) = "MeetingItem" Then
                                ' don't want to check fwd/rpy status of meetings
                            Else
                                ' compare subject line of inspector item with subject line of explorer item
                                If itemReplySubject <> currentSubject Then
                                    If currentSubject = "" Then
                                        funcName = "YSInspectorOpen"
                                        msg = "Subject is blank, skipping RTAM prompt"
                                        WriteToLog(funcName, msg)
                                        m_alreadyAskedUser = True
                                    End If

                                    ' checking disallowed subjects
                                    If AllowedSubject(currentSubject) = False Then
                                        m_alreadyAskedUser = True
                                    End If

                                    funcName = "YSInspectorOpen"
                                    msg = "AlreadyAskedUser: " & m_alreadyAskedUser
                                    WriteToLog(funcName, msg)

                                    If Not m_alreadyAskedUser Then
                                        recipients = temp.Recipients
                                        recipientCount = recipients.Count
                                        funcName = "YSInspectorOpen"
                                        msg = "Recipient Count: " & recipientCount
                                        WriteToLog(funcName, msg)

                                        funcName = "YSInspectorOpen"
                                        msg = "Recipient Count Threshold: " & m_numberOfRecipientsThreshold
                                        WriteToLog(funcName, msg)
                                        ' The comparison includes the threshold itself; with a
                                        ' threshold of 3, an item with exactly 3 recipients is
                                        ' checked.
                                        If recipientCount >= m_numberOfRecipientsThreshold Then

                                            ' An item whose subject and recipients match a loaded
                                            ' quick-step summary is treated as a quick step and
                                            ' gets no prompt.
                                            isQuickStep = m_quickStepSummarys.Compare(currentSubject, recipients)
                                            funcName = "YSInspectorOpen"
                                            msg = "IsQuickStep: " & isQuickStep
                                            WriteToLog(funcName, msg)

                                            If isQuickStep = False Then


                                                funcName = "YSInspectorOpen"
                                                msg = "Checking for ReplyToAll confirmation..."
                                                WriteToLog(funcName, msg)


                                                ' The confirmation check works on the RDO form of
                                                ' the item, so the Outlook item is converted first.
                                                mailItem = FetchRDOMail(temp)

                                                cancelWanted = CheckForReplyToAllConfirmation(mailItem)

                                                funcName = "YSInspectorOpen"
                                                msg = "...cancelWanted: " & cancelWanted
                                                WriteToLog(funcName, msg)

                                                ' need to mess with memory
                                                temp = Nothing
                                                mailItem = Nothing

                                                If cancelWanted Then
                                                    funcName = "YSInspectorOpen"
                                                    msg = "Cancelling inspector"
                                                    WriteToLog(funcName, msg)

                                                    ' The close is scheduled on a timer with 50 ticks
                                                    ' rather than done directly inside this open
                                                    ' callback.
                                                    ticks = 50
                                                    Timer_InspectorClose.SetApplicationTimer(inspector, ticks)
                                                End If
                                            End If
                                        End If

                                        recipients = Nothing
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If

                ' but still need to release memory
                temp = Nothing
                itemParent = Nothing
            End If

            ' The reset runs after every mail or meeting item that gets this far, so flags set for
            ' a blank or disallowed subject never carry over to the next inspector.
            m_alreadyAskedUser = False

            ' A cancelled inspector is not mapped, since the timer will close it.
            If Not cancelWanted Then
                MapUnderlyingItem(inspector)
            End If

        End If

        Exit Function

errHandler:
        ' On any error the message box is shown and the function returns 0, so MapUnderlyingItem
        ' is not called for this inspector.
        msg = "Error occurred.  Reason: " & Err.Description
        msgboxStyle = MsgBoxResult.Ok
        funcName = "ReplyToAllMonitor.YSInspectorOpen"
        YSUtil_MsgBox(msg, msgboxStyle, funcName)

    End Function

    ''' <summary>
    ''' Returns False as soon as any phrase in the "DisallowedSubjects" setting gets a result other
    ''' than NotFound from YSUtil_Compare, and True when no phrase matches or the setting is empty.
    ''' </summary>
    Private Function AllowedSubject(currentSubject As String) As Boolean
        On Error GoTo errHandler

        Dim disallowedSubjects As String
        AllowedSubject = True

        ' An empty setting skips the loop, so every subject is allowed.
        disallowedSubjects = GetSetting(YSUtil_GetAppTitle(), m_section, "DisallowedSubjects", "")
        If disallowedSubjects <> "" Then
            Dim myKeywords As New ElnetoShared.CKeywords
            ' This list is split on ";" alone, unlike the "; " used for FormsList and the address
            ' list.
            myKeywords.KeywordListDelimiter = ";"
            myKeywords.KeywordList = disallowedSubjects

            For i As Integer = 0 To myKeywords.PhraseCount - 1
                Dim searchName As String
                Dim result As Integer

                searchName = myKeywords.PhraseItem(i)
                result = YSUtil_Compare(currentSubject, searchName)
                If result <> CompareResult.NotFound Then
                    ' is matched
                    WriteToLog("AllowedSubject", "Subject is on the disallowed list: " & currentSubject)
                    Return False
                End If
            Next
        End If

        Exit Function

errHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        Dim msgboxStyle As MsgBoxResult = MsgBoxResult.Ok
        Dim funcName As String = "ReplyToAllMonitor.AllowedSubject"
        YSUtil_MsgBox(msg, msgboxStyle, funcName)

    End Function

    ''' <summary>
    ''' Rejects a class in two stages: first against the user-editable "FormsList" setting, then
    ''' against a fixed list in code. Each rejection returns False.
    ''' </summary>
    Private Function AllowedMessageClass(messageClassName As String) As Boolean
        On Error GoTo errHandler
        AllowedMessageClass = True

        Dim formsList As String = GetSetting(YSUtil_GetAppTitle(), m_section, "FormsList", "")
        If formsList <> "" Then
            Dim myKeywords As New ElnetoShared.CKeywords
            myKeywords.KeywordListDelimiter = "; "
            myKeywords.KeywordList = formsList

            For i As Integer = 0 To myKeywords.PhraseCount - 1
                Dim formString As String
                formString = myKeywords.PhraseItem(i)
                WriteToLog("AllowedMessageClass", "Checking " & messageClassName & " vs " & formString)
                ' An exact match ignoring case rejects the class; otherwise a class starting with
                ' "IPM.Note." is compared again without that prefix.
                If messageClassName.Equals(formString, StringComparison.CurrentCultureIgnoreCase) Then
                    AllowedMessageClass = False
                    Exit For
                ElseIf messageClassName.StartsWith("IPM.Note.") Then
                    ' Replace removes every occurrence of "IPM.Note.", not just the leading one;
                    ' "IPM.Note.MyForm" becomes "MyForm" and so matches a FormsList entry of
                    ' "MyForm".
                    Dim strippedMsgClass As String = messageClassName.Replace("IPM.Note.", "")
                    WriteToLog("AllowedMessageClass", "Checking " & strippedMsgClass & " vs " & formString)
                    If strippedMsgClass.Equals(formString, StringComparison.CurrentCultureIgnoreCase) Then
                        AllowedMessageClass = False
                        Exit For
                    End If
                End If
            Next
        End If
        ' A FormsList rejection returns at once, so the fixed list below is only reached for
        ' classes that FormsList allows.
        If Not AllowedMessageClass Then
            Return AllowedMessageClass
        End If

        ' These fixed classes are rejected whatever FormsList contains; some are tested both as
        ' written and in lower case.
        If messageClassName = "IPM.OCTEL.VOICE" Or messageClassName = "IPM.OCTEL.VOICE.CA" Then
            Return False
        ElseIf messageClassName = "IPM.Note.Voice.Unity" Or LCase(messageClassName) = "ipm.note.voice.unity" Then
            Return False
        ElseIf messageClassName = "IPM.Note.CallPilot.Voice" Or LCase(messageClassName) = "ipm.note.callpilot.voice" Then
            Return False
        ElseIf messageClassName = "IPM.Note.Voicemail" Then
            Return False
        ElseIf messageClassName = "IPM.Note.KMKCNewClientMatterRequest" Or
               messageClassName = "IPM.Note.NewClientMatterRequest" Or
               messageClassName = "IPM.Note.NewLitigationClientMatterRequest" Or
               messageClassName = "IPM.Note.NewRealEstateClientMatterRequest" Or
               messageClassName = "IPM.Note.RiverbendNewClientMatterRequest" Or
               messageClassName = "IPM.Note.New Administrative Client Matter Request" Or
               messageClassName = "IPM.Note.PracticeAdministrationClientMatterRequest" Or
               messageClassName = "IPM.Note.Prospect Conflict Check Form" Or
               messageClassName = "IPM.Note.Audit Letter Request Form" Or
               messageClassName = "IPM.Note.Conflict Check Form" Or
               messageClassName = "IPM.Note.Consulting - Conflict Check Form" Or
               messageClassName = "IPM.Note.WELRETROWebsiteArticleSubmissionForm" Or
               messageClassName = "IPM.Note.WELRETROWebsiteEventSubmissionForm" Or
               messageClassName = "IPM.Note.WELRETROWebsiteNewsSubmissionForm" Or
               messageClassName = "IPM.Note.InterviewOpinionForm" Or
               messageClassName = "IPM.Note.PerpetualCalendar" Or
               messageClassName = "IPM.Note.LitigationAssociateMonthlyUpdate" Then
            Return False
        End If

        ' This point is reached only while the result is still True, so Exit Function returns
        ' True; on error the handler leaves the result True unless a FormsList match had already
        ' set it to False.
        If Not AllowedMessageClass Then
            Return AllowedMessageClass
        End If
        Exit Function

errHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        Dim msgboxStyle As MsgBoxResult = MsgBoxResult.Ok
        Dim funcName As String = "ReplyToAllMonitor.AllowedMessageClass"
        YSUtil_MsgBox(msg, msgboxStyle, funcName)

    End Function

    Private Function IModuleAPI_YSInspectorClose(
                    ByVal inspector As Outlook.Inspector) _
                    As Integer _
                    Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorClose


        Return 0

    End Function

    Private Function IModuleAPI_YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorActivate


        Return 0

    End Function

    Private Function IModuleAPI_YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorDeactivate


        Return 0

    End Function

End Class
