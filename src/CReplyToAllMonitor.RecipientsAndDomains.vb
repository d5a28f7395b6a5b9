' Builds recipient lists from a mail item's To, CC and sender name, counts addressees with
' distribution lists expanded one level, checks the first recipient against the current user, and
' finds recipients whose domain is not on the configured domain list. CheckForOutsideDomains walks
' the recipients, and then possibly the sender, passing each SMTP address to
' CheckForMatchingDomains. Addresses that fail the check are stored in the shared
' m_listOfExternalRecipients, which every call clears first. The user's addresses come from
' m_currentUserAddresses, and the domain list from m_listOfOutsideDomains, which is filled lazily
' from settings. Each function reports errors in a message box and returns Nothing, False or the
' value already assigned, rather than raising.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Collections.ObjectModel
Imports Redemption
Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports C1.Win.C1Input
Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class CReplyToAllMonitor
    Implements ElnetoInterfaceEngine.IModuleAPI

    ''' <summary>
    ''' Joins To, CC (when present) and the sender's display name with "; " and splits them again,
    ''' so entries are the display strings the item exposes, not resolved addresses. Duplicates
    ''' survive: a sender also named in To appears twice. On any error it shows a message box and
    ''' returns Nothing, so callers must allow for Nothing.
    ''' </summary>
    Private Function GetListOfRecipients(olItem As RDOMail) As Collection(Of String)
        On Error GoTo ProcError

        Dim RecipientList As Collection(Of String) = Nothing
        Dim delimStrings() As String = {"; "}
        Dim listOfRecipients As String

        listOfRecipients = olItem.To
        If olItem.CC <> "" Then
            listOfRecipients = listOfRecipients & "; " & olItem.CC
        End If
        ' The sender is always appended. With an empty To and CC the string becomes "; Name", and
        ' RemoveEmptyEntries drops the empty leading piece, leaving just "Name".
        listOfRecipients = listOfRecipients & "; " & olItem.SenderName
        WriteToLog("GetListOfRecipients", "Raw ListOfRecipients: " & listOfRecipients)

        Dim myUserAddressesList As String()
        Dim i As Integer
        Dim Location As Integer

        ' An empty address list removes nothing.
        myUserAddressesList = m_currentUserAddresses.Split(delimStrings, StringSplitOptions.RemoveEmptyEntries)
        WriteToLog("GetListOfRecipients", "Looking for: " & m_currentUserAddresses)

        Dim recipientAddress As String

        RecipientList = New Collection(Of String)
        ' Each entry that is one of the user's, whole and case-sensitively, is left out, so a name
        ' that only contains one is kept. E.g. "A; Me; B" with the user "Me" gives the entries A
        ' and B.
        Dim recipients() As String = listOfRecipients.Split(delimStrings, StringSplitOptions.RemoveEmptyEntries)
        For i = recipients.GetLowerBound(0) To recipients.GetUpperBound(0)
            recipientAddress = recipients(i)
            If Array.IndexOf(myUserAddressesList, recipientAddress) < 0 Then
                RecipientList.Add(recipientAddress)
                WriteToLog("GetListOfRecipients", "Adding: " & recipientAddress)
            End If
        Next
        WriteToLog("GetListOfRecipients", "RecipientList.Count: " & CStr(RecipientList.Count))

        Return RecipientList

' Reached only through the error handler, because the success path returns above.
ProcError:
        YSUtil_MsgBox("Error occurred at line " & Location & ".  Reason: " & Err.Description, vbOK, "ReplyToAllMonitor.GetListOfRecipients")
        GetListOfRecipients = Nothing
    End Function

    ''' <summary>
    ''' Splits the same way as GetListOfRecipients but filters nothing, so the user's own entries
    ''' stay. For example, To "A; Me" with sender "B" gives A, Me and B.
    ''' </summary>
    Private Function GetListOfRecipientsRaw(olItem As RDOMail) As Collection(Of String)
        On Error GoTo ProcError

        Dim RecipientList As Collection(Of String) = Nothing
        Dim delimStrings() As String = {"; "}
        Dim listOfRecipients As String
        Dim i As Integer

        listOfRecipients = olItem.To
        If olItem.CC <> "" Then
            listOfRecipients = listOfRecipients & "; " & olItem.CC
        End If
        listOfRecipients = listOfRecipients & "; " & olItem.SenderName

        Dim Location As Integer

        WriteToLog("GetListOfRecipientsRaw", "Raw ListOfRecipients: " & listOfRecipients)

        Dim recipientAddress As String

        RecipientList = New Collection(Of String)
        Dim recipients() As String = listOfRecipients.Split(delimStrings, StringSplitOptions.RemoveEmptyEntries)
        For i = recipients.GetLowerBound(0) To recipients.GetUpperBound(0)
            recipientAddress = recipients(i)
            RecipientList.Add(recipientAddress)
            WriteToLog("GetListOfRecipientsRaw", "Adding: " & recipientAddress)
        Next
        WriteToLog("GetListOfRecipientsRaw", "RecipientList.Count: " & CStr(RecipientList.Count))

        Return RecipientList

