' Routes Outlook item events for three groups of tracked items: mail items 6 to 10 (Close only),
' post items 1 to 10 and meeting items 1 to 10. Forward, Reply and ReplyAll on post and meeting
' items all go to ProcessClick. Each call passes the item kind, the slot number, an action label
' and the fixed context "Inspector", and the Boolean result becomes the event's Cancel flag. Send
' only drops the slot's reference. Close releases the COM object through YSUtil_DestroyComObject,
' clears the field and forces a garbage collection. Each handler touches only its own WithEvents
' field, so slots share no state inside this code.
Imports System.Runtime.InteropServices
Imports ElnetoShared.CYSUtil
Imports Microsoft.Office.Interop.Outlook
Imports ElnetoTimers
Imports System.Windows.Forms

Partial Public Class CReplyToAllMonitor
    Implements ElnetoInterfaceEngine.IModuleAPI
    ' MailItem6-10 Events
    Private Sub m_olMailItem6_Close(ByRef Cancel As Boolean) Handles m_olMailItem6.Close
        ' Any failure in the release steps jumps to ErrHandler, which reports it and still clears
        ' the field. Cancel is never set here, so the window always closes.
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olMailItem6)

        ' The field is cleared only after the release call, because YSUtil_DestroyComObject needs
        ' the live reference. Assigning Nothing to a WithEvents field also detaches every Handles
        ' method bound to it, so no further events from this item reach slot 6.
        m_olMailItem6 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        ' The argument is a timeout in milliseconds, so the handler waits at most about 150 ms
        ' here. The returned status is discarded, and the method ends the same way whether the
        ' wait completes or times out.
        GC.WaitForFullGCComplete(150)

        ' Exit Sub keeps the success path from falling through into ErrHandler, which would
        ' otherwise show the error message after every normal close.
        Exit Sub

