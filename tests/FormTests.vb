''' <summary>Job 14: the module's other dialogs, tried directly (two of them are shown only for licensed
''' customers, one has no caller).</summary>
Public Class FormTests
    Inherits ModuleTest

    ''' <summary>
    ''' Creates the named form by reflection from the module's assembly (nonPublic lets a non-public
    ''' constructor be used) and calls Ask late-bound. It returns the answer together with the one
    ''' dialog the User recorded. Recipients, when given, are set on ExternalRecipientsList before
    ''' asking.
    ''' </summary>
    Private Shared Function Ask(formName As String, answer As String, Optional recipients As Object = Nothing) As (Result As MsgBoxResult, Seen As String)
        Dim form As Object = Activator.CreateInstance(GetType(CReplyToAllMonitor).Assembly.GetType("ReplyToAllMonitor." & formName), nonPublic:=True)
        Assert.NotNull(form.Icon)
        If recipients IsNot Nothing Then form.ExternalRecipientsList = recipients
        Using user As New User(answer)
            Dim result As MsgBoxResult = form.Ask("Reply to everyone?", MsgBoxStyle.YesNoCancel, "Reply To All Monitor")
            ' Exactly one dialog must open per Ask; on failure the message lists every dialog
            ' seen, separated by " ## ".
            Assert.True(user.Seen.Count = 1, String.Join(" ## ", user.Seen))
            Return (result, user.Seen.Single())
        End Using
    End Function

    <Theory>
    <InlineData("frmSimpleYesNoPrompt")>
    <InlineData("frmYesNoPrompt")>
    <InlineData("frmWarningYesNoPrompt")>
    Public Sub EachDialogAnswersYesOnlyForYes(formName As String)
        Assert.Equal(MsgBoxResult.Yes, Ask(formName, "Yes").Result)
        Assert.Equal(MsgBoxResult.No, Ask(formName, "No").Result)
        ' A Nothing answer makes User close the dialog without clicking a button, and that must
        ' come back as No even though the style also offers Cancel.
        Assert.Equal(MsgBoxResult.No, Ask(formName, Nothing).Result)
    End Sub

    <Theory>
    <InlineData("frmSimpleYesNoPrompt")>
    <InlineData("frmYesNoPrompt")>
    Public Sub AnEmptyRecipientListIsNotShownAndTheDialogStillAsks(formName As String)
        Dim asked = Ask(formName, "Yes", New ObjectModel.Collection(Of String))
        Assert.Equal(MsgBoxResult.Yes, asked.Result)
        ' An empty list must leave the dialog's visible texts exactly as when no list is set at
        ' all.
        Assert.Equal(Ask(formName, "Yes").Seen, asked.Seen)
    End Sub

    <Fact>
    Public Sub TheYesNoPromptListsThreeRecipientsAndOthers()
        Dim recipients As New ObjectModel.Collection(Of String) From {"a@example.org", "b@example.org", "c@example.org", "d@example.org"}
        Dim seen = Ask("frmYesNoPrompt", "No", recipients).Seen
        ' With four recipients, only the first three are listed, one per line, followed by "and
        ' others...".
        Assert.Contains("a@example.org" & vbCrLf & "b@example.org" & vbCrLf & "c@example.org" & vbCrLf & "and others...", seen)
        Assert.DoesNotContain("d@example.org", seen)
    End Sub
End Class
