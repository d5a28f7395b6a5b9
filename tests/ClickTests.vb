Imports ElnetoInterfaceEngine
Imports Microsoft.Office.Interop.Outlook

''' <summary>Job 8: Outlook's own Reply, Reply All and Forward on the items the module watches.</summary>
Public Class ClickTests
    Inherits ModuleTest

    ''' <summary>
    ''' The received-by user Jane Doe is one of three names in the fourth and fifth fields, enough
    ''' for a reply to all to be asked about.
    ''' </summary>
    Private Const Budget As String = "message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | Tom Berg | Jane Doe | jane.doe@contoso.com"

    <Fact>
    Public Sub ReplyAllOnTheSelectedItemPromptsAndNoCancelsIt()
        Dim desk As New Desk(Budget)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            ' Click gives the new reply, or Nothing when the No cancelled Outlook's action, so no
            ' item is displayed.
            Assert.Null(desk.Message(1).Click("ReplyAll"))
            Assert.Equal({Prompt}, user.Seen)
        End Using
        Assert.Empty(desk.Displayed())
    End Sub

    <Fact>
    Public Sub ClicksInsideTheWaitWindowGoThroughAndTheTickEndsIt()
        Dim desk As New Desk(Budget)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("Yes", "Yes")
            Assert.NotNull(desk.Message(1).Click("ReplyAll"))
            ' Right after a Yes, this second click falls inside the wait window and goes through
            ' unasked. Pump lets the tick end the window, so the third click asks again, and all
            ' three replies are shown.
            Assert.NotNull(desk.Message(1).Click("ReplyAll"))
            Assert.Single(user.Seen)
            Engine.Pump(700)
            Assert.NotNull(desk.Message(1).Click("ReplyAll"))
            Assert.Equal(2, user.Seen.Count)
        End Using
        Assert.Equal({"RE: Budget", "RE: Budget", "RE: Budget"}, desk.Displayed())
    End Sub

    <Fact>
    Public Sub ClicksWhileTheOutboxIsShownAreIgnored()
        Dim desk As New Desk(Budget)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        ' With the Outbox as the current folder no prompt is shown, so User gets no answers, yet
        ' the reply is still made.
        desk.Outlook.ActiveExplorer().CurrentFolder = desk.Outlook.Session.GetDefaultFolder(OlDefaultFolders.olFolderOutbox)

        Using user As New User()
            Assert.NotNull(desk.Message(1).Click("ReplyAll"))
            Assert.Empty(user.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub AReplyWatchedInItsInspectorPromptsUntilItIsSent()
        Dim desk As New Desk(Budget)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        Dim reply As Object
        Using user As New User("Yes")
            reply = desk.Message(1).Click("ReplyAll")
        End Using
        ' The pump ends the wait window that the Yes opened, so the reply's own Reply All is asked
        ' about below.
        Engine.Pump(700)

        Using user As New User("No")
            Assert.Null(reply.Click("ReplyAll"))
            Assert.Equal({Prompt}, user.Seen)
        End Using
        Engine.Pump(700)
        reply.Send()
        ' Freed, the reply's own Reply All goes ahead; only the new reply's inspector asks (job 7).
        Using user As New User("No")
            Assert.NotNull(reply.Click("ReplyAll"))
        End Using
    End Sub
End Class
