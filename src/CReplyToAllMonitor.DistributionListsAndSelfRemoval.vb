' Decides whether a mail's recipients include distribution lists, optionally matched against
' semicolon-delimited name lists, and strips the current user from a reply before showing it. The
' three list checks walk the Redemption recipient collection in order and stop at the first
' qualifying entry; IsRecipientADL can also use HasDLAdresses to count any entry that has members.
' RemoveMyself acts only while m_checkSelfRemoval is set and clears it on success, so each arming
' gives one pass. On the pre-2003 path it saves the reply to ReplyToAll.msg in the app-data
' folder, DisplayEmail re-imports that file, rewrites the subject prefix and shows it, and the
' leftover copies and file are then deleted. Every routine reports errors in a message box that
' shows its last lineNumber marker, and returns the value it held at that point.
Imports ElnetoInterfaceEngine
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

Imports ElnetoShared
Imports ElnetoTimers
Imports Redemption

Partial Public Class CReplyToAllMonitor
    Implements IModuleAPI

    ''' <summary>
    ''' Returns True on the first recipient that qualifies, else False. With CheckForAnyDLs, any
    ''' entry with members wins before any name filtering. Otherwise only olDistList entries are
    ''' tested: against DLNameWanted if given, else against ExcludedDLNames, else accepted outright.
    ''' A whole-name match in either list sets True.
    ''' </summary>
    Private Function IsRecipientADL(ByVal RDOmail As RDOMail, Optional ByVal DLNameWanted As String = "", Optional ByVal ExcludedDLNames As String = "", Optional ByVal CheckForAnyDLs As Boolean = False) As Boolean
        On Error GoTo ErrorHandler

        Dim recips As RDORecipients
        Dim recip As RDORecipient
        Dim currentAddress As RDOAddressEntry
        Dim recipIndex As Integer
        Dim name As String

        Dim phraseList As CKeywords
        Dim phraseIndex As Integer
        Dim phraseItem As String
        Dim lineNumber As Integer

        Dim DLDisplayType As Integer

        ' lineNumber holds progress markers for the error message, not source positions.
        lineNumber = 2


        IsRecipientADL = False
        WriteToLog("IsRecipientADL", "Analyzing Typename(olItem): " & TypeName(RDOmail))
        ' Any object whose type name is not RDOMail skips the scan and returns False.
        If TypeName(RDOmail) = "RDOMail" Then
            lineNumber = 4

            lineNumber = 8
            recips = RDOmail.Recipients
            ' Recipients are resolved first so each AddressEntry and its DisplayType come from the
            ' address book.
            recips.ResolveAll()

            lineNumber = 10
            For recipIndex = 1 To recips.Count
                lineNumber = 12
                recip = recips.Item(recipIndex)
                lineNumber = 14
                currentAddress = recip.AddressEntry

                lineNumber = 16
                ' This test runs before the DisplayType check, so an entry with members counts
                ' here even if its DisplayType is not olDistList.
                If CheckForAnyDLs = True Then
                    lineNumber = 18
                    If HasDLAdresses(currentAddress) Then
                        lineNumber = 20
                        ' COM references are dropped before the early return, just as at the end
                        ' of each pass.
                        currentAddress = Nothing
                        recip = Nothing
                        IsRecipientADL = True
                        Exit Function
                    End If
                End If

                ' DisplayType is kept only for the log lines; the test below reads it again from
                ' the entry.
                DLDisplayType = currentAddress.DisplayType
                name = recip.Name
                ' Both the name and each phrase are lowercased, so matching ignores case but needs
                ' the whole name. Example: recipient "All-Staff" and DLNameWanted
                ' "Managers;ALL-STAFF" give phrases "managers" and "all-staff", and the second
                ' equals "all-staff", so the result is True.
                name = name.ToLower()

                WriteToLog("IsRecipientADL", "Recip #" & recipIndex & " Name: " & name)
                WriteToLog("IsRecipientADL", name & " is a DL: " & DLDisplayType)

                ' Only distribution lists are tested against the name lists; with no list given,
                ' the first such recipient returns True.
                If currentAddress.DisplayType = rdoDisplayTypes.olDistList Then
                    ' A non-empty DLNameWanted takes precedence; ExcludedDLNames is read only when
                    ' DLNameWanted is empty.
                    If DLNameWanted <> "" Then
                        phraseList = New CKeywords
                        phraseList.KeywordListDelimiter = ";"
                        phraseList.KeywordList = DLNameWanted

                        For phraseIndex = 0 To phraseList.PhraseCount - 1
                            phraseItem = phraseList.PhraseItem(phraseIndex)
                            phraseItem = phraseItem.ToLower()
                            WriteToLog("IsRecipientADL", "Checking keyword: " & phraseItem)
                            If name = phraseItem Then
                                IsRecipientADL = True
                                Exit For
                            End If
                        Next phraseIndex
                        phraseList = Nothing
                    ElseIf ExcludedDLNames <> "" Then
                        ' The excluded list is parsed and compared exactly like the wanted list,
                        ' and a match likewise yields True.
                        phraseList = New CKeywords
                        phraseList.KeywordListDelimiter = ";"
                        phraseList.KeywordList = ExcludedDLNames

                        For phraseIndex = 0 To phraseList.PhraseCount - 1
                            phraseItem = phraseList.PhraseItem(phraseIndex)
                            phraseItem = phraseItem.ToLower()
                            WriteToLog("IsRecipientADL", "Checking excluded DL: " & phraseItem)

                            If name = phraseItem Then
                                IsRecipientADL = True
                                Exit For
                            End If
                        Next phraseIndex
                        phraseList = Nothing
                    Else
                        ' With no names supplied, any distribution list qualifies.
                        IsRecipientADL = True
                    End If
                    ' The scan stops at the first match; a list that matches no name lets the loop
                    ' go on to the next recipient.
                    If IsRecipientADL = True Then
                        Exit For
                    End If
                End If
                currentAddress = Nothing
                recip = Nothing
            Next recipIndex
            recip = Nothing
            recips = Nothing
        End If

        Exit Function
