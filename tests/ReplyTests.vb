''' <summary>Jobs 5 and 6: the engine's Reply buttons (3 in the explorer, 4 in the inspector) on a message
''' with several recipients or a distribution list.</summary>
Public Class ReplyTests
    Inherits ModuleTest

    Private Const Multiple As String = "Reply To All Monitor|It appears that there are multiple recipients on this message.  Are you sure you want to reply to just the sender?|Yes|No"
    Private Const List As String = "Reply To All Monitor|It appears that there is a distribution list on this message. Are you sure you want to reply to this distribution list?|Yes|No"
    ''' <summary>
    ''' The sender, two To recipients including the user, and one CC, so the message counts as
    ''' having several recipients.
    ''' </summary>
    Private Const ToThree As String = "message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | Tom Berg | Jane Doe | jane.doe@contoso.com"

    <Fact>
    Public Sub SeveralRecipientsAskBeforeAReplyToTheSenderAndNoCancels()
        SetSetting("MultipleRecipients", "1")
        Dim desk As New Desk(ToThree)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            ' Button 3 is the explorer's Reply; True means the reply was cancelled, so no
            ' inspector opens.
            Assert.True(desk.Engine.ButtonAction(3))
            Assert.Equal({Multiple}, user.Seen)
        End Using
        Assert.Empty(desk.Displayed())
    End Sub

    <Fact>
    Public Sub OneRecipientDoesNotAskAndTheReplyGoes()
        SetSetting("MultipleRecipients", "1")
        Dim desk As New Desk("message Inbox | Lunch | Ravi Patel | Jane Doe | | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User()
            ' The only recipient is the user, so no question is asked, and False lets the reply
            ' open, here through the menu path.
            Assert.False(desk.Engine.ButtonAction(3, fromMenu:=True))
            Assert.Empty(user.Seen)
        End Using
        Assert.Equal({"RE: Lunch"}, desk.Displayed())
    End Sub

    <Fact>
    Public Sub AListAmongTheRecipientsOfTheOpenItemAsksAndNoCancels()
        SetSetting("RecipientsHasDL", "1")
        Dim desk As New Desk("message Inbox | Move | Mia Wong | All Staff | | Jane Doe | jane.doe@contoso.com | IPM.Note | 102")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        ' The message is opened in an inspector so that button 4, the inspector's Reply, has an
        ' item to act on.
        desk.Message(1).Display()

        Using user As New User("No")
            Assert.True(desk.Engine.ButtonAction(4))
            Assert.Equal({List}, user.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub BothChecksCanAskForOneClick()
        SetSetting("MultipleRecipients", "1")
        SetSetting("RecipientsHasDL", "1")
        Dim desk As New Desk("message Inbox | Move | Mia Wong | All Staff; Jane Doe | | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("Yes", "No")
            ' Yes to the multiple-recipients question leads on to the list question, and No there
            ' still cancels the whole click.
            Assert.True(desk.Engine.ButtonAction(3))
            Assert.Equal({Multiple, List}, user.Seen)
        End Using
    End Sub

    <Theory>
    <InlineData("MultipleRecipients", "It appears that there are multiple recipients on this message.")>
    <InlineData("RecipientsHasDL", "It appears that there is a distribution list on this message.")>
    Public Sub InTheHtmlStyleNoCancelsToo(check As String, text As String)
        SetSetting(check, "1")
        SetSetting("DisplayStyleWanted", "HTML")
        Dim desk As New Desk("message Inbox | Move | Mia Wong | All Staff; Jane Doe | | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            Assert.True(desk.Engine.ButtonAction(3))
            ' In the HTML style either check shows the same button-only dialog, with its own text
            ' placed in the page.
            Assert.Equal({"ReplyToAllMonitor|No|Yes"}, user.Seen)
        End Using
        Assert.Contains(text, Page())
    End Sub
End Class
