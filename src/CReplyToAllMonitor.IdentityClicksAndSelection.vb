Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports ElnetoShared
Imports ElnetoInterfaceEngine
Imports Microsoft.Win32
Imports System.Environment
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Threading
Imports Redemption
Imports ElnetoTimers
Imports System.Windows.Forms

Partial Public Class CReplyToAllMonitor
    Implements ElnetoInterfaceEngine.IModuleAPI


    Private Function IsMyName(ByVal mailSMTPAddress As String, ByVal mailDisplayName As String) As Boolean
        ' returns true if the email belongs to ME
        On Error GoTo ErrorHandler

        Dim theResult As Boolean = False
        Dim nameLocation As Integer
        Dim k As Integer
        Dim nextName As String
        Dim currentStep As Integer

        currentStep = 2
        For k = 0 To m_addresses.PhraseCount - 1
            nextName = m_addresses.PhraseItem(k)

            currentStep = 4
            WriteToLog("IsMyName", "Comparing names '" & mailDisplayName & "' and '" & nextName & "'")
            If nextName <> "" Then
                ' The match is a case-insensitive substring test, so a phrase matches anywhere
                ' inside the display name. Empty phrases are skipped, because InStr with an empty
                ' search string would report a match.
                nameLocation = InStr(1, mailDisplayName, nextName, CompareMethod.Text)
                If nameLocation > 0 Then
                    theResult = True
                    Exit For
                End If
            End If
        Next k
        If theResult Then
            WriteToLog("IsMyName", "Found myself in the list of reply names")
        End If

        ' The address is checked only when no display-name match was found and the address is not
        ' empty.
        If Not theResult Then
            If mailSMTPAddress <> "" Then
                currentStep = 14
                For k = 0 To m_addresses.PhraseCount - 1
                    nextName = m_addresses.PhraseItem(k)

                    WriteToLog("IsMyName", "Comparing addresses '" & mailSMTPAddress & "' and '" & nextName & "'")
                    If nextName <> "" Then
                        nameLocation = InStr(1, mailSMTPAddress, nextName, CompareMethod.Text)
                        If nameLocation > 0 Then
                            theResult = True
                            Exit For
                        End If
                    End If
                Next k
                If theResult Then
                    WriteToLog("IsMyName", "Found myself in the list of reply addresses")
                End If
            End If
        End If

        'return result
        Return theResult

ErrorHandler:
        ' After the message box the function returns the default, False, so any error counts as
        ' "not me".
        Call YSUtil_MsgBox("Error occurred at line " & currentStep & ".  Reason: " & Err.Description, , "ReplyToAllMonitor.IsMyName")

        Exit Function

    End Function
    Private Function IsMe(ByRef RDOrecip As Object) As Boolean
        ' returns true if the email belongs to ME
        On Error GoTo ErrorHandler
        'prevents popping the reply screen if not the mailbox recipient
        Dim theResult As Boolean = False
        Dim strRDOName As String
        Dim strRDOAddress As String = ""
        Dim vEM As Object
        Dim ext As CExtendedMAPIProperties
        Dim currentStep As Integer
        Dim RDOAddressEntry As Redemption.RDOAddressEntry
        Dim obj As Object
        Dim entryID As String

        WriteToLog("IsMe", "Looking to see if the recipient is me")

        ' A Nothing recipient returns False without logging a name.
        If Not RDOrecip Is Nothing Then
            currentStep = 2
            strRDOName = RDOrecip.Name
            WriteToLog("IsMe", "Recipient name: " & strRDOName)
            currentStep = 6
            vEM = RDOrecip.AddressEntry
            If Not vEM Is Nothing Then
                currentStep = 8
                ' The Exchange entry is resolved to SMTP only while the network is available.
                ' Offline, or for a non-EX type, the raw Address is compared as it stands.
                If My.Computer.Network.IsAvailable Then
                    If vEM.Type = "EX" Then
                        currentStep = 10
                        obj = CreateObject("SSOutlook.SSMAPIUtils")
                        entryID = vEM.Id
                        RDOAddressEntry = obj.GetAddressEntryFromID(entryID)

                        ' If the entry ID cannot be resolved, strRDOAddress stays "". In that case
                        ' only the display name is compared.
                        If Not RDOAddressEntry Is Nothing Then
                            ext = New CExtendedMAPIProperties
                            strRDOAddress = ext.GetSMTPAddress(RDOAddressEntry)
                            ext = Nothing
                        End If
                        RDOAddressEntry = Nothing
                        obj = Nothing
                    Else
                        currentStep = 12
                        strRDOAddress = RDOrecip.Address
                    End If
                Else
                    currentStep = 13
                    strRDOAddress = RDOrecip.Address
                End If
            End If
            vEM = Nothing
            WriteToLog("IsMe", "Recipient address: " & strRDOAddress)
            theResult = IsMyName(strRDOAddress, strRDOName)
        End If

        'return result
        Return theResult

