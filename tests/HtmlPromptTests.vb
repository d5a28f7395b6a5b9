Imports System.IO

''' <summary>Job 9: the HTML prompt.</summary>
Public Class HtmlPromptTests
    Inherits ModuleTest

    ''' <summary>
    ''' The To line mixes inside and outside recipients, one address holding angle brackets to test
    ''' HTML escaping, and the CC adds the partner from People and one more outside address.
    ''' </summary>
    Private Const Budget As String = "message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong; ann@example.org; <cy>@example.org | Tom Berg; bo@example.org | Jane Doe | jane.doe@contoso.com"

    ''' <summary>A set MessageOD replaces the confirmation message.</summary>
    <Theory>
    <InlineData("Some recipients are outside Contoso.", "Some recipients are outside Contoso.")>
    <InlineData("", "Are you sure you want to reply to all?")>
    Public Sub OutsideRecipientsAreListedInTheHtmlPromptAndNoCancels(messageOD As String, message As String)
        SetSetting("DisplayStyleWanted", "HTML")
        SetSetting("OutsideDomainsWanted", "1")
        SetSetting("OutsideDomains", "contoso.com")
        If messageOD <> "" Then SetSetting("MessageOD", messageOD)
        Dim desk As New Desk(Budget)
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("No")
            ' True means the module cancelled the reply to all, which is what the No answer asks
            ' for.
            Assert.True(desk.Engine.ButtonAction(1))
            ' In the HTML style the dialog's only visible texts are its caption and buttons, with
            ' No before Yes in control order; the message itself lives in the page.
            Assert.Equal({"ReplyToAllMonitor|No|Yes"}, user.Seen)
        End Using
        ' Page reads the file the prompt wrote before it was shown, so it still holds this
        ' prompt's content after the dialog closed.
        Dim html = Page()
        Assert.Contains("Reply To All?", html)
        Assert.Contains(message, html)
        Assert.DoesNotContain("%ConfirmationMessage%", html)
        ' Outside recipients come in To-then-CC order with the brackets escaped; after three
        ' entries "and others..." follows, which is why the fourth outside address is absent.
        Assert.Contains(">ann@example.org<BR />&lt;cy&gt;@example.org<BR />tom@fabrikam.com<BR />and others...<", html)
        Assert.DoesNotContain("bo@example.org", html)
        ' Slashes are turned into the platform separator so the check holds whichever separator
        ' the page uses.
        Assert.Contains(Path.Combine("Images", "Image-Warning.png"), html.Replace("\", "/").Replace("/", Path.DirectorySeparatorChar))
    End Sub

    <Fact>
    Public Sub WithAllRecipientsWantedTheHtmlPromptListsEveryoneButTheUserAndYesLetsTheReplyGo()
        SetSetting("DisplayStyleWanted", "HTML")
        ' With only-external turned off, every recipient but the user is listed: the other To
        ' recipient, the CC, then the sender.
        SetSetting("DisplayOnlyExternalRecipientsWanted", "False")
        Dim desk As New Desk("message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | Tom Berg | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("Yes")
            ' False lets the engine carry on with its own reply to all, which then opens as "RE:
            ' Budget".
            Assert.False(desk.Engine.ButtonAction(1))
            Assert.Equal({"ReplyToAllMonitor|No|Yes"}, user.Seen)
        End Using
        Assert.Contains("Are you sure you want to reply to all?", Page())
        Assert.Contains(">Mia Wong<BR />Tom Berg<BR />Ravi Patel<", Page())
        Assert.Equal({"RE: Budget"}, desk.Displayed())
    End Sub

    <Fact>
    Public Sub AnOkOnlyBccWarningOffersOkAndContinueAndOkCancels()
        SetSetting("DisplayStyleWanted", "HTML")
        SetSetting("BCCWarning", "1")
        ' The user appears in neither To nor CC, so the BCC warning applies; with the user not
        ' allowed to decide, the buttons read Continue and Ok, and Ok cancels.
        SetSetting("BCCAllowUserToDecide", "False")
        Dim desk As New Desk("message Inbox | Supplier terms | Tom Berg | Ravi Patel | Mia Wong | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("Ok")
            Assert.True(desk.Engine.ButtonAction(1))
            Assert.Equal({"ReplyToAllMonitor|Continue|Ok"}, user.Seen)
        End Using
        Assert.Contains("You were blind copied on this email.", Page())
    End Sub

    <Fact>
    Public Sub TheHtmlPromptTakesItsCaptionBorderAndButtonStyleFromTheSettings()
        SetSetting("DisplayStyleWanted", "HTML")
        SetSetting("WindowCaption", "Careful")
        SetSetting("FormBorderStyleWanted", CStr(FormBorderStyle.FixedDialog))
        SetSetting("ButtonFlatStyleWanted", "True")
        Dim desk As New Desk("message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | Tom Berg | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        Dim border As FormBorderStyle, yesStyle As FlatStyle

        ' Inspect runs on the dialog's thread before the answer is clicked, so the border and
        ' button style are read while the form is still open.
        Using user As New User("No") With {.Inspect = Sub(dialog)
                                                          border = dialog.FormBorderStyle
                                                          ' The button's Text keeps its mnemonic ampersand,
                                                          ' hence "&Yes".
                                                          yesStyle = dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = "&Yes").FlatStyle
                                                      End Sub}
            Assert.True(desk.Engine.ButtonAction(1))
            Assert.Equal({"Careful|No|Yes"}, user.Seen)
        End Using
        Assert.Equal(FormBorderStyle.FixedDialog, border)
        Assert.Equal(FlatStyle.Flat, yesStyle)
    End Sub
End Class
