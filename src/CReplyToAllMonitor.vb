Imports Microsoft.Office.Interop.Outlook
Imports ElnetoInterfaceEngine
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports Redemption
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Win32
Imports ElnetoShared
Imports System.Threading
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports ElnetoTimers

<ProgId("CReplyToAllMonitor_NET.CReplyToAllMonitor")>
Partial Public Class CReplyToAllMonitor
    Implements IModuleAPI
    '-------------------------------ADDIN CONSTANTS---------------------------------
    Private Const m_addInId As Integer = 42
    Private Const m_section As String = "ReplyToAllMonitor"
    Private Const m_friendlyName As String = "Reply To All Monitor"
    '-------------------------------------------------------------------------------

    '-------------------------------REGISTRY CONSTANTS------------------------------
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private Const KEY_ALL_ACCESS As Integer = 63
    '-------------------------------------------------------------------------------

    '------------------TOOLBAR BUTTON CAPTIONS-----------------------
    'Outlook Button IDs for ReplyToAll Button
    'Button IDs for custom buttons must be "Hard Coded" to the
    '   same number every time.
    Private Const m_explorerReplyToAllButtonId As Integer = 1
    Private Const m_explorerReplyButtonId As Integer = 3
    Private Const m_inspectorReplyToAllButtonId As Integer = 2
    Private Const m_inspectorReplyButtonId As Integer = 4
    '-------------------------------------------------------------------------------


    'Null Reference Exceptions ---> an Event and Enumeration exist for this purpose
    '   Page 344 of Pro VB .NET 2003

    '--------------------------------------------------------------------------------------
    '   GENERAL AREA
    '--------------------------------------------------------------------------------------
    Private m_onOffWanted As Boolean
    Private m_engine As IEngineAPI
    Private m_replyToAll As Collection
    Private m_checkSelfRemoval As Boolean

    ''' <summary>
    ''' These flags record whether a reply is in progress from an inspector or from the explorer.
    ''' </summary>
    Private m_inspectorBeingRepliedTo As Boolean
    Private m_explorerBeingRepliedTo As Boolean
    Private m_usingOutlook2003OrBetter As Boolean

    'Listing of addresses that can be sent to from any domain.
    Private m_addresses As CKeywords

    'Listing of addresses for current user.
    Private m_currentUserAddresses As String
    Private m_langStrings As Dictionary(Of String, String)

    'Language specific strings.
    Private m_itemReplyPrefix As String

    'Global Variables that contain the FolderEntryId's
    Private m_outboxFolderEntryId As String
    Private m_sentItemsFolderEntryId As String
    Private m_sentItemsFolderStoreId As String
    Private m_contactsFolderEntryId As String
    Private m_contactsFolderStoreId As String
    Private m_draftsFolderEntryId As String
    Private m_draftsFolderStoreId As String

    Private m_listOfOutsideDomains As String
    Private m_listOfExternalRecipients As Collection(Of String)
    Private m_warningPromptTitle As String
    Private m_inInterwovenFolder As Boolean

    'The contents of the db table CONFRLS are in fact stored in the 
    '   QuickStepSummarys class.  But prior to calling RemoveSelf, entries should be
    '   deleted in the QuickStepSummarys class.  If we are trapping ReplyToAll then we are NOT
    '   trapping Send.  And if we are trappping a Send then we are NOT trapping ReplyToAll.

    Private m_quickStepSummarys As CQuickStepSummarys
    Private m_ciscoClickToCallAddInIsInstalled As Boolean
    Private m_numberOfRecipientsThreshold As Integer
    Private m_myRDOSession As Redemption.RDOSession
    Private m_olVersion As Integer

    Private WithEvents m_ProcessClickTimer As System.Windows.Forms.Timer
    Private m_ProcessClickWaitTimer As Boolean
    Private m_explorerEmailSubject As String
    Private m_alreadyAskedUser As Boolean

    ''' <summary>
    ''' There are three separate explorer fields, so up to three explorers can raise events at once.
    ''' </summary>
    Private WithEvents m_olExplorer As Microsoft.Office.Interop.Outlook.Explorer
    Private WithEvents m_olExplorer2 As Microsoft.Office.Interop.Outlook.Explorer
    Private WithEvents m_olExplorer3 As Microsoft.Office.Interop.Outlook.Explorer
    Private WithEvents m_olInsp As Microsoft.Office.Interop.Outlook.Inspector

    Private WithEvents m_olExplorerMailItem As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olExplorerPostItem As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olExplorerMeetingItem As Microsoft.Office.Interop.Outlook.MeetingItem

    ''' <summary>
    ''' These are ten fixed slots for each item type. Each WithEvents field hooks its item's events
    ''' when assigned and unhooks them when set to Nothing.
    ''' </summary>
    Private WithEvents m_olMailItem1 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem2 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem3 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem4 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem5 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem6 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem7 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem8 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem9 As Microsoft.Office.Interop.Outlook.MailItem
    Private WithEvents m_olMailItem10 As Microsoft.Office.Interop.Outlook.MailItem

    Private WithEvents m_olPostItem1 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem2 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem3 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem4 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem5 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem6 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem7 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem8 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem9 As Microsoft.Office.Interop.Outlook.PostItem
    Private WithEvents m_olPostItem10 As Microsoft.Office.Interop.Outlook.PostItem

    Private WithEvents m_olMeetingItem1 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem2 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem3 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem4 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem5 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem6 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem7 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem8 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem9 As Microsoft.Office.Interop.Outlook.MeetingItem
    Private WithEvents m_olMeetingItem10 As Microsoft.Office.Interop.Outlook.MeetingItem

    Private Declare Ansi Function GetTickCount Lib "kernel32" () As Integer

    Public Sub New()
        ' The timer is created here but not started, so Tick fires only after Start is called or
        ' Enabled is set.
        m_ProcessClickTimer = New System.Windows.Forms.Timer()
    End Sub

