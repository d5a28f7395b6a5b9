Imports ElnetoInterfaceEngine
Imports Microsoft.Win32
Imports OutlookStandIn

''' <summary>Jobs 7 and 15: a reply opened in an inspector, the deferred close, Quick Steps, watched items.</summary>
Public Class InspectorTests
    Inherits ModuleTest

    ''' <summary>
    ''' Budget is always message 1, selected in the explorer by DeskWith.
    ''' </summary>
    Private Const Budget As String = "message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | Tom Berg | Jane Doe | jane.doe@contoso.com"
    ''' <summary>
    ''' Per-user Outlook preferences key; one test writes CloseOrig here and removes it in a
    ''' Finally.
    ''' </summary>
    Private Const Preferences As String = "Software\Microsoft\Office\16.0\Outlook\Preferences"

    ''' <summary>Budget selected in the explorer, and the messages 2, 3… to open.</summary>
    Private Shared Function DeskWith(ParamArray messages() As String) As Desk
        ' Each extra message gets its "message " prefix and follows Budget, so the extras become
        ' messages 2, 3 and so on. The quick step that replies to all with the subject "Weekly
        ' report" is present in every desk.
        Dim desk As New Desk({"quickstep Weekly report | ReplyAll | Weekly report | Ravi Patel; Mia Wong", Budget}.Concat(messages.Select(Function(m) "message " & m)).ToArray())
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        Return desk
    End Function

    <Fact>
    Public Sub AReplyToAllOfAnotherMessageAsksAndNoClosesItsInspectorShortlyAfter()
        Dim desk = DeskWith("Inbox | Offsite | Mia Wong | Jane Doe; Ravi Patel | | Jane Doe | jane.doe@contoso.com")

        Using user As New User("No")
            ' Displaying a reply to all of a message other than the selected one raises the
            ' prompt.
            CType(desk.Message(2).ReplyAll(), OutlookItem).Display()
            Assert.Equal({Prompt}, user.Seen)
        End Using
        ' Right after No the inspector is still open; its close is deferred to a timer, which
        ' Engine.Pump lets fire.
        Assert.Equal({"RE: Offsite"}, desk.Displayed())
        Engine.Pump(300)
        Assert.Empty(desk.Displayed())
    End Sub

    <Fact>
    Public Sub AnInspectorTheUserClosedFirstGivesOneErrorBoxAndTheTimerStops()
        Dim desk = DeskWith("Inbox | Offsite | Mia Wong | Jane Doe; Ravi Patel | | Jane Doe | jane.doe@contoso.com")

        Using user As New User("No", "OK")
            CType(desk.Message(2).ReplyAll(), OutlookItem).Display()
            ' Discarding the inspector before the timer fires makes the timer find the window
            ' already gone. The long pump checks that exactly one error box appears, so the timer
            ' does not keep firing.
            desk.Outlook.ActiveInspector.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
            Engine.Pump(1000)
            Assert.Equal({Prompt, "ReplyToAllMonitorTimerOccurred|Error occurred.  Reason: The window has already been closed.|OK"}, user.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub AfterYesTheReplyStaysAndIsWatched()
        Dim desk = DeskWith("Inbox | Offsite | Mia Wong | Jane Doe; Ravi Patel | | Jane Doe | jane.doe@contoso.com")
        ' The reply is kept so that its own ReplyAll can be clicked after it was confirmed.
        Dim reply = CType(desk.Message(2).ReplyAll(), OutlookItem)
        Using user As New User("Yes")
            reply.Display()
        End Using
        ' After Yes, pumping must not close the reply's inspector.
        Engine.Pump(300)
        Assert.Equal({"RE: Offsite"}, desk.Displayed())

        Using user As New User("No")
            ' Once confirmed, the reply is watched: its ReplyAll asks again, and after No the
            ' action yields Nothing.
            Assert.Null(reply.Click("ReplyAll"))
            Assert.Equal({Prompt}, user.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub AMessageNeverAnsweredOpensWatchedAndItsReplyAllAsks()
        Dim desk = DeskWith("Inbox | Offsite | Mia Wong | Jane Doe; Ravi Patel | | Jane Doe | jane.doe@contoso.com")

        Using user As New User("No")
            desk.Message(2).Display()
            ' Merely displaying a message with no last verb makes it watched, so its ReplyAll is
            ' intercepted.
            Assert.Null(desk.Message(2).Click("ReplyAll"))
            Assert.Equal({Prompt}, user.Seen)
        End Using
    End Sub

    ''' <summary>Unsent replies to all (last verb 103) in the Outbox that do not ask.</summary>
    <Theory>
    <InlineData("", "Drafts | Offsite | | Ravi Patel; Mia Wong | | | | IPM.Note | 103")>
    <InlineData("FormsList=Expense; Leave", "Outbox | Offsite | | Ravi Patel; Mia Wong | | | | IPM.Note.Expense | 103")>
    <InlineData("", "Outbox | Offsite | | Ravi Patel; Mia Wong | | | | IPM.Note.Voicemail | 103")>
    <InlineData("DisallowedSubjects=Lunch;*site*", "Outbox | RE: Offsite | | Ravi Patel; Mia Wong | | | | IPM.Note | 103")>
    <InlineData("", "Outbox |  | | Ravi Patel; Mia Wong | | | | IPM.Note | 103")>
    <InlineData("", "Outbox | RE: Budget | | Ravi Patel; Mia Wong | | | | IPM.Note | 103")>
    <InlineData("", "Outbox | Offsite | | Ravi Patel | | | | IPM.Note | 103")>
    <InlineData("", "Outbox | Weekly report | | Ravi Patel; Mia Wong | | | | IPM.Note | 103")>
    <InlineData("", "Outbox | Offsite | | Ravi Patel; Mia Wong | | | | IPM.Note | 104")>
    Public Sub SkippedRepliesDoNotAsk(setting As String, message As String)
        ' A setting is given as "Key=Value". Each row differs from an asking reply in one respect:
        ' a folder other than Outbox, a form class listed in FormsList, a voicemail class, a
        ' subject matching a DisallowedSubjects wildcard, an empty subject, the selected message's
        ' reply subject, a single recipient, the quick step's subject and recipients, or verb 104
        ' instead of 103.
        If setting <> "" Then SetSetting(setting.Split("="c)(0), setting.Split("="c)(1))
        Dim desk = DeskWith(message)

        Using user As New User("No")
            desk.Message(2).Display()
            ' None of these may open any dialog.
            Assert.Equal(New String() {}, user.Seen)
        End Using
    End Sub

    <Fact>
    public Sub AQuickStepWithOtherRecipientsDoesNotSpareTheQuestion()
        ' The subject matches the quick step but the recipients do not, so the quick step does not
        ' exempt it.
        Dim desk = DeskWith("Outbox | Weekly report | | Ravi Patel; Tom Berg | | | | IPM.Note | 103")

        Using user As New User("Yes")
            desk.Message(2).Display()
            Assert.Equal({Prompt}, user.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub CloseOrigClosesTheOriginalAfterAReplyAndADisallowedItemAtOnce()
        ' CloseOrig is read from the registry, so it is set there for this test only.
        Registry.CurrentUser.CreateSubKey(Preferences).SetValue("CloseOrig", 1)
        Try
            SetSetting("FormsList", "Expense")
            Dim desk = DeskWith("Inbox | Offsite | Mia Wong | Jane Doe | | Jane Doe | jane.doe@contoso.com | IPM.Note | 102",
                                "Outbox | Travel | | Ravi Patel; Mia Wong | | | | IPM.Note.Expense")
            Using user As New User()
                desk.Message(2).Display()
                ' With CloseOrig set, opening the reply closes the original's inspector, leaving
                ' only the reply on screen.
                Assert.NotNull(desk.Message(2).Click("Reply"))
                Assert.Equal({"RE: Offsite"}, desk.Displayed())

                ' Message 3 has a form class listed in FormsList, so its inspector is closed at
                ' once and only the reply remains.
                desk.Message(3).Display()
                Assert.Equal({"RE: Offsite"}, desk.Displayed())
                ' Closing the watched original, the module waits for a full collection, which Mono lacks.
                Assert.StartsWith("ReplyToAllMonitor.MailItem1.Close|Error occurred.  Reason: The method or operation is not implemented.", user.Seen.Single())
            End Using
        Finally
            ' Runs even when an assertion fails, so later tests see no CloseOrig.
            Registry.CurrentUser.OpenSubKey(Preferences, True).DeleteValue("CloseOrig")
        End Try
    End Sub
End Class