ErrorHandler:
        Call YSUtil_MsgBox("Error occurred at line " & currentStep & ".  Reason: " & Err.Description, , "ReplyToAllMonitor.IsMe")

        Exit Function

    End Function

    Private Function FetchDomain(ByVal mySMTPAddress As String) As String
        ' Purpose: pull the domain name for determining whether it is an internal or external sender

        ' Inputs: mySMTPAddress: the string containing the SMTP address we're trying to extract the domain portion from
        ' Outputs: Function : the domain name

        ' Dependencies: YSUtils_MsgBox
        ' Error handling: Exit with writing msg to global log

        ' History: 02/09/12 - first revision

        On Error GoTo ErrorHandler

        Dim atLocation As Integer
        Dim currentStep As Integer
        Dim theDomain As String

        currentStep = 2
        FetchDomain = ""
        atLocation = InStr(1, mySMTPAddress, "@", CompareMethod.Binary)
        If atLocation = 0 Then
            currentStep = 4
            ' An address in "/O=..." form yields the text between "/O=" and the next "/",
            ' lowercased. For example, "/O=ABC/OU=X" finds the slash at position 7, and
            ' Substring(3, 3) gives "abc". With no later "/", the length goes negative and the
            ' handler runs.
            If mySMTPAddress.StartsWith("/O=") Then
                currentStep = 6
                atLocation = InStr(4, mySMTPAddress, "/", CompareMethod.Binary)
                theDomain = mySMTPAddress.Substring(3, atLocation - 4)
                Return theDomain.ToLower
            Else
                currentStep = 8
                ' With no "@" and no "/O=" prefix, the function returns "" after the message box.
                Call YSUtil_MsgBox("Error occurred fetching domain for SMTP: '" & mySMTPAddress & "'", MsgBoxResult.Ok, "ReplyToAllMonitor.FetchDomain")
            End If
        Else
            currentStep = 10
            Return Microsoft.VisualBasic.Right(mySMTPAddress, Len(mySMTPAddress) - atLocation)
        End If

        Exit Function
