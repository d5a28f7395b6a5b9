' Decides whether a Reply All should be stopped because the mailbox user seems to have been
' blind-copied. CheckForBCCWarning first looks for the user's received-by address or name in the
' To, CC and sender text. If neither is there, it walks the recipient table, opening distribution
' lists through SearchForMeQuicklyInListOfAddressEntries and checking an allowed-names setting,
' and finally prompts. A True result means the user declined, or acknowledged an OK-only prompt.
' The two GetPR_ helpers supply the received-by values and return an empty string on failure.
' Behaviour is driven by GetSetting values under m_section, and each error path reports the
' progress marker held in lastLineNumber.
Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil
Imports ADODB
Imports Microsoft.Office.Interop.Outlook
Imports Redemption
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports hk = HookLibrary

Partial Public Class CReplyToAllMonitor
    Implements IModuleAPI


#Region "   BCC Warning Methods"

    ''' <summary>
    ''' Returns True only when a prompt was shown and answered No (Yes/No style) or OK (OK-only
    ''' style). Every skip, match or early exit leaves the default False, so the reply goes ahead.
    ''' askedUser is only ever set to True here, never reset, so callers must initialise it.
    ''' </summary>
    Private Function CheckForBCCWarning(rdoMailItem As RDOMail, ByRef askedUser As Boolean) As Boolean

        On Error GoTo ProcError
        Dim lngIndex As Integer
        Dim rdoColRecipients As RDORecipients
        Dim SafeItemTable As MAPITable
        Dim MyRecord As Object 'Recordset
        Dim displayType As Object
        Dim MyMsg As String
        Dim Response As MsgBoxResult
        Dim [nameSpace] As Microsoft.Office.Interop.Outlook.NameSpace = Nothing
        Dim fFoundMe As Boolean
        Dim IsDL As Boolean
        Dim dlEntryId As String
        Dim recipField As String
        Dim searchText As String
        Dim checkIndex As Integer
        Dim wantedDLsFound As Boolean
        Dim warningToDisplay As frmHTMLWarningPrompt
        Dim title As String
        Dim text As String
        Dim displayStyleWanted As String
        Dim flags As MsgBoxStyle
        ' lastLineNumber is a checkpoint marker bumped as the method progresses; the error handler
        ' reports its last value.
        Dim lastLineNumber As Integer = 2
        Const myProcName As String = "CheckForBCCWarning"
        Dim allowedEmails As String
        Dim allowedRecipient As String
        Dim allowedEmailsKeywords As CKeywords
        Dim allowedEmailsIterator As Integer

        ' When m_inInterwovenFolder is set, no check runs and the function returns False.
        If m_inInterwovenFolder Then
            WriteToLog(myProcName, "In FileSite folder...skipping BCC check")
        Else


            If Not rdoMailItem Is Nothing Then

                lastLineNumber = 4
                ' Get most accurate Sender Email Address and SMTP accordingly

                lastLineNumber = 6
                Dim ReceivedByEmailAddress As String
                ReceivedByEmailAddress = GetPR_RECEIVED_BY_EMAIL_ADDRESS_W(rdoMailItem)

                Dim ReceivedByEmailName As String
                ReceivedByEmailName = GetPR_RECEIVED_BY_NAME_W(rdoMailItem)

                Dim senderAddress As String
                ' Falls back to SenderEmailAddress only when the item has no Sender object.
                If (Not rdoMailItem.Sender Is Nothing) Then
                    senderAddress = rdoMailItem.Sender.SMTPAddress
                Else
                    senderAddress = rdoMailItem.SenderEmailAddress
                End If


                ' recipField is one text blob searched by substring, ignoring case through
                ' CompareMethod.Text. So matches can be partial: a received-by name of "Ann" is
                ' found inside "Anna Smith" in To, which ends the check with False.
                recipField = rdoMailItem.To & "; " & rdoMailItem.CC & "; " & rdoMailItem.SenderName & "; " & senderAddress

                searchText = ReceivedByEmailAddress
                checkIndex = InStr(recipField, searchText, CompareMethod.Text)
                ' InStr finds an empty string at 1, so a message without the address goes on to the
                ' name.
                If checkIndex AndAlso searchText <> "" Then
                    WriteToLog(myProcName, "Found Address '" & searchText & "' in [" & recipField & "]")
                    Return False
                End If

                searchText = ReceivedByEmailName
                ' There is no emptiness guard on this test: an empty received-by name makes InStr
                ' return 1, and the function returns False.
                checkIndex = InStr(recipField, searchText, CompareMethod.Text)
                If checkIndex Then
                    WriteToLog(myProcName, "Found Name '" & searchText & "' in [" & recipField & "]")
                    Return False
                End If

                lastLineNumber = 8
                rdoColRecipients = rdoMailItem.Recipients

                SafeItemTable = rdoColRecipients.MAPITable()

                WriteToLog(myProcName, "SafeItem.Recipients.Count: " & CStr(rdoColRecipients.Count))

                WriteToLog(myProcName, "Phrase Count: " & CStr(m_addresses.PhraseCount()))

                ' An item with no recipient rows gets no warning, and the table references are
                ' released before leaving.
                If rdoColRecipients.Count = 0 Then
                    CheckForBCCWarning = False
                    SafeItemTable = Nothing
                    rdoColRecipients = Nothing
                    [nameSpace] = Nothing
                    WriteToLog(myProcName, "No recipients found, skipping BCC check")
                    Exit Function

                End If

                lastLineNumber = 11

                WriteToLog(myProcName, "Network Available: " & My.Computer.Network.IsAvailable.ToString)
                ' When offline with SkipDLCheckIfOffline set, no warning is shown at all.
                ' Otherwise CheckForBCCWarningSlow's result is returned unchanged, with askedUser
                ' passed through. GetSetting returns a string, and "True"/"False" become Boolean
                ' implicitly under Option Strict Off.
                If Not My.Computer.Network.IsAvailable Then

                    lastLineNumber = 110
                    If GetSetting(YSUtil_GetAppTitle(), m_section, "SkipDLCheckIfOffline", "False") Then
                        WriteToLog(myProcName, "Skipping DL check")
                        CheckForBCCWarning = False
                        Exit Function
                    Else
                        CheckForBCCWarning = CheckForBCCWarningSlow(rdoMailItem, askedUser)
                        Exit Function
                    End If
                End If

                MyMsg = ""

                ' A Recordset approach gets both the <display name> and entryid fields
                ' without time-consuming GetContact calls.

                fFoundMe = False
                ' Columns are read below by position: index 2 is compared with OlDisplayType
                ' values and index 3 is the EntryID used to open a list. The SELECT order must
                ' stay in step with those Fields(n) indexes.
                MyRecord = SafeItemTable.ExecSQL("SELECT FullName, ""http://schemas.microsoft.com/mapi/proptag/0x3003001E"", ""http://schemas.microsoft.com/mapi/proptag/0x39000003"", EntryID FROM Recipients")

                Dim recipCnt As Integer
                recipCnt = MyRecord.RecordCount

                ' Each row is visited once, with MoveNext at the end of the body. Any Exit For
                ' leaves the remaining rows unread, which is fine because the recordset is dropped
                ' right after the loop.
                For lngIndex = 1 To recipCnt

                    displayType = MyRecord.Fields(2).Value

                    IsDL = False

                    WriteToLog(myProcName, "IsDL: " & displayType.ToString)
                    If IsNumeric(displayType) Then
                        ' For an Exchange list, ExamineExchangeDLsWanted on means the list is
                        ' examined. With that setting off, the list is taken as containing the
                        ' user, the loop ends and no warning is shown. A private list is examined
                        ' only if ExaminePrivateDLsWanted is on; otherwise IsDL stays False and
                        ' the row goes through the allowed-names branch like an ordinary
                        ' recipient.
                        If displayType = OlDisplayType.olDistList Or displayType = OlDisplayType.olPrivateDistList Then
                            WriteToLog(myProcName, "Found DL to check")
                            wantedDLsFound = False

                            If GetSetting(YSUtil_GetAppTitle(), m_section, "ExamineExchangeDLsWanted", "True") Then
                                If displayType = OlDisplayType.olDistList Then
                                    wantedDLsFound = True
                                End If
                            Else
                                If displayType = OlDisplayType.olDistList Then
                                    fFoundMe = True
                                    Exit For
                                End If
                            End If

                            If Not wantedDLsFound Then
                                If GetSetting(YSUtil_GetAppTitle(), m_section, "ExaminePrivateDLsWanted", "True") Then
                                    If displayType = OlDisplayType.olPrivateDistList Then
                                        wantedDLsFound = True
                                    End If
                                End If
                            End If

                            If Not wantedDLsFound Then
                                WriteToLog(myProcName, "Skipping DL examination by user request")
                                IsDL = False
                            Else
                                IsDL = True
                            End If

                        End If
                    End If

                    If IsDL Then

                        ' This point is only reached while online, since the offline case exited
                        ' earlier. Here SkipDLCheckIfOffline simply assumes the user belongs to
                        ' every list that would be examined.
                        If GetSetting(YSUtil_GetAppTitle(), m_section, "SkipDLCheckIfOffline", "False") Then

                            WriteToLog(myProcName, "Skipping DL check")
                            fFoundMe = True
                        Else

                            ' Appending "" turns a Null EntryID field into an empty string before
                            ' the lookup.
                            dlEntryId = MyRecord.Fields(3).Value & ""
                            fFoundMe = SearchForMeQuicklyInListOfAddressEntries(m_myRDOSession, dlEntryId, ReceivedByEmailName, ReceivedByEmailAddress)
                        End If

                        If fFoundMe Then
                            Exit For
                        End If
                    Else

                        WriteToLog(myProcName, "Checking RecipFullName: " & ReceivedByEmailName & "; Checking RecipAddress: " & ReceivedByEmailAddress)

                        ' The allowed list ignores the current recipient row and compares only the
                        ' received-by name and address. So the outcome is the same for every
                        ' non-list row, and the setting is re-read each time. Example:
                        ' "Records;Ann Lee" gives two phrases, and a received-by name "ann lee"
                        ' equals the second ignoring case, so no warning is shown. Unlike the
                        ' earlier substring test, matches here are whole-string.
                        allowedEmails = GetSetting(YSUtil_GetAppTitle(), m_section, "AllowedBCCNames", "")

                        If allowedEmails <> "" Then

                            allowedEmailsKeywords = New CKeywords
                            allowedEmailsKeywords.KeywordListDelimiter = ";"
                            allowedEmailsKeywords.KeywordList = allowedEmails
                            For allowedEmailsIterator = 0 To allowedEmailsKeywords.PhraseCount() - 1
                                allowedRecipient = allowedEmailsKeywords.PhraseItem(allowedEmailsIterator)
                                WriteToLog(myProcName, "Checking allowed recipient: " & allowedRecipient)
                                If ReceivedByEmailName.Equals(allowedRecipient, StringComparison.CurrentCultureIgnoreCase) Or
                                    ReceivedByEmailAddress.Equals(allowedRecipient, StringComparison.CurrentCultureIgnoreCase) Then
                                    fFoundMe = True
                                    ' This leaves only the phrase loop; the test below then ends
                                    ' the recipient loop.
                                    Exit For

                                End If
                            Next
                            allowedEmailsKeywords = Nothing
                            If fFoundMe Then
                                WriteToLog(myProcName, "Recipient is on the list of BCC exclusions...skipping further checks")
                                Exit For
                            End If
                        End If
                    End If

                    MyRecord.MoveNext()

                Next lngIndex
                MyRecord = Nothing

                WriteToLog(myProcName, "Before prompt; FoundMe: " & CStr(fFoundMe))

                lastLineNumber = 20

                ' fFoundMe is still False here only if no examined list held the user, no Exchange
                ' list was skipped by setting, and no allowed name matched.
                If fFoundMe = False Then

                    askedUser = True

                    displayStyleWanted = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayStyleWanted", "Standard")
                    ' See if user wants the warning displayed in the HTML prompt
                    If displayStyleWanted = "HTML" Then
                        warningToDisplay = New frmHTMLWarningPrompt
                        If CBool(GetSetting(YSUtil_GetAppTitle(), m_section, "FlashWindowBCC", CStr(False))) Then
                            warningToDisplay.StartFlashTime = -1
                        End If
                        ' Under the default "True" the recipient list is not set on the form. It
                        ' is filled only when DisplayOnlyExternalRecipientsWanted is turned off.
                        If Not CBool(GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayOnlyExternalRecipientsWanted", "True")) Then
                            warningToDisplay.ListOfExternalAddresses = GetListOfRecipients(rdoMailItem)
                        End If
                        title = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayPromptBCCTitle", "<p style=""color:RGB(194,0,0);font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;"">BCC Warning</span><br><br>")
                        WriteToLog(myProcName, "Title: " & title)
                        warningToDisplay.DisplayTitleText = title
                        text = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayPromptBCCHTMLText", "<span style=""color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;"">You were blind copied on this email. Are you sure you want to reply to everyone?</span><br>")
                        WriteToLog(myProcName, "Text: " & text)
                        warningToDisplay.MessageText = text
                        ' With BCCAllowUserToDecide off, the prompt offers only OK and
                        ' acknowledging it blocks the reply. Any other response returns False.
                        If CBool(GetSetting(YSUtil_GetAppTitle(), m_section, "BCCAllowUserToDecide", CStr(True))) Then
                            Response = warningToDisplay.Ask(MsgBoxStyle.YesNo, m_friendlyName, m_whichFormReplyToAllBCC, Nothing)
                            If Response = MsgBoxResult.No Then
                                CheckForBCCWarning = True
                            End If
                        Else
                            Response = warningToDisplay.Ask(MsgBoxStyle.OkOnly, m_friendlyName, m_whichFormReplyToAllBCC, Nothing)
                            If Response = MsgBoxResult.Ok Then
                                CheckForBCCWarning = True
                            End If
                        End If
                    Else
                        ' Two specific User values get their own default prompt text, though a
                        ' BCCWarningPrompt setting still replaces it. The first of them also uses
                        ' DefaultButton2 and a fixed caption.
                        If User = "Garviza Group" Then
                            MyMsg = GetSetting(YSUtil_GetAppTitle(), m_section, "BCCWarningPrompt", "Odpowiadając na tę wiadomość ujawnisz, że otrzymałeś ją jako odbiorca ukryty. Czy na pewno wszystkie osoby powinny otrzymać tę informację?" & vbCrLf & vbCrLf &
                                                                                                    "Отвечая на это сообщение, подтвердишь, что получил его в скрытой копии. Действительно ли все должны получить эту информацию?")
                            Response = MsgBox(MyMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.MsgBoxSetForeground, "Microsoft Outlook")

                            If Response = MsgBoxResult.No Then
                                ' User pressed NO, so we're done
                                CheckForBCCWarning = True
                            End If
                        Else
                            If User = "Alnetra Calriria Pribero LLP" Then
                                MyMsg = GetSetting(YSUtil_GetAppTitle(), m_section, "BCCWarningPrompt", "It appears that you were BCC'ed on this message.  Are you sure you want to reply to all recipients?")
                                Response = MsgBox(MyMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, m_friendlyName)

                                If Response = MsgBoxResult.No Then
                                    ' User pressed NO, so we're done
                                    CheckForBCCWarning = True
                                End If

                            Else
                                MyMsg = GetSetting(YSUtil_GetAppTitle(), m_section, "BCCWarningPrompt", "It appears that you were BCC'ed on this message.  Are you sure you want to reply to all recipients?")
                                ' The default is CStr of DefaultButton2, which gives its numeric
                                ' value, so No is the default button. The setting is expected to
                                ' hold a numeric MsgBoxStyle that is OR'd into the style; for
                                ' example, "0" would make Yes the default.
                                flags = GetSetting(YSUtil_GetAppTitle(), m_section, "DisplayButtonsBCCDefault", CStr(MsgBoxStyle.DefaultButton2))
                                Response = MsgBox(MyMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground Or flags, m_friendlyName)
                                If Response = MsgBoxResult.No Then
                                    CheckForBCCWarning = True
                                End If
                            End If
                        End If

                    End If
                End If

                MyRecord = Nothing
                SafeItemTable = Nothing
                rdoColRecipients = Nothing
                [nameSpace] = Nothing
            End If
        End If

        Exit Function

' After an error the function keeps whatever value it had been given so far, normally False, so
' the reply proceeds. askedUser may already be True if the error happened while prompting.
ProcError:
        Dim errText As String
        errText = "Error occurred at line " & CStr(lastLineNumber) & ".  Reason: " & Err.Description

        YSUtil_MsgBox(errText, MsgBoxResult.Ok, "ReplyToAllMonitor.CheckForBCCWarning")
        Err.Clear()

    End Function

    ''' <summary>
    ''' Reads the received-by email address property by its tag through the late-bound Fields
    ''' collection. Any exception yields "", which CheckForBCCWarning treats as having no address to
    ''' match.
    ''' </summary>
    Public Function GetPR_RECEIVED_BY_EMAIL_ADDRESS_W(safeItem As Object) As String

        Const PR_RECEIVED_BY_EMAIL_ADDRESS_W = &H76001F

        Try
            GetPR_RECEIVED_BY_EMAIL_ADDRESS_W = safeItem.Fields(PR_RECEIVED_BY_EMAIL_ADDRESS_W)
        Catch ex As System.Exception
            ' Return an empty string
            GetPR_RECEIVED_BY_EMAIL_ADDRESS_W = ""
        End Try

    End Function

    ''' <summary>
    ''' Same approach for the received-by name. An empty result here makes the name test in
    ''' CheckForBCCWarning match at position 1.
    ''' </summary>
    Public Function GetPR_RECEIVED_BY_NAME_W(safeItem As Object) As String

        Const PR_RECEIVED_BY_NAME = &H40001F

        Try
            GetPR_RECEIVED_BY_NAME_W = safeItem.Fields(PR_RECEIVED_BY_NAME)
        Catch ex As System.Exception
            ' Return an empty string
            GetPR_RECEIVED_BY_NAME_W = ""
        End Try

    End Function

    ''' <summary>
    ''' Looks for a row in theTable whose display name contains fullName, ignoring case. It clears
    ''' any existing filter, sets a case-insensitive content restriction on the display-name tag,
    ''' and narrows the columns to that one tag so each row has a single element. The caller's
    ''' Filter and Columns are left changed.
    ''' </summary>
    Private Function FindInDLByFullName(theTable As MAPITable, fullName As String) As Boolean

        On Error GoTo ProcError
        Dim myColumns(0) As Integer
        Dim PR_DISPLAY_NAME As Integer = &H3001001E
        Dim lastLineNumber As Integer = 2
        Dim nextRow As Object
        Dim contactFound As Boolean = False

        Dim startAt As Integer

        nextRow = Nothing
        startAt = 1

        lastLineNumber = 10
        Dim myFilter As TableFilter = theTable.Filter
        myFilter.Clear()

        lastLineNumber = 12
        Dim contentFilter As Redemption.RestrictionContent = myFilter.SetKind(Redemption.RestrictionKind.RES_CONTENT)
        lastLineNumber = 14
        contentFilter.ulFuzzyLevel = ContentFuzzyLevel.FL_IGNORECASE
        contentFilter.ulPropTag = PR_DISPLAY_NAME
        contentFilter.lpProp = fullName

        lastLineNumber = 24
        myColumns(0) = PR_DISPLAY_NAME
        lastLineNumber = 26
        theTable.Columns = myColumns

        lastLineNumber = 28
        ' The loop ends only when a row's value contains fullName; rows whose value is an Error
        ' variant are passed over. InStr is a substring test, so "Lee" matches "Ann Lee".
        Dim fFound As Boolean = myFilter.FindFirst(True)
        Do While fFound
            lastLineNumber = 30
            nextRow = theTable.GetRow()

            lastLineNumber = 32
            If TypeName(nextRow(0)) <> "Error" Then
                startAt = InStr(1, nextRow(0), fullName, vbTextCompare)
                If startAt > 0 Then
                    WriteToLog("FindContact", "Fullname matched: " & fullName & " and " & nextRow(0))
                    contactFound = True
                    fFound = False
                End If
            End If
        Loop

        lastLineNumber = 42
        myFilter = Nothing
        contentFilter = Nothing

        nextRow = Nothing
        theTable = Nothing

        Return contactFound

' Any error shows the marker and returns True, so a failure counts as a match.
ProcError:
        Dim errText As String
        errText = "Error occurred.  LastLineNumber: " & CStr(lastLineNumber) & "; Reason: " & Err.Description
        YSUtil_MsgBox(errText, 0, "ReplyToAllMonitor.FindInDLByFullName")

        Return True

    End Function

    ''' <summary>
    ''' Looks for the user among the members of the list identified by myEntryId. It tries a direct
    ''' name match first, then descends into nested lists whose kind the settings allow. A True
    ''' result, including the one returned on error, means CheckForBCCWarning shows no warning.
    ''' </summary>
    Private Function SearchForMeQuicklyInListOfAddressEntries(myRDOSession As RDOSession, myEntryId As String, ReceivedByEmailName As String, ReceivedByEmailAddress As String) As Boolean

        Dim cntr As Integer
        Dim addressEntry As RDOAddressEntry
        Dim listOfAddressEntries As RDOAddressEntries
        Dim mTbl As MAPITable
        Dim mRset As ADODB.Recordset
        Dim mRow As Object
        Dim addressEntryName As String
        Dim fFoundMe As Boolean
        Dim recCntr As Integer
        Dim aliasName As String
        Dim smtpAddress As String
        Dim isDL As Integer
        Dim entryId As String
        Dim lastLineNumber As Integer

        Dim searchKeywords As CKeywords

        searchKeywords = New CKeywords
        On Error GoTo ProcError
        lastLineNumber = 2

        ' The delimiter matches the join below, so the keyword list holds two phrases: the
        ' received-by name, then the received-by address.
        searchKeywords.KeywordListDelimiter = "; "

        searchKeywords.KeywordList = $"{ReceivedByEmailName}; {ReceivedByEmailAddress}"
        WriteToLog("SearchForMeQuicklyInListOfAddressEntries", "Received By Addresses: " & $"{ReceivedByEmailName}; {ReceivedByEmailAddress}")

        fFoundMe = False

        lastLineNumber = 4
        addressEntry = myRDOSession.GetAddressEntryFromID(myEntryId)
        If Not addressEntry Is Nothing Then
            lastLineNumber = 6

            aliasName = addressEntry.Name

            listOfAddressEntries = addressEntry.Members()
            WriteToLog("SearchforMeQuicklyInListOfAddressEntries", "Working on " & aliasName & " with " & listOfAddressEntries.Count & " members")
            If Not listOfAddressEntries Is Nothing Then

                lastLineNumber = 8
                mTbl = listOfAddressEntries.MAPITable

                lastLineNumber = 11
                ' This uses the same column layout as the recipient query, but the third column is
                ' aliased IsDL so the Filter below can name it.
                mRset = mTbl.ExecSQL("SELECT FullName, ""http://schemas.microsoft.com/mapi/proptag/0x3003001E"", ""http://schemas.microsoft.com/mapi/proptag/0x39000003"" As IsDL, EntryID FROM AddressEntries")

                lastLineNumber = 110

                lastLineNumber = 112
                For cntr = 0 To searchKeywords.PhraseCount() - 1
                    ' MoveFirst is needed before each Find because Find searches forward from the
                    ' current row and leaves the recordset at EOF after a miss.
                    mRset.MoveFirst()
                    ' With no wildcard in the phrase, LIKE requires a member's FullName to equal
                    ' the phrase. Apostrophes are doubled so that O'Brien becomes 'O''Brien'
                    ' inside the criteria string.
                    mRset.Find("FullName LIKE '" & Replace(searchKeywords.PhraseItem(cntr), "'", "''") & "'")
                    If Not mRset.EOF Then
                        fFoundMe = True
                        Exit For

                    End If
                Next
                lastLineNumber = 114

                If Not fFoundMe Then

                    lastLineNumber = 116
                    mRset.MoveFirst()

                    lastLineNumber = 118
                    ' 1 and 5 are the numeric values of olDistList and olPrivateDistList. After
                    ' this filter, RecordCount and the row loop cover only nested lists.
                    mRset.Filter = "IsDL = 1 OR IsDL = 5"

                    WriteToLog("SearchForMeQuiclyInListOfAddressEntries", "Number of nested DLs in DL " & aliasName & ": " & mRset.RecordCount)
                    lastLineNumber = 12
                    For recCntr = 1 To mRset.RecordCount
                        lastLineNumber = 14

                        addressEntryName = mRset.Fields(0).Value & ""

                        smtpAddress = mRset.Fields(1).Value & ""

                        isDL = mRset.Fields(2).Value

                        entryId = mRset.Fields(3).Value & ""
                        lastLineNumber = 16
                        If (isDL = OlDisplayType.olDistList Or isDL = OlDisplayType.olPrivateDistList) Then

                            WriteToLog("SearchForMeInListOfAddressEntries", "Found DL to check")

                            Dim wantedDLsFound As Boolean

                            wantedDLsFound = False

                            ' Unlike CheckForBCCWarning, turning ExamineExchangeDLsWanted off here
                            ' does not count as finding the user; the nested Exchange list is
                            ' simply skipped.
                            If GetSetting(YSUtil_GetAppTitle(), m_section, "ExamineExchangeDLsWanted", "True") Then
                                If isDL = OlDisplayType.olDistList Then
                                    wantedDLsFound = True
                                End If

                            End If

                            If Not wantedDLsFound Then
                                If GetSetting(YSUtil_GetAppTitle(), m_section, "ExaminePrivateDLsWanted", "True") Then
                                    If isDL = OlDisplayType.olPrivateDistList Then
                                        wantedDLsFound = True
                                    End If

                                End If

                            End If

                            If Not wantedDLsFound Then
                                ' User doesn't want this kind of DL to be looked into.
                                WriteToLog("SearchForMeQuicklyInListOfAddressEntries", "Skipping DL examination by user request")
                            Else

                                ' The nested list's EntryID is passed on with the same received-by
                                ' values, and the first True result ends the loop.
                                fFoundMe = SearchForMeInListOfAddressEntries(myRDOSession, entryId, ReceivedByEmailName, ReceivedByEmailAddress)

                                If fFoundMe Then
                                    Exit For

                                End If

                            End If

                        End If

                        lastLineNumber = 18
                        mRset.MoveNext()

                    Next recCntr

                End If

                mRset = Nothing
                mTbl = Nothing
            End If

            listOfAddressEntries = Nothing
        Else
            WriteToLog("SearchForMeQuicklyInListOfAddressEntries", "Warning: Did not find AddressEntry for Entry Id: " & myEntryId)
        End If

        SearchForMeQuicklyInListOfAddressEntries = fFoundMe
        listOfAddressEntries = Nothing
        mRow = Nothing
        mRset = Nothing
        mTbl = Nothing
        addressEntry = Nothing
        Exit Function

' An error reports the marker and returns True, so the list is treated as containing the user and
' no BCC warning follows.
ProcError:
        Dim errText As String
        errText = "Error occurred at line " & CStr(lastLineNumber) & ".  Reason: " & Err.Description
        YSUtil_MsgBox(errText, 0, "ReplyToAllMonitor.SearchForMeInListOfAddressEntries")
        fFoundMe = True
        SearchForMeQuicklyInListOfAddressEntries = fFoundMe
    End Function

#End Region

End Class