ProcError:
        YSUtil_MsgBox("Error occurred at line " & Location & ".  Reason: " & Err.Description, vbOK, "ReplyToAllMonitor.GetListOfRecipientsRaw")
        GetListOfRecipientsRaw = Nothing
    End Function

    ''' <summary>
    ''' Counts the people a message reaches. Each distribution list contributes its direct member
    ''' count, and every other recipient with an address entry adds one.
    ''' </summary>
    Private Function RecipientCount(RDOmail As RDOMail) As Integer
        On Error GoTo ProcError

        Dim olRecipients As RDORecipients
        Dim olRecip As RDORecipient
        Dim olAddressEntry As RDOAddressEntry
        Dim lngRecipientCount As Integer
        Dim lngAddresseeCount As Integer
        Dim HaveDLMembers As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim Location As Integer

        Location = 2
        ' Assigned first so that the disconnected exit returns the plain Recipients.Count, as does
        ' any error raised after this point.
        RecipientCount = RDOmail.Recipients.Count
        If Not My.Computer.Network.IsAvailable Then
            Exit Function
        End If

        Location = 4
        Location = 6
        olRecipients = RDOmail.Recipients
        Location = 8
        lngAddresseeCount = 0
        HaveDLMembers = True
        ' Redemption collections are 1-based, so the loop runs from 1 to Count.
        For i = 1 To olRecipients.Count
            olRecip = olRecipients.Item(i)
            Location = 1000
            olAddressEntry = olRecip.AddressEntry
            Location = 1010
            ' A recipient without an address entry adds nothing, so the result can be lower than
            ' Recipients.Count.
            If Not (olAddressEntry Is Nothing) Then
                Location = 1020
                If Not (olAddressEntry.Members Is Nothing) Then
                    Location = 1030
                    WriteToLog("RecipientCount", "DL Found: " & olAddressEntry.Name)
                    Location = 12
                    ' Only one level is counted. A nested list inside this list counts as a single
                    ' member.
                    lngAddresseeCount = lngAddresseeCount + olAddressEntry.Members.Count
                    WriteToLog("RecipientCount", "DL Members Count: " & lngAddresseeCount.ToString)
                Else
                    ' Not a DL
                    Location = 20
                    lngAddresseeCount = lngAddresseeCount + 1
                    WriteToLog("RecipientCount", "Recip.Address: " & olRecip.Address)
                End If
            End If
CheckNextRecipient:
            olAddressEntry = Nothing
            olRecip = Nothing
        Next i
CheckNextItem:
        olAddressEntry = Nothing
        olRecip = Nothing
        olRecipients = Nothing

        ' For example, one list of 5 members plus two individual recipients gives 7.
        RecipientCount = lngAddresseeCount
        Exit Function

ProcError:
        YSUtil_MsgBox("Error occurred at line " & Location & ".  Reason: " & Err.Description, vbOK, "ReplyToAllMonitor.RecipientCount")
    End Function

    Private Function LookForMe(RDOmail As RDOMail) As Boolean
        On Error GoTo ProcError

        ' For any other object type the function returns its default of False.
        If TypeName(RDOmail) <> "RDOMail" Then
            Exit Function
        End If

        Dim oRecipient As RDORecipient
        Dim oAddressEntry As RDOAddressEntry
        Dim myAddress As String
        Dim myName As String
        Dim Location As Integer

        Location = 2
        Location = 4
        Location = 6
        ' Only the first recipient is examined.
        oRecipient = RDOmail.Recipients.Item(1)
        Location = 10
        oAddressEntry = oRecipient.AddressEntry
        ' The SMTP address is read only when there is an address entry and the network is
        ' available; otherwise the recipient's raw Address is used.
        If oAddressEntry Is Nothing Or Not My.Computer.Network.IsAvailable Then
            myAddress = oRecipient.Address
        Else
            myAddress = oAddressEntry.SMTPAddress
        End If
        Location = 12
        myName = oRecipient.Name
        Location = 14
        LookForMe = IsMyName(myAddress, myName)