ErrHandler:
        ' The caption names the class, item kind and slot, so a reported failure points to exactly
        ' one handler. Only OK is offered, so nothing here branches on the user's reply.
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem6.Close")
        m_olMailItem6 = Nothing
    End Sub

    ''' <summary>
    ''' Slot 7 runs the same release sequence as slot 6. Cancel is not touched, and the field ends
    ''' up Nothing on both the success path and the error path.
    ''' </summary>
    Private Sub m_olMailItem7_Close(ByRef Cancel As Boolean) Handles m_olMailItem7.Close
        ' Trapping must be active before the release call, since a COM failure there would
        ' otherwise leave the handler without reaching either line that clears the field.
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olMailItem7)

        ' After this line slot 7 holds no reference. Handlers for m_olMailItem7 stay silent until
        ' the field is assigned again.
        m_olMailItem7 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        ' The wait happens inside the Close event, so raising this timeout delays every close of a
        ' tracked mail item by up to the new value.
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        ' Err.Description still holds the failure that caused the jump, since nothing between the
        ' jump and this line resets Err.
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem7.Close")
        m_olMailItem7 = Nothing
    End Sub

    ''' <summary>
    ''' Slot 8 handler. Its steps and their order must stay as in slots 6 and 7: release, clear,
    ''' collect, wait.
    ''' </summary>
    Private Sub m_olMailItem8_Close(ByRef Cancel As Boolean) Handles m_olMailItem8.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olMailItem8)

        ' Clearing before GC.Collect matters: a reference still held in this field would keep the
        ' runtime wrapper reachable during the collection.
        m_olMailItem8 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        ' When copying this handler for another slot, the caption string is the one place besides
        ' the field names that must change with the slot number.
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem8.Close")
        m_olMailItem8 = Nothing
    End Sub

    ''' <summary>
    ''' Slot 9 Close handler, identical in shape to the others in this group.
    ''' </summary>
    Private Sub m_olMailItem9_Close(ByRef Cancel As Boolean) Handles m_olMailItem9.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olMailItem9)

        m_olMailItem9 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem9.Close")
        ' Runs even if the failure came after the field was already cleared. Assigning Nothing
        ' twice is harmless, so every path ends with an empty slot.
        m_olMailItem9 = Nothing
    End Sub

    ''' <summary>
    ''' Slot 10 is the last mail item slot handled here. Mail items 1 to 5 have no handlers in this
    ''' code.
    ''' </summary>
    Private Sub m_olMailItem10_Close(ByRef Cancel As Boolean) Handles m_olMailItem10.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olMailItem10)

        m_olMailItem10 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.MailItem10.Close")
        m_olMailItem10 = Nothing
    End Sub

    ' PostItem1-10 Events
    Private Sub m_olPostItem1_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem1.Forward
        ' Cancel takes ProcessClick's result directly: True stops Outlook from creating the
        ' forward, and False lets it proceed. The Forward argument, the new item Outlook would
        ' open, is not passed on, so ProcessClick sees only the kind, slot, action and context
        ' labels.
        Cancel = ProcessClick("PostItem", 1, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem2_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem2.Forward
        ' The number passed must match the field in the Handles clause, as here m_olPostItem2
        ' pairs with 2. A mismatch would hand ProcessClick another slot's number.
        Cancel = ProcessClick("PostItem", 2, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem3_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem3.Forward
        Cancel = ProcessClick("PostItem", 3, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem4_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem4.Forward
        Cancel = ProcessClick("PostItem", 4, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem5_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem5.Forward
        Cancel = ProcessClick("PostItem", 5, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem6_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem6.Forward
        Cancel = ProcessClick("PostItem", 6, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem7_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem7.Forward
        Cancel = ProcessClick("PostItem", 7, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem8_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem8.Forward
        Cancel = ProcessClick("PostItem", 8, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem9_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem9.Forward
        Cancel = ProcessClick("PostItem", 9, "Forward", "Inspector")
    End Sub

    Private Sub m_olPostItem10_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olPostItem10.Forward
        ' This is the highest slot, so the slot numbers this code passes for post items run from 1
        ' to 10.
        Cancel = ProcessClick("PostItem", 10, "Forward", "Inspector")
    End Sub

    ''' <summary>
    ''' Reply uses the action label "Reply". The Response argument is ignored, just as the forward
    ''' item is, and the same rule applies: True cancels the reply.
    ''' </summary>
    Private Sub m_olPostItem1_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem1.Reply
        Cancel = ProcessClick("PostItem", 1, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem2_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem2.Reply
        Cancel = ProcessClick("PostItem", 2, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem3_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem3.Reply
        Cancel = ProcessClick("PostItem", 3, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem4_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem4.Reply
        Cancel = ProcessClick("PostItem", 4, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem5_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem5.Reply
        Cancel = ProcessClick("PostItem", 5, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem6_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem6.Reply
        Cancel = ProcessClick("PostItem", 6, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem7_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem7.Reply
        Cancel = ProcessClick("PostItem", 7, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem8_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem8.Reply
        Cancel = ProcessClick("PostItem", 8, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem9_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem9.Reply
        Cancel = ProcessClick("PostItem", 9, "Reply", "Inspector")
    End Sub

    Private Sub m_olPostItem10_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem10.Reply
        Cancel = ProcessClick("PostItem", 10, "Reply", "Inspector")
    End Sub

    ''' <summary>
    ''' The label is "ReplyToAll", not the event's own name "ReplyAll". Any comparison on the action
    ''' string inside ProcessClick must use this spelling, and the meeting item handlers pass the
    ''' same label.
    ''' </summary>
    Private Sub m_olPostItem1_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem1.ReplyAll
        Cancel = ProcessClick("PostItem", 1, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem2_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem2.ReplyAll
        Cancel = ProcessClick("PostItem", 2, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem3_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem3.ReplyAll
        Cancel = ProcessClick("PostItem", 3, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem4_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem4.ReplyAll
        Cancel = ProcessClick("PostItem", 4, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem5_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem5.ReplyAll
        Cancel = ProcessClick("PostItem", 5, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem6_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem6.ReplyAll
        Cancel = ProcessClick("PostItem", 6, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem7_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem7.ReplyAll
        Cancel = ProcessClick("PostItem", 7, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem8_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem8.ReplyAll
        Cancel = ProcessClick("PostItem", 8, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem9_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem9.ReplyAll
        Cancel = ProcessClick("PostItem", 9, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olPostItem10_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olPostItem10.ReplyAll
        ' All three post item click events for slot 10 share the context "Inspector", so
        ' ProcessClick cannot tell them apart by context, only by the action label.
        Cancel = ProcessClick("PostItem", 10, "ReplyToAll", "Inspector")
    End Sub

    ''' <summary>
    ''' Send only drops the reference and does not set Cancel. Unlike Close, it has no
    ''' YSUtil_DestroyComObject call, no garbage collection and no error trap.
    ''' </summary>
    Private Sub m_olPostItem1_Send(ByRef Cancel As Boolean) Handles m_olPostItem1.Send
        ' Assigning Nothing to the WithEvents field unhooks every handler for slot 1, so a later
        ' Close on the same item no longer reaches m_olPostItem1_Close and its release steps.
        m_olPostItem1 = Nothing
    End Sub

    Private Sub m_olPostItem2_Send(ByRef Cancel As Boolean) Handles m_olPostItem2.Send
        m_olPostItem2 = Nothing
    End Sub

    Private Sub m_olPostItem3_Send(ByRef Cancel As Boolean) Handles m_olPostItem3.Send
        m_olPostItem3 = Nothing
    End Sub

    Private Sub m_olPostItem4_Send(ByRef Cancel As Boolean) Handles m_olPostItem4.Send
        m_olPostItem4 = Nothing
    End Sub

    Private Sub m_olPostItem5_Send(ByRef Cancel As Boolean) Handles m_olPostItem5.Send
        m_olPostItem5 = Nothing
    End Sub

    Private Sub m_olPostItem6_Send(ByRef Cancel As Boolean) Handles m_olPostItem6.Send
        m_olPostItem6 = Nothing
    End Sub

    Private Sub m_olPostItem7_Send(ByRef Cancel As Boolean) Handles m_olPostItem7.Send
        m_olPostItem7 = Nothing
    End Sub

    Private Sub m_olPostItem8_Send(ByRef Cancel As Boolean) Handles m_olPostItem8.Send
        m_olPostItem8 = Nothing
    End Sub

    Private Sub m_olPostItem9_Send(ByRef Cancel As Boolean) Handles m_olPostItem9.Send
        m_olPostItem9 = Nothing
    End Sub

    Private Sub m_olPostItem10_Send(ByRef Cancel As Boolean) Handles m_olPostItem10.Send
        ' Same as the other Send handlers: once this runs, Forward, Reply, ReplyAll and Close
        ' events from this item no longer reach slot 10's handlers.
        m_olPostItem10 = Nothing
    End Sub

    ''' <summary>
    ''' The post item Close handlers repeat the mail item sequence. The order matters: the release
    ''' needs the reference, and the collection needs it gone.
    ''' </summary>
    Private Sub m_olPostItem1_Close(ByRef Cancel As Boolean) Handles m_olPostItem1.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem1)

        ' Clearing after the release call also unhooks this slot's Forward, Reply, ReplyAll and
        ' Send handlers. This happens because all of them are bound to the same WithEvents field.
        m_olPostItem1 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        ' The forced collection runs once per close, so closing several tracked items in a row
        ' triggers one full collection each.
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        ' Execution reaches here from any failing step above, including the GC calls, and the
        ' message names PostItem1 as the source.
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem1.Close")
        m_olPostItem1 = Nothing
    End Sub

    ''' <summary>
    ''' Slot 2 Close handler, with the same sequence and error path as slot 1.
    ''' </summary>
    Private Sub m_olPostItem2_Close(ByRef Cancel As Boolean) Handles m_olPostItem2.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem2)

        m_olPostItem2 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem2.Close")
        m_olPostItem2 = Nothing
    End Sub

    Private Sub m_olPostItem3_Close(ByRef Cancel As Boolean) Handles m_olPostItem3.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem3)

        m_olPostItem3 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem3.Close")
        m_olPostItem3 = Nothing
    End Sub

    ''' <summary>
    ''' Slot 4 Close handler. Cancel is left as received, so this code never keeps the window open.
    ''' </summary>
    Private Sub m_olPostItem4_Close(ByRef Cancel As Boolean) Handles m_olPostItem4.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem4)

        m_olPostItem4 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem4.Close")
        m_olPostItem4 = Nothing
    End Sub

    Private Sub m_olPostItem5_Close(ByRef Cancel As Boolean) Handles m_olPostItem5.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem5)

        m_olPostItem5 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem5.Close")
        m_olPostItem5 = Nothing
    End Sub

    ''' <summary>
    ''' Slot 6 Close handler, following the same release, clear, collect and wait order as the rest.
    ''' </summary>
    Private Sub m_olPostItem6_Close(ByRef Cancel As Boolean) Handles m_olPostItem6.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem6)

        m_olPostItem6 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem6.Close")
        m_olPostItem6 = Nothing
    End Sub

    Private Sub m_olPostItem7_Close(ByRef Cancel As Boolean) Handles m_olPostItem7.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem7)

        m_olPostItem7 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem7.Close")
        m_olPostItem7 = Nothing
    End Sub

    Private Sub m_olPostItem8_Close(ByRef Cancel As Boolean) Handles m_olPostItem8.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem8)

        m_olPostItem8 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem8.Close")
        m_olPostItem8 = Nothing
    End Sub

    Private Sub m_olPostItem9_Close(ByRef Cancel As Boolean) Handles m_olPostItem9.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem9)

        m_olPostItem9 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem9.Close")
        m_olPostItem9 = Nothing
    End Sub

    ''' <summary>
    ''' The last post item Close handler. Slots 1 to 10 each have Forward, Reply, ReplyAll, Send and
    ''' Close bound in this code.
    ''' </summary>
    Private Sub m_olPostItem10_Close(ByRef Cancel As Boolean) Handles m_olPostItem10.Close
        On Error GoTo ErrHandler

        'In Outlook 2007 Prevent memory leak.  See: 
        '        https://support.microsoft.com/en-us/kb/306022

        YSUtil_DestroyComObject(m_olPostItem10)

        m_olPostItem10 = Nothing

        'Force garbage collection to release the ComObject.
        GC.Collect()
        GC.WaitForFullGCComplete(150)

        Exit Sub

ErrHandler:
        ' The caption ends in PostItem10.Close, matching this handler's field. A copied handler
        ' with a stale caption would report the wrong slot.
        Call YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PostItem10.Close")
        m_olPostItem10 = Nothing
    End Sub

    ' MeetingItem1-10 Events
    Private Sub m_olMeetingItem1_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem1.Forward
        ' Meeting items use the kind label "MeetingItem" with the same action labels and the same
        ' "Inspector" context as post items. ProcessClick can tell the two kinds apart only
        ' through the first argument.
        Cancel = ProcessClick("MeetingItem", 1, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem2_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem2.Forward
        Cancel = ProcessClick("MeetingItem", 2, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem3_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem3.Forward
        Cancel = ProcessClick("MeetingItem", 3, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem4_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem4.Forward
        Cancel = ProcessClick("MeetingItem", 4, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem5_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem5.Forward
        Cancel = ProcessClick("MeetingItem", 5, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem6_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem6.Forward
        Cancel = ProcessClick("MeetingItem", 6, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem7_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem7.Forward
        Cancel = ProcessClick("MeetingItem", 7, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem8_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem8.Forward
        Cancel = ProcessClick("MeetingItem", 8, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem9_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem9.Forward
        Cancel = ProcessClick("MeetingItem", 9, "Forward", "Inspector")
    End Sub

    Private Sub m_olMeetingItem10_Forward(ByVal Forward As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem10.Forward
        ' The highest meeting item slot, so meeting slot numbers from this code also run from 1 to
        ' 10.
        Cancel = ProcessClick("MeetingItem", 10, "Forward", "Inspector")
    End Sub

    ''' <summary>
    ''' A Reply on a meeting item is passed on as "Reply" with the same True-means-cancel contract.
    ''' The Response item itself is not inspected here.
    ''' </summary>
    Private Sub m_olMeetingItem1_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem1.Reply
        Cancel = ProcessClick("MeetingItem", 1, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem2_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem2.Reply
        Cancel = ProcessClick("MeetingItem", 2, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem3_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem3.Reply
        Cancel = ProcessClick("MeetingItem", 3, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem4_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem4.Reply
        Cancel = ProcessClick("MeetingItem", 4, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem5_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem5.Reply
        Cancel = ProcessClick("MeetingItem", 5, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem6_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem6.Reply
        Cancel = ProcessClick("MeetingItem", 6, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem7_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem7.Reply
        Cancel = ProcessClick("MeetingItem", 7, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem8_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem8.Reply
        Cancel = ProcessClick("MeetingItem", 8, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem9_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem9.Reply
        Cancel = ProcessClick("MeetingItem", 9, "Reply", "Inspector")
    End Sub

    Private Sub m_olMeetingItem10_Reply(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem10.Reply
        Cancel = ProcessClick("MeetingItem", 10, "Reply", "Inspector")
    End Sub

    ''' <summary>
    ''' ReplyAll on a meeting item also maps to the label "ReplyToAll", so the post and meeting
    ''' groups send the same action vocabulary.
    ''' </summary>
    Private Sub m_olMeetingItem1_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem1.ReplyAll
        Cancel = ProcessClick("MeetingItem", 1, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem2_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem2.ReplyAll
        Cancel = ProcessClick("MeetingItem", 2, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem3_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem3.ReplyAll
        Cancel = ProcessClick("MeetingItem", 3, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem4_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem4.ReplyAll
        Cancel = ProcessClick("MeetingItem", 4, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem5_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem5.ReplyAll
        Cancel = ProcessClick("MeetingItem", 5, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem6_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem6.ReplyAll
        Cancel = ProcessClick("MeetingItem", 6, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem7_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem7.ReplyAll
        Cancel = ProcessClick("MeetingItem", 7, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem8_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem8.ReplyAll
        Cancel = ProcessClick("MeetingItem", 8, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem9_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem9.ReplyAll
        Cancel = ProcessClick("MeetingItem", 9, "ReplyToAll", "Inspector")
    End Sub

    Private Sub m_olMeetingItem10_ReplyAll(ByVal Response As Object, ByRef Cancel As Boolean) Handles m_olMeetingItem10.ReplyAll
        ' Slot 10's ReplyAll result is assigned straight to Cancel, and nothing else happens here
        ' whatever ProcessClick returns.
        Cancel = ProcessClick("MeetingItem", 10, "ReplyToAll", "Inspector")
    End Sub

    ''' <summary>
    ''' Meeting item slots have no Close handler in this code. Send is their only handler that
    ''' clears the field, and it does so without YSUtil_DestroyComObject.
    ''' </summary>
    Private Sub m_olMeetingItem1_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem1.Send
        ' Once the field is Nothing, this slot's Forward, Reply and ReplyAll handlers stop firing
        ' for the sent item.
        m_olMeetingItem1 = Nothing
    End Sub

    Private Sub m_olMeetingItem2_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem2.Send
        m_olMeetingItem2 = Nothing
    End Sub

    Private Sub m_olMeetingItem3_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem3.Send
        m_olMeetingItem3 = Nothing
    End Sub

    Private Sub m_olMeetingItem4_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem4.Send
        m_olMeetingItem4 = Nothing
    End Sub

    Private Sub m_olMeetingItem5_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem5.Send
        m_olMeetingItem5 = Nothing
    End Sub

    Private Sub m_olMeetingItem6_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem6.Send
        m_olMeetingItem6 = Nothing
    End Sub

    Private Sub m_olMeetingItem7_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem7.Send
        m_olMeetingItem7 = Nothing
    End Sub

    Private Sub m_olMeetingItem8_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem8.Send
        m_olMeetingItem8 = Nothing
    End Sub

    Private Sub m_olMeetingItem9_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem9.Send
        m_olMeetingItem9 = Nothing
    End Sub

    ''' <summary>
    ''' The last Send handler. Like the others it leaves Cancel unset, so the send always goes ahead
    ''' as far as this code is concerned.
    ''' </summary>
    Private Sub m_olMeetingItem10_Send(ByRef Cancel As Boolean) Handles m_olMeetingItem10.Send
        m_olMeetingItem10 = Nothing
    End Sub
End Class