#Region " General Supporting Methods "

#Region " ElnetoShared Procedures "

    'Each module/addin has its own version of Class_Terminate.
    'This is because visual basic automatically calls this procedure when an object is
    '   sifting in memory and none of its references go away.
    'The Shared Terminate event procedure will always handle things in some way, but not
    '   necessarily the way you intended.
    'An example above would be Outlook.  If the memory hanging on to ReplyToAllMonitor,
    '   by not terminating it, Shared Terminate will still run and reinstate control to
    '   Outlook.  But ReplyToAllMonitor will continue to be in memory, since Outlook
    '   did not properly shut down ReplyToAllMonitor as per its own recommendations/specs.
    'By yourself terminating when possible, you avoid the problem above
    Private Sub Class_Terminate()
        ' Terminating runs the same cleanup as an engine shutdown.
        IModuleAPI_YSShutdown()
    End Sub

#End Region

#End Region

#Region " IModuleAPI Implementation "
    Private ReadOnly Property IModuleAPI_Key() As String Implements IModuleAPI.Key
        Get
            ' CType turns the integer id into its decimal text, so the key is "42".
            Return CType(m_addInId, String)
        End Get
    End Property

    Private ReadOnly Property IModuleAPI_RegistryName() As String Implements IModuleAPI.RegistryName
        Get
            Return m_section
        End Get
    End Property

    Private ReadOnly Property IModuleAPI_FriendlyName() As String Implements IModuleAPI.FriendlyName
        Get
            Return m_friendlyName
        End Get
    End Property

    Private ReadOnly Property User() As String Implements IModuleAPI.User
        Get
            Return YSUtil_GetUserNameFromVolumeLicenses()
        End Get
    End Property

    Private ReadOnly Property IModuleAPI_Version() As String Implements IModuleAPI.Version
        Get
            ' This reports the assembly version of the add-in, not the Outlook version.
            Return My.Application.Info.Version.ToString()
        End Get
    End Property

    Private Function IModuleAPI_YSStartup(ByRef engine As Object) As Integer Implements IModuleAPI.YSStartup
        Const routineName As String = "ReplyToAllMonitor.Startup"
        On Error GoTo ErrorHandler
        ' Language strings are reloaded on every startup, before the engine is stored.
        YSUtil_LoadLanguageStrings(m_langStrings, m_section)

        ' Only the first engine passed in is kept, and later startups leave it unchanged. The
        ' late-bound Object is converted to IEngineAPI here, so an object that does not implement
        ' it goes to ErrorHandler.
        If m_engine Is Nothing Then
            m_engine = engine
        End If
        ' SaveSetting writes "42" under HKEY_CURRENT_USER\Software\VB and VBA Program
        ' Settings\<app title>\ReplyToAllMonitor, value AddInId.
        SaveSetting(YSUtil_GetAppTitle, m_section, "AddInId", CType(m_addInId, String))
        Exit Function