CheckNextItem:
        oAddressEntry = Nothing
        oRecipient = Nothing
        Exit Function

ProcError:
        YSUtil_MsgBox("Error occurred at line " & Location & ".  Reason: " & Err.Description, vbOK, "ReplyToAllMonitor.LookForMe")
        LookForMe = False
    End Function

    Private Function CheckForOutsideDomains(RDOmail As RDOMail) As Boolean
        On Error GoTo ProcError

        Dim CompliedWithOutsideDomainList As Boolean = False

        ' Cleared before the type check, so even an early return leaves no entries from an earlier
        ' message.
        m_listOfExternalRecipients = Nothing
        m_listOfExternalRecipients = New Collection(Of String)

        If TypeName(RDOmail) <> "RDOMail" Then
            Exit Function
        End If

        Dim olRecip As RDORecipient
        Dim olRecipients As RDORecipients
        Dim recipientIndex As Integer
        Dim olAddressEntry As RDOAddressEntry
        Dim memberIndex As Integer
        Dim olMember As RDOAddressEntry
        Dim olMembers As RDOAddressEntries
        Dim Complied As Boolean
        Dim HaveExternalRecipients As Boolean
        Dim skipDL As Boolean
        Dim smtpAddress As String
        Dim memberCount As Integer
        Dim recipientCount As Integer
        Dim memberCountMax As Integer
        Dim recipientCountMax As Integer
        Dim processedDL As Boolean
        Dim processingDLs As Boolean
        Dim Location As Integer

        Location = 2
        Location = 4
        Location = 6
        olRecipients = RDOmail.Recipients
        HaveExternalRecipients = False
        Complied = True
        ' The default of 0 means no cap. With 50 recipients and a maximum of 20, only the first 20
        ' are examined. Option Strict Off converts the setting implicitly, so a non-numeric value
        ' raises an error that lands in ProcError.
        recipientCountMax = GetSetting(YSUtil_GetAppTitle(), m_section, "MaxNumberOfRecipients", "0")

        If Not recipientCountMax = 0 Then
            If olRecipients.Count > recipientCountMax Then
                recipientCount = recipientCountMax
                WriteToLog("CheckForOutsideDomains", "Max Number Of Recipients Set: " & recipientCountMax.ToString)
            Else
                recipientCount = olRecipients.Count
            End If
        Else
            recipientCount = olRecipients.Count
        End If
        Location = 8
