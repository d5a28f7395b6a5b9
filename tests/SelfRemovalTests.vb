Imports OutlookStandIn

''' <summary>Job 4: the module makes the reply to all itself, without the user.</summary>
Public Class SelfRemovalTests
    Inherits ModuleTest

    Public Sub New()
        ' Runs after ModuleTest's constructor has reset the settings, so every test here starts
        ' with self-removal on.
        SetSetting("SelfRemovalEnabled", "1")
    End Sub

    Private Shared Function Recipients(item As OutlookItem) As String
        ' Recipients are indexed from 1, as in the Outlook object model, so the range runs 1 to
        ' Count.
        Return String.Join("; ", Enumerable.Range(1, item.Recipients.Count).Select(Function(i) item.Recipients(i).Name))
    End Function

    <Fact>
    Public Sub AfterTheConfirmationTheReplyToAllIsMadeWithoutTheUser()
        Dim desk As New Desk("message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | Tom Berg | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))

        Using user As New User("Yes")
            Assert.True(desk.Engine.ButtonAction(1))
            ' The prompt still comes first; only after Yes does the module build the reply itself.
            Assert.Equal({Prompt}, user.Seen)
        End Using
        Dim reply = CType(desk.Outlook.ActiveInspector.CurrentItem, OutlookItem)
        Assert.Equal({"RE: Budget"}, desk.Displayed())
        ' The user is dropped; the sender comes first, then the remaining To recipient, then the
        ' CC.
        Assert.Equal("Ravi Patel; Mia Wong; Tom Berg", Recipients(reply))
    End Sub

    <Fact>
    Public Sub EachSelectedMessageGetsTheModulesReplyToAllWithoutTheUser()
        ' Enabled set to 0 turns the prompt off, so no User is needed, yet self-removal still
        ' runs.
        SetSetting("Enabled", "0")
        Dim desk As New Desk("message Inbox | Budget | Ravi Patel | Jane Doe; Mia Wong | | Jane Doe | jane.doe@contoso.com",
                             "message Inbox | Offsite | Mia Wong | Jane Doe; Tom Berg | | Jane Doe | jane.doe@contoso.com")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1), desk.Message(2))

        Assert.True(desk.Engine.ButtonAction(1))
        ' One reply per selected message, opened in selection order.
        Assert.Equal({"RE: Budget", "RE: Offsite"}, desk.Displayed())
        Assert.Equal({"Ravi Patel; Mia Wong", "Mia Wong; Tom Berg"}, desk.Outlook.Inspectors.Select(Function(inspector) Recipients(CType(inspector.CurrentItem, OutlookItem))))
    End Sub

    <Fact>
    Public Sub EveryAddressOfTheUserGoesAndTheOthersStay()
        SetSetting("Enabled", "0")
        ' Two more people share the user's address, one of them with its own Exchange address, and
        ' the CC holds the address of the user's second account; every one of these must be
        ' removed.
        Dim desk As New Desk(
            "person  J. Doe | jane.doe@contoso.com",
            "person  JD | jane.doe@contoso.com | /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=JD",
            "message Inbox | Budget | Ravi Patel | J. Doe; Mia Wong; JD | jane@example.org; Tom Berg | Jane Doe | jane.doe@contoso.com | IPM.Note | 102")
        desk.Outlook.ActiveExplorer().Select(desk.Message(1))
        desk.Message(1).Display()

        ' Button 2 acts on the message open in an inspector; afterwards only the true other
        ' recipients remain.
        Assert.True(desk.Engine.ButtonAction(2))
        Assert.Equal("Ravi Patel; Mia Wong; Tom Berg", Recipients(CType(desk.Outlook.ActiveInspector.CurrentItem, OutlookItem)))
    End Sub
End Class
