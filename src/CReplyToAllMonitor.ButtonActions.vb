' Handles the add-in's button and menu clicks for Outlook's Reply and Reply To All commands, and
' runs per-message checks before Outlook is allowed to proceed. YSButtonAction reads settings with
' GetSetting to decide which checks run. It fetches each affected message as an RDOMail, either
' from the explorer's selection or from the current inspector item, and folds each check's result
' into CancelDefault, which tells the host to suppress Outlook's own action. For Reply To All the
' BCC check runs first, then the confirmation prompt, and HandleReplyToAllClick runs only if
' nothing cancelled. GetSMTPAddresses is a separate logging routine for the user's account
' addresses and the server's mailbox list.
Option Explicit On

Imports Redemption
Imports System.Windows.Forms
Imports ReplyToAllMonitor.GlobalShared
Imports ElnetoInterfaceEngine
Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoShared.CYSUtil
Imports System.Runtime.InteropServices

Partial Public Class CReplyToAllMonitor
    Implements IModuleAPI

    ''' <summary>
    ''' The return value is never assigned, so every path returns 0 and the outcome reaches the
    ''' caller only through the ByRef CancelDefault. lineNumber is a progress marker set before each
    ''' COM step so that ErrHandler can report roughly where a failure happened.
    ''' </summary>
    Private Function IModuleAPI_YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSButtonAction
        On Error GoTo ErrHandler

        Dim lineNumber As Integer
        Dim eResult As Integer
        Dim msg As String
        Dim yResult As MsgBoxResult
        Dim nonMailItem As Boolean
        Dim yscSource As String

        lineNumber = 2

        ' Plain Reply path: two independent checks, multiple recipients and then distribution
        ' list, each gated by its own setting, and either one can cancel.
        If buttonId = m_explorerReplyButtonId Or buttonId = m_inspectorReplyButtonId Then
            lineNumber = 4

            ' Are we checking for multiple recipients?
            eResult = GetSetting(YSUtil_GetAppTitle, m_section, "MultipleRecipients", 0)
            ' GetSetting returns the stored text, which converts into eResult. A missing key
            ' yields the default 0 and skips the check, while a stored value such as 1 makes
            ' eResult nonzero and enables it.
            If eResult Then
                If buttonId = m_explorerReplyButtonId Then
                    lineNumber = 6
                    Dim App As Microsoft.Office.Interop.Outlook.Application = m_engine.olApp
                    Dim explorer As Microsoft.Office.Interop.Outlook.Explorer = App.ActiveExplorer()
                    Dim selection As Microsoft.Office.Interop.Outlook.Selection = explorer.Selection

                    lineNumber = 8


                    ' Walks the 1-based selection from the last item to the first. CancelDefault
                    ' is only ever set True inside the loop, so if one of, say, three selected
                    ' messages triggers a cancel, the whole reply is cancelled.
                    For index As Integer = selection.Count To 1 Step -1
                        lineNumber = 111
                        Dim oitem As Object = selection.Item(index)
                        lineNumber = 12
                        Dim theMsg As RDOMail = FetchRDOMail(oitem)
                        Dim cancelContinue As Boolean = CheckForMultipleRecipients(theMsg)
                        ' Both references are dropped on each pass so the COM wrappers for this
                        ' item can be released before the next item is fetched.
                        oitem = Nothing
                        theMsg = Nothing
                        If cancelContinue Then
                            CancelDefault = True
                        End If
                    Next

                    selection = Nothing
                    explorer = Nothing
                    App = Nothing
                Else
                    lineNumber = 14
                    Dim oitem As Object = FetchCurrentItem()
                    lineNumber = 16
                    Dim theMsg As RDOMail = FetchRDOMail(oitem)
                    ' The inspector holds a single open item, so its result is assigned directly;
                    ' this is the first check in this path, so no earlier result from this method
                    ' is overwritten.
                    CancelDefault = CheckForMultipleRecipients(theMsg)
                    oitem = Nothing
                    theMsg = Nothing
                End If
            End If

            ' Checked even when the multiple-recipients check has already cancelled, so both
            ' checks can run for one click.
            eResult = GetSetting(YSUtil_GetAppTitle, m_section, "RecipientsHasDL", 0)
            If eResult Then
                If buttonId = m_explorerReplyButtonId Then
                    lineNumber = 6
                    Dim App As Microsoft.Office.Interop.Outlook.Application = m_engine.olApp
                    Dim explorer As Microsoft.Office.Interop.Outlook.Explorer = App.ActiveExplorer()
                    Dim selection As Microsoft.Office.Interop.Outlook.Selection = explorer.Selection

                    lineNumber = 8

                    For index As Integer = selection.Count To 1 Step -1
                        lineNumber = 111
                        Dim oitem As Object = selection.Item(index)
                        lineNumber = 12
                        Dim theMsg As RDOMail = FetchRDOMail(oitem)
                        Dim cancelContinue As Boolean = CheckForRecipientsHasDL(theMsg)
                        oitem = Nothing
                        theMsg = Nothing
                        If cancelContinue Then
                            CancelDefault = True
                        End If
                    Next

                    selection = Nothing
                    explorer = Nothing
                    App = Nothing
                Else
                    lineNumber = 14
                    Dim oitem As Object = FetchCurrentItem()
                    lineNumber = 16
                    Dim theMsg As RDOMail = FetchRDOMail(oitem)
                    ' Or keeps a cancel from the multiple-recipients check; assigning the result
                    ' alone would let a False here undo it.
                    CancelDefault = CancelDefault Or CheckForRecipientsHasDL(theMsg)
                    oitem = Nothing
                    theMsg = Nothing
                End If
            End If

        ElseIf buttonId = m_explorerReplyToAllButtonId Or buttonId = m_inspectorReplyToAllButtonId Then
            ' Reply To or Reply To All button clicked
            lineNumber = 24

            WriteToLog("YSButtonAction", "ReplyToAll button clicked")
            ' Passed to CheckForBCCWarning and read after the BCC block. It starts False so that
            ' when the BCCWarning setting is off, the confirmation step can still be reached.
            Dim bBCCWarningShown As Boolean = False

            eResult = GetSetting(YSUtil_GetAppTitle, m_section, "BCCWarning", 0)
            If eResult Then
                Dim App As Microsoft.Office.Interop.Outlook.Application = m_engine.olApp
                Dim explorer As Microsoft.Office.Interop.Outlook.Explorer = App.ActiveExplorer()
                Dim folder As Microsoft.Office.Interop.Outlook.Folder = explorer.CurrentFolder

                ' Each special folder is matched by its EntryID together with its StoreID, and a
                ' match on only one half does not skip. The folder tested is the active explorer's
                ' current folder, even when the inspector button was the one clicked.
                If (folder.EntryID = m_sentItemsFolderEntryId And folder.StoreID = m_sentItemsFolderStoreId) Or
                (folder.EntryID = m_contactsFolderEntryId And folder.StoreID = m_contactsFolderStoreId) Or
                (folder.EntryID = m_draftsFolderEntryId And folder.StoreID = m_draftsFolderStoreId) Then
                    ' Don't display in Sent Items, Contacts folders and Drafts
                Else
                    ' A store of type olExchangeMailbox only gets a log entry, so no BCC check
                    ' runs for it.
                    If folder.Store.ExchangeStoreType = Microsoft.Office.Interop.Outlook.OlExchangeStoreType.olExchangeMailbox Then
                        WriteToLog("YSButtonAction", "Reply To All occurring from a shared mailbox and is being ignored")

                    Else
                        If buttonId = m_explorerReplyToAllButtonId Then
                            lineNumber = 26
                            Dim selection As Microsoft.Office.Interop.Outlook.Selection = explorer.Selection

                            lineNumber = 28

                            ' Same reverse walk as the plain Reply checks; any one item that asks
                            ' to cancel cancels the whole Reply To All.
                            For index As Integer = selection.Count To 1 Step -1
                                lineNumber = 30
                                Dim oitem As Object = selection.Item(index)
                                lineNumber = 32
                                Dim theMsg As RDOMail = FetchRDOMail(oitem)
                                Dim cancelContinue As Boolean = CheckForBCCWarning(theMsg, bBCCWarningShown)
                                oitem = Nothing
                                theMsg = Nothing
                                If cancelContinue Then
                                    CancelDefault = True
                                End If
                            Next

                            selection = Nothing
                        Else
                            lineNumber = 34
                            Dim oitem As Object = FetchCurrentItem()
                            lineNumber = 36
                            Dim theMsg As RDOMail = FetchRDOMail(oitem)
                            ' Single inspector item, so its result is assigned directly.
                            CancelDefault = CheckForBCCWarning(theMsg, bBCCWarningShown)
                            oitem = Nothing
                            theMsg = Nothing
                        End If
                    End If
                End If

                folder = Nothing
                explorer = Nothing
                App = Nothing

            End If

            ' If a BCC warning is displayed, do NOT offer the reply to all confirmation
            WriteToLog("YSButtonAction", "AfterBCCCheck.CancelDefault: " & CancelDefault.ToString())
            lineNumber = 40

            ' The confirmation runs only if nothing has cancelled, no BCC warning was shown and
            ' the Enabled setting is on. Enabled defaults to "1", so a missing key leaves it on.
            If Not CancelDefault Then
                If Not bBCCWarningShown Then
                    eResult = GetSetting(YSUtil_GetAppTitle, m_section, "Enabled", "1")
                    If eResult Then
                        If buttonId = m_explorerReplyToAllButtonId Then
                            lineNumber = 25
                            Dim App As Microsoft.Office.Interop.Outlook.Application = m_engine.olApp
                            Dim explorer As Microsoft.Office.Interop.Outlook.Explorer = App.ActiveExplorer()
                            Dim selection As Microsoft.Office.Interop.Outlook.Selection = explorer.Selection

                            lineNumber = 27

                            For index As Integer = selection.Count To 1 Step -1
                                lineNumber = 29
                                Dim oitem As Object = selection.Item(index)
                                lineNumber = 31
                                Dim theMsg As RDOMail = FetchRDOMail(oitem)
                                Dim cancelContinue As Boolean = CheckForReplyToAllConfirmation(theMsg)
                                oitem = Nothing
                                theMsg = Nothing
                                If cancelContinue Then
                                    CancelDefault = True
                                End If
                                ' Exit For ends the loop after its first pass, so only the item at
                                ' the highest selection index is checked and at most one
                                ' confirmation appears, however many messages are selected.
                                Exit For
                            Next

                            selection = Nothing
                            explorer = Nothing
                            App = Nothing
                        Else
                            lineNumber = 35
                            Dim oitem As Object = FetchCurrentItem()
                            lineNumber = 37
                            Dim theMsg As RDOMail = FetchRDOMail(oitem)
                            CancelDefault = CheckForReplyToAllConfirmation(theMsg)
                            oitem = Nothing
                            theMsg = Nothing
                        End If
                    End If
                End If
            End If
            WriteToLog("YSButtonAction", "AfterRTACheck.CancelDefault: " & CancelDefault.ToString())

            ' HandleReplyToAllClick is reached only when no earlier check set CancelDefault, and
            ' it receives that same variable.
            If Not CancelDefault Then

                HandleReplyToAllClick(buttonId, CancelDefault)
            End If

        End If

        Exit Function
' Any runtime error in the method lands here. The user sees the last lineNumber and
' Err.Description, the error is cleared, and the function returns 0 with CancelDefault left at
' whatever value it held when the error occurred.
ErrHandler:
        msg = "Error occurred at line " & lineNumber & ".  Reason: " & Err.Description
        yResult = MsgBoxResult.Ok
        yscSource = "ReplyToAllMonitor.YSButtonAction"

        YSUtil_MsgBox(msg, yResult, yscSource)
        Err.Clear()
    End Function

    ''' <summary>
    ''' Menu ids go through the same dispatcher as button ids, so a menu entry acts only when its id
    ''' equals one of the four reply button ids. The dispatcher's result is discarded and this
    ''' function returns 0.
    ''' </summary>
    Private Function IModuleAPI_YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSMenuAction
        ' Reduces redundant code... treat any Menu actions as Button actions
        IModuleAPI_YSButtonAction(menuId, CancelDefault)
    End Function

    ''' <summary>
    ''' No hotkeys are handled; the function returns 0.
    ''' </summary>
    Private Function IModuleAPI_YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer Implements IModuleAPI.YSHotkeyAction

    End Function

    ''' <summary>
    ''' Exit Function is the first statement after the handler is armed, so item events are ignored
    ''' and 0 is returned.
    ''' </summary>
    Private Function IModuleAPI_YSItemEvent(ByRef EventSelector As EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements IModuleAPI.YSItemEvent
        On Error GoTo ErrHandler
        Exit Function
ErrHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        Dim yResult As MsgBoxResult
        Dim yscSource As String = "ReplyToAllMonitor.YSItemEvent"

        YSUtil_MsgBox(msg, yResult, yscSource)
    End Function

    ''' <summary>
    ''' Logs the SMTP address of each account's current user and records whether any of them matches
    ''' the wildcard pattern. Then, when the default store's StoreKind equals 3, it logs the display
    ''' name and email address of every row in that server's mailbox table. Results go only to the
    ''' log, and matchFound is not returned.
    ''' </summary>
    Public Sub GetSMTPAddresses()
        'This is a generic match criteria using SQL style wildcards for all subdomains
        Dim sMatchCriteria As String = "*mediagroup.example"
        Dim matchFound As Boolean

        On Error GoTo ErrHandler

        Dim lineNumber As Integer = 20
        Dim olApp As Microsoft.Office.Interop.Outlook.Application = m_engine.olApp
        lineNumber = 22

        Dim olNS As Microsoft.Office.Interop.Outlook.NameSpace = olApp.GetNamespace("MAPI")

        lineNumber = 24

        'OR using Redemption objects
        Dim oSession As Redemption.RDOSession = CreateObject("SSOutlook.SSRDOSession")
        lineNumber = 26

        ' Sharing Outlook's MAPIOBJECT makes the Redemption session use Outlook's already
        ' logged-on MAPI session instead of logging on separately.
        oSession.MAPIOBJECT = olNS.MAPIOBJECT
        lineNumber = 28

        Dim oRDOAccounts As Redemption.RDOAccounts
        oRDOAccounts = oSession.Accounts
        lineNumber = 30

        Dim oRDOAccount As Redemption.RDOAccount
        Dim oRDOAddressEntry As Redemption.RDOAddressEntry
        Dim nCounter As Integer
        ' Accounts are 1-based; with zero accounts the loop body never runs and only the store
        ' check follows.
        For nCounter = 1 To oRDOAccounts.Count
            lineNumber = 34
            oRDOAccount = oRDOAccounts.Item(nCounter)
            lineNumber = 36
            oRDOAddressEntry = oRDOAccount.CurrentUser
            lineNumber = 38
            ' An account with no current user, a Nothing address or an empty address is skipped
            ' without logging.
            If Not (oRDOAddressEntry Is Nothing) Then
                If Not (oRDOAddressEntry.SMTPAddress Is Nothing) Then
                    If oRDOAddressEntry.SMTPAddress <> "" Then
                        lineNumber = 40
                        WriteToLog("GetAllAddresses", "Email address: " & oRDOAccount.CurrentUser.SMTPAddress & " for " & oRDOAccount.Name & "; Account type = " & oRDOAccount.AccountTypeStr)
                        ' matchFound is set only here and never reset, so once one account
                        ' matches, the per-account log line reports True for every later account
                        ' as well.
                        If YSUtil_Compare(oRDOAddressEntry.SMTPAddress, sMatchCriteria) > 0 Then
                            matchFound = True
                        End If
                    Else
                        'Nothing to do, address exists but it's empty
                    End If
                End If
            Else
                'Nothing to do, address doesn't exist
            End If

            oRDOAddressEntry = Nothing
            oRDOAccount = Nothing

            lineNumber = 48
            WriteToLog("GetAllAddresses", "Match found: " & matchFound)
        Next

        'Now check for any other SMTP addresses
        lineNumber = 50

        ' thePRStoreKind is held as Object, so the comparison with StoreKind is late-bound; only
        ' when the two are equal is the mailbox table read.
        Dim thePRStoreKind As Object = 3
        Dim theExcStore As Redemption.RDOExchangeStore = oSession.Stores.DefaultStore
        WriteToLog("GetAllAddresses", "Now checking secondary SMTP addresses: " & theExcStore.ServerDN)
        If theExcStore.StoreKind = thePRStoreKind Then
            lineNumber = 52
            'Grab the admin store
            Dim oExcMgrStore As Redemption.RDOExchangeManageStore = CObj(theExcStore).ExchangeManageStore
            lineNumber = 54
            'Get the mailbox table
            Dim theMailboxTable As Redemption.MAPITable = oExcMgrStore.GetMailboxTable(theExcStore.ServerDN)
            lineNumber = 56
            'Create a RecordSet from the mailbox table
            Const PR_DISPLAYNAME_STR As String = "http://schemas.microsoft.com/mapi/proptag/0x3001001E"
            Const PR_EMAILADDRESS_STR As String = "http://schemas.microsoft.com/mapi/proptag/0x3003001E"
            ' ExecSQL selects the two property columns by their quoted proptag names and aliases
            ' them as PR_DISPLAY_NAME and PR_EMAIL_ADDRESS, so that the loop below can read the
            ' fields by those names.
            Dim theRS As Object = theMailboxTable.ExecSQL("SELECT """ & PR_DISPLAYNAME_STR & """ AS PR_DISPLAY_NAME,  """ & PR_EMAILADDRESS_STR & """ AS PR_EMAIL_ADDRESS from Table")
            lineNumber = 58
            'Loop through the recordset and log every Email address
            Do While Not theRS.EOF
                lineNumber = 60
                WriteToLog("GetAllAddresses", theRS.Fields("PR_DISPLAY_NAME").Value & " - " & theRS.Fields("PR_EMAIL_ADDRESS").Value)
                theRS.MoveNext()
            Loop
            lineNumber = 62

            theRS = Nothing
            theMailboxTable = Nothing
            oExcMgrStore = Nothing
        End If

        theExcStore = Nothing
        oRDOAddressEntry = Nothing
        oRDOAccount = Nothing
        oRDOAccounts = Nothing
        oSession = Nothing
        olNS = Nothing

        Exit Sub

' Errors show the last lineNumber and Err.Description in a message box; unlike the button handler,
' this one does not call Err.Clear.
ErrHandler:
        Dim msg As String = "Error occurred at line " & lineNumber & ". Reason: " & Err.Description
        Dim yResult As MsgBoxResult = MsgBoxResult.Ok
        Dim yscSource As String = "CReplyToAllMonitor.GetSMTPAddresses"

        YSUtil_MsgBox(msg, yResult, yscSource)

    End Sub

End Class
