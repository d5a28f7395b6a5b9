''' <summary>Job 3: the warning before a reply to all when the user was blind copied.</summary>
Public Class BccTests
    Inherits ModuleTest

    ''' <summary>
    ''' The text warning as it appears in User.Seen: title, message and the two buttons joined by
    ''' bars. The HTML dialog at the end of this class is recorded in another shape.
    ''' </summary>
    Private Const Warning As String = "Reply To All Monitor|It appears that you were BCC'ed on this message.  Are you sure you want to reply to all recipients?|Yes|No"
    Private Const Blind As String = "message Inbox | Supplier terms | Tom Berg | Ravi Patel | Mia Wong | Jane Doe | jane.doe@contoso.com"

    Public Sub New()
        SetSetting("BCCWarning", "1")
    End Sub

    ''' <summary>Without the received-by address, the received-by name decides.</summary>
    <Theory>
    <InlineData("No", True, "jane.doe@contoso.com")>
    <InlineData("Yes", False, "jane.doe@contoso.com")>
    <InlineData("No", True, "")>
    Public Sub ABlindCopiedUserIsWarnedOnceAndNoCancels(answer As String, cancelled As Boolean, receivedByAddress As String)
        ' The third row empties the last field, so only the name Jane Doe is left to match against
        ' the recipients, and the warning still comes.
        Dim desk As New Desk(Blind.Replace("jane.doe@contoso.com", receivedByAddress))
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User(answer)
            ' The result is whether Outlook's reply to all was cancelled. With Yes it runs, and
            ' the one reply it makes is counted below.
            Assert.Equal(cancelled, desk.Engine.ButtonAction(1))
            Assert.Equal({Warning}, user.Seen)
        End Using
        Assert.Equal(If(cancelled, 0, 1), desk.Displayed().Length)
    End Sub

    <Fact>
    Public Sub TheOpenItemIsCheckedForButtonTwo()
        Dim desk As New Desk(Blind & " | IPM.Note | 102")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        ' Button 2 checks the open item, so the message is both selected and displayed before the
        ' button is pressed.
        desk.Message(1).Display()

        Using user As New User("No")
            Assert.True(desk.Engine.ButtonAction(2))
            Assert.Equal({Warning}, user.Seen)
        End Using
    End Sub

    ''' <summary>True where the warning shows; the reply-to-all confirmation is off.</summary>
    <Theory>
    <InlineData("", "Inbox | S | Tom Berg | Ravi Patel | Mia Wong; Jane Doe", False)>
    <InlineData("", "Inbox | S | Tom Berg | Ravi Patel | Mia Wong", True)>
    <InlineData("AllowedBCCNames=someone; Jane Doe", "Inbox | S | Tom Berg | Ravi Patel | Mia Wong", False)>
    <InlineData("", "Inbox | S | Tom Berg | All Staff | Mia Wong", False)>
    <InlineData("", "Inbox | S | Tom Berg | Everyone | Mia Wong", False)>
    <InlineData("", "Inbox | S | Tom Berg | Partners | Mia Wong", True)>
    <InlineData("ExamineExchangeDLsWanted=False", "Inbox | S | Tom Berg | Partners | Mia Wong", False)>
    <InlineData("", "Inbox | S | Tom Berg | Family | Mia Wong", False)>
    <InlineData("ExaminePrivateDLsWanted=False", "Inbox | S | Tom Berg | Family | Mia Wong", True)>
    <InlineData("", "Sent Items | S | Tom Berg | Ravi Patel | Mia Wong", False)>
    <InlineData("", "Drafts | S | Tom Berg | Ravi Patel | Mia Wong", False)>
    <InlineData("", "Contacts | S | Tom Berg | Ravi Patel | Mia Wong", False)>
    <InlineData("", "Team Mailbox | S | Tom Berg | Ravi Patel | Mia Wong", False)>
    Public Sub TheUserVisibleAllowedOrInAListAmongTheRecipientsIsNotWarned(setting As String, message As String, warns As Boolean)
        SetSetting("Enabled", "0")
        ' A setting is given as name=value and split at each '='. A value therefore cannot hold
        ' '=' itself; AllowedBCCNames takes a semicolon list.
        If setting <> "" Then SetSetting(setting.Split("="c)(0), setting.Split("="c)(1))
        Dim desk As New Desk(
            "list    Partners | partners@contoso.com | /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=PARTNERS | Mia Wong; Tom Berg",
            "list    Everyone | everyone@contoso.com | /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=EVERYONE | Tom Berg; All Staff",
            "private Family | Jane Doe; lena@example.org",
            "message " & message & " | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            ' Read the rows against the second, which warns. Partners holds Mia Wong and Tom Berg,
            ' not the user, and warns unless ExamineExchangeDLsWanted is False. Family holds Jane
            ' Doe and spares her unless ExaminePrivateDLsWanted is False. Everyone spares her like
            ' All Staff although its other member, Tom Berg, does not, so the sparing comes
            ' through the nested All Staff. No folder but Inbox warns.
            Assert.Equal(warns, desk.Engine.ButtonAction(1))
            Assert.Equal(If(warns, 1, 0), user.Seen.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AListHoldingTheUserUnderHerReceivedByAddressSparesTheWarning()
        SetSetting("Enabled", "0")
        Dim desk As New Desk("private Home | Ravi Patel; jane@example.org",
                             "message Inbox | S | Tom Berg | Home | Mia Wong | Jane at home | jane@example.org")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            Assert.False(desk.Engine.ButtonAction(1))
            Assert.Empty(user.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub TheHtmlWarningFlashesAndListsEveryRecipientWhenWantedAndNoCancels()
        SetSetting("DisplayStyleWanted", "HTML")
        SetSetting("FlashWindowBCC", "True")
        SetSetting("DisplayOnlyExternalRecipientsWanted", "False")
        Dim desk As New Desk(Blind)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        Dim flashing As Boolean

        ' Inspect reads the dialog's non-public Timer1 property through reflection while the
        ' dialog is shown. An enabled timer is taken as the window flashing.
        Using user As New User("No") With {.Inspect = Sub(dialog) flashing = CType(dialog.GetType().GetProperty("Timer1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog), Timer).Enabled}
            Assert.True(desk.Engine.ButtonAction(1))
            Assert.Equal({"ReplyToAllMonitor|No|Yes"}, user.Seen)
        End Using
        Assert.True(flashing)
        ' With DisplayOnlyExternalRecipientsWanted off, the page names the fourth- and fifth-field
        ' people, then Tom Berg from the third field, separated by BR tags.
        Assert.Contains(">Ravi Patel<BR />Mia Wong<BR />Tom Berg<", Page())
    End Sub
End Class