NextRecipient:
        For recipientIndex = 1 To recipientCount
            olRecip = olRecipients.Item(recipientIndex)
            Location = 1000
            olAddressEntry = olRecip.AddressEntry
            ' At GetNextRecipient this flag decides whether the recipient's own address is
            ' checked. True means the recipient was handled as a list.
            processedDL = False
            Location = 1010
            If Not (olAddressEntry Is Nothing) Then
                Location = 1020
                ' While disconnected the jump leaves processedDL False, so even a list is checked
                ' by its own Address below.
                If Not My.Computer.Network.IsAvailable Then
                    ' Can't look into DL's when disconnected from a server
                    GoTo GetNextRecipient
                Else
                    If Not (olAddressEntry.Members Is Nothing) Then
                        Location = 1030
                        ' Set before the settings checks. A list skipped at the user's request is
                        ' therefore neither expanded nor checked as an address.
                        processedDL = True

                        ' This is a DL. See if the user wants them looked at
                        processingDLs = False
                        ' Both list settings default to True when absent.
                        Dim DL_Wanted As Boolean = CBool(GetSetting(YSUtil_GetAppTitle(), m_section, "ExamineExchangeDLsWanted", "True"))
                        If DL_Wanted Then
                            ' Now see if it is an Exchange or Outlook DL and should be examined
                            If olAddressEntry.DisplayType = Outlook.OlDisplayType.olDistList Then
                                processingDLs = True
                            End If
                        End If
                        If Not processingDLs Then
                            Dim Priv_DL_Wanted As Boolean = CBool(GetSetting(YSUtil_GetAppTitle(), m_section, "ExaminePrivateDLsWanted", "True"))
                            If Priv_DL_Wanted Then
                                If olAddressEntry.DisplayType = Outlook.OlDisplayType.olPrivateDistList Then
                                    processingDLs = True
                                End If
                            End If
                        End If
                        If Not processingDLs Then
                            WriteToLog("CheckForOutsideDomains", "Skipping DL examination by user request")
                            GoTo GetNextRecipient
                        End If

                        Location = 12
                        memberCount = olAddressEntry.Members.Count
                        ' Defaults to 100. A value of 0 skips the members entirely, and because
                        ' processedDL is already True the list's own address is not checked
                        ' either.
                        memberCountMax = GetSetting(YSUtil_GetAppTitle(), m_section, "MaxNumberOfDLRecipients", "100")
                        If memberCountMax = 0 Then
                            GoTo NextDL
                        End If
                        ' For example, a list of 250 members with the default limit has only its
                        ' first 100 members examined.
                        If memberCount > memberCountMax Then
                            memberCount = memberCountMax
                        End If
                        olMembers = olAddressEntry.Members
                        For memberIndex = 1 To memberCount
                            Location = 14
                            olMember = olMembers.Item(memberIndex)
                            If Not (olMember.Members Is Nothing) Then
                                ' This is a nested DL.  We do not look into nested DL's
                                WriteToLog("CheckForOutsideDomains", "DL Member #" & memberIndex & ": " & olMember.Name & " [DL]")
                                GoTo NextMember
                            End If
                            smtpAddress = olMember.SMTPAddress
                            Location = 16
                            WriteToLog("CheckForOutsideDomains", "DL Member #" & memberIndex & ":  SMTP Address [" & smtpAddress & "]")

                            ' A member with no SMTP address is counted as compliant.
                            If smtpAddress = "" Then
                                Complied = True
                            Else
                                Complied = CheckForMatchingDomains(smtpAddress)
                            End If

                            WriteToLog("CheckForOutsideDomains", "Complied: " & CStr(Complied))
                            If Not Complied Then
                                HaveExternalRecipients = True
                                ' The collection allows duplicates, so an address reached through
                                ' two lists is added twice.
                                m_listOfExternalRecipients.Add(smtpAddress)
                            End If
                            olMember = Nothing
NextMember:
                        Next memberIndex

                        ' The jump to NextDL bypasses this release, because olMembers was never
                        ' assigned on that path.
                        YSUtil_DestroyComObject(olMembers)
                        olMembers = Nothing
NextDL:
                        olMember = Nothing
                    End If
                End If
            End If
GetNextRecipient:
            If Not processedDL Then
                Location = 20
                Location = 200
                If olRecip Is Nothing Then
                    WriteToLog("CheckForOutsideDomains", "Warning: olRecip is nothing")
                End If
                If olAddressEntry Is Nothing Then
                    WriteToLog("CheckForOutsideDomains", "Warning: olAddressEntry is nothing")
                End If
                ' Without an address entry, or while disconnected, the recipient's raw Address is
                ' the only address available.
                If olAddressEntry Is Nothing Or Not My.Computer.Network.IsAvailable Then
                    ' Cannot get their SMTP address
                    Location = 220
                    smtpAddress = olRecip.Address
                Else
                    Location = 240
                    smtpAddress = olAddressEntry.SMTPAddress
                End If
                Location = 245
                WriteToLog("CheckForOutsideDomains", "Recipient #" & recipientIndex & ": STMP Address [" & smtpAddress & "]")
                Location = 24
                ' Unlike list members, an empty address on this path is still passed to
                ' CheckForMatchingDomains.
                Complied = CheckForMatchingDomains(smtpAddress)

                If Not Complied Then
                    HaveExternalRecipients = True
                    m_listOfExternalRecipients.Add(smtpAddress)
                End If
                olAddressEntry = Nothing
            End If
