''' <summary>Jobs 2, 10 and 11: the reply-to-all confirmation from the engine's buttons, menus and messages.</summary>
Public Class ConfirmationTests
    Inherits ModuleTest

    ''' <summary>
    ''' Three names fill the fourth and fifth fields, Jane Doe being the received-by user. ToOne has
    ''' her alone, with an empty fifth field.
    ''' </summary>
    Private Const ToThree As String = "message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | Tom Berg | Jane Doe | jane.doe@contoso.com"
    Private Const ToOne As String = "message Inbox | Lunch | Ravi Patel | Jane Doe | | Jane Doe | jane.doe@contoso.com"

    <Fact>
    Public Sub ButtonOneAsksAboutTheLastSelectedItemAndNoCancelsOutlooksReplyAll()
        Dim desk As New Desk(ToOne, ToThree)
        ' ToOne is selected first and ToThree last, so the single prompt is about ToThree.
        desk.Outlook.ActiveExplorer().Select(desk.Message(1), desk.Message(2))

        Using user As New User("No")
            ' True means Outlook's reply to all was cancelled, so nothing is displayed.
            Assert.True(desk.Engine.ButtonAction(1))
            Assert.Equal({Prompt}, user.Seen)
        End Using
        Assert.Empty(desk.Displayed())
    End Sub

    <Fact>
    Public Sub ButtonTwoAsksAboutTheOpenItemAndYesLetsOutlooksReplyAllGo()
        Dim desk As New Desk(ToThree & " | IPM.Note | 102")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        desk.Message(1).Display()

        Using user As New User("Yes")
            ' False lets Outlook's reply to all go on: Displayed shows the open Budget followed by
            ' its reply.
            Assert.False(desk.Engine.ButtonAction(2))
            Assert.Equal({Prompt}, user.Seen)
        End Using
        Assert.Equal({"Budget", "RE: Budget"}, desk.Displayed())
    End Sub

    <Fact>
    Public Sub MenuOneActsAsButtonOneAndTheOtherMembersAnswerZero()
        Dim desk As New Desk(ToThree)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            Assert.True(desk.Engine.ButtonAction(1, fromMenu:=True))
            Assert.Equal({Prompt}, user.Seen)
        End Using
        Dim [module] = desk.Engine.Module, explorer = desk.Outlook.ActiveExplorer()
        ' The explorer close, activate and deactivate entries, and the hotkey entry with an empty
        ' keystroke, each return 0 here.
        Assert.Equal({0, 0, 0, 0}, {[module].YSExplorerClose(explorer), [module].YSExplorerActivate(explorer), [module].YSExplorerDeactivate(explorer), [module].YSHotkeyAction(New HookLibrary.KeyStroke())})
    End Sub

    <Fact>
    Public Sub BelowTheThresholdNothingAsks()
        ' ToThree asks under the default threshold in the other tests, but at 4 the reply is made
        ' without a prompt.
        SetSetting("RecipientsThreshold", "4")
        Dim desk As New Desk(ToThree)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User()
            Assert.False(desk.Engine.ButtonAction(1))
            Assert.Empty(user.Seen)
        End Using
        Assert.Equal({"RE: Budget"}, desk.Displayed())
    End Sub

    <Theory>
    <InlineData("", MessageBoxDefaultButton.Button2)>
    <InlineData("0", MessageBoxDefaultButton.Button1)>
    Public Sub DisplayButtonsDefaultChoosesTheDefaultButton(setting As String, expected As MessageBoxDefaultButton)
        If setting <> "" Then SetSetting("DisplayButtonsDefault", setting)
        Dim desk As New Desk(ToThree)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        Dim defaultButton As MessageBoxDefaultButton

        ' Inspect reads the dialog's non-public msgbox_default field by reflection. With the
        ' setting unset it holds Button2; with 0 it holds Button1.
        Using user As New User("No") With {.Inspect = Sub(dialog) defaultButton = CType(dialog.GetType().GetField("msgbox_default", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog), MessageBoxDefaultButton)}
            desk.Engine.ButtonAction(1)
        End Using
        Assert.Equal(expected, defaultButton)
    End Sub

    ''' <summary>Outside domains, with the HTML prompt to see the addresses collected: "" where nothing asks.</summary>
    <Theory>
    <InlineData("", "message Inbox | S | Ravi Patel | Jane Doe; Mia Wong | | Jane Doe | jane.doe@contoso.com", "")>
    <InlineData("", "message Inbox | S | Ravi Patel | Jane Doe; Tom Berg | | Jane Doe | jane.doe@contoso.com", "tom@fabrikam.com")>
    <InlineData("", "message Inbox | S | Tom Berg | Jane Doe; Mia Wong | | Jane Doe | jane.doe@contoso.com", "tom@fabrikam.com")>
    <InlineData("", "message Inbox | S | Ravi Patel | Jane Doe; Partners | | Jane Doe | jane.doe@contoso.com", "tom@fabrikam.com")>
    <InlineData("ExamineExchangeDLsWanted=False", "message Inbox | S | Ravi Patel | Jane Doe; Partners | | Jane Doe | jane.doe@contoso.com", "")>
    <InlineData("", "message Inbox | S | Ravi Patel | Jane Doe; Book Club | | Jane Doe | jane.doe@contoso.com", "tom@fabrikam.com<BR />lena@example.org")>
    <InlineData("ExaminePrivateDLsWanted=False", "message Inbox | S | Ravi Patel | Jane Doe; Book Club | | Jane Doe | jane.doe@contoso.com", "")>
    <InlineData("MaxNumberOfRecipients=1", "message Inbox | S | Ravi Patel | Jane Doe; Tom Berg | | Jane Doe | jane.doe@contoso.com", "")>
    <InlineData("MaxNumberOfDLRecipients=1", "message Inbox | S | Ravi Patel | Jane Doe; Partners | | Jane Doe | jane.doe@contoso.com", "")>
    Public Sub OutsideDomainsAskOnlyForAnAddressOutsideTheListedDomains(settings As String, message As String, listed As String)
        ' The HTML style is needed so that Page() shows the collected addresses. Only contoso.com
        ' and contoso.org count as inside.
        SetSetting("DisplayStyleWanted", "HTML")
        SetSetting("OutsideDomainsWanted", "1")
        SetSetting("OutsideDomains", "contoso.com; contoso.org")
        SetSetting("MessageOD", "Outside!")
        If settings <> "" Then SetSetting(settings.Split("="c)(0), settings.Split("="c)(1))
        Dim desk As New Desk("list Partners | partners@contoso.com | /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=PARTNERS | Mia Wong; Tom Berg", message)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            Assert.Equal(listed <> "", desk.Engine.ButtonAction(1))
            Assert.Equal(If(listed = "", 0, 1), user.Seen.Count)
        End Using
        ' The collected addresses are joined by BR tags and framed by the closing and opening
        ' angle brackets of the surrounding markup.
        If listed <> "" Then Assert.Contains(">" & listed & "<", Page())
    End Sub

    ''' <summary>The list settings (joined by "&amp;"): True where the confirmation asks.</summary>
    <Theory>
    <InlineData("", "All Staff", False)>
    <InlineData("CheckForAnyDL=True", "All Staff", True)>
    <InlineData("TotalRecipientCountWanted=True", "All Staff", True)>
    <InlineData("RecipientsThreshold=1&DLName=Sales", "All Staff", False)>
    <InlineData("RecipientsThreshold=1&DLName=all staff", "All Staff", True)>
    <InlineData("RecipientsThreshold=1&ExcludeDLNames=Sales; All Staff", "All Staff", False)>
    <InlineData("PromptOnlyForDLsWanted=True", "Jane Doe; Mia Wong", False)>
    <InlineData("PromptOnlyForDLsWanted=True", "Jane Doe; All Staff", True)>
    <InlineData("TotalRecipientCountWanted=True&LookForMyselfInRecipientsWanted=True", "Mia Wong", True)>
    <InlineData("TotalRecipientCountWanted=True&LookForMyselfInRecipientsWanted=True", "Jane Doe", False)>
    Public Sub TheListSettingsDecideWhetherToAsk(settings As String, recipients As String, asks As Boolean)
        ' Pairs are split at '&' and each pair at '=', with empty entries dropped, so the empty
        ' row sets nothing and runs on the defaults.
        For Each pair In settings.Split({"&"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) s.Split("="c))
            SetSetting(pair(0), pair(1))
        Next
        ' The recipients fill the fourth field, and the fifth is left empty.
        Dim desk As New Desk("message Inbox | S | Ravi Patel | " & recipients & " | | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            ' In the rows, All Staff alone asks only under CheckForAnyDL,
            ' TotalRecipientCountWanted or a matching DLName. DLName matches "all staff" to All
            ' Staff regardless of case, and ExcludeDLNames overrides a threshold of 1. With the
            ' self search on, Jane Doe alone does not ask while Mia Wong alone does.
            Assert.Equal(asks, desk.Engine.ButtonAction(1))
            Assert.Equal(asks, user.Seen.Count = 1)
        End Using
    End Sub

    <Fact>
    Public Sub TheEnginesReplyToAllMessageIsAnsweredAllowOrDeny()
        Dim desk As New Desk(ToThree)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No", "Yes")
            ' Answers are used in order: the No gives Deny and the Yes gives Allow. A message
            ' without the ReplyToAllOccurring prefix gets "noerror".
            Assert.Equal("Deny", desk.Engine.SendMessage("ReplyToAllOccurring: " & desk.Message(1).EntryID))
            Assert.Equal("Allow", desk.Engine.SendMessage("ReplyToAllOccurring: " & desk.Message(1).EntryID))
            Assert.Equal({Prompt, Prompt}, user.Seen)
        End Using
        Assert.Equal("noerror", desk.Engine.SendMessage("Hello"))
    End Sub

    <Fact>
    Public Sub AnUnknownEntryIdEndsInTheErrorBoxAndAllow()
        Dim desk As New Desk(ToThree)

        Using user As New User("OK")
            ' An id that no item has brings up the error box. It is answered OK, and the reply to
            ' all is still allowed.
            Assert.Equal("Allow", desk.Engine.SendMessage("ReplyToAllOccurring: 0000DEAD"))
            Assert.StartsWith("ReplyToAllMonitor.SendMesssage|Error occurred.  Reason: ", user.Seen.Single())
        End Using
    End Sub
End Class
