''' <summary>
''' Shared constants and one logging helper for the reply-to-all monitor. It holds the settings
''' section name, the string key of each setting, default HTML templates for the prompt titles and
''' bodies, and integer codes that tell the prompt kinds apart. None of these members reads settings
''' or shows a form; other code pairs these keys and templates with its own logic. WriteToLog is the
''' only procedure, and it sends one message to the shared log under this module's friendly name.
''' </summary>
Module GlobalShared

    ' prefs, levels, sections

    Public Const m_section As String = "ReplyToAllMonitor"
    ''' <summary>
    ''' Same text as m_section, with no spaces. The timer module and frmYesNoPrompt each declare a
    ''' private friendly name "Reply To All Monitor", and inside those files the private constant is
    ''' the one used.
    ''' </summary>
    Public Const m_friendlyName As String = "ReplyToAllMonitor"
    ''' <summary>
    ''' The stored key string often differs from the constant's name (here "Enabled", elsewhere
    ''' "MessageOD" or "BCCWarning"), so trace a setting by its value. Changing a value would stop
    ''' it matching anything already saved under the old key.
    ''' </summary>
    Public Const m_prefEnableReplyToAll As String = "Enabled"
    Public Const m_prefMessageReplyToAll As String = "Message"

    Public Const m_prefEnableOutsideDomains As String = "OutsideDomainsWanted"
    Public Const m_prefOutsideDomainsList As String = "OutsideDomains"
    Public Const m_prefMessageOutsideDomains As String = "MessageOD"

    Public Const m_prefEnableBCC As String = "BCCWarning"
    Public Const m_prefMessageBCC As String = "BCCWarningPrompt"
    Public Const m_prefBCCAllowUserToDecide As String = "BCCAllowUserToDecide"

    Public Const m_prefEnableMultipleRecipients As String = "MultipleRecipients"
    Public Const m_prefEnableRecipientsHasDL As String = "RecipientsHasDL"
    Public Const m_prefMessageMultipleRecipients As String = "MultipleRecipientsPrompt"
    Public Const m_prefMessageRecipientsHasDL As String = "RecipientsHasDLPrompt"
    ''' <summary>
    ''' This threshold key is separate from m_prefMaxNumberOfRecipients and
    ''' m_prefMaxNumberOfDLRecipients further down, so the three must not be confused.
    ''' </summary>
    Public Const m_prefRecipientsThreshold As String = "RecipientsThreshold"
    Public Const m_prefMessageDistributionLists As String = "MessageDL"
    Public Const m_prefSkipDLCheckIfOffline As String = "SkipDLCheckIfOffline"

    Public Const m_prefDisplayStyleWanted As String = "DisplayStyleWanted"
    Public Const m_prefDisplayPromptTitle As String = "DisplayPromptTitle"
    Public Const m_prefDisplayPromptHTMLText As String = "DisplayPromptHTMLText"
    Public Const m_prefDisplayButtons As String = "DisplayButtons"
    Public Const m_prefDisplayButtonsDefault As String = "DisplayButtonsDefault"

    Public Const m_prefDisplayPromptOutsideDomainsTitle As String = "DisplayPromptOutsideDomainsTitle"
    Public Const m_prefDisplayPromptOutsideDomainsHTMLText As String = "DisplayPromptOutsideDomainsHTMLText"

    Public Const m_prefDisplayPromptBCCTitle As String = "DisplayPromptBCCTitle"
    Public Const m_prefDisplayPromptBCCHTMLText As String = "DisplayPromptBCCHTMLText"
    Public Const m_prefFlashWindowBCC As String = "FlashWindowBCC"
    Public Const m_prefDisplayButtonsBCC As String = "DisplayButtonsBCC"
    Public Const m_prefDisplayButtonsBCCDefault As String = "DisplayButtonsBCCDefault"

    Public Const m_prefDisplayPromptMultipleRecipientsTitle As String = "DisplayPromptMultipleRecipientsTitle"
    Public Const m_prefDisplayPromptRecipientsHasDLTitle As String = "DisplayPromptRecipientsHasDLTitle"
    Public Const m_prefDisplayPromptMultipleRecipientsHTMLText As String = "DisplayPromptMultipleRecipientsHTMLText"
    Public Const m_prefDisplayPromptRecipientsHasDLHTMLText As String = "DisplayPromptRecipientsHasDLHTMLText"
    Public Const m_prefDisplayOnlyExternalRecipientsWanted As String = "DisplayOnlyExternalRecipientsWanted"
    Public Const m_prefImageFileLocation As String = "ImageFileLocation"
    Public Const m_prefEditorContentsLocation As String = "EditorContentsLocation"
    Public Const m_prefDefaultContentsFileLocation As String = "DefaultContentsFileLocation"
    Public Const m_prefMaxAddressesToShow As String = "MaxAddressesToShow"
    Public Const m_prefSelfRemovalNames As String = "SelfRemovalNames"
    Public Const m_prefWindowCaption As String = "WindowCaption"
    Public Const m_prefFormBorderStyleWanted As String = "FormBorderStyleWanted"
    Public Const m_prefAllowResizing As String = "AllowResizing"
    Public Const m_prefMaxNumberOfDLRecipients As String = "MaxNumberOfDLRecipients"
    Public Const m_prefMaxNumberOfRecipients As String = "MaxNumberOfRecipients"
    Public Const m_prefTotalRecipientCountWanted As String = "TotalRecipientCountWanted"
    Public Const m_prefRecipientsToDisplay As String = "RecipientsToDisplay"
    Public Const m_prefDisallowedSubjects As String = "DisallowedSubjects"
    Public Const m_prefFormsList As String = "FormsList"
    Public Const m_prefExaminePrivateDLsWanted As String = "ExaminePrivateDLsWanted"
    Public Const m_prefExamineExchangeDLsWanted As String = "ExamineExchangeDLsWanted"
    Public Const m_prefAllowedBCCNames As String = "AllowedBCCNames"
    Public Const m_prefButtonRandomPlacementsWanted As String = "ButtonRandomPlacementsWanted"
    Public Const m_prefButtonFlatStyleWanted As String = "ButtonFlatStyleWanted"
    Public Const m_prefButtonFlatStyle As String = "ButtonFlatStyle"
    Public Const m_prefButtonBackColor As String = "ButtonBackColor"
    Public Const m_prefButtonForeColor As String = "ButtonForeColor"
    Public Const m_prefIconCustomizationWanted As String = "IconCustomizationWanted"

    ''' <summary>
    ''' Chr(34) puts the double quotes of the style attribute into the string, and a Const allows it
    ''' because Chr with a constant argument is a constant expression. The two trailing line breaks
    ''' set the title apart from the body text.
    ''' </summary>
    Public Const m_defaultPromptTitle As String = "<p style=" & Chr(34) & "color:RGB(194,0,0);" & "font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;" & Chr(34) & ">Reply To All?</span><br><br>"
    ''' <summary>
    ''' The %ConfirmationMessage% token is stored literally, so the sentence shown comes from
    ''' whatever replaces that token where the template is used. The text is black, with a single
    ''' trailing break.
    ''' </summary>
    Public Const m_defaultPromptHTMLText As String = "<span style=" & Chr(34) & "color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;" & Chr(34) & ">%ConfirmationMessage%</span><br>"

    Public Const m_defaultBCCPromptTitle As String = "<p style=" & Chr(34) & "color:RGB(194,0,0);" & "font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;" & Chr(34) & ">BCC Warning</span><br><br>"
    ''' <summary>
    ''' Unlike the other body defaults, this one carries a full sentence instead of a
    ''' %ConfirmationMessage% token.
    ''' </summary>
    Public Const m_defaultBCCPromptHTMLText As String = "<span style=" & Chr(34) & "color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;" & Chr(34) & ">You were blind copied on this email. Are you sure you want to reply to everyone?</span><br>"

    ''' <summary>
    ''' Same text as m_defaultPromptTitle, but a separate constant, so editing one leaves the other
    ''' unchanged.
    ''' </summary>
    Public Const m_defaultMultipleRecipientsPromptTitle As String = "<p style=" & Chr(34) & "color:RGB(194,0,0);" & "font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;" & Chr(34) & ">Reply To All?</span><br><br>"
    Public Const m_defaultRecipientsHasDLPromptTitle As String = "<p style=" & Chr(34) & "color:RGB(194,0,0);" & "font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;" & Chr(34) & ">Reply Has Distribution List</span><br><br>"

    Public Const m_defaultMultipleRecipientsPromptHTMLText As String = "<span style=" & Chr(34) & "color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;" & Chr(34) & ">%ConfirmationMessage%</span><br>"
    ''' <summary>
    ''' The word order in this name differs from m_defaultRecipientsHasDLPromptTitle (PromptHasDL
    ''' versus HasDLPrompt), so use it exactly as spelled.
    ''' </summary>
    Public Const m_defaultRecipientsPromptHasDLHTMLText As String = "<span style=" & Chr(34) & "color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;" & Chr(34) & ">%ConfirmationMessage%</span><br>"

    ''' <summary>
    ''' The address-list template uses smaller, normal-weight text, with the
    ''' %EmailAddressesOnePerLine% token standing in for the recipients.
    ''' </summary>
    Public Const m_defaultRecipientsToDisplay As String = "<span style=" & Chr(34) & "color:Black;font-size:10.00pt;font-family:Calibri;font-weight:normal;text-align:left;" & Chr(34) & ">%EmailAddressesOnePerLine%</span>"

    ' which form
    Public Const m_whichFormReplyToAllMonitor As Integer = 1
    ''' <summary>
    ''' Codes 1 to 5 are all distinct, and nothing in this module branches on them, so comparisons
    ''' elsewhere rely only on each value staying unique.
    ''' </summary>
    Public Const m_whichFormReplyToAllOD As Integer = 2
    Public Const m_whichFormReplyToAllBCC As Integer = 3
    Public Const m_whichFormReplyToAllDL As Integer = 4
    Public Const m_whichFormReplyToAllDoesNotAcceptEmail As Integer = 5


    ''' <summary>
    ''' Creates a new CLog for every call and passes m_friendlyName as the section, with False as
    ''' the last argument. ByRef accepts literals, because Visual Basic copies them to temporaries,
    ''' and this routine never assigns either parameter.
    ''' </summary>
    Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        Dim goCLog As New ElnetoShared.CLog
        Call goCLog.SaveMessage(m_friendlyName, functionName, msg, False)
        goCLog = Nothing
    End Sub

End Module