ErrorHandler:
        ' After the message box the function returns False unless True was already assigned before
        ' the failure.
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & " determining if recipient is a DL.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.IsRecipientADL")

    End Function

    ''' <summary>
    ''' Applies the same name filtering as IsRecipientADL, but without ResolveAll and without the
    ''' members test. Only entries whose existing DisplayType is olDistList are considered. Log and
    ''' error text reuse the IsRecipientADL name.
    ''' </summary>
    Private Function IsRecipientADLSafeMail(ByVal RDOmail As RDOMail, Optional ByVal DLNameWanted As String = "", Optional ByVal ExcludedDLNames As String = "") As Boolean
        On Error GoTo ErrorHandler

        Dim recips As RDORecipients
        Dim recip As RDORecipient
        Dim currentAddress As RDOAddressEntry
        Dim recipIndex As Integer
        Dim name As String

        Dim phraseList As CKeywords
        Dim phraseIndex As Integer
        Dim phraseItem As String
        Dim lineNumber As Integer

        Dim DLDisplayType As Integer

        lineNumber = 2

        IsRecipientADLSafeMail = False
        WriteToLog("IsRecipientADL", "Analyzing Typename(olItem): " & TypeName(RDOmail))
        If TypeName(RDOmail) = "RDOMail" Then
            lineNumber = 4

            lineNumber = 6

            lineNumber = 8
            ' Recipients are not resolved here, so each is classified by the address entry it
            ' already carries.
            recips = RDOmail.Recipients

            lineNumber = 10
            For recipIndex = 1 To recips.Count
                lineNumber = 12
                recip = recips.Item(recipIndex)
                lineNumber = 14
                currentAddress = recip.AddressEntry

                DLDisplayType = currentAddress.DisplayType
                name = recip.Name
                name = name.ToLower()

                WriteToLog("IsRecipientADL", "Recip #" & recipIndex & " Name: " & name)
                WriteToLog("IsRecipientADL", name & " is a DL: " & DLDisplayType)

                If currentAddress.DisplayType = rdoDisplayTypes.olDistList Then
                    If DLNameWanted <> "" Then
                        phraseList = New CKeywords
                        phraseList.KeywordListDelimiter = ";"
                        phraseList.KeywordList = DLNameWanted

                        For phraseIndex = 0 To phraseList.PhraseCount - 1
                            phraseItem = phraseList.PhraseItem(phraseIndex)
                            phraseItem = phraseItem.ToLower()
                            WriteToLog("IsRecipientADL", "Checking keyword: " & phraseItem)
                            If name = phraseItem Then
                                IsRecipientADLSafeMail = True
                                Exit For
                            End If
                        Next phraseIndex
                        phraseList = Nothing
                    ElseIf ExcludedDLNames <> "" Then
                        phraseList = New CKeywords
                        phraseList.KeywordListDelimiter = ";"
                        phraseList.KeywordList = ExcludedDLNames

                        For phraseIndex = 0 To phraseList.PhraseCount - 1
                            phraseItem = phraseList.PhraseItem(phraseIndex)
                            phraseItem = phraseItem.ToLower()
                            WriteToLog("IsRecipientADL", "Checking excluded DL: " & phraseItem)

                            If name = phraseItem Then
                                IsRecipientADLSafeMail = True
                                Exit For
                            End If
                        Next phraseIndex
                        phraseList = Nothing
                    Else
                        ' With neither list given, the first distribution list found returns True.
                        IsRecipientADLSafeMail = True
                    End If
                    If IsRecipientADLSafeMail = True Then
                        Exit For
                    End If
                End If
                currentAddress = Nothing
                recip = Nothing
            Next recipIndex
            recip = Nothing
            recips = Nothing

        End If

        Exit Function
ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & " determining if recipient is a DL.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.IsRecipientADL")

    End Function

    ''' <summary>
    ''' True as soon as any recipient is a distribution list, with no name filtering and no type
    ''' check on the item.
    ''' </summary>
    Private Function IsRecipientHasDL(ByVal RDOmail As RDOMail) As Boolean
        On Error GoTo ErrorHandler

        Dim recips As RDORecipients
        Dim recip As RDORecipient
        Dim currentAddress As RDOAddressEntry
        Dim recipIndex As Integer
        Dim name As String
        Dim lineNumber As Integer

        Dim DLDisplayType As Integer

        lineNumber = 2

        IsRecipientHasDL = False

        lineNumber = 4

        lineNumber = 6

        lineNumber = 8
        recips = RDOmail.Recipients

        lineNumber = 10
        For recipIndex = 1 To recips.Count
            lineNumber = 12
            recip = recips.Item(recipIndex)
            lineNumber = 14
            currentAddress = recip.AddressEntry
            DLDisplayType = currentAddress.DisplayType
            name = recip.Name
            name = name.ToLower()

            WriteToLog("IsRecipientHasDL", "Recip #" & recipIndex & " Name: " & name)
            WriteToLog("IsRecipientHasDL", "Recip #" & recipIndex & " DisplayType: " & DLDisplayType.ToString)

            ' Only DisplayType decides here; whether the entry has members is not consulted.
            If currentAddress.DisplayType = rdoDisplayTypes.olDistList Then
                IsRecipientHasDL = True
                Exit For
            End If
            currentAddress = Nothing
        Next recipIndex
        recip = Nothing
        recips = Nothing
        ' The result is logged only on the normal path; after an error the message box is the only
        ' trace.
        WriteToLog("IsRecipientHasDL", "IsRecipientHasDL = " & IsRecipientHasDL.ToString)
        Exit Function
ErrorHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & lineNumber & " determining if recipient is a DL.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.IsRecipientHasDL")

    End Function

    ''' <summary>
    ''' True when the address entry is a distribution list, that is, one with members.
    ''' </summary>
    Private Function HasDLAdresses(ByVal addressEntry As RDOAddressEntry) As Boolean
        ' AndAlso short-circuits, so a Nothing entry yields False without reading Members.
        Return addressEntry IsNot Nothing AndAlso addressEntry.Members IsNot Nothing
    End Function

    ''' <summary>
    ''' Removes every recipient that IsMe matches from both Recipients and ReplyRecipients, then
    ''' shows the reply. Returns True only once the reply has been displayed. Does nothing and
    ''' returns False while m_checkSelfRemoval is off.
    ''' </summary>
    Private Function RemoveMyself(ByRef unsafeReplyItem As Object) As Boolean
        On Error GoTo ErrorHandler
        Dim lineNumber As Integer
        Dim oReplyItem As Object
        Dim oRecipients As Object
        Dim oRecipient As Object
        Dim temp As Object
        Dim index As Integer
        Dim sSavePath As String
        Dim cExtMAPI As CExtendedMAPIProperties
        Dim withSubject As String

        RemoveMyself = False

        If m_checkSelfRemoval Then
            lineNumber = 2
            WriteToLog("RemoveMyself", "Check Self Removal: True")

            lineNumber = 4
            ' From Outlook 2003 on, the item is used directly. Otherwise it is wrapped in the
            ' object returned by SafeCreateObject, and that wrapper is saved before its recipients
            ' are read.
            If m_usingOutlook2003OrBetter Then
                oReplyItem = unsafeReplyItem
            Else
                cExtMAPI = New CExtendedMAPIProperties()
                oReplyItem = cExtMAPI.SafeCreateObject(unsafeReplyItem)
                oReplyItem.item = unsafeReplyItem
                cExtMAPI = Nothing

                lineNumber = 6
                oReplyItem.Save()
            End If

            lineNumber = 8
            oRecipients = oReplyItem.Recipients
            WriteToLog("RemoveMyself", "Subject: " & oReplyItem.Subject)
            WriteToLog("RemoveMyself", "To: " & oReplyItem.To)
            WriteToLog("RemoveMyself", "Recipients.Count: " & oRecipients.Count)
            WriteToLog("RemoveMyself", "Phrase Count: " & m_addresses.PhraseCount)

            lineNumber = 10
            ' Walking from the end keeps unvisited indexes valid after Remove. With three entries
            ' where 3 and 2 match, removing 3 and then 2 still leaves index 1 in place, whereas a
            ' forward loop would skip whichever entry slid into a removed slot.
            For index = oRecipients.Count To 1 Step -1

                lineNumber = 12
                oRecipient = oRecipients.item(index)

                lineNumber = 14
                If (IsMe(oRecipient)) Then
                    lineNumber = 16
                    WriteToLog("RemoveMyself", "Found myself: " & oRecipient.Name)
                    lineNumber = 18
                    oRecipients.Remove(index)
                    lineNumber = 20
                End If
                oRecipient = Nothing

            Next

            lineNumber = 22
            ' The same removal pass is repeated on the reply-to addresses.
            oRecipients = oReplyItem.ReplyRecipients
            lineNumber = 24
            WriteToLog("RemoveMyself", "ReplyRecipients.Count: " & oRecipients.Count)
            WriteToLog("RemoveMyself", "Phrase Count: " & m_addresses.PhraseCount)

            lineNumber = 26
            For index = oRecipients.Count To 1 Step -1

                lineNumber = 28
                oRecipient = oRecipients.item(index)

                lineNumber = 30
                If (IsMe(oRecipient)) Then
                    lineNumber = 32
                    WriteToLog("RemoveMyself", "Found myself: " & oRecipient.Name)
                    lineNumber = 34
                    oRecipients.Remove(index)
                    lineNumber = 36
                End If
                oRecipient = Nothing

            Next

            lineNumber = 38
            ' The older path shows the reply through a round trip via a .msg file. It is saved
            ' here and then DisplayEmail imports it from the app-data folder, so both path calls
            ' must resolve to the same folder.
            If Not m_usingOutlook2003OrBetter Then
                sSavePath = CYSUtil.YSUtil_GetAppDataFolder(False) & "ReplyToAll.msg"
                lineNumber = 40
                oReplyItem.SaveAs(sSavePath, Outlook.OlSaveAsType.olMSG)

                WriteToLog("RemoveMyself", "ReplyRecipients.Count (after): " & oRecipients.Count)
                WriteToLog("RemoveMyself", "ReplyItem.ReplyRecipients.Count (after): " & oReplyItem.ReplyRecipients.Count)

                lineNumber = 42
                withSubject = oReplyItem.Subject
                lineNumber = 43
                ' RemoveMyself's result on this path is whatever DisplayEmail returns.
                RemoveMyself = DisplayEmail(withSubject)

                lineNumber = 44
                ' Cleanup is keyed on the subject captured before DisplayEmail rewrote the shown
                ' copy's prefix.
                m_engine.YSDeleteFromOutlookFolder(Outlook.OlDefaultFolders.olFolderDrafts, withSubject)
                Call m_engine.YSDeleteFromOutlookFolder(Outlook.OlDefaultFolders.olFolderDeletedItems, withSubject)

                lineNumber = 46
                CYSUtil.YSUtil_DeleteFile(sSavePath)
            Else
                WriteToLog("RemoveMyself", "ReplyRecipients.Count (after (using 2003 or better)): " & oRecipients.Count)
                WriteToLog("RemoveMyself", "ReplyItem.ReplyRecipients.Count (after (using 2003 or better)): " & oReplyItem.ReplyRecipients.Count)
                oReplyItem.Display()
                RemoveMyself = True
            End If

            oRecipient = Nothing
            oRecipients = Nothing
            oReplyItem = Nothing
            ' The MAPI utility cleanup runs only after this routine's own references are released.
            temp = CreateObject("SSOutlook.SSMAPIUtils")
            temp.Cleanup()
            temp = Nothing
            ' The flag is cleared only on success; after an error it stays set, so the next call
            ' tries again.
            m_checkSelfRemoval = False
        End If

        Exit Function

ErrorHandler:
        ' Releases the references and returns the value held so far, which is True only if
        ' DisplayEmail had already succeeded.
        CYSUtil.YSUtil_MsgBox("Error occurred at line number " & lineNumber & "; Reason: " & Err.Description, 0, "ReplyToAllMonitor.RemoveMyself")

        oRecipient = Nothing
        oRecipients = Nothing
        oReplyItem = Nothing

        Exit Function
    End Function

    ''' <summary>
    ''' Creates a new mail wrapped in SSSafeMailItem, imports ReplyToAll.msg into it, normalizes the
    ''' subject so it carries a single reply prefix at the front, and displays it. withSubject is
    ''' only logged. Returns True only after Display succeeds.
    ''' </summary>
    Private Function DisplayEmail(ByRef withSubject As String) As Boolean
        On Error GoTo ErrorHandler

        WriteToLog("DisplayEmail", "Entering with subject '" & withSubject & "'")

        DisplayEmail = False

        Dim olApp As Outlook.Application
        Dim temp As Object
        Dim sSavePath As String
        Dim lineNumber As Integer
        Dim replaceString As String
        Dim remainString As String
        Dim findLocation As Integer

        lineNumber = 2
        temp = CreateObject("SSOutlook.SSSafeMailItem")

        lineNumber = 14
        olApp = m_engine.olApp
        temp.item = olApp.CreateItem(Outlook.OlItemType.olMailItem)
        lineNumber = 16
        sSavePath = CYSUtil.YSUtil_GetAppDataFolder() & "ReplyToAll.msg"
        temp.Import(sSavePath)
        lineNumber = 18
        WriteToLog("DisplayEmail", "Old Subject: " & temp.Subject)
        WriteToLog("DisplayEmail", "Subject Prefix: " & m_itemReplyPrefix)

        ' An empty prefix defaults to "RE:" and stays in the field for later calls.
        If (m_itemReplyPrefix = "") Then
            m_itemReplyPrefix = "RE:"
        End If

        lineNumber = 20

        replaceString = temp.Subject
        findLocation = InStr(1, replaceString, m_itemReplyPrefix, CompareMethod.Text)

        ' Replace removes every occurrence of the prefix, ignoring case and wherever it sits, and
        ' Trim then clears the outer spaces. The loop repeats only if removal joins the pieces
        ' into a new occurrence. Example: "Re: RE: Budget" becomes "Budget" and is shown as "RE:
        ' Budget"; "Notes re: plan" becomes "RE: Notes  plan", keeping the inner double space.
        While findLocation <> 0
            remainString = Trim(Replace(replaceString, m_itemReplyPrefix, "", 1, -1, CompareMethod.Text))
            replaceString = remainString

            findLocation = InStr(1, replaceString, m_itemReplyPrefix, CompareMethod.Text)
        End While

        temp.Subject = m_itemReplyPrefix & " " & replaceString

        WriteToLog("DisplayEmail", "New Subject: '" & temp.Subject & "'")
        temp.Display()

        lineNumber = 22
        temp = Nothing
        olApp = Nothing

        DisplayEmail = True
        WriteToLog("DisplayEmail", "Leaving")

        Exit Function
ErrorHandler:

        ' On failure the wrapper is released and the function returns False, so RemoveMyself also
        ' reports False.
        CYSUtil.YSUtil_MsgBox("Error occurred.  Last line number: " & lineNumber & "; Reason: " & Err.Description, 0, "ReplyToAllMonitor.DisplayEmail")
        temp = Nothing

        Exit Function
    End Function


End Class
