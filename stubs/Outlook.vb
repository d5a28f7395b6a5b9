' Stand-in for Microsoft Outlook's object model (Microsoft.Office.Interop.Outlook), which cannot be
' had here: an in-memory Outlook holding one mailbox (default folders and their items), an address
' book with Exchange and private distribution lists, the accounts and the Quick Steps. It offers the
' members the add-in calls, and a few host members (marked "host") that stand for the user's clicks.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook
Imports OutlookStandIn

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderContacts = 10
        olFolderDrafts = 16
    End Enum

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlInspectorClose
        olDiscard = 1
    End Enum

    Public Enum OlSaveAsType
        olMSG = 3
    End Enum

    Public Enum OlDisplayType
        olUser = 0
        olDistList = 1
        olPrivateDistList = 5
    End Enum

    Public Enum OlExchangeStoreType
        olPrimaryExchangeMailbox = 0
        olExchangeMailbox = 1
        olNotExchange = 3
    End Enum

    Public Enum OlObjectClass
        olMail = 43
        olPost = 45
        olMeetingRequest = 53
    End Enum

    Public Enum OlMailRecipientType
        olTo = 1
        olCC = 2
    End Enum

    ''' <summary>The running Outlook. One runs at a time, as on a desktop.</summary>
    Public Class Application
        Private Shared s_current As Application
        Private ReadOnly m_session As [NameSpace]
        Private ReadOnly m_explorer As Explorer
        Private ReadOnly m_inspectors As New List(Of Inspector)
        Private m_activeWindow As Object

        ''' <summary>host: raised when an item is displayed in a new inspector.</summary>
        Public Event NewInspector(Inspector As Inspector)

        Public Sub New()
            s_current = Me
            m_session = New [NameSpace](Me)
            m_explorer = New Explorer(Me)
            m_activeWindow = m_explorer
        End Sub

        Public Shared ReadOnly Property Current As Application
            Get
                Return s_current
            End Get
        End Property

        ''' <summary>
        ''' A fixed version string, unlike Outlook, where Version gives the build that is installed.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0.0.0"

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_session
            End Get
        End Property

        ''' <summary>
        ''' The Type argument is ignored and the one session always comes back, whereas Outlook
        ''' supports only "MAPI" here.
        ''' </summary>
        Public Function GetNamespace(Type As String) As [NameSpace]
            Return m_session
        End Function

        Public Function ActiveExplorer() As Explorer
            Return m_explorer
        End Function

        Public ReadOnly Property ActiveInspector As Inspector
            Get
                ' This is simply the newest inspector still open, whereas Outlook gives the
                ' topmost inspector window, which need not be the newest.
                Return If(m_inspectors.Count = 0, Nothing, m_inspectors(m_inspectors.Count - 1))
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Object
            Get
                Return m_activeWindow
            End Get
        End Property

        ''' <summary>host: the open inspectors, oldest first.</summary>
        Public ReadOnly Property Inspectors As List(Of Inspector)
            Get
                Return m_inspectors
            End Get
        End Property

        ''' <summary>A new mail item (the only kind the add-in makes), in Drafts.</summary>
        Public Function CreateItem(ItemType As OlItemType) As Object
            ' ItemType is ignored and a mail item always results, unlike Outlook, which creates an
            ' item of the requested type.
            Return New OutlookStandIn.MailItem(m_session) With {.Parent = m_session.GetDefaultFolder(OlDefaultFolders.olFolderDrafts)}
        End Function

        Friend Sub Activate(window As Object)
            m_activeWindow = window
        End Sub

        Friend Sub Show(item As OutlookItem)
            Dim inspector As New Inspector(Me, item)
            m_inspectors.Add(inspector)
            m_activeWindow = inspector
            RaiseEvent NewInspector(inspector)
        End Sub

        Friend Sub Hide(inspector As Inspector)
            m_inspectors.Remove(inspector)
            If m_activeWindow Is inspector Then m_activeWindow = If(ActiveInspector, CObj(m_explorer))
        End Sub
    End Class

    ''' <summary>The MAPI session: the mailbox's folders, address book, accounts and Quick Steps.</summary>
    Public Class [NameSpace]
        Private ReadOnly m_application As Application
        Private ReadOnly m_defaultFolders As New Dictionary(Of OlDefaultFolders, MAPIFolder)

        Friend Sub New(application As Application)
            m_application = application
            Store = New Store("Mailbox", OlExchangeStoreType.olPrimaryExchangeMailbox)
            For Each folder As OlDefaultFolders In [Enum].GetValues(GetType(OlDefaultFolders))
                m_defaultFolders(folder) = AddFolder(folder.ToString().Substring(8).Replace("SentMail", "Sent Items").Replace("DeletedItems", "Deleted Items"), Store)
            Next
        End Sub

        Friend ReadOnly Property Application As Application
            Get
                Return m_application
            End Get
        End Property

        ''' <summary>host: the user's mailbox.</summary>
        Public ReadOnly Property Store As Store
        ''' <summary>host: every folder, the default ones and those of shared mailboxes.</summary>
        Public ReadOnly Property Folders As New List(Of MAPIFolder)
        ''' <summary>host: people and distribution lists; one-off addresses join when resolved.</summary>
        Public ReadOnly Property AddressBook As New List(Of AddressEntry)
        ''' <summary>host: the profile's accounts, in the order Outlook lists them.</summary>
        Public ReadOnly Property Accounts As New List(Of Account)
        ''' <summary>host: the mailbox's Quick Steps.</summary>
        Public ReadOnly Property QuickSteps As New List(Of QuickStep)

        ''' <summary>A handle for Redemption sessions to attach to this session.</summary>
        Public ReadOnly Property MAPIOBJECT As Object
            Get
                ' Returns the NameSpace object itself, whereas Outlook returns the underlying MAPI
                ' session object.
                Return Me
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Return m_defaultFolders(FolderType)
        End Function

        ''' <summary>
        ''' EntryIDStore is ignored and every folder in Folders is scanned for the entry ID, whereas
        ''' Outlook opens the item through the given store.
        ''' </summary>
        Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object
            For Each folder In Folders
                For Each item In folder.Items
                    If item.EntryID = EntryIDItem Then Return item
                Next
            Next
            Throw New COMException("The operation failed. An object could not be found.", &H8004010F)
        End Function

        ''' <summary>host: adds a folder of the given store (a shared mailbox's, say).</summary>
        Public Function AddFolder(name As String, store As Store) As MAPIFolder
            Dim folder As New MAPIFolder(name, store)
            Folders.Add(folder)
            Return folder
        End Function

        ''' <summary>host: the address-book entry named or addressed so, or a new one-off SMTP entry.</summary>
        Public Function Resolve(nameOrAddress As String) As AddressEntry
            For Each entry In AddressBook
                If String.Equals(entry.Name, nameOrAddress, StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(entry.SmtpAddress, nameOrAddress, StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(entry.Address, nameOrAddress, StringComparison.OrdinalIgnoreCase) Then Return entry
            Next
            Dim oneOff As New AddressEntry(nameOrAddress, nameOrAddress)
            AddressBook.Add(oneOff)
            Return oneOff
        End Function

        Friend Function FindEntry(id As String) As AddressEntry
            Return AddressBook.Find(Function(entry) entry.ID = id)
        End Function
    End Class

    Public Class Store
        ''' <summary>host: a store; olPrimaryExchangeMailbox is the user's own, olExchangeMailbox a shared one.</summary>
        Public Sub New(displayName As String, exchangeStoreType As OlExchangeStoreType)
            Me.DisplayName = displayName
            Me.ExchangeStoreType = exchangeStoreType
        End Sub

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property StoreID As String = NewId()
        Public Property ExchangeStoreType As OlExchangeStoreType
        ''' <summary>host: the Exchange server's distinguished name.</summary>
        Public Property ServerDN As String = ""
    End Class

    Public Interface Folder
        ReadOnly Property EntryID As String
        ReadOnly Property StoreID As String
        ReadOnly Property Store As Store
    End Interface

    Public Class MAPIFolder
        Implements Folder

        Friend Sub New(name As String, store As Store)
            Me.Name = name
            Me.Store = store
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property EntryID As String = NewId() Implements Folder.EntryID
        Public ReadOnly Property Store As Store Implements Folder.Store

        Public ReadOnly Property StoreID As String Implements Folder.StoreID
            Get
                Return Store.StoreID
            End Get
        End Property

        Public ReadOnly Property FolderPath As String
            Get
                Return "\\" & Store.DisplayName & "\" & Name
            End Get
        End Property

        ''' <summary>host: the items in this folder.</summary>
        Public ReadOnly Property Items As New List(Of OutlookItem)

        ''' <summary>host: files an item here; it gets an EntryID if it has none.</summary>
        Public Function Add(item As OutlookItem) As OutlookItem
            If item.Parent IsNot Nothing Then item.Parent.Items.Remove(item)
            item.Parent = Me
            If item.EntryID = "" Then item.EntryID = NewId()
            Items.Add(item)
            Return item
        End Function
    End Class

    Public Class Explorer
        Private ReadOnly m_application As Application
        Private m_selection As New Selection(New Object() {})

        Public Event SelectionChange()

        Friend Sub New(application As Application)
            m_application = application
            CurrentFolder = application.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
        End Sub

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return m_application.Session
            End Get
        End Property

        Public Property CurrentFolder As MAPIFolder

        Public ReadOnly Property Selection As Selection
            Get
                Return m_selection
            End Get
        End Property

        ''' <summary>host: the user selects these items (in their folder) in this explorer.</summary>
        Public Sub [Select](ParamArray items() As Object)
            If items.Length > 0 Then CurrentFolder = CType(items(0), OutlookItem).Parent
            m_selection = New Selection(items)
            m_application.Activate(Me)
            RaiseEvent SelectionChange()
        End Sub
    End Class

    Public Class Selection
        Private ReadOnly m_items As Object()

        Friend Sub New(items As Object())
            m_items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return m_items(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class Inspector
        Private ReadOnly m_application As Application

        Friend Sub New(application As Application, item As OutlookItem)
            m_application = application
            CurrentItem = item
        End Sub

        Public ReadOnly Property CurrentItem As Object

        ''' <summary>The window goes unless the item's Close event cancels; an error once it is gone.</summary>
        Public Sub Close(SaveMode As OlInspectorClose)
            If Not m_application.Inspectors.Contains(Me) Then Throw New COMException("The window has already been closed.")
            Dim cancel As Boolean = False
            ' SaveMode is ignored, so nothing is saved or discarded: only the Close event is
            ' raised and the window removed. Outlook acts on olDiscard, olSave and
            ' olPromptForSave.
            CType(CurrentItem, OutlookItem).RaiseItemEvent("Close", Nothing, cancel)
            If Not cancel Then m_application.Hide(Me)
        End Sub
    End Class

    ''' <summary>Properties and methods shared by mail, post and meeting items.</summary>
    Public Interface _MailItem
        Property Subject As String
        ReadOnly Property [To] As String
        ReadOnly Property CC As String
        ReadOnly Property SenderName As String
        ReadOnly Property SenderEmailAddress As String
        ReadOnly Property Sent As Boolean
        ReadOnly Property MessageClass As String
        ReadOnly Property [Class] As OlObjectClass
        ReadOnly Property EntryID As String
        ReadOnly Property Parent As Object
        ReadOnly Property Recipients As Recipients
        ReadOnly Property ReplyRecipients As Recipients
        ReadOnly Property PropertyAccessor As PropertyAccessor
        Function Reply() As Object
        Function ReplyAll() As Object
        Function Forward() As Object
        Sub Display(Optional Modal As Object = Nothing)
    End Interface

    Public Interface MailItem
        Inherits _MailItem
        Shadows Event Forward(Forward As Object, ByRef Cancel As Boolean)
        Shadows Event Reply(Response As Object, ByRef Cancel As Boolean)
        Shadows Event ReplyAll(Response As Object, ByRef Cancel As Boolean)
        Event Send(ByRef Cancel As Boolean)
        Event Close(ByRef Cancel As Boolean)
    End Interface

    Public Interface PostItem
        Inherits _MailItem
        Shadows Event Forward(Forward As Object, ByRef Cancel As Boolean)
        Shadows Event Reply(Response As Object, ByRef Cancel As Boolean)
        Shadows Event ReplyAll(Response As Object, ByRef Cancel As Boolean)
        Event Send(ByRef Cancel As Boolean)
        Event Close(ByRef Cancel As Boolean)
    End Interface

    Public Interface MeetingItem
        Inherits _MailItem
        Shadows Event Forward(Forward As Object, ByRef Cancel As Boolean)
        Shadows Event Reply(Response As Object, ByRef Cancel As Boolean)
        Shadows Event ReplyAll(Response As Object, ByRef Cancel As Boolean)
        Event Send(ByRef Cancel As Boolean)
        Event Close(ByRef Cancel As Boolean)
    End Interface

    Public Class PropertyAccessor
        Private ReadOnly m_properties As Dictionary(Of Integer, Object)

        Friend Sub New(properties As Dictionary(Of Integer, Object))
            m_properties = properties
        End Sub

        ''' <summary>Reads a "http://schemas.microsoft.com/mapi/proptag/0x…" property; an error when the item lacks it.</summary>
        Public Function GetProperty(SchemaName As String) As Object
            ' Only names that end in a hex property tag are read. A name with no "0x" gives a
            ' FormatException here, whereas Outlook also accepts named-property schema names.
            Dim tag As Integer = Convert.ToInt32(SchemaName.Substring(SchemaName.LastIndexOf("0x") + 2), 16)
            If Not m_properties.ContainsKey(tag) Then Throw New COMException("The property """ & SchemaName & """ is unknown or cannot be found.", &H8004010F)
            Return m_properties(tag)
        End Function
    End Class

    Public Class Recipients
        Private ReadOnly m_list As New List(Of Recipient)

        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Recipient
            Get
                Return m_list(CInt(Index) - 1)
            End Get
        End Property

        Public Sub Remove(Index As Integer)
            m_list.RemoveAt(Index - 1)
        End Sub

        ''' <summary>host: adds a recipient for this address-book entry.</summary>
        Public Function Add(entry As AddressEntry, Optional type As OlMailRecipientType = OlMailRecipientType.olTo) As Recipient
            Dim recipient As New Recipient(entry, type)
            m_list.Add(recipient)
            Return recipient
        End Function

        Friend Function Names(type As OlMailRecipientType) As String
            Return String.Join("; ", m_list.Where(Function(r) r.Type = type).Select(Function(r) r.Name))
        End Function
    End Class

    Public Class Recipient
        Friend Sub New(entry As AddressEntry, type As OlMailRecipientType)
            AddressEntry = entry
            Me.Type = type
        End Sub

        Public ReadOnly Property AddressEntry As AddressEntry
        Public ReadOnly Property Type As OlMailRecipientType

        Public ReadOnly Property Name As String
            Get
                Return AddressEntry.Name
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return AddressEntry.Address
            End Get
        End Property
    End Class

    ''' <summary>A person (SMTP, or Exchange with an "/O=…" address) or a distribution list.</summary>
    Public Class AddressEntry
        ''' <summary>host: a person, or with a display type a list whose Members are then filled.</summary>
        Public Sub New(name As String, smtpAddress As String, Optional exchangeAddress As String = "",
                       Optional displayType As OlDisplayType = OlDisplayType.olUser)
            Me.Name = name
            Me.SmtpAddress = smtpAddress
            Me.ExchangeAddress = exchangeAddress
            Me.DisplayType = displayType
            If displayType <> OlDisplayType.olUser Then Members = New List(Of AddressEntry)
        End Sub

        Public ReadOnly Property ID As String = NewId()
        Public ReadOnly Property Name As String
        ''' <summary>host: the primary SMTP address.</summary>
        Public ReadOnly Property SmtpAddress As String
        ''' <summary>host: the Exchange ("/O=…") address, or "" for an SMTP entry.</summary>
        Public ReadOnly Property ExchangeAddress As String
        ''' <summary>host: user, Exchange list or private list.</summary>
        Public ReadOnly Property DisplayType As OlDisplayType
        ''' <summary>host: a list's members (lists again, maybe); Nothing for a person.</summary>
        Public ReadOnly Property Members As List(Of AddressEntry)

        Public ReadOnly Property Type As String
            Get
                If DisplayType = OlDisplayType.olPrivateDistList Then Return "MAPIPDL"
                Return If(ExchangeAddress <> "", "EX", "SMTP")
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return If(ExchangeAddress <> "", ExchangeAddress, SmtpAddress)
            End Get
        End Property
    End Class

    ''' <summary>host: an account of the profile and the address entry of its user.</summary>
    Public Class Account
        Public Sub New(displayName As String, accountType As String, currentUser As AddressEntry)
            Me.DisplayName = displayName
            Me.AccountType = accountType
            Me.CurrentUser = currentUser
        End Sub

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property AccountType As String
        Public ReadOnly Property CurrentUser As AddressEntry
    End Class

End Namespace

Namespace OutlookStandIn

    ''' <summary>host: a Quick Step of the mailbox: a name and its actions.</summary>
    Public Class QuickStep
        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Actions As New List(Of QuickStepAction)
    End Class

    ''' <summary>host: one Quick Step action: its kind, subject and recipients.</summary>
    Public Class QuickStepAction
        Public Sub New(kind As Redemption.rdoQuickStepActionKind, subject As String)
            Me.Kind = kind
            Me.Subject = subject
        End Sub

        Public ReadOnly Property Kind As Redemption.rdoQuickStepActionKind
        Public ReadOnly Property Subject As String
        Public ReadOnly Property Recipients As New Microsoft.Office.Interop.Outlook.Recipients
    End Class

    Public Module Ids
        Private s_next As Integer

        ''' <summary>A new unique entry id.</summary>
        Public Function NewId() As String
            s_next += 1
            Return "00000000" & s_next.ToString("X8")
        End Function
    End Module

    ''' <summary>What mail, post and meeting items share; the kinds differ in their type name and events.</summary>
    Public MustInherit Class OutlookItem
        Implements Microsoft.Office.Interop.Outlook._MailItem

        Private Const LastVerbTag As Integer = &H10810003
        Private ReadOnly m_session as Microsoft.Office.Interop.Outlook.NameSpace
        Private m_parent As MAPIFolder

        Protected Sub New(session As Microsoft.Office.Interop.Outlook.NameSpace, messageClass As String, itemClass As OlObjectClass)
            m_session = session
            Me.MessageClass = messageClass
            Me.Class = itemClass
        End Sub

        Public Property Subject As String = "" Implements _MailItem.Subject
        Public Property Sent As Boolean Implements _MailItem.Sent
        Public Property MessageClass As String Implements _MailItem.MessageClass
        Public ReadOnly Property [Class] As OlObjectClass Implements _MailItem.Class
        Public Property EntryID As String = "" Implements _MailItem.EntryID
        Public ReadOnly Property Recipients As New Recipients Implements _MailItem.Recipients
        Public ReadOnly Property ReplyRecipients As New Recipients Implements _MailItem.ReplyRecipients
        ''' <summary>host: the sender's address entry, Nothing for an unsent item.</summary>
        Public Property Sender As AddressEntry
        ''' <summary>host: MAPI properties by tag (received-by name 0x0040001F and address 0x0076001F, the last verb).</summary>
        Public ReadOnly Property Properties As New Dictionary(Of Integer, Object)

        ''' <summary>The folder; for a new response, the folder of the item it answers until it is filed.</summary>
        Public Property Parent As MAPIFolder
            Get
                Return m_parent
            End Get
            Friend Set(value As MAPIFolder)
                m_parent = value
            End Set
        End Property

        Private ReadOnly Property ParentObject As Object Implements _MailItem.Parent
            Get
                Return m_parent
            End Get
        End Property

        Public ReadOnly Property [To] As String Implements _MailItem.To
            Get
                Return Recipients.Names(OlMailRecipientType.olTo)
            End Get
        End Property

        Public ReadOnly Property CC As String Implements _MailItem.CC
            Get
                Return Recipients.Names(OlMailRecipientType.olCC)
            End Get
        End Property

        Public ReadOnly Property SenderName As String Implements _MailItem.SenderName
            Get
                Return If(Sender Is Nothing, "", Sender.Name)
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress As String Implements _MailItem.SenderEmailAddress
            Get
                Return If(Sender Is Nothing, "", Sender.Address)
            End Get
        End Property

        Public ReadOnly Property PropertyAccessor As PropertyAccessor Implements _MailItem.PropertyAccessor
            Get
                Return New PropertyAccessor(Properties)
            End Get
        End Property

        ''' <summary>A new unsent reply to the sender (or the reply-to entries).</summary>
        Public Function Reply() As Object Implements _MailItem.Reply
            Return Respond("RE: ", 102, False)
        End Function

        ''' <summary>A new unsent reply to the sender and everyone in To and CC, the user included.</summary>
        Public Function ReplyAll() As Object Implements _MailItem.ReplyAll
            Return Respond("RE: ", 103, True)
        End Function

        Public Function Forward() As Object Implements _MailItem.Forward
            Return Respond("FW: ", 104, Nothing)
        End Function

        ''' <summary>Shows the item in a new inspector.</summary>
        Public Sub Display(Optional Modal As Object = Nothing) Implements _MailItem.Display
            ' Modal is ignored here, whereas Outlook shows a modal window when it is True.
            m_session.Application.Show(Me)
        End Sub

        ''' <summary>host: the user clicks Reply, ReplyAll or Forward on this item. Unless a handler of
        ''' the item's event cancels, the response is displayed and returned; else Nothing.</summary>
        Public Function Click(button As String) As OutlookItem
            Dim response As OutlookItem
            Select Case button
                Case "Reply" : response = CType(Reply(), OutlookItem)
                Case "ReplyAll" : response = CType(ReplyAll(), OutlookItem)
                Case Else : response = CType(Forward(), OutlookItem)
            End Select
            Dim cancel As Boolean = False
            RaiseItemEvent(button, response, cancel)
            If cancel Then Return Nothing
            response.Display()
            Return response
        End Function

        ''' <summary>host: the user sends this item; unless its Send event cancels, it goes to Sent Items and its window closes.</summary>
        Public Sub Send()
            Dim cancel As Boolean = False
            RaiseItemEvent("Send", Nothing, cancel)
            If cancel Then Return
            Sent = True
            ' The item object itself moves to Sent Items at once, whereas Outlook queues it in the
            ' Outbox and the sent copy is a separate item.
            m_session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Add(Me)
            For Each inspector In m_session.Application.Inspectors.ToArray()
                If inspector.CurrentItem Is Me Then inspector.Close(OlInspectorClose.olDiscard)
            Next
        End Sub

        ''' <summary>Raises the item event of that name: Forward, Reply, ReplyAll, Send or Close.</summary>
        Friend MustOverride Sub RaiseItemEvent(name As String, response As Object, ByRef cancel As Boolean)

        Private Function Respond(prefix As String, lastVerb As Integer, toAll As Boolean?) As OutlookItem
            Dim response As New MailItem(m_session)
            response.Subject = prefix & Subject
            response.Parent = m_parent
            response.Properties(LastVerbTag) = lastVerb
            If toAll.HasValue Then
                If ReplyRecipients.Count > 0 Then
                    For index = 1 To ReplyRecipients.Count
                        response.Recipients.Add(ReplyRecipients(index).AddressEntry)
                    Next
                ElseIf Sender IsNot Nothing Then
                    response.Recipients.Add(Sender)
                End If
                ' The reply-all list keeps the user's own address, whereas Outlook leaves the user
                ' out of a reply-all.
                If toAll.Value Then
                    For index = 1 To Recipients.Count
                        response.Recipients.Add(Recipients(index).AddressEntry, Recipients(index).Type)
                    Next
                End If
            End If
            Return response
        End Function
    End Class

    Public Class MailItem
        Inherits OutlookItem
        Implements Microsoft.Office.Interop.Outlook.MailItem

        Public Sub New(session As Microsoft.Office.Interop.Outlook.NameSpace)
            MyBase.New(session, "IPM.Note", OlObjectClass.olMail)
        End Sub

        Public Event OnForward(Forward As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MailItem.Forward
        Public Event OnReply(Response As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MailItem.Reply
        Public Event OnReplyAll(Response As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MailItem.ReplyAll
        Public Event OnSend(ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MailItem.Send
        Public Event OnClose(ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MailItem.Close

        Friend Overrides Sub RaiseItemEvent(name As String, response As Object, ByRef cancel As Boolean)
            Select Case name
                Case "Forward" : RaiseEvent OnForward(response, cancel)
                Case "Reply" : RaiseEvent OnReply(response, cancel)
                Case "ReplyAll" : RaiseEvent OnReplyAll(response, cancel)
                Case "Send" : RaiseEvent OnSend(cancel)
                Case "Close" : RaiseEvent OnClose(cancel)
            End Select
        End Sub
    End Class

    Public Class PostItem
        Inherits OutlookItem
        Implements Microsoft.Office.Interop.Outlook.PostItem

        Public Sub New(session As Microsoft.Office.Interop.Outlook.NameSpace)
            MyBase.New(session, "IPM.Post", OlObjectClass.olPost)
        End Sub

        Public Event OnForward(Forward As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.PostItem.Forward
        Public Event OnReply(Response As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.PostItem.Reply
        Public Event OnReplyAll(Response As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.PostItem.ReplyAll
        Public Event OnSend(ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.PostItem.Send
        Public Event OnClose(ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.PostItem.Close

        Friend Overrides Sub RaiseItemEvent(name As String, response As Object, ByRef cancel As Boolean)
            Select Case name
                Case "Forward" : RaiseEvent OnForward(response, cancel)
                Case "Reply" : RaiseEvent OnReply(response, cancel)
                Case "ReplyAll" : RaiseEvent OnReplyAll(response, cancel)
                Case "Send" : RaiseEvent OnSend(cancel)
                Case "Close" : RaiseEvent OnClose(cancel)
            End Select
        End Sub
    End Class

    Public Class MeetingItem
        Inherits OutlookItem
        Implements Microsoft.Office.Interop.Outlook.MeetingItem

        Public Sub New(session As Microsoft.Office.Interop.Outlook.NameSpace)
            MyBase.New(session, "IPM.Schedule.Meeting.Request", OlObjectClass.olMeetingRequest)
        End Sub

        Public Event OnForward(Forward As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MeetingItem.Forward
        Public Event OnReply(Response As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MeetingItem.Reply
        Public Event OnReplyAll(Response As Object, ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MeetingItem.ReplyAll
        Public Event OnSend(ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MeetingItem.Send
        Public Event OnClose(ByRef Cancel As Boolean) Implements Microsoft.Office.Interop.Outlook.MeetingItem.Close

        Friend Overrides Sub RaiseItemEvent(name As String, response As Object, ByRef cancel As Boolean)
            Select Case name
                Case "Forward" : RaiseEvent OnForward(response, cancel)
                Case "Reply" : RaiseEvent OnReply(response, cancel)
                Case "ReplyAll" : RaiseEvent OnReplyAll(response, cancel)
                Case "Send" : RaiseEvent OnSend(cancel)
                Case "Close" : RaiseEvent OnClose(cancel)
            End Select
        End Sub
    End Class

End Namespace