CheckNextRecipient:
            olAddressEntry = Nothing
            olRecip = Nothing
        Next recipientIndex

        ' The sender is checked only when no recipient was external, since a single external
        ' address already makes the result True.
        If HaveExternalRecipients Then
            GoTo GetOut
        End If

        ' Errors while reading the sender are ignored, and execution continues with whatever
        ' smtpAddress holds at that point.
        On Error Resume Next
        Location = 26
        smtpAddress = ""
        ' The Sender entry's SMTP address is preferred. SenderEmailAddress is used only when there
        ' is no Sender entry.
        If Not (RDOmail.Sender Is Nothing) Then
            Dim olAE As RDOAddressEntry
            olAE = RDOmail.Sender
            WriteToLog("CheckForOutsideDomains", "Checking sender: " & olAE.SMTPAddress)
            Location = 28
            smtpAddress = olAE.SMTPAddress
            olAE = Nothing
        Else
            Location = 29
            WriteToLog("CheckForOutsideDomains", "MailItem.Sender not found, using " & RDOmail.SenderEmailAddress)
            smtpAddress = RDOmail.SenderEmailAddress
        End If

        If smtpAddress <> "" Then
            Complied = CheckForMatchingDomains(smtpAddress)

            If Not Complied Then
                HaveExternalRecipients = True
                m_listOfExternalRecipients.Add(smtpAddress)
            End If
        End If

        Err.Clear()
        On Error GoTo ProcError  'Reset any On Error statement

' Reached both by the jump and by falling through. It restores the ProcError handler that the
' sender block replaced with Resume Next.
GetOut:
        Err.Clear()
        On Error GoTo ProcError  'Reset any On Error statement

CheckNextItem:
        olAddressEntry = Nothing
        olRecip = Nothing
        olRecipients = Nothing

        ' Otherwise the function keeps its default of False.
        If HaveExternalRecipients Then
            CheckForOutsideDomains = True
        End If

        Location = 30
        Exit Function

ProcError:
        YSUtil_MsgBox("Error occurred at line " & Location & ".  Reason: " & Err.Description, vbOKOnly, "CheckForOutsideDomains")
        ' Entries added to m_listOfExternalRecipients before the error remain in the collection.
        CheckForOutsideDomains = False
    End Function

    ''' <summary>
    ''' Returns True when the domain of the address matches any phrase in the configured domain
    ''' list. A match marks the address as not external.
    ''' </summary>
    Private Function CheckForMatchingDomains(mailSMTPAddress As String) As Boolean
        On Error GoTo ProcError

        Dim mailDomain As String
        Dim myKeywords As CKeywords
        Dim KeywordIndex As Integer
        Dim kwdPhrase As String
        Dim Compare As Integer
        Dim Complied As Boolean
        Dim Location As Integer

        Location = 2
        mailDomain = FetchDomain(mailSMTPAddress)
        ' Loaded only while the field is empty. Once it holds a value, this function never
        ' re-reads the setting, but an empty setting is read again on every call.
        If m_listOfOutsideDomains = "" Then
            m_listOfOutsideDomains = GetSetting(YSUtil_GetAppTitle(), m_section, "OutsideDomains", "")
        End If
        Location = 4
        Complied = False
        myKeywords = New CKeywords
        myKeywords.KeywordList = m_listOfOutsideDomains


        WriteToLog("CheckForMatchingDomains", "Looking at domain '" & mailDomain & "'")
        Location = 6
        ' Phrases are read by index from 0 to PhraseCount - 1, and the first Found result ends the
        ' loop.
        For KeywordIndex = 0 To myKeywords.PhraseCount - 1
            kwdPhrase = myKeywords.PhraseItem(KeywordIndex)
            WriteToLog("CheckForMatchingDomains", "Comparing with '" & kwdPhrase & "'")
            ' Only Found counts as a match. With an empty domain list nothing matches, so
            ' every address is reported as external.
            Compare = YSUtil_Compare(mailDomain, kwdPhrase)
            If Compare = CompareResult.Found Then
                ' A match was found
                Complied = True
                Exit For
            End If
        Next
        myKeywords = Nothing

        WriteToLog("CheckOutsideDomains", "Domain found: " & CStr(Complied))
        CheckForMatchingDomains = Complied

        Exit Function

ProcError:
        YSUtil_MsgBox("Error occurred at line " & Location & ".  Reason: " & Err.Description, vbOKOnly, "CheckForMatchingDomains")
        ' An error returns False, so CheckForOutsideDomains treats the address as external.
        CheckForMatchingDomains = False
    End Function

End Class
