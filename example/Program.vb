' The start: does the host's part, Outlook's and the engine's, and nothing more. It builds the
' stand-in Outlook's mailbox from the file given, starts the engine stand-in (which loads the add-in
' by its ProgId and opens the explorer), then performs the actions read from standard input, one a
' line, and prints what came back. The add-in's prompts appear on screen and are answered there.
Imports ElnetoInterfaceEngine
Imports Microsoft.Office.Interop.Outlook
Imports OutlookStandIn

Public Module Program
    Private Const Usage As String = "actions: select N [N…] | open N | reply | replyall | forward | button N | menu N | message TEXT | send | close | shutdown"

    Public Sub Main(args As String())
        Dim mailbox As New Mailbox(IO.File.ReadAllLines(If(args.Length > 0, args(0), "mailbox.txt")))
        Dim outlook As Application = mailbox.Outlook
        Dim engine As New Engine(outlook, "CReplyToAllMonitor_NET.CReplyToAllMonitor")
        Console.WriteLine("started; " & Usage)
        For Each message In mailbox.Messages
            Console.WriteLine($"{mailbox.Messages.IndexOf(message) + 1}: {message.Subject} ({message.Parent.Name}, EntryID {message.EntryID})")
        Next
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            Dim words As String() = line.Trim().Split({" "c}, 2)
            Dim argument As String = If(words.Length > 1, words(1), "")
            Dim before As Inspector() = outlook.Inspectors.ToArray()
            Select Case words(0)
                Case "select"
                    outlook.ActiveExplorer().Select(argument.Split(" "c).Select(Function(n) CObj(mailbox.Messages(CInt(n) - 1))).ToArray())
                Case "open"
                    mailbox.Messages(CInt(argument) - 1).Display()
                Case "reply", "replyall", "forward"
                    Dim item = If(TypeOf outlook.ActiveWindow Is Inspector, outlook.ActiveInspector.CurrentItem, outlook.ActiveExplorer().Selection(1))
                    If CType(item, OutlookItem).Click(StrConv(words(0), VbStrConv.ProperCase).Replace("all", "All")) Is Nothing Then Console.WriteLine("cancelled")
                Case "button", "menu"
                    Console.WriteLine("CancelDefault: " & engine.ButtonAction(CInt(argument), words(0) = "menu"))
                Case "message"
                    Console.WriteLine("answer: " & engine.SendMessage(argument))
                Case "send"
                    CType(outlook.ActiveInspector.CurrentItem, OutlookItem).Send()
                Case "close"
                    outlook.ActiveInspector.Close(OlInspectorClose.olDiscard)
                Case "shutdown"
                    engine.Shutdown()
                    Exit Do
                Case Else
                    Console.WriteLine(Usage)
            End Select
            Engine.Pump(600)
            For Each inspector In outlook.Inspectors.Except(before)
                Dim item = CType(inspector.CurrentItem, OutlookItem)
                Console.WriteLine($"displayed: {item.Subject}; To: {item.To}; CC: {item.CC}")
            Next
            For Each inspector In before.Except(outlook.Inspectors)
                Console.WriteLine("closed: " & CType(inspector.CurrentItem, OutlookItem).Subject)
            Next
        Loop
    End Sub
End Module
