Imports Microsoft.Office.Interop.Outlook
Imports OutlookStandIn

''' <summary>
''' A stand-in Outlook whose mailbox is described in text, one thing a line: a kind, then fields split
''' by "|", names within a field split by ";" (people and lists by name, anyone else by address).
'''   person    name | SMTP address [| Exchange address]
'''   list      name | SMTP address | Exchange address | members          (an Exchange list)
'''   private   name | members                                             (a private list)
'''   account   name | type | user
'''   message   folder | subject | sender | To | CC [| received-by name | received-by address [| class [| last verb]]]
'''   quickstep name | action kind (NewMessage, Forward, Reply, ReplyAll, …) | subject | recipients
''' A folder is a default one by name (Inbox, Sent Items, Drafts, Outbox, Contacts), or else one of a
''' shared mailbox. The last verb (102 replied, 103 replied to all) is there once the user answered
''' the message; Outlook has none before. Lines starting with "#" are comments. Messages are numbered from 1 in their order.
''' </summary>
Public Class Mailbox
    Public ReadOnly Property Outlook As New Application()
    Public ReadOnly Property Messages As New List(Of OutlookItem)

    Public Sub New(lines As IEnumerable(Of String))
        Dim session As [NameSpace] = Outlook.Session
        For Each line In lines.Select(Function(l) l.Trim()).Where(Function(l) l <> "" AndAlso Not l.StartsWith("#"))
            Dim kind As String = line.Split(" "c)(0)
            Dim f As String() = line.Substring(kind.Length).Split("|"c).Select(Function(field) field.Trim()).ToArray()
            Select Case kind
                Case "person"
                    session.AddressBook.Add(New AddressEntry(f(0), f(1), If(f.Length > 2, f(2), "")))
                Case "list", "private"
                    Dim list = If(kind = "list", New AddressEntry(f(0), f(1), f(2), OlDisplayType.olDistList),
                                                 New AddressEntry(f(0), "", "", OlDisplayType.olPrivateDistList))
                    list.Members.AddRange(Names(f.Last()).Select(AddressOf session.Resolve))
                    session.AddressBook.Add(list)
                Case "account"
                    session.Accounts.Add(New Account(f(0), f(1), session.Resolve(f(2))))
                Case "message"
                    Messages.Add(AddMessage(session, f))
                Case "quickstep"
                    Dim quickStep As New QuickStep(f(0))
                    Dim action As New QuickStepAction(CType([Enum].Parse(GetType(Redemption.rdoQuickStepActionKind), "qak" & f(1)), Redemption.rdoQuickStepActionKind), f(2))
                    For Each name In Names(f(3))
                        action.Recipients.Add(session.Resolve(name))
                    Next
                    quickStep.Actions.Add(action)
                    session.QuickSteps.Add(quickStep)
                Case Else
                    Throw New FormatException("Unknown line: " & line)
            End Select
        Next
    End Sub

    Private Shared Function AddMessage(session As [NameSpace], f As String()) As OutlookItem
        Dim messageClass As String = If(f.Length > 7, f(7), "IPM.Note")
        Dim item As OutlookItem
        If messageClass.StartsWith("IPM.Post") Then
            item = New OutlookStandIn.PostItem(session)
        ElseIf messageClass.StartsWith("IPM.Schedule.Meeting") Then
            item = New OutlookStandIn.MeetingItem(session)
        Else
            item = New OutlookStandIn.MailItem(session)
        End If
        item.MessageClass = messageClass
        item.Subject = f(1)
        If f(2) <> "" Then item.Sender = session.Resolve(f(2))
        For Each name In Names(f(3))
            item.Recipients.Add(session.Resolve(name), OlMailRecipientType.olTo)
        Next
        For Each name In Names(f(4))
            item.Recipients.Add(session.Resolve(name), OlMailRecipientType.olCC)
        Next
        If f.Length > 6 Then
            item.Properties(&H40001F) = f(5)
            item.Properties(&H76001F) = f(6)
        End If
        If f.Length > 8 Then item.Properties(&H10810003) = CInt(f(8))
        Dim folder As MAPIFolder = session.Folders.FirstOrDefault(Function(candidate) candidate.Name = f(0) AndAlso candidate.Store Is session.Store)
        If folder Is Nothing Then folder = session.AddFolder(f(0), New Store(f(0), OlExchangeStoreType.olExchangeMailbox))
        item.Sent = folder IsNot session.GetDefaultFolder(OlDefaultFolders.olFolderDrafts) AndAlso folder IsNot session.GetDefaultFolder(OlDefaultFolders.olFolderOutbox)
        folder.Add(item)
        Return item
    End Function

    Private Shared Function Names(field As String) As IEnumerable(Of String)
        Return field.Split(";"c).Select(Function(name) name.Trim()).Where(Function(name) name <> "")
    End Function
End Class
