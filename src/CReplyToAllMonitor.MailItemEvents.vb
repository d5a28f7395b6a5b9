' Routes Outlook Reply, ReplyAll and Forward events into ProcessClick, and assigns its result to
' Cancel so the function decides whether Outlook goes ahead. Explorer-level items pass slot 0.
' Open inspector items first go through MapUnderlyingItem, which reads the inspector's current
' item, checks its message class and stores it in the lowest free field of a ten-field family
' (mail, post or meeting); the Handles clauses then fire for it with that field's number. Mail
' fields are cleared again on Send or Close, and UnMapUnderlyingItems clears all thirty fields at
' once, which detaches their handlers. Because each field number is hard-wired into its handlers,
' the number a click reports is fixed by the order in which items were mapped and freed.
Option Strict Off
Option Explicit On

Imports ElnetoInterfaceEngine
Imports Microsoft.Office.Interop
Imports ElnetoShared
Imports ADODB
Imports ElnetoTimers

Partial Public Class CReplyToAllMonitor
	Implements IModuleAPI

	''' <summary>
	''' Explorer handlers send slot 0 and the source "Explorer" so ProcessClick can tell a selected
	''' item in the list apart from an item open in a numbered inspector slot. Its Boolean result
	''' goes straight into Cancel, and True stops Outlook from creating the reply.
	''' </summary>
	Private Sub m_olExplorerMailItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olExplorerMailItem.Reply
		
		Cancel = ProcessClick("MailItem", 0, "Reply", "Explorer")
		
		
	End Sub
	
	''' <summary>
	''' The action string is "ReplyToAll", not the event name ReplyAll. Every ReplyAll handler in
	''' this file passes that spelling, so a check inside ProcessClick must use it too.
	''' </summary>
	Private Sub m_olExplorerMailItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olExplorerMailItem.ReplyAll
		
		Cancel = ProcessClick("MailItem", 0, "ReplyToAll", "Explorer")
		
		
	End Sub
	
	''' <summary>
	''' Post items at explorer level also route Forward, whereas the mail explorer handlers here
	''' cover only Reply and ReplyAll.
	''' </summary>
	Private Sub m_olExplorerPostItem_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olExplorerPostItem.Forward
		
		Cancel = ProcessClick("PostItem", 0, "Forward", "Explorer")
		
		
	End Sub
	
	Private Sub m_olExplorerPostItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olExplorerPostItem.Reply
		
		Cancel = ProcessClick("PostItem", 0, "Reply", "Explorer")
		
		
	End Sub
	
	Private Sub m_olExplorerPostItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olExplorerPostItem.ReplyAll
		
		Cancel = ProcessClick("PostItem", 0, "ReplyToAll", "Explorer")
		
		
	End Sub
	
	
	
	''' <summary>
	''' Meeting items follow the same explorer pattern as post items: Forward, Reply and ReplyAll
	''' each map to one ProcessClick call with slot 0.
	''' </summary>
	Private Sub m_olExplorerMeetingItem_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olExplorerMeetingItem.Forward
		
		Cancel = ProcessClick("MeetingItem", 0, "Forward", "Explorer")
		
		
	End Sub
	
	Private Sub m_olExplorerMeetingItem_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olExplorerMeetingItem.Reply
		
		Cancel = ProcessClick("MeetingItem", 0, "Reply", "Explorer")
		
		
	End Sub
	
	Private Sub m_olExplorerMeetingItem_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olExplorerMeetingItem.ReplyAll
		
		Cancel = ProcessClick("MeetingItem", 0, "ReplyToAll", "Explorer")
		
		
	End Sub
	
	
	
	
	''' <summary>
	''' Returns True only when a Map* call for the matching type succeeds. It returns False for a
	''' disallowed message class, for an allowed class whose TypeName is none of the three names
	''' handled here (for example "AppointmentItem"), and after any error. The item is held
	''' late-bound as Object, so MessageClass, Class and Subject can be read and logged whatever its
	''' type.
	''' </summary>
	Private Function MapUnderlyingItem(ByRef olInsp As Outlook.Inspector) As Boolean
		
		On Error GoTo ErrHandler
		
		Dim olItem As Object
		
		Dim nLineNbr As Integer
		Dim sMessageType As String
		
		MapUnderlyingItem = False
		
		nLineNbr = 2
		
		olItem = olInsp.CurrentItem
		nLineNbr = 4
		
		' TypeName returns the COM class name, such as "MailItem", and that string alone selects
		' which family of slots receives the item.
		sMessageType = TypeName(olItem)
		nLineNbr = 6
		
		WriteToLog("InspectorMapUnderlyingItem", "MessageClass: " & olItem.MessageClass)
		nLineNbr = 8
		WriteToLog("InspectorMapUnderlyingItem", "MessageType: " & sMessageType)
		nLineNbr = 10
		WriteToLog("InspectorMapUnderlyingItem", "Class: " & olItem.Class)
		nLineNbr = 12
		WriteToLog("InspectorMapUnderlyingItem", "Subject: " & olItem.Subject)
		nLineNbr = 14
		
		' Only allowed classes get a slot. Items that are mapped gain inspector-level event
		' handling, while other open items get none from this class.
		If AllowedMessageClass(olItem.MessageClass) = True Then 
			WriteToLog("InspectorMapUnderlyingItem", "Mapping " & sMessageType)
			If sMessageType = "MailItem" Then 
				
				nLineNbr = 16
				MapUnderlyingItem = MapMailItem(olInsp)
				
			ElseIf sMessageType = "PostItem" Then 
				
				nLineNbr = 18
				MapUnderlyingItem = MapPostItem(olInsp)
				
			ElseIf sMessageType = "MeetingItem" Then 
				
				nLineNbr = 20
				MapUnderlyingItem = MapMeetingItem(olInsp)
				
			End If 
		Else
			
			' For a disallowed class, CloseOrigWanted decides from the Outlook version string
			' whether the inspector should be shut.
			nLineNbr = 22
			Dim olApp As Outlook.Application = m_engine.olApp
			Dim sVersion As String = olApp.Version
			nLineNbr = 24
			Dim bCloseOrigWanted As Boolean = CloseOrigWanted(sVersion)
			WriteToLog("InspectorMapUnderlyingItem", "CloseOrigWanted: " & bCloseOrigWanted)
			If bCloseOrigWanted = True Then 
				WriteToLog("ProcessClick", "Closing orig")
				If olInsp IsNot Nothing Then 
					nLineNbr = 26
					' olDiscard closes the window without saving or prompting, so any unsaved
					' edits in that inspector are lost.
					olInsp.Close(Outlook.OlInspectorClose.olDiscard)
				End If 
			End If 
			olApp = Nothing
		End If 
		Exit Function
		
		' The handler shows the marker and the error text in a message box, then leaves the
		' function with its current value. Because the error was handled, the caller sees a normal
		' False return, not an exception.
		ErrHandler: 
		Dim sMessage As String = "Error occurred at line " & nLineNbr & ".  Reason: " & Err.Description
		CYSUtil.YSUtil_MsgBox(sMessage, MsgBoxResult.Ok, "ReplyToAllMonitor.MapUnderylingItem")
		
	End Function
	
	''' <summary>
	''' Setting each WithEvents field to Nothing removes its handlers, so no Reply, Forward, Send or
	''' Close from those items reaches this class afterwards. On Error Resume Next lets all thirty
	''' assignments run even if one fails. No return value is assigned, so callers get False.
	''' </summary>
	Private Function UnMapUnderlyingItems() As Boolean
		
		On Error Resume Next
		
		
		m_olMailItem1 = Nothing
		m_olMailItem2 = Nothing
		m_olMailItem3 = Nothing
		m_olMailItem4 = Nothing
		m_olMailItem5 = Nothing
		m_olMailItem6 = Nothing
		m_olMailItem7 = Nothing
		m_olMailItem8 = Nothing
		m_olMailItem9 = Nothing
		m_olMailItem10 = Nothing
		
		m_olPostItem1 = Nothing
		m_olPostItem2 = Nothing
		m_olPostItem3 = Nothing
		m_olPostItem4 = Nothing
		m_olPostItem5 = Nothing
		m_olPostItem6 = Nothing
		m_olPostItem7 = Nothing
		m_olPostItem8 = Nothing
		m_olPostItem9 = Nothing
		m_olPostItem10 = Nothing
		
		m_olMeetingItem1 = Nothing
		m_olMeetingItem2 = Nothing
		m_olMeetingItem3 = Nothing
		m_olMeetingItem4 = Nothing
		m_olMeetingItem5 = Nothing
		m_olMeetingItem6 = Nothing
		m_olMeetingItem7 = Nothing
		m_olMeetingItem8 = Nothing
		m_olMeetingItem9 = Nothing
		m_olMeetingItem10 = Nothing
		
	End Function
	
	''' <summary>
	''' Fills the lowest-numbered empty mail field. For example, with fields 1 and 2 in use and 3
	''' freed by a Send, the next mail inspector goes into field 3, and its clicks report slot 3 to
	''' ProcessClick. When all ten fields are occupied, no branch runs and nothing is stored, but
	''' the function still returns True.
	''' </summary>
	Private Function MapMailItem(ByRef olInsp As Outlook.Inspector) As Boolean
		
		On Error GoTo ErrHandler
		
		Dim olItem As Object
		
		MapMailItem = False
		
		' olItem is only read and then released. Each branch reads CurrentItem again for the field
		' itself.
		olItem = olInsp.CurrentItem
		
		If m_olMailItem1 Is Nothing Then 
			
			' MapUnderlyingItem calls this only when TypeName returned "MailItem", so the CType
			' cast matches the object. Any cast failure goes to ErrHandler and returns False.
			m_olMailItem1 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem2 Is Nothing Then 
			
			m_olMailItem2 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem3 Is Nothing Then 
			
			m_olMailItem3 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem4 Is Nothing Then 
			
			m_olMailItem4 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem5 Is Nothing Then 
			
			m_olMailItem5 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem6 Is Nothing Then 
			
			m_olMailItem6 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem7 Is Nothing Then 
			
			m_olMailItem7 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem8 Is Nothing Then 
			
			m_olMailItem8 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem9 Is Nothing Then 
			
			m_olMailItem9 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		ElseIf m_olMailItem10 Is Nothing Then 
			
			m_olMailItem10 = CType(olInsp.CurrentItem, Outlook.MailItem)
			
		End If 
		
		MapMailItem = True
		
		olItem = Nothing
		
		Exit Function
		
		' Errors show a message box and return False, which MapUnderlyingItem passes back to its
		' caller.
		ErrHandler: 
		Dim sMessage As String = "Error occurred.  Reason: " & Err.Description
		CYSUtil.YSUtil_MsgBox(sMessage, , "ReplyToAllMonitor.MapMailItem")
		
	End Function
	
	''' <summary>
	''' Uses the same lowest-free-field rule as MapMailItem, but for the ten post fields. It also
	''' returns True without storing anything when all ten are full.
	''' </summary>
	Private Function MapPostItem(ByRef olInsp As Outlook.Inspector) As Boolean
		
		On Error GoTo ErrHandler
		
		MapPostItem = False
		
		' The order of the checks decides the slot number: field 1 is always tried first, so a
		' freed low field is reused before any higher one.
		If m_olPostItem1 Is Nothing Then 
			
			m_olPostItem1 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem2 Is Nothing Then 
			
			m_olPostItem2 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem3 Is Nothing Then 
			
			m_olPostItem3 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem4 Is Nothing Then 
			
			m_olPostItem4 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem5 Is Nothing Then 
			
			m_olPostItem5 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem6 Is Nothing Then 
			
			m_olPostItem6 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem7 Is Nothing Then 
			
			m_olPostItem7 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem8 Is Nothing Then 
			
			m_olPostItem8 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem9 Is Nothing Then 
			
			m_olPostItem9 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		ElseIf m_olPostItem10 Is Nothing Then 
			
			m_olPostItem10 = CType(olInsp.CurrentItem, Outlook.PostItem)
			
		End If 
		
		MapPostItem = True
		
		Exit Function
		
		ErrHandler: 
		Dim sMessage As String = "Error occurred.  Reason: " & Err.Description
		CYSUtil.YSUtil_MsgBox(sMessage, , "ReplyToAllMonitor.MapPostItem")
		
	End Function
	
	''' <summary>
	''' Uses the same lowest-free-field rule for meeting items. The fields are typed
	''' Outlook.MeetingItem, so the cast succeeds only for items whose TypeName was "MeetingItem".
	''' </summary>
	Private Function MapMeetingItem(ByRef olInsp As Outlook.Inspector) As Boolean
		
		On Error GoTo ErrHandler
		
		MapMeetingItem = False
		
		If m_olMeetingItem1 Is Nothing Then 
			
			m_olMeetingItem1 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem2 Is Nothing Then 
			
			m_olMeetingItem2 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem3 Is Nothing Then 
			
			m_olMeetingItem3 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem4 Is Nothing Then 
			
			m_olMeetingItem4 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem5 Is Nothing Then 
			
			m_olMeetingItem5 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem6 Is Nothing Then 
			
			m_olMeetingItem6 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem7 Is Nothing Then 
			
			m_olMeetingItem7 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem8 Is Nothing Then 
			
			m_olMeetingItem8 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem9 Is Nothing Then 
			
			m_olMeetingItem9 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		ElseIf m_olMeetingItem10 Is Nothing Then 
			
			m_olMeetingItem10 = CType(olInsp.CurrentItem, Outlook.MeetingItem)
			
		End If 
		
		MapMeetingItem = True
		
		Exit Function
		
		ErrHandler: 
		Dim sMessage As String = "Error occurred.  Reason: " & Err.Description
		CYSUtil.YSUtil_MsgBox(sMessage, , "ReplyToAllMonitor.MapMeetingItem")
		
	End Function
	
	
	''' <summary>
	''' Inspector-level Forward handlers each pass their own fixed field number and the source
	''' "Inspector". ProcessClick can then tell which mapped item raised the event, and Cancel from
	''' it can block the forward.
	''' </summary>
	Private Sub m_olMailItem1_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem1.Forward
		
		Cancel = ProcessClick("MailItem", 1, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem2_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem2.Forward
		
		Cancel = ProcessClick("MailItem", 2, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem3_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem3.Forward
		
		Cancel = ProcessClick("MailItem", 3, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem4_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem4.Forward
		
		Cancel = ProcessClick("MailItem", 4, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem5_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem5.Forward
		
		Cancel = ProcessClick("MailItem", 5, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem6_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem6.Forward
		
		Cancel = ProcessClick("MailItem", 6, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem7_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem7.Forward
		
		Cancel = ProcessClick("MailItem", 7, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem8_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem8.Forward
		
		Cancel = ProcessClick("MailItem", 8, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem9_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem9.Forward
		
		Cancel = ProcessClick("MailItem", 9, "Forward", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem10_Forward(ByVal [Forward] As Object, ByRef Cancel As Boolean) Handles m_olMailItem10.Forward
		
		Cancel = ProcessClick("MailItem", 10, "Forward", "Inspector")
		
		
	End Sub
	
	''' <summary>
	''' Reply handlers for the ten mail fields use the same slot-numbering scheme as the Forward
	''' handlers above.
	''' </summary>
	Private Sub m_olMailItem1_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem1.Reply
		
		Cancel = ProcessClick("MailItem", 1, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem2_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem2.Reply
		
		Cancel = ProcessClick("MailItem", 2, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem3_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem3.Reply
		
		Cancel = ProcessClick("MailItem", 3, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem4_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem4.Reply
		
		Cancel = ProcessClick("MailItem", 4, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem5_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem5.Reply
		
		Cancel = ProcessClick("MailItem", 5, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem6_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem6.Reply
		
		Cancel = ProcessClick("MailItem", 6, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem7_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem7.Reply
		
		Cancel = ProcessClick("MailItem", 7, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem8_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem8.Reply
		
		Cancel = ProcessClick("MailItem", 8, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem9_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem9.Reply
		
		Cancel = ProcessClick("MailItem", 9, "Reply", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem10_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem10.Reply
		
		Cancel = ProcessClick("MailItem", 10, "Reply", "Inspector")
		
		
	End Sub
	
	''' <summary>
	''' ReplyAll handlers pass "ReplyToAll", matching the explorer handlers, and their own field
	''' number from 1 to 10.
	''' </summary>
	Private Sub m_olMailItem1_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem1.ReplyAll
		
		Cancel = ProcessClick("MailItem", 1, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem2_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem2.ReplyAll
		
		Cancel = ProcessClick("MailItem", 2, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem3_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem3.ReplyAll
		
		Cancel = ProcessClick("MailItem", 3, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem4_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem4.ReplyAll
		
		Cancel = ProcessClick("MailItem", 4, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem5_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem5.ReplyAll
		
		Cancel = ProcessClick("MailItem", 5, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem6_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem6.ReplyAll
		
		Cancel = ProcessClick("MailItem", 6, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem7_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem7.ReplyAll
		
		Cancel = ProcessClick("MailItem", 7, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem8_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem8.ReplyAll
		
		Cancel = ProcessClick("MailItem", 8, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem9_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem9.ReplyAll
		
		Cancel = ProcessClick("MailItem", 9, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	Private Sub m_olMailItem10_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMailItem10.ReplyAll
		
		Cancel = ProcessClick("MailItem", 10, "ReplyToAll", "Inspector")
		
		
	End Sub
	
	''' <summary>
	''' On Send the field is cleared so the next mapped mail item can reuse it, and its handlers
	''' detach. Cancel is left untouched, so the send itself always proceeds. Unlike Close, this
	''' path does not call YSUtil_DestroyComObject.
	''' </summary>
	Private Sub m_olMailItem1_Send(ByRef Cancel As Boolean) Handles m_olMailItem1.Send
		
		m_olMailItem1 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem2_Send(ByRef Cancel As Boolean) Handles m_olMailItem2.Send
		
		m_olMailItem2 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem3_Send(ByRef Cancel As Boolean) Handles m_olMailItem3.Send
		
		m_olMailItem3 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem4_Send(ByRef Cancel As Boolean) Handles m_olMailItem4.Send
		
		m_olMailItem4 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem5_Send(ByRef Cancel As Boolean) Handles m_olMailItem5.Send
		
		m_olMailItem5 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem6_Send(ByRef Cancel As Boolean) Handles m_olMailItem6.Send
		
		m_olMailItem6 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem7_Send(ByRef Cancel As Boolean) Handles m_olMailItem7.Send
		
		m_olMailItem7 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem8_Send(ByRef Cancel As Boolean) Handles m_olMailItem8.Send
		
		m_olMailItem8 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem9_Send(ByRef Cancel As Boolean) Handles m_olMailItem9.Send
		
		m_olMailItem9 = Nothing
		
	End Sub
	
	Private Sub m_olMailItem10_Send(ByRef Cancel As Boolean) Handles m_olMailItem10.Send
		
		m_olMailItem10 = Nothing
		
	End Sub
	
	
	''' <summary>
	''' On Close the item is released through YSUtil_DestroyComObject, then the field is cleared.
	''' Clearing it makes the field free for MapMailItem and detaches the handlers. Cancel is never
	''' set, so the close is not blocked.
	''' </summary>
	Private Sub m_olMailItem1_Close(ByRef Cancel As Boolean) Handles m_olMailItem1.Close
		
		On Error GoTo ErrHandler
		
		Call CYSUtil.YSUtil_DestroyComObject(m_olMailItem1)
		m_olMailItem1 = Nothing
		' A full collection is forced, and WaitForFullGCComplete is then called with a 150 ms
		' timeout, so the wait is bounded rather than open-ended.
		GC.Collect()
		GC.WaitForFullGCComplete(150)
		
		Exit Sub
		
		' Even when the release fails, the field is still cleared, so the slot does not stay taken
		' by an item whose window has closed.
		ErrHandler: 
		CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem1.Close")
		m_olMailItem1 = Nothing
		
	End Sub
	
	''' <summary>
	''' Field 2 repeats field 1's close sequence, with its own name in the error caption so a
	''' message box shows which field failed.
	''' </summary>
	Private Sub m_olMailItem2_Close(ByRef Cancel As Boolean) Handles m_olMailItem2.Close
		
		On Error GoTo ErrHandler
		
		Call CYSUtil.YSUtil_DestroyComObject(m_olMailItem2)
		m_olMailItem2 = Nothing
		GC.Collect()
		GC.WaitForFullGCComplete(150)
		
		Exit Sub
		
		ErrHandler: 
		CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem2.Close")
		m_olMailItem2 = Nothing
		
	End Sub
	
	''' <summary>
	''' Field 3 follows the same release, clear and collect sequence. The order matters: the destroy
	''' helper needs the still-set field before it is set to Nothing.
	''' </summary>
	Private Sub m_olMailItem3_Close(ByRef Cancel As Boolean) Handles m_olMailItem3.Close
		
		On Error GoTo ErrHandler
		
		Call CYSUtil.YSUtil_DestroyComObject(m_olMailItem3)
		m_olMailItem3 = Nothing
		GC.Collect()
		GC.WaitForFullGCComplete(150)
		
		Exit Sub
		
		ErrHandler: 
		CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem3.Close")
		m_olMailItem3 = Nothing
		
	End Sub
	
	''' <summary>
	''' Field 4 uses the same close sequence. After it runs, field 4 is empty, and the next
	''' MapMailItem call fills it unless a lower field is also free.
	''' </summary>
	Private Sub m_olMailItem4_Close(ByRef Cancel As Boolean) Handles m_olMailItem4.Close
		
		On Error GoTo ErrHandler
		
		Call CYSUtil.YSUtil_DestroyComObject(m_olMailItem4)
		m_olMailItem4 = Nothing
		GC.Collect()
		GC.WaitForFullGCComplete(150)
		
		Exit Sub
		
		ErrHandler: 
		CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem4.Close")
		m_olMailItem4 = Nothing
		
	End Sub
	
	''' <summary>
	''' Field 5 uses the same close sequence. Its error path also clears the field, so a failure
	''' never leaves the field holding a reference to a closed item.
	''' </summary>
	Private Sub m_olMailItem5_Close(ByRef Cancel As Boolean) Handles m_olMailItem5.Close
		
		On Error GoTo ErrHandler
		
		Call CYSUtil.YSUtil_DestroyComObject(m_olMailItem5)
		m_olMailItem5 = Nothing
		GC.Collect()
		GC.WaitForFullGCComplete(150)
		
		Exit Sub
		
		ErrHandler: 
		CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem5.Close")
		m_olMailItem5 = Nothing
		
	End Sub
	
	
End Class
