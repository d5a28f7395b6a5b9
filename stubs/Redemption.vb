' Stand-in for Outlook Redemption (the COM library whose ProgIds the add-in uses under the prefix
' "SSOutlook.SS…"), which cannot be had here: its RDO objects as views over the Outlook stand-in's
' in-memory mailbox, with MAPI tables answering the add-in's SQL as ADO recordsets.
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Enum rdoDisplayTypes
        olUser = 0
        olDistList = 1
        olPrivateDistList = 5
    End Enum

    Public Enum RestrictionKind
        RES_CONTENT = 3
    End Enum

    Public Enum ContentFuzzyLevel
        FL_FULLSTRING = 0
        FL_SUBSTRING = 1
        FL_IGNORECASE = &H10000
    End Enum

    Public Enum rdoQuickStepActionKind
        qakNewMessage = 1
        qakForward
        qakReply
        qakReplyAll
        qakForwardMessageAsAttachment
        qakNewMeeting
        qakReplyWithMeeting
    End Enum

    <ProgId("SSOutlook.SSRDOSession")>
    Public Class RDOSession
        Private m_session As Outlook.NameSpace

        ''' <summary>Set from Outlook's NameSpace.MAPIOBJECT to work on that session.</summary>
        Public Property MAPIOBJECT As Object
            Get
                Return m_session
            End Get
            Set(value As Object)
                m_session = CType(value, Outlook.NameSpace)
            End Set
        End Property

        Public ReadOnly Property Accounts As RDOAccounts
            Get
                Return New RDOAccounts(m_session.Accounts)
            End Get
        End Property

        Public ReadOnly Property Stores As RDOStores
            Get
                Return New RDOStores(m_session)
            End Get
        End Property

        ''' <summary>The address entry of that id, or Nothing.</summary>
        Public Function GetAddressEntryFromID(EntryID As String) As RDOAddressEntry
            Return RDOAddressEntry.Over(m_session.FindEntry(EntryID))
        End Function

        ''' <summary>The RDOMail over an Outlook item, saved or not.</summary>
        Public Function GetRDOObjectFromOutlookObject(OutlookObject As Object) As Object
            ' Any Outlook object comes back as an RDOMail in this stub. Redemption instead returns
            ' the RDO class that fits the item, such as a contact or an appointment.
            Return New RDOMail(CType(OutlookObject, OutlookStandIn.OutlookItem))
        End Function
    End Class

    Public Class RDOAccounts
        Private ReadOnly m_accounts As List(Of Outlook.Account)

        Friend Sub New(accounts As List(Of Outlook.Account))
            m_accounts = accounts
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_accounts.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDOAccount
            Get
                Return New RDOAccount(m_accounts(CInt(Index) - 1))
            End Get
        End Property
    End Class

    Public Class RDOAccount
        Private ReadOnly m_account As Outlook.Account

        Friend Sub New(account As Outlook.Account)
            m_account = account
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_account.DisplayName
            End Get
        End Property

        Public ReadOnly Property AccountTypeStr As String
            Get
                Return m_account.AccountType
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Return RDOAddressEntry.Over(m_account.CurrentUser)
            End Get
        End Property
    End Class

    Public Class RDOStores
        Private ReadOnly m_session As Outlook.NameSpace

        Friend Sub New(session As Outlook.NameSpace)
            m_session = session
        End Sub

        Public ReadOnly Property DefaultStore As RDOExchangeStore
            Get
                ' This stub always gives an RDOExchangeStore over the session, even when StoreKind
                ' reports a personal store. Redemption returns a store object of the matching
                ' kind.
                Return New RDOExchangeStore(m_session)
            End Get
        End Property
    End Class

    Public Class RDOStore2
        Protected ReadOnly m_session As Outlook.NameSpace

        Friend Sub New(session As Outlook.NameSpace)
            m_session = session
        End Sub

        Public ReadOnly Property QuickSteps As IRDOQuickSteps
            Get
                Return New RDOQuickSteps(m_session.QuickSteps)
            End Get
        End Property
    End Class

    Public Class RDOExchangeStore
        Inherits RDOStore2

        Friend Sub New(session As Outlook.NameSpace)
            MyBase.New(session)
        End Sub

        ''' <summary>3 for the user's own Exchange mailbox, 4 for a delegate's, 2 for a personal store.</summary>
        Public ReadOnly Property StoreKind As Integer
            Get
                Select Case m_session.Store.ExchangeStoreType
                    Case Outlook.OlExchangeStoreType.olPrimaryExchangeMailbox : Return 3
                    Case Outlook.OlExchangeStoreType.olExchangeMailbox : Return 4
                    Case Else : Return 2
                End Select
            End Get
        End Property

        Public ReadOnly Property ServerDN As String
            Get
                Return m_session.Store.ServerDN
            End Get
        End Property

        Public ReadOnly Property ExchangeManageStore As RDOExchangeManageStore
            Get
                Return New RDOExchangeManageStore(m_session)
            End Get
        End Property
    End Class

    Public Class RDOExchangeManageStore
        Private ReadOnly m_session As Outlook.NameSpace

        Friend Sub New(session As Outlook.NameSpace)
            m_session = session
        End Sub

        ''' <summary>The mailboxes of the server: the address book's Exchange users.</summary>
        Public Function GetMailboxTable(ServerDN As String) As MAPITable
            ' ServerDN is ignored in this stub: every address-book entry of type EX that has no
            ' members becomes a row. Redemption lists the mailboxes of the server it is given.
            Return New MAPITable(m_session.AddressBook.Where(Function(entry) entry.Type = "EX" AndAlso entry.Members Is Nothing))
        End Function
    End Class

    Public Interface IRDOQuickSteps
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As IRDOQuickStep
    End Interface

    Public Interface IRDOQuickStep
        ReadOnly Property Name As String
        ReadOnly Property Actions As IRDOQuickStepActions
    End Interface

    Public Interface IRDOQuickStepActions
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As IRDOQuickStepAction
    End Interface

    Public Interface IRDOQuickStepAction
        ReadOnly Property Kind As rdoQuickStepActionKind
    End Interface

    Friend Class RDOQuickSteps
        Implements IRDOQuickSteps, IRDOQuickStep, IRDOQuickStepActions

        Private ReadOnly m_quickSteps As List(Of OutlookStandIn.QuickStep)
        Private ReadOnly m_quickStep As OutlookStandIn.QuickStep

        Friend Sub New(quickSteps As List(Of OutlookStandIn.QuickStep), Optional quickStep As OutlookStandIn.QuickStep = Nothing)
            m_quickSteps = quickSteps
            m_quickStep = quickStep
        End Sub

        Public ReadOnly Property Count As Integer Implements IRDOQuickSteps.Count
            Get
                Return m_quickSteps.Count
            End Get
        End Property

        Public Function Item(Index As Object) As IRDOQuickStep Implements IRDOQuickSteps.Item
            Return New RDOQuickSteps(m_quickSteps, m_quickSteps(CInt(Index) - 1))
        End Function

        Public ReadOnly Property Name As String Implements IRDOQuickStep.Name
            Get
                Return m_quickStep.Name
            End Get
        End Property

        Public ReadOnly Property Actions As IRDOQuickStepActions Implements IRDOQuickStep.Actions
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActionCount As Integer Implements IRDOQuickStepActions.Count
            Get
                Return m_quickStep.Actions.Count
            End Get
        End Property

        Public Function Action(Index As Object) As IRDOQuickStepAction Implements IRDOQuickStepActions.Item
            Return RDOQuickStepMessageAction.Over(m_quickStep.Actions(CInt(Index) - 1))
        End Function
    End Class

    ''' <summary>What the seven Quick Step action kinds that make a message share.</summary>
    Public MustInherit Class RDOQuickStepMessageAction
        Implements IRDOQuickStepAction

        Private m_action As OutlookStandIn.QuickStepAction

        Friend Shared Function Over(action As OutlookStandIn.QuickStepAction) As RDOQuickStepMessageAction
            Dim view As RDOQuickStepMessageAction
            Select Case action.Kind
                Case rdoQuickStepActionKind.qakNewMessage : view = New RDOQuickStepActionNewMessage
                Case rdoQuickStepActionKind.qakForward : view = New RDOQuickStepActionForward
                Case rdoQuickStepActionKind.qakReply : view = New RDOQuickStepActionReply
                Case rdoQuickStepActionKind.qakReplyAll : view = New RDOQuickStepActionReplyAll
                Case rdoQuickStepActionKind.qakForwardMessageAsAttachment : view = New RDOQuickStepActionForwardAsAttachment
                Case rdoQuickStepActionKind.qakNewMeeting : view = New RDOQuickStepActionNewMeeting
                Case Else : view = New RDOQuickStepActionReplyWithMeeting
            End Select
            view.m_action = action
            Return view
        End Function

        Public ReadOnly Property Kind As rdoQuickStepActionKind Implements IRDOQuickStepAction.Kind
            Get
                Return m_action.Kind
            End Get
        End Property

        Public ReadOnly Property Subject As String
            Get
                Return m_action.Subject
            End Get
        End Property

        Public ReadOnly Property Recipients As RDORecipients
            Get
                Return New RDORecipients(m_action.Recipients)
            End Get
        End Property
    End Class

    Public Class RDOQuickStepActionNewMessage
        Inherits RDOQuickStepMessageAction
    End Class

    Public Class RDOQuickStepActionForward
        Inherits RDOQuickStepMessageAction
    End Class

    Public Class RDOQuickStepActionReply
        Inherits RDOQuickStepMessageAction
    End Class

    Public Class RDOQuickStepActionReplyAll
        Inherits RDOQuickStepMessageAction
    End Class

    Public Class RDOQuickStepActionForwardAsAttachment
        Inherits RDOQuickStepMessageAction
    End Class

    Public Class RDOQuickStepActionNewMeeting
        Inherits RDOQuickStepMessageAction
    End Class

    Public Class RDOQuickStepActionReplyWithMeeting
        Inherits RDOQuickStepMessageAction
    End Class

    Public Class RDOMail
        Private ReadOnly m_item As OutlookStandIn.OutlookItem

        Friend Sub New(item As OutlookStandIn.OutlookItem)
            m_item = item
        End Sub

        Public ReadOnly Property Subject As String
            Get
                Return m_item.Subject
            End Get
        End Property

        Public ReadOnly Property [To] As String
            Get
                Return m_item.To
            End Get
        End Property

        Public ReadOnly Property CC As String
            Get
                Return m_item.CC
            End Get
        End Property

        Public ReadOnly Property SenderName As String
            Get
                Return m_item.SenderName
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress As String
            Get
                Return m_item.SenderEmailAddress
            End Get
        End Property

        Public ReadOnly Property Sender As RDOAddressEntry
            Get
                Return RDOAddressEntry.Over(m_item.Sender)
            End Get
        End Property

        Public ReadOnly Property Sent As Boolean
            Get
                Return m_item.Sent
            End Get
        End Property

        Public ReadOnly Property Recipients As RDORecipients
            Get
                Return New RDORecipients(m_item.Recipients)
            End Get
        End Property

        ''' <summary>The MAPI property of that tag; an error when the item lacks it.</summary>
        Public ReadOnly Property Fields(PropTag As Object) As Object
            Get
                Dim value As Object = Nothing
                If Not m_item.Properties.TryGetValue(CInt(PropTag), value) Then Throw New COMException("MAPI_E_NOT_FOUND", &H8004010F)
                Return value
            End Get
        End Property
    End Class

    Public Class RDORecipients
        Private ReadOnly m_recipients As Outlook.Recipients

        Friend Sub New(recipients As Outlook.Recipients)
            m_recipients = recipients
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_recipients.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDORecipient
            Get
                Return New RDORecipient(m_recipients(Index))
            End Get
        End Property

        ''' <summary>Recipients of the Outlook stand-in are resolved when they are added; nothing is left to do.</summary>
        Public Sub ResolveAll()
        End Sub

        Public ReadOnly Property MAPITable As MAPITable
            Get
                Return New MAPITable(Enumerable.Range(1, Count).Select(Function(index) m_recipients(index).AddressEntry))
            End Get
        End Property
    End Class

    Public Class RDORecipient
        Private ReadOnly m_recipient As Outlook.Recipient

        Friend Sub New(recipient As Outlook.Recipient)
            m_recipient = recipient
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_recipient.Name
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return m_recipient.Address
            End Get
        End Property

        Public ReadOnly Property AddressEntry As RDOAddressEntry
            Get
                Return RDOAddressEntry.Over(m_recipient.AddressEntry)
            End Get
        End Property

        Public ReadOnly Property DisplayType As Integer
            Get
                Return m_recipient.AddressEntry.DisplayType
            End Get
        End Property
    End Class

    Public Class RDOAddressEntry
        Private ReadOnly m_entry As Outlook.AddressEntry

        Private Sub New(entry As Outlook.AddressEntry)
            m_entry = entry
        End Sub

        Friend Shared Function Over(entry As Outlook.AddressEntry) As RDOAddressEntry
            Return If(entry Is Nothing, Nothing, New RDOAddressEntry(entry))
        End Function

        Public ReadOnly Property Name As String
            Get
                Return m_entry.Name
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                Return m_entry.SmtpAddress
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return m_entry.Address
            End Get
        End Property

        Public ReadOnly Property Type As String
            Get
                Return m_entry.Type
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return m_entry.ID
            End Get
        End Property

        Public ReadOnly Property DisplayType As Integer
            Get
                Return m_entry.DisplayType
            End Get
        End Property

        ''' <summary>A list's members, Nothing for a person.</summary>
        Public ReadOnly Property Members As RDOAddressEntries
            Get
                Return If(m_entry.Members Is Nothing, Nothing, New RDOAddressEntries(m_entry.Members))
            End Get
        End Property
    End Class

    Public Class RDOAddressEntries
        Private ReadOnly m_entries As List(Of Outlook.AddressEntry)

        Friend Sub New(entries As List(Of Outlook.AddressEntry))
            m_entries = entries
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_entries.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDOAddressEntry
            Get
                Return RDOAddressEntry.Over(m_entries(CInt(Index) - 1))
            End Get
        End Property

        Public ReadOnly Property MAPITable As MAPITable
            Get
                Return New MAPITable(m_entries)
            End Get
        End Property
    End Class

    ''' <summary>A table of address entries (recipients, list members or mailboxes), one row each.</summary>
    Public Class MAPITable
        Private ReadOnly m_rows As List(Of Outlook.AddressEntry)
        Private m_position As Integer = -1

        Friend Sub New(rows As IEnumerable(Of Outlook.AddressEntry))
            m_rows = rows.ToList()
            Filter = New TableFilter(Me)
        End Sub

        Public ReadOnly Property Filter As TableFilter
        Private m_columns As Object() = {&H3001001E}

        ''' <summary>The property tags GetRow returns, display name by default; reading gives a copy, as
        ''' an array handed over COM is.</summary>
        Public Property Columns As Object
            Get
                Return m_columns.Clone()
            End Get
            Set(value As Object)
                m_columns = CType(value, IEnumerable).Cast(Of Object)().ToArray()
            End Set
        End Property

        ''' <summary>Runs "SELECT columns FROM table": FullName, EntryID or quoted proptag schema names
        ''' (display name 0x3001, email address 0x3003, display type 0x3900), each with an optional AS alias.</summary>
        Public Function ExecSQL(SQL As String) As ADODB.Recordset
            ' Only a column list selected FROM one table parses in this stub. A WHERE clause,
            ' which Redemption's ExecSQL accepts, ends in the syntax error below.
            Dim query As Match = Regex.Match(SQL, "^\s*SELECT\s+(.+?)\s+FROM\s+\w+\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not query.Success Then Throw New COMException("Syntax error in SQL statement: " & SQL, &H80040E14)
            Dim table As New DataTable()
            Dim propIds As New List(Of Integer)
            For Each column As Match In Regex.Matches(query.Groups(1).Value, "\s*(?:""([^""]+)""|([^,\s]+))(?:\s+AS\s+(\w+))?\s*(?:,|$)", RegexOptions.IgnoreCase)
                Dim name As String = column.Groups(1).Value & column.Groups(2).Value
                Select Case name.ToLowerInvariant()
                    Case "fullname" : propIds.Add(&H3001)
                    Case "entryid" : propIds.Add(&HFFF)
                    Case Else : propIds.Add(Convert.ToInt32(name.Substring(name.LastIndexOf("/0x") + 3, 4), 16))
                End Select
                table.Columns.Add(If(column.Groups(3).Success, column.Groups(3).Value, name), If(propIds.Last() = &H3900, GetType(Integer), GetType(String)))
            Next
            For Each row In m_rows
                table.Rows.Add(propIds.Select(Function(propId) Value(row, propId)).ToArray())
            Next
            Return New ADODB.Recordset(table)
        End Function

        ''' <summary>The values of Columns at the row FindFirst found, Nothing past the end.</summary>
        Public Function GetRow() As Object
            If m_position < 0 OrElse m_position >= m_rows.Count Then Return Nothing
            Return m_columns.Select(Function(tag) Value(m_rows(m_position), CInt(tag) >> 16)).ToArray()
        End Function

        Friend Function Seek(restriction As RestrictionContent) As Boolean
            Dim comparison As StringComparison = If((restriction.ulFuzzyLevel And ContentFuzzyLevel.FL_IGNORECASE) <> 0, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            m_position = m_rows.FindIndex(Function(row)
                                              Dim text As String = CStr(Value(row, restriction.ulPropTag >> 16))
                                              If (restriction.ulFuzzyLevel And ContentFuzzyLevel.FL_SUBSTRING) <> 0 Then Return text.IndexOf(CStr(restriction.lpProp), comparison) >= 0
                                              Return String.Equals(text, CStr(restriction.lpProp), comparison)
                                          End Function)
            Return m_position >= 0
        End Function

        Private Shared Function Value(entry As Outlook.AddressEntry, propId As Integer) As Object
            Select Case propId
                Case &H3001 : Return entry.Name
                Case &H3003 : Return entry.Address
                Case &H3900 : Return CInt(entry.DisplayType)
                Case &HFFF : Return entry.ID
                ' Only these four property ids are served in this stub. Any other tag raises
                ' MAPI_E_NOT_FOUND, where Redemption would read that property from the entry.
                Case Else : Throw New COMException("MAPI_E_NOT_FOUND", &H8004010F)
            End Select
        End Function
    End Class

    Public Class TableFilter
        Private ReadOnly m_table As MAPITable
        Private m_restriction As RestrictionContent

        Friend Sub New(table As MAPITable)
            m_table = table
        End Sub

        Public Sub Clear()
            m_restriction = Nothing
        End Sub

        ''' <summary>
        ''' Kind is ignored in this stub, and a content restriction is always made. Redemption
        ''' builds a restriction of the kind asked for.
        ''' </summary>
        Public Function SetKind(Kind As RestrictionKind) As Object
            m_restriction = New RestrictionContent()
            Return m_restriction
        End Function

        ''' <summary>
        ''' Forward is ignored in this stub, which always searches from the first row down.
        ''' Redemption searches backward from the end when Forward is False.
        ''' </summary>
        Public Function FindFirst(Forward As Boolean) As Boolean
            Return m_table.Seek(m_restriction)
        End Function
    End Class

    Public Class RestrictionContent
        Public Property ulFuzzyLevel As ContentFuzzyLevel
        Public Property ulPropTag As Integer
        Public Property lpProp As Object
    End Class

    ''' <summary>What the safe Outlook windows share: the wrapped window, as a dialog's owner.</summary>
    Public MustInherit Class SafeWindow
        Implements IWin32Window

        Public Property Item As Object

        ''' <summary>The Outlook stand-in draws no windows, so there is no handle to show.</summary>
        Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
            Get
                Return IntPtr.Zero
            End Get
        End Property
    End Class

    <ProgId("SSOutlook.SSSafeExplorer")>
    Public Class SafeExplorer
        Inherits SafeWindow
    End Class

    <ProgId("SSOutlook.SSSafeInspector")>
    Public Class SafeInspector
        Inherits SafeWindow
    End Class

    <ProgId("SSOutlook.SSMAPIUtils")>
    Public Class MAPIUtils
        ''' <summary>The address entry of that id in the running Outlook's session, or Nothing.</summary>
        Public Function GetAddressEntryFromID(ID As String) As RDOAddressEntry
            Return RDOAddressEntry.Over(Outlook.Application.Current.Session.FindEntry(ID))
        End Function

        ''' <summary>Redemption frees its MAPI objects here; the stand-in holds none.</summary>
        Public Sub Cleanup()
        End Sub
    End Class

End Namespace