ErrorHandler:
        Call YSUtil_MsgBox("Error occurred at line " & currentStep & ".  Reason: " & Err.Description, , "ReplyToAllMonitor.FetchDomain")

        Exit Function

    End Function
    ''' <summary>
    ''' Look for the current item being operated on by the user
    ''' </summary>
    ''' <returns>The current item if successful, Nothing otherwise</returns>
    ''' <remarks>
    '''  10037
    '''  Sometimes, we get a condition where we cannot access the CurrentItem property
    '''  The best I can determine, this property returns a variant which holds an item, but if that variant is invalidated by the time we ask for a cast,
    '''  expect a first chance unhandled exception
    ''' 
    ''' </remarks>
    Private Function FetchCurrentItem() As Object
        Dim myInspector As Outlook.Inspector
        Dim myEmailCurrentItem As Outlook.MailItem
        Dim myOlApp As Outlook.Application


        ' Resume Next lets a failed cast or a stale CurrentItem leave the variable Nothing instead
        ' of raising. This is what lets the retries below run.
        On Error Resume Next
        FetchCurrentItem = Nothing
        If Not m_engine Is Nothing Then
            myOlApp = m_engine.olApp
            If Not myOlApp Is Nothing Then
                myInspector = myOlApp.ActiveInspector
                If Not myInspector Is Nothing Then
                    myEmailCurrentItem = myInspector.CurrentItem
                    If myEmailCurrentItem Is Nothing Then
                        WriteToLog("FetchCurrentItem", "Error: First fetch failed of ActiveInspector.CurrentItem.  Retrying...")
                        ' DoEvents lets Outlook finish pending work before the second read.
                        System.Windows.Forms.Application.DoEvents()
                        myEmailCurrentItem = myInspector.CurrentItem
                        If myEmailCurrentItem Is Nothing Then
                            WriteToLog("FetchCurrentItem", "Error: Second fetch failed...trying one more time")
                            Select Case TypeName(myOlApp.ActiveWindow)

                                Case Is = "Explorer"
                                    Dim myOlExplorer As Outlook.Explorer = myOlApp.ActiveExplorer
                                    Dim myOlSelection As Outlook.Selection = myOlExplorer.Selection
                                    ' Selection is 1-based. A selected item that is not a MailItem
                                    ' fails the cast and leaves Nothing.
                                    myEmailCurrentItem = myOlSelection(1)
                                    If Not myEmailCurrentItem Is Nothing Then
                                        WriteToLog("FetchCurrentItem", "Third fetch succeeded using Explorer")
                                    Else
                                        WriteToLog("FetchCurrentItem", "Error: Third fetch of Explorer item failed...exiting with Nothing")
                                    End If
                                    myOlSelection = Nothing
                                    myOlExplorer = Nothing
                                Case Is = "Inspector"
                                    'the first window may not be an email but be something else and the fetch would fail
                                    myEmailCurrentItem = myOlApp.ActiveInspector.CurrentItem
                                    If Not myEmailCurrentItem Is Nothing Then
                                        WriteToLog("FetchCurrentItem", "Third fetch succeeded using ActiveInspector.CurrentItem")
                                    Else
                                        WriteToLog("FetchCurrentItem", "Error: Third fetch of ActiveInspector.CurrentItem failed...exiting with Nothing")
                                    End If
                            End Select
                        Else
                            WriteToLog("FetchCurrentItem", "Second fetch succeeded")
                        End If
                    Else
                    End If
                    FetchCurrentItem = myEmailCurrentItem
                Else
                    WriteToLog("FetchCurrentItem", "Error: No active inspector found")

                End If
            Else
                WriteToLog("FetchCurrentItem", "Error: No valid Outlook application object can be derived from the Engine")
            End If
        Else
            WriteToLog("FetchCurrentItem", "Error: No valid engine is present")

        End If
        ' The error is cleared so that a swallowed COM failure does not reach the caller's Err.
        Err.Clear()
    End Function
    ''' <summary>
    ''' The type name of an Outlook object, such as "MailItem", "Explorer" or "Inspector".
    ''' </summary>
    Private Function OutlookTypeName(ByVal olObject As Object) As String
        Return TypeName(olObject)
    End Function
    ''' <summary>
    ''' The Redemption view of an Outlook item, through this module's session. Offline,
    ''' YSExplorerOpen makes no session, so one is made and attached here.
    ''' </summary>
    Private Function FetchRDOMail(ByVal olItem As Object) As Redemption.RDOMail
        If m_myRDOSession Is Nothing Then
            m_myRDOSession = CreateObject("SSOutlook.SSRDOSession")
            m_myRDOSession.MAPIOBJECT = m_engine.olApp.GetNamespace("MAPI").MAPIOBJECT
        End If
        Return m_myRDOSession.GetRDOObjectFromOutlookObject(olItem)
    End Function
    ''' <summary>
    ''' This always returns True.
    ''' </summary>
    Private Function UsingOutlook2003OrBetter() As Boolean
        'outlook 2003 is long gone as of now, we assume onwards from here on out
        Return True
    End Function
    Private Function ProcessClick(ByRef theTypeName As String, ByRef theIndex As Integer, ByRef theAction As String, Optional ByRef calledFrom As String = "Inspector") As Boolean
        On Error GoTo ErrorHandler

        Dim myOlApp As Outlook.Application
        Dim myInspector As Outlook.Inspector = Nothing
        Dim myOlExplorer As Outlook.Explorer
        Dim myOlFolder As Outlook.MAPIFolder
        Dim handleClick As Boolean
        Dim olInstVersion As String
        Dim source As Integer

        WriteToLog("ProcessClick", theTypeName & " " & theIndex & " action: " & theAction & " and called from an " & calledFrom)

        ProcessClick = False
        myOlApp = m_engine.olApp
        myOlExplorer = myOlApp.ActiveExplorer
        myOlFolder = myOlExplorer.CurrentFolder

        ' Clicks in the Outbox are ignored, and they do not start the delay window.
        If myOlFolder.EntryID = m_outboxFolderEntryId Then
            WriteToLog("Processclick", "In Outbox, skipping processing")

        Else
            ' Outlook 2003 does not reliably fetch the item from CurrentItem.
            ' We're going via the timer method to get an accurate reading (in 2007 fetching the current selection works so long as you call it
            ' immediately) as the click handler exists too long and subject line changes can occur after the timer starts

            handleClick = False
            ' handleClick is True only when no click is waiting out the delay, and in that case the
            ' action runs. While m_ProcessClickWaitTimer is True, the Select Case below is bypassed
            ' and the click does nothing.
            If m_ProcessClickWaitTimer Then
                handleClick = False
            Else
                handleClick = True
            End If

            If handleClick Then
                Select Case theAction
                    ' Forward returns False. Outlook's own forward is not cancelled, but the delay
                    ' window below still starts.
                    Case Is = "Forward"
                        'Don't remove the Forward here (for now)
                        ProcessClick = False
                    Case Is = "Reply"
                        If calledFrom = "Inspector" Then
                            source = m_inspectorReplyButtonId
                        Else
                            source = m_explorerReplyButtonId
                        End If
                        ' The inspector is captured before the action runs. This way the window
                        ' closed afterwards is the one the click came from, even if the action
                        ' makes another window active.
                        If calledFrom = "Inspector" Then myInspector = myOlApp.ActiveInspector
                        handleClick = True
                        ' hook for cisco ClickToCall problem whose ID through Outlook is 'Cisco.ClickToCall', this addin jams up Find/ Replace, Save AS, and Print
                        ' when the Click To Call button is invoked in explorer scenario.  It should be pointed out that it only is a symptom when we try to invoke it in explorer mode
                        ' (that is, create a mail item from scratch).  Formerly, we worked around this problem by having Outlook create the inspector, then hacking out the variant from ActiveInspector.currentItem
                        ' but I changed to ActiveWindow.currentItem for a few reasons.  I did not want to chase any other problems that would occur by explicitly setting the window to the
                        ' ActiveInspector will the ActiveWindow is perfectly capable of handling Explorers or Inspectors.  Second, if the Outlook create the Word mail item but has 'send
                        ' Rich Text format off, the values in OPProps are lost and we cannot write to the mailitem.  Therefore, fetching values sitting in the Variant is dicey
                        ' and should be save for emergencies only.  Therefore, I am making changes to the way we fetch the mail item.  I don't believe we have an Inspector scenario
                        ' where we do not start as a plaintext or HTML message which allows us to push values into Outlook OPProps

                        ' also note that the Click To Call problem can be worked around by closing Outlook and restarting.  This is why when no instances of Outlook are running but there is a click to
                        ' call item in the queue, we start Outlook to process it.  As usual in such situations Outlook must run to process the item.
                        If m_ciscoClickToCallAddInIsInstalled Then
                            ' With the Cisco add-in present, an Explorer Reply never runs the
                            ' module action. handleClick is turned off and the result stays False,
                            ' so Outlook's own reply goes ahead.
                            If source = m_explorerReplyButtonId Then
                                ProcessClick = False
                                handleClick = False
                                WriteToLog("ProcessClick", "Explorer click with Cisco.ClickTocall detected...skipping ProcessClick")
                            End If
                        End If

                        If handleClick Then
                            ' ProcessClick is passed ByRef, so the action can set the value this
                            ' function returns.
                            Call IModuleAPI_YSButtonAction(source, ProcessClick)
                        End If
                        If calledFrom = "Inspector" Then
                            olInstVersion = myOlApp.Version
                            If CloseOrigWanted(olInstVersion) Then
                                WriteToLog("ProcessClick", "Closing orig")
                                If Not myInspector Is Nothing Then
                                    ' olDiscard drops any unsaved edits to the original item
                                    ' without asking.
                                    myInspector.Close(Outlook.OlInspectorClose.olDiscard)
                                End If
                            End If
                            myInspector = Nothing
                        End If
                    Case Is = "ReplyToAll"
                        If calledFrom = "Inspector" Then
                            source = m_inspectorReplyToAllButtonId
                        Else
                            source = m_explorerReplyToAllButtonId
                        End If
                        If calledFrom = "Inspector" Then myInspector = myOlApp.ActiveInspector
                        Call IModuleAPI_YSButtonAction(source, ProcessClick)
                        If calledFrom = "Inspector" Then
                            olInstVersion = myOlApp.Version
                            If CloseOrigWanted(olInstVersion) Then
                                WriteToLog("ProcessClick", "Closing orig")
                                If Not myInspector Is Nothing Then
                                    myInspector.Close(Outlook.OlInspectorClose.olDiscard)
                                End If
                            End If
                            myInspector = Nothing
                        End If
                End Select

            End If

            ' This runs after every click outside the Outbox, handled or not, so each click opens
            ' the delay window again. Nothing in this method sets the flag back to False.
            m_ProcessClickWaitTimer = True
            m_ProcessClickTimer.Interval = 500
            m_ProcessClickTimer.Start()

        End If

        myOlFolder = Nothing
        myOlExplorer = Nothing
        myOlApp = Nothing

        Exit Function

ErrorHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.ProcessClick")
        Exit Function
    End Function
    ''' <summary>
    ''' Ends the wait window that ProcessClick opens after each click.
    ''' </summary>
    Private Sub m_ProcessClickTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_ProcessClickTimer.Tick
        m_ProcessClickTimer.Stop()
        m_ProcessClickWaitTimer = False
    End Sub
    Private Function CloseOrigWanted(ByRef olVersion As String) As Boolean
        ' here we flip the flag that the client (user) sets in the Outlook registry.  If it is on (1) then the client would like
        ' to close the original email after Reply/ReplyAll/Forward
        On Error GoTo ErrorHandler
        Dim myReg As CRegistry
        Dim holdValue As Integer
        Dim nResult As Integer
        Dim currentStep As Integer

        currentStep = 2
        myReg = New CRegistry
        ' A version string starting with "9" maps to key 9.0. Otherwise the first two characters
        ' are used, so "16.0.x" reads Office\16.0\Outlook\Preferences.
        If Left(olVersion, 1) = "9" Then
            currentStep = 4
            nResult = myReg.OpenKey("Software\Microsoft\Office\9.0\Outlook\Preferences", Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Else
            currentStep = 6
            Dim version As String
            version = Left(olVersion, 2)
            nResult = myReg.OpenKey("Software\Microsoft\Office\" & version & ".0\Outlook\Preferences", Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        End If
        ' If the key cannot be opened, holdValue stays 0 and the result is False.
        If nResult = 0 Then
            currentStep = 8
            holdValue = myReg.GetLong("CloseOrig", 0)
        End If

        currentStep = 12
        myReg.CloseKey()
        myReg = Nothing
        ' Any nonzero CloseOrig value counts as on.
        If holdValue Then
            Return True
        Else
            Return False
        End If

ErrorHandler:

        ' After an error the function returns False, and the key is not closed.
        Call YSUtil_MsgBox("Error occurred at line " & currentStep & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.CloseOrigWanted")
        Err.Clear()
        Exit Function
    End Function
    Private Sub m_olExplorer_SelectionChange() Handles m_olExplorer.SelectionChange
        'supports Outlook 2002 and 2003.  We cache the item for later analysis
        Dim myOlExplorer As Outlook.Explorer
        Dim myOlSelection As Outlook.Selection

        ' Resume Next covers only fetching the selection. A missing explorer leaves both locals
        ' Nothing rather than raising.
        On Error Resume Next
        myOlExplorer = m_olExplorer
        myOlSelection = myOlExplorer.Selection
        Err.Clear()

        On Error GoTo ErrorHandler

        ' This handler logs before checking the explorer. The other two handlers log only once an
        ' explorer is present.
        WriteToLog("olExplorer.SelectionChange", "Selection changed")
        If Not myOlExplorer Is Nothing Then
            If Not myOlSelection Is Nothing Then
                If myOlSelection.Count > 0 Then
                    WriteToLog("olExplorer.SelectionChange", "Selection count: " & myOlSelection.Count)
                    ExplorerMapUnderlyingItem(myOlSelection)
                End If
            End If
            myOlSelection = Nothing
            myOlExplorer = Nothing
        End If
        Exit Sub

ErrorHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ReplyToAllMonitor.SelectionChange(1)")
    End Sub
    Private Sub m_olExplorer2_SelectionChange() Handles m_olExplorer2.SelectionChange
        'supports Outlook 2002 and 2003.  We cache the item for later analysis
        Dim myOlExplorer As Outlook.Explorer
        Dim myOlSelection As Outlook.Selection

        On Error Resume Next
        myOlExplorer = m_olExplorer2
        myOlSelection = myOlExplorer.Selection
        Err.Clear()

        On Error GoTo ErrorHandler

        If Not myOlExplorer Is Nothing Then
            WriteToLog("olExplorer2.SelectionChange", "Selection changed")
            If Not myOlSelection Is Nothing Then
                If myOlSelection.Count > 0 Then
                    WriteToLog("olExplorer2.SelectionChange", "Selection count: " & myOlSelection.Count)
                    ExplorerMapUnderlyingItem(myOlSelection)
                End If
            End If
            myOlSelection = Nothing
        End If
        Exit Sub

ErrorHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ReplyToAllMonitor.SelectionChange(2)")

    End Sub
    Private Sub m_olExplorer3_SelectionChange() Handles m_olExplorer3.SelectionChange
        'supports Outlook 2002 and 2003.  We cache the item for later analysis
        Dim myOlExplorer As Outlook.Explorer
        Dim myOlSelection As Outlook.Selection

        On Error Resume Next
        myOlExplorer = m_olExplorer3
        myOlSelection = myOlExplorer.Selection
        Err.Clear()

        On Error GoTo ErrorHandler
        If Not myOlExplorer Is Nothing Then
            WriteToLog("olExplorer3.SelectionChange", "Selection changed")
            If Not myOlSelection Is Nothing Then
                If myOlSelection.Count > 0 Then
                    WriteToLog("olExplorer3.SelectionChange", "Selection count: " & myOlSelection.Count)
                    ExplorerMapUnderlyingItem(myOlSelection)
                End If
            End If
            myOlSelection = Nothing
        End If
        Exit Sub

ErrorHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "ReplyToAllMonitor.SelectionChange(3)")
    End Sub
    Public Function GetMachineName() As String
        Return My.Computer.Name
    End Function
    ''' <summary>
    ''' Returns True when the Outbox is skipped or the selection is empty. It returns False only
    ''' after an error.
    ''' </summary>
    Private Function ExplorerMapUnderlyingItem(ByRef olSelection As Outlook.Selection) As Boolean
        On Error GoTo ErrorHandler

        ' New twist, 
        'pre 9.2.4421, we needed a toolbar button to catch hits on reply because they are buried so deeply.
        'after 9.2.4421, we no longer need to do this as we hook under 2007 and 2010 the send event
        ExplorerMapUnderlyingItem = False
        Dim messageType As String
        Dim olObj As Object
        Dim myOlFolder As Outlook.MAPIFolder
        Dim isOK As Boolean
        Dim myOlApp As Outlook.Application
        Dim myOlExplorer As Outlook.Explorer
        Dim entryID As String

        Dim currentStep As Integer

        currentStep = 2
        ' The folder is taken from the active explorer, not from the explorer whose selection
        ' changed.
        myOlApp = m_engine.olApp
        myOlExplorer = myOlApp.ActiveExplorer
        myOlFolder = myOlExplorer.CurrentFolder
        entryID = myOlFolder.EntryID
        If entryID <> m_outboxFolderEntryId Then
            currentStep = 4
            If olSelection.Count > 0 Then
                currentStep = 6
                'in newest Office168675 week build, returned as other than invalid cast exception
                olObj = olSelection.Item(olSelection.Count)
                messageType = TypeName(olObj)

                WriteToLog("ExplorerMapUnderlyingItem", "Found " & olSelection.Count & " explorer items")
                WriteToLog("ExplorerMapUnderlyingItem", "MessageType: " & messageType)
                ' These reads are late bound, with Option Strict Off. An item without
                ' MessageClass, Class or Subject raises here and goes to the handler, which
                ' returns False.
                WriteToLog("ExplorerMapUnderlyingItem", "MessageClass: " & olObj.MessageClass)
                WriteToLog("ExplorerMapUnderlyingItem", "Class: " & olObj.Class.ToString())
                WriteToLog("ExplorerMapUnderlyingItem", "Subject: " & olObj.Subject)

                Select Case messageType
                    Case Is = "MailItem"
                        ' The old reference is dropped before the class check. If the new item's
                        ' class is not allowed, the field stays Nothing and no events come from
                        ' either item. Only the field matching the new item's type is reset.
                        If Not m_olExplorerMailItem Is Nothing Then
                            m_olExplorerMailItem = Nothing
                        End If
                        isOK = AllowedMessageClass(olObj.MessageClass)
                        If isOK Then
                            currentStep = 20
                            WriteToLog("ExplorerMapUnderlyingItem", "Mapping MailItem: " & olObj.Subject)
                            m_olExplorerMailItem = olObj
                        End If
                    Case Is = "PostItem"
                        If Not m_olExplorerPostItem Is Nothing Then
                            m_olExplorerPostItem = Nothing
                        End If
                        isOK = AllowedMessageClass(olObj.MessageClass)
                        If isOK Then
                            currentStep = 22
                            WriteToLog("ExplorerMapUnderlyingItem", "Mapping PostItem: " & olObj.Subject)
                            m_olExplorerPostItem = olObj
                        End If
                    Case Is = "MeetingItem"
                        If Not m_olExplorerMeetingItem Is Nothing Then
                            m_olExplorerMeetingItem = Nothing
                        End If
                        isOK = AllowedMessageClass(olObj.MessageClass)
                        If isOK Then
                            currentStep = 24
                            WriteToLog("ExplorerMapUnderlyingItem", "Mapping MeetingItem: " & olObj.Subject)
                            m_olExplorerMeetingItem = olObj
                        End If
                End Select

                If olObj Is Nothing Then
                    m_explorerEmailSubject = ""
                Else
                    currentStep = 28
                    ' The subject is cached even when the message class was not allowed.
                    m_explorerEmailSubject = olObj.Subject
                End If

                olObj = Nothing

            End If
        End If
        myOlFolder = Nothing
        myOlExplorer = Nothing
        myOlApp = Nothing

        Return True

ErrorHandler:

        ' For the two user values named here, the error box is suppressed. The error is still
        ' cleared, and the function returns False.
        If (Me.User = "Fabrikam Legal Group") Or (Me.User = "Contoso Counsel Partners") Then
        Else
            Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description & ".  Check to see if Exchange Cached Mode and Shared Mailboxes are being used at the same time.", , "ReplyToAllMonitor.ExplorerMapUnderlyingItem")

        End If
        Err.Clear()
        olObj = Nothing
        Return Nothing

    End Function
    ''' <summary>
    ''' Clearing the WithEvents fields stops their item events. The function returns False.
    ''' </summary>
    Private Function ExplorerUnMapUnderlyingItems() As Boolean

        m_olExplorerMailItem = Nothing
        m_olExplorerPostItem = Nothing
        m_olExplorerMeetingItem = Nothing

    End Function
    
    ''' <summary>
    ''' Cancel takes ProcessClick's result. For "Forward" that is always False, and an error inside
    ''' ProcessClick also yields False, so the forward is never blocked here.
    ''' </summary>
    Private Sub m_olExplorerMailItem_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olExplorerMailItem.Forward
        ' this event is only fired in the explorer scenario for Reply and Forward.  These methods are
        ' command bar pushbuttons and not outlook base modal buttons.
        ' If you do not set the cancel button to true here the user gets a double reply window
        ' because the original explorer click handled is what gets fired and that is a base
        ' modal button and gets fired as well, our OTB Reply

        ' In Outlook 2003, both Fwd and Reply items fire the _Forward method.  In Outlook the 2007 and 2010 families, two different
        ' methods are fired (_Forward and _Reply) for these actions so this isn't handled properly as we only remove Forward in this sub
        Cancel = ProcessClick("MailItem", 0, "Forward", "Explorer")
    End Sub
   
End Class