' The error is shown and cleared, and the function returns 0, its Integer default.
ErrorHandler:
        Dim msg As String = "Error occurred.  Reason: " + Err.Description
        YSUtil_MsgBox(msg, , routineName)
        Err.Clear()
    End Function

    Private Function IModuleAPI_YSShutdown() As Integer Implements IModuleAPI.YSShutdown
        'Shared Events...
        On Error GoTo ErrorHandler
        Const ROUTINE_NAME As String = "Shutdown"
        WriteToLog(ROUTINE_NAME, "ReplyToAllMonitor is stopping")

        ' Underlying items are unmapped before the explorers are released. With On Error GoTo, an
        ' error in either unmap skips every release that follows.
        ExplorerUnMapUnderlyingItems()

        'PEC Items...
        UnMapUnderlyingItems()

        ' Setting a WithEvents field to Nothing also detaches its event handlers.
        m_olExplorer = Nothing
        m_olExplorer2 = Nothing
        m_olExplorer3 = Nothing

        m_replyToAll = Nothing
        m_addresses = Nothing
        m_engine = Nothing
        m_langStrings = Nothing
        Exit Function

' Shutdown errors are discarded silently, and the function returns 0.
ErrorHandler:
        Err.Clear()
    End Function

    Private Function IModuleAPI_YSSendMessage(ByRef theMessage As String) As String Implements IModuleAPI.YSSendMessage
        Dim cancelWanted As Boolean
        Dim olApp As Microsoft.Office.Interop.Outlook.Application
        Dim olNameSpace As Microsoft.Office.Interop.Outlook.NameSpace
        Dim olMailItem As Microsoft.Office.Interop.Outlook.MailItem
        Dim myRDOMailItem As RDOMail = Nothing
        Const routineName As String = "YSSendMessage"

        On Error GoTo ErrorHandler
        ' The engine sends "ReplyToAllOccurring: <EntryId>". Only the prefix is tested, and
        ' Replace then strips "ReplyToAllOccurring: " with its colon and space, so
        ' "ReplyToAllOccurring: 00AB" leaves "00AB" as the EntryId. If theMessage is Nothing,
        ' StartsWith raises an error, and the handler shows a message box and returns Nothing.
        If theMessage.StartsWith("ReplyToAllOccurring") Then
            ' "Allow" is set before any Outlook call. The handler below does not reassign it, so
            ' any error from here on still answers "Allow".
            IModuleAPI_YSSendMessage = "Allow"
            WriteToLog(routineName, "Checking for ReplyToAll confirmation...")
            Dim olEntryId As String = theMessage.Replace("ReplyToAllOccurring: ", "")

            WriteToLog(routineName, "Obtaining EntryId: " & olEntryId)

            olApp = m_engine.olApp
            olNameSpace = olApp.GetNamespace("MAPI")
            ' GetItemFromID resolves the EntryId across the MAPI session. Any other item than a
            ' MailItem gives Nothing, so only mail items reach the confirmation dialog.
            olMailItem = TryCast(olNameSpace.GetItemFromID(olEntryId), MailItem)

            ' An item that is not mail answers with error text rather than "Allow" or "Deny", so
            ' the engine gets neither decision.
            If olMailItem Is Nothing = False Then
                myRDOMailItem = FetchRDOMail(olMailItem)

                'Prompt the user with a dialog...
                cancelWanted = CheckForReplyToAllConfirmation(myRDOMailItem)

                WriteToLog(routineName, "...cancelWanted: " & cancelWanted)

                If cancelWanted Then
                    'Tell ABS... Deny
                    IModuleAPI_YSSendMessage = "Deny"
                Else
                    'Tell ABS... Allow
                    IModuleAPI_YSSendMessage = "Allow"
                End If
            Else
                IModuleAPI_YSSendMessage = "Error occurred.  Failed to obtain olMailItem"
            End If

            ' These only drop local references. The COM objects are released when their runtime
            ' wrappers are released.
            olMailItem = Nothing
            olNameSpace = Nothing
            olApp = Nothing
            myRDOMailItem = Nothing
        Else
            'If you don't recognize the message and don't respond then the message will keep being resent.
            Return "noerror"
        End If

        Exit Function

ErrorHandler:
        Dim msg As String = "Error occurred.  Reason: " & Err.Description
        ' Err is not cleared here, and the return value is whatever was last assigned.
        YSUtil_MsgBox(msg, MsgBoxResult.Ok, "ReplyToAllMonitor.SendMesssage")
    End Function

#End Region

End Class
