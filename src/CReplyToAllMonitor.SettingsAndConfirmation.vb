' Sets up the reply-to-all monitor's stored settings and decides, for each reply, whether to ask
' the user to confirm it. InitializeFromMSI copies values seeded under a registry key into the
' per-user application settings one time. CustomizeAppDataAndLogFilePath moves the data and log
' folder. PrepareEditorContentsLocationForCitrix records where the HTML prompt contents file
' lives. CheckForReplyToAllConfirmation reads those settings under the application title and
' m_section on every call, then picks a prompt style from DisplayStyleWanted and the User value.
' It also sets and clears the class fields m_alreadyAskedUser and m_listOfExternalRecipients.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Timers
Imports ElnetoShared.CYSUtil
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class CReplyToAllMonitor
    Implements ElnetoInterfaceEngine.IModuleAPI

    ''' <summary>
    ''' Copies each seeded value from the CurrentUser registry key into the VB application settings
    ''' under the application title and m_section. Returns True when it reaches the end, and False
    ''' after showing an error box.
    ''' </summary>
    Private Function InitializeFromMSI() As Boolean
        On Error GoTo errorhandler

        ' The error handler below never assigns a result, so this False is what callers get when
        ' any step raises.
        InitializeFromMSI = False

        Dim Registry As New ElnetoShared.CRegistry

        Dim lResult As Integer
        lResult = Registry.OpenKey("Software\Elneto Software\InitialRTAMSettings", RegistryHive.CurrentUser, RegistryKeyPermissionCheck.ReadWriteSubTree)

        ' The Initialize value acts as a one-shot flag. Any value other than "0" starts the copy,
        ' and a missing value defaults to 0, which skips it.
        Dim setting As String = Registry.GetString("Initialize", 0)

        Dim wantedString As String
        Dim wantedMessage As String
        Dim wantedSetting As String

        If setting <> "0" Then
            ' The flag is cleared before any value is copied, so a later call returns True without
            ' copying again.
            Registry.PutString("Initialize", 0)

            ' Each following pair reads one seeded value, falling back to the given default, and
            ' writes it with SaveSetting. CheckForReplyToAllConfirmation later reads these same
            ' names with GetSetting, such as Enabled, Message and OutsideDomainsWanted.
            wantedString = Registry.GetString("Enabled", 1)
            SaveSetting(YSUtil_GetAppTitle, m_section, "Enabled", wantedString)

            wantedMessage = Registry.GetString("Message", "Are you sure you want to reply to everyone?")
            SaveSetting(YSUtil_GetAppTitle, m_section, "Message", wantedMessage)

            wantedString = Registry.GetString("OutsideDomainsWanted", 0)
            SaveSetting(YSUtil_GetAppTitle, m_section, "OutsideDomainsWanted", wantedString)

            wantedSetting = Registry.GetString("OutsideDomains", "")
            SaveSetting(YSUtil_GetAppTitle, m_section, "OutsideDomains", wantedSetting)

            wantedString = Registry.GetString("SelfRemovalEnabled", 0)
            SaveSetting(YSUtil_GetAppTitle, m_section, "SelfRemovalEnabled", wantedString)

            wantedString = Registry.GetString("BCCWarning", 0)
            SaveSetting(YSUtil_GetAppTitle, m_section, "BCCWarning", wantedString)

            wantedMessage = Registry.GetString("BCCWarningPrompt", "You were BCC'd on this message.  Are you sure you want to reply to all recipients?")
            SaveSetting(YSUtil_GetAppTitle, m_section, "BCCWarningPrompt", wantedMessage)

            wantedString = Registry.GetString("MultipleRecipients", 0)
            SaveSetting(YSUtil_GetAppTitle, m_section, "MultipleRecipients", wantedString)

            wantedMessage = Registry.GetString("MultipleRecipientsPrompt", "It appears that there are multiple recipients on this message.  Are you sure you want to reply to just the sender?")
            SaveSetting(YSUtil_GetAppTitle, m_section, "MultipleRecipientsPrompt", wantedMessage)
        End If

        Registry.CloseKey()

        Registry = Nothing

        Return True

        errorhandler:
        ' Reached only through On Error; the function then ends with the False set at the start.
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.IntializeFromMSI")
    End Function

    ''' <summary>
    ''' Copies the settings an installer left under InitialRTAMSettings, once.
    ''' </summary>
    Private Sub EnsureSettings()
        InitializeFromMSI()
    End Sub

    ''' <summary>
    ''' Points the application data folder and log file path at newFolderLocation, carries the
    ''' existing log file across, and empties and removes the old folder. File names are appended
    ''' directly to newFolderLocation, so it must already end with a path separator.
    ''' </summary>
    Private Sub CustomizeAppDataAndLogFilePath(ByVal newFolderLocation As String)
        On Error GoTo errorhandler

        ' iErrorNumber is a step marker, not a source line number. It advances through even values
        ' as the work proceeds and is reported by the handler, so the message shows how far the
        ' routine got.
        Dim iErrorNumber As Integer = 2

        Dim customFolder As String
        ' The current folder is read before the two SaveSetting calls below replace the stored
        ' locations.
        customFolder = YSUtil_GetAppDataFolder(False)

        SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "AppDataFolder", newFolderLocation)
        SaveSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "LogFilePathName", newFolderLocation + "ElnetoSoftwareLog.txt")

        Dim counter As Integer
        iErrorNumber = 4
        If Directory.Exists(customFolder) Then
            iErrorNumber = 6
            Dim fileList As New ElnetoShared.CFileList
            fileList.FileNameMask = "*.*"
            fileList.FolderName = customFolder
            WriteToLog("CustomizeAppDataAndLogFilePath", "Restarting in " + customFolder)

            ' Every listed file is deleted after the check. Only the log file is copied first, and
            ' only when the new folder has none yet. For example, with a log file and two other
            ' files, the log is copied, then all three are deleted.
            For counter = 0 To fileList.FileCount - 1
                iErrorNumber = 8
                Dim FileName As String
                FileName = fileList.FileName(counter)
                If FileName = "ElnetoSoftwareLog.txt" Then
                    iErrorNumber = 10
                    If Not File.Exists(newFolderLocation + "ElnetoSoftwareLog.txt") Then
                        ' CreateDirectory does nothing if the folder already exists. It is needed
                        ' here because File.Copy fails when the target folder is missing.
                        Directory.CreateDirectory(newFolderLocation)
                        File.Copy(fileList.FolderName + fileList.FileName(counter), newFolderLocation + "ElnetoSoftwareLog.txt", True)
                    End If
                End If
                iErrorNumber = 12
                File.Delete(fileList.FolderName + fileList.FileName(counter))
            Next

            iErrorNumber = 14
            If Directory.Exists(customFolder) Then
                ' The recursive delete also removes anything the file loop did not, such as
                ' subfolders.
                Directory.Delete(customFolder, True)
            End If
        End If

        iErrorNumber = 3
        ' Both exits leave newFolderLocation existing, including when there was no old folder to
        ' move from.
        If Directory.Exists(newFolderLocation) Then
            Exit Sub
        Else
            Directory.CreateDirectory(newFolderLocation)
            Exit Sub
        End If

        errorhandler:
        ' The on-error path; iErrorNumber shows the last step reached before the failure.
        Dim ErrInfo As String = "Error occurred at line " & iErrorNumber & ".  Reason: " & Err.Description
        YSUtil_MsgBox(ErrInfo, 0, "ReplyToAllMonitor.CustomizeAppDataAndLogFilePath")

    End Sub
    ''' <summary>
    ''' Stores the prompt contents path with a literal %USERPROFILE% rather than the expanded
    ''' profile path, so the saved value is the same for every user. It picks the Documents form
    ''' when that folder exists under the current profile, otherwise the My Documents form.
    ''' </summary>
    Private Sub PrepareEditorContentsLocationForCitrix()
        On Error GoTo errorhandler

        Dim location As String
        Dim profile As String
        profile = Environ("USERPROFILE")
        location = profile & "\" & "Documents"
        If My.Computer.FileSystem.DirectoryExists(location) Then
            location = "%USERPROFILE%\Documents\Elneto Software\WarningPrompt-ReplyToAllMonitor.html"

        Else
            location = "%USERPROFILE%\My Documents\Elneto Software\WarningPrompt-ReplyToAllMonitor.html"
        End If

        SaveSetting(YSUtil_GetAppTitle, m_section, "EditorContentsLocation", location)

        Exit Sub

        errorhandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.PrepareEditorContentsLocationForCitrix")
    End Sub

    ''' <summary>
    ''' Decides whether a reply-to-all should be confirmed and, if so, shows the prompt. Returns
    ''' True only when the user answers No or Cancel, and False when there is no prompt, the user
    ''' agrees, an early exit is taken, or an error occurs.
    ''' </summary>
    Private Function CheckForReplyToAllConfirmation(
        ByVal RDOMail As Redemption.RDOMail) As Boolean
        Dim bMe As Boolean = False
        Dim enabled As Integer
        Dim rawRecipientCount As Integer
        Dim originalString As String = String.Empty
        Dim outsideDomainsWanted As Integer, DisplayWanted As String, confirmMsg As String, returnValue As Microsoft.VisualBasic.MsgBoxResult
        Dim bADL As Boolean
        Dim reason As Integer = 0
        Dim olApp As Outlook.Application
        Dim safeExplorer As Redemption.SafeExplorer
        Dim safeInspector As Redemption.SafeInspector
        Dim parentWIn As System.Windows.Forms.IWin32Window = Nothing
        Dim bPromptWanted As Boolean

        On Error GoTo errorhandler

        ' Every Exit Function below, and the error path, leaves this False result in place.
        CheckForReplyToAllConfirmation = False

        bPromptWanted = False

        ' An Enabled value of 0 skips all checks, so the function logs and returns False. A
        ' non-numeric value makes CInt raise into the error handler.
        enabled = CInt(GetSetting(YSUtil_GetAppTitle, m_section, "Enabled", "1"))

        Dim DLName As String
        Dim ODNames As String
        Dim bCheckForDLs As Boolean
        Dim promptOnlyForDLsWanted As Boolean

        If enabled <> 0 Then
            If CBool(GetSetting(YSUtil_GetAppTitle, m_section, "TotalRecipientCountWanted", "False")) = True Then
                ' With TotalRecipientCountWanted, the count comes from RecipientCount rather than
                ' Recipients.Count.
                rawRecipientCount = RecipientCount(RDOMail)
                If CBool(GetSetting(YSUtil_GetAppTitle, m_section, "LookForMyselfInRecipientsWanted", "False")) = True Then
                    If LookForMe(RDOMail) = True Then

                    Else
                        ' The user is added to the count when they are not found among the
                        ' recipients. For example, RecipientCount 1 with self not found gives 2,
                        ' which meets the default threshold of 2.
                        rawRecipientCount += 1
                    End If
                End If
            Else
                rawRecipientCount = RDOMail.Recipients.Count
            End If

            bCheckForDLs = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "CheckForAnyDL", "False"))

            'Check for CheckForAnyDL.  See client 2339545
            m_numberOfRecipientsThreshold = CInt(GetSetting(YSUtil_GetAppTitle, m_section, "RecipientsThreshold", "2"))

            'Check to se if recipients includes DL
            If bCheckForDLs = True Then
                bADL = IsRecipientADL(RDOMail, "", "", bCheckForDLs)
                If bADL = True Then
                    ' When CheckForAnyDL is on and a distribution list is among the recipients,
                    ' the threshold drops to 0. Any recipient count then passes the test below and
                    ' the prompt path is entered.
                    m_numberOfRecipientsThreshold = 0
                End If
                WriteToLog("CheckForReplyToAllConfirmation", "IsRecipientADL: " + CStr(bADL))

            End If
            WriteToLog("CheckForReplyToAllConfirmation", "Raw recipient count: " + CStr(rawRecipientCount))
            WriteToLog("CheckForReplyToAllConfirmation", "Recipient threshold: " + CStr(m_numberOfRecipientsThreshold))

            'No need to check for recipients if the number of recipients is under threshold
            'Used to be "<=" see client 2339545
            If rawRecipientCount < m_numberOfRecipientsThreshold Then
                ' With the default threshold of 2, a single recipient is below it and gets no
                ' prompt.
                bPromptWanted = False
            Else
                bPromptWanted = True

                ' A count of 1 reaches this branch only when the threshold is 0 or 1. That happens
                ' through the DL override above or a configured RecipientsThreshold of 1 or less.
                If rawRecipientCount = 1 Then

                    ' A non-empty DLName limits the check to that named list. Otherwise any list
                    ' counts.
                    DLName = GetSetting(YSUtil_GetAppTitle, m_section, "DLName", "")
                    If DLName <> "" Then
                        'Check if this DL is present
                        bADL = IsRecipientADL(RDOMail, DLName, "", bCheckForDLs)
                    Else
                        bADL = IsRecipientADL(RDOMail, "", "", bCheckForDLs)
                    End If

                    If bADL = True Then
                        ' ExcludeDLNames lists lists that should not trigger a prompt. If the
                        ' single recipient matches one of them, the prompt is switched off.
                        ODNames = GetSetting(YSUtil_GetAppTitle, m_section, "ExcludeDLNames", "")
                        If ODNames <> "" Then
                            Dim isDLCausingException As Boolean
                            'Check if DL is causing the exception
                            isDLCausingException = IsRecipientADL(RDOMail, "", ODNames, False)

                            WriteToLog("CheckForReplyToAllConfirmation", "Recipient is an excluded DL: " + CStr(isDLCausingException))

                            If isDLCausingException = True Then
                                bPromptWanted = False

                            End If
                        End If
                    End If

                    If bADL = True Then
                        WriteToLog("CheckForReplyToAllConfirmation", "Recipient is a DL")
                        ' For this one User value, a distribution-list recipient never prompts.
                        If User = "Brightwater Legal" Then
                            bPromptWanted = False
                        End If

                    Else
                        WriteToLog("CheckForReplyToAllConfirmation", "FromSentItems: " & RDOMail.Sent.ToString)

                        ' In this non-list, single-recipient case, a message that was already sent
                        ' returns False with no prompt.
                        If RDOMail.Sent = True Then
                            WriteToLog("CheckForReplyToAllConfirmation", "Exiting")
                            Exit Function
                        End If
                        promptOnlyForDLsWanted = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "PromptOnlyForDLsWanted", "False"))
                        WriteToLog("CheckForReplyToAllConfirmation", "PromptOnlyForDLsWanted: " + CStr(promptOnlyForDLsWanted))
                        ' With PromptOnlyForDLsWanted set, a single non-list recipient returns
                        ' False here.
                        If promptOnlyForDLsWanted = True Then
                            WriteToLog("CheckForReplyToAllConfirmation", "Exiting")
                            Exit Function
                        End If
                        bMe = LookForMe(RDOMail)

                        WriteToLog("CheckForReplyToAllConfirmation", "ItsMe: " + bMe.ToString)

                        ' If LookForMe finds the user among the recipients, the single recipient
                        ' is taken to be the user and the function returns False.
                        If bMe = True Then
                            Exit Function
                        End If

                    End If

                Else
                    promptOnlyForDLsWanted = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "PromptOnlyForDLsWanted", "False"))
                    WriteToLog("CheckForReplyToAllConfirmation", "PromptOnlyForDLsWanted: " + CStr(promptOnlyForDLsWanted))
                    ' For two or more recipients with PromptOnlyForDLsWanted, the prompt stays on
                    ' only if a list, or the named DLName list, is present.
                    If promptOnlyForDLsWanted = True Then
                        bPromptWanted = False
                        DLName = GetSetting(YSUtil_GetAppTitle, m_section, "DLName", "")
                        If DLName <> "" Then
                            'Check if this DL is present
                            bADL = IsRecipientADL(RDOMail, DLName, "", bCheckForDLs)
                        Else
                            bADL = IsRecipientADL(RDOMail, "", "", bCheckForDLs)
                        End If

                        If bADL = True Then
                            bPromptWanted = True
                        End If

                    Else
                        bPromptWanted = True
                    End If

                End If

            End If

            ' The reason, one of the HTML prompt's forms, picks the message text and is passed to
            ' the HTML prompt.
            reason = m_whichFormReplyToAllMonitor

            WriteToLog("CheckForReplyToAllConfirmation", "PromptWanted: " & bPromptWanted.ToString)

            'Are we checking for outside recipients?
            If bPromptWanted = True Then
                ' The outside-domain checks run only when a prompt is already wanted. They can
                ' switch it off or change which form reason is used.
                outsideDomainsWanted = CInt(GetSetting(YSUtil_GetAppTitle, m_section, "OutsideDomainsWanted", "0"))
                WriteToLog("CheckForReplyToAllConfirmation", "OutsideDomainsWanted: " + CStr(outsideDomainsWanted))

                If outsideDomainsWanted <> 0 Then
                    If User = "Northgate Advocates" Then
                        If rawRecipientCount > 1 Then
                            ' When the count is 1 or less, bADL keeps whatever value the earlier
                            ' checks set.
                            bADL = IsRecipientADL(RDOMail, "", "", False)
                        End If
                        If bADL = True Then
                            reason = m_whichFormReplyToAllDL
                            bPromptWanted = True
                        Else
                            reason = m_whichFormReplyToAllOD
                            ' With no distribution list, the prompt depends on
                            ' CheckForOutsideDomains, and the outside-domain form reason is used.
                            bPromptWanted = CheckForOutsideDomains(RDOMail)
                        End If
                    ElseIf User = "Westvale Solicitors" Then
                        Dim FindValue() As String
                        Dim values As Collection(Of String)
                        ReDim FindValue(0)
                        FindValue(0) = "; "
                        values = GetListOfRecipientsRaw(RDOMail)
                        ' MessageOD is rewritten with its template, which holds %EmailAddress%, on
                        ' every pass. This undoes the substituted text saved further down by the
                        ' previous call.
                        SaveSetting(YSUtil_GetAppTitle, m_section, "MessageOD", "The email address you are trying to reply to, %EmailAddress%, does not accept email.Please try another address.")
                        ODNames = GetSetting(YSUtil_GetAppTitle, m_section, "OutsideDomains", "")

                        ' OutsideDomains is split on "; " only. For example, "a.org; b.org" gives
                        ' the two entries "a.org" and "b.org", while "a.org;b.org" stays one
                        ' entry.
                        Dim ODNSplit() As String = ODNames.Split(FindValue, System.StringSplitOptions.RemoveEmptyEntries)
                        Dim index As Integer
                        Dim value As String
                        Dim counter As Integer
                        For index = 0 To ODNSplit.Length - 1
                            For counter = 0 To values.Count - 1
                                value = values.Item(counter)
                                Dim matchResult As Integer = YSUtil_Compare(value, ODNSplit(index))
                                ' Each raw recipient that YSUtil_Compare reports as Found against
                                ' an entry is added to originalString, joined by commas. A
                                ' recipient matching two entries is added twice.
                                If matchResult = CompareResult.Found Then
                                    reason = m_whichFormReplyToAllDoesNotAcceptEmail
                                    If originalString.Length = 0 Then
                                        originalString = value
                                    Else
                                        originalString += "," & value
                                    End If
                                End If
                            Next
                        Next

                        If originalString.Length = 0 Then
                            ' No matched recipient means there is nothing to warn about, so the
                            ' prompt is dropped.
                            bPromptWanted = False
                        End If
                    Else

                        bPromptWanted = CheckForOutsideDomains(RDOMail)
                        reason = m_whichFormReplyToAllOD

                    End If

                    WriteToLog("CheckForReplyToAllConfirmation", "CheckForOutsideDomains returned " + CStr(bPromptWanted))
                End If
            End If
        End If

        If bPromptWanted = True Then
            ' DisplayStyleWanted picks between the HTML form ("HTML") and the message-box styles
            ' (any other value, default "Standard").
            DisplayWanted = GetSetting(YSUtil_GetAppTitle, m_section, "DisplayStyleWanted", "Standard")
            confirmMsg = GetSetting(YSUtil_GetAppTitle, m_section, "Message", "Are you sure you want to reply to all?")

            If reason = m_whichFormReplyToAllOD Then
                If DisplayWanted = "HTML" Then
                    ' With HTML display and outside domains, a set outside-domain message replaces
                    ' the general one. It is then placed into the %ConfirmationMessage% template
                    ' below.
                    confirmMsg = GetSetting(YSUtil_GetAppTitle, m_section, "MessageOD", confirmMsg)
                End If
            End If

            If User = "Northgate Advocates" Then
                If bADL = True Then
                    ' For this User value, a distribution-list recipient replaces both the form
                    ' reason and the text with the list-specific MessageDL message.
                    reason = m_whichFormReplyToAllDL
                    confirmMsg = GetSetting(YSUtil_GetAppTitle, m_section, "MessageDL", "The recipient list includes one or more Firm Distribution Lists which may include a large number of addresses. Are you sure you want to Reply to All?")
                End If
            End If

            If User = "Westvale Solicitors" Then
                reason = m_whichFormReplyToAllDoesNotAcceptEmail
                confirmMsg = GetSetting(YSUtil_GetAppTitle, m_section, "MessageOD", "<span style=""color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;"">%ConfirmationMessage%</span><br>")
                confirmMsg = confirmMsg.Replace("%EmailAddress%", originalString)
                SaveSetting(YSUtil_GetAppTitle, m_section, "MessageOD", confirmMsg)
            End If
            WriteToLog("CheckForReplyToAllConfirmation", "Reply to all confirmation occurring: " + confirmMsg)
            ' Set before the prompt is shown, and cleared again below when the user declines.
            m_alreadyAskedUser = True

            Dim hasExternalRecipients As Boolean = False
            If m_listOfExternalRecipients IsNot Nothing Then
                If m_listOfExternalRecipients.Count > 0 Then
                    hasExternalRecipients = True
                End If
            End If

            If DisplayWanted = "HTML" Then
                Dim htmlPrompt As New frmHTMLWarningPrompt
                ' The outside-domain reason reads its own title and body settings. Every other
                ' reason uses the general DisplayPromptTitle and DisplayPromptHTMLText settings.
                If reason = m_whichFormReplyToAllOD Then
                    Dim emailTitle As String = GetSetting(YSUtil_GetAppTitle, m_section, "DisplayPromptOutsideDomainsTitle", "<p style=""color:RGB(194,0,0);font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;"">Reply To All?</span><br><br>")
                    WriteToLog("CheckForReplyToAllConfirmation", "Title: " & emailTitle)
                    htmlPrompt.DisplayTitleText = emailTitle

                    Dim HTMLText As String = GetSetting(YSUtil_GetAppTitle, m_section, "DisplayPromptOutsideDomainsHTMLText", "<span style=""color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;"">%ConfirmationMessage%</span><br>")
                    WriteToLog("CheckForReplyToAllConfirmation", "Before HTML Text: " + HTMLText)
                    ' The body setting is a template in which %ConfirmationMessage% is replaced by
                    ' the chosen message text. A template without that placeholder shows no
                    ' message text.
                    HTMLText = HTMLText.Replace("%ConfirmationMessage%", confirmMsg)
                    WriteToLog("CheckForReplyToAllConfirmation", "After HTML Text: " & HTMLText)
                    htmlPrompt.MessageText = HTMLText
                Else
                    Dim emailTitle As String = GetSetting(YSUtil_GetAppTitle, m_section, "DisplayPromptTitle", "<p style=""color:RGB(194,0,0);font-size:13.00pt;font-family:Calibri;font-weight:bold; text-align:left;"">Reply To All?</span><br><br>")
                    WriteToLog("CheckForReplyToAllConfirmation", "Title: " & emailTitle)
                    htmlPrompt.DisplayTitleText = emailTitle

                    Dim HTMLText As String = GetSetting(YSUtil_GetAppTitle, m_section, "DisplayPromptHTMLText", "<span style=""color:Black;font-size:13.00pt;font-family:Calibri;font-weight:bold;text-align:left;"">%ConfirmationMessage%</span><br>")
                    WriteToLog("CheckForReplyToAllConfirmation", "Before HTML Text: " + HTMLText)
                    HTMLText = HTMLText.Replace("%ConfirmationMessage%", confirmMsg)
                    WriteToLog("CheckForReplyToAllConfirmation", "After HTML Text: " & HTMLText)
                    htmlPrompt.MessageText = HTMLText
                End If

                ' By default the form lists only m_listOfExternalRecipients. Setting
                ' DisplayOnlyExternalRecipientsWanted to False lists every recipient from
                ' GetListOfRecipients instead.
                Dim displayExternalAddresses As Boolean = CBool(GetSetting(YSUtil_GetAppTitle, m_section, "DisplayOnlyExternalRecipientsWanted", "True"))
                If displayExternalAddresses = True Then
                    htmlPrompt.ListOfExternalAddresses = m_listOfExternalRecipients
                Else
                    Dim listofAllRecipients As Collection(Of String) = GetListOfRecipients(RDOMail)
                    htmlPrompt.ListOfExternalAddresses = listofAllRecipients
                End If
                parentWIn = Nothing
                ' When SetParent is on, the form is parented to Outlook's active window. A COM
                ' wrapper for the active explorer is used when that window is an Explorer, and the
                ' active inspector's wrapper otherwise. With SetParent off, parentWIn stays
                ' Nothing.
                If CBool(GetSetting(YSUtil_GetAppTitle, m_section, "SetParent", "True")) = True Then
                    olApp = m_engine.olApp
                    WriteToLog("CheckForReplyToAllConfirmation", "Setting parent: " & OutlookTypeName(olApp.ActiveWindow))
                    If OutlookTypeName(olApp.ActiveWindow) = "Explorer" Then
                        safeExplorer = CType(CreateObject("SSOutlook.SSSafeExplorer", ""), Redemption.SafeExplorer)
                        safeExplorer.Item = olApp.ActiveExplorer
                        parentWIn = safeExplorer
                        WriteToLog("CheckForReplyToAllConfirmation", "Setting parent to active explorer")
                    Else
                        safeInspector = CType(CreateObject("SSOutlook.SSSafeInspector", ""), Redemption.SafeInspector)
                        safeInspector.Item = olApp.ActiveInspector
                        parentWIn = safeInspector
                        WriteToLog("CheckForReplyToAllConfirmation", "Setting parent to active inspector")

                    End If
                End If
                ' reason tells the HTML form which form variant to show, alongside the Yes/No
                ' style and m_friendlyName as caption.
                returnValue = htmlPrompt.Ask(MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground, m_friendlyName, reason, parentWIn)

            ElseIf User = "Millbrook Borough Office" Then

                ' These two User values use custom forms with Yes, No and Cancel. Either No or
                ' Cancel counts as declining below.
                Dim SimpleYesNo As New frmSimpleYesNoPrompt
                SimpleYesNo.ExternalRecipientsList = m_listOfExternalRecipients
                returnValue = SimpleYesNo.Ask(confirmMsg, MsgBoxStyle.YesNoCancel, m_friendlyName)
            ElseIf User = "Summit Media Holdings" Then
                Dim f As New frmYesNoPrompt
                f.ExternalRecipientsList = m_listOfExternalRecipients
                returnValue = f.Ask(confirmMsg, MsgBoxStyle.YesNoCancel, m_friendlyName)
            ElseIf User = "Ashford Attorneys" Then
                ' ELNETO-5536 Show popup that is topmost.
                returnValue = MsgBox(confirmMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "Ashford Attorneys")
            ElseIf User = "Pinecrest Industries" Then
                returnValue = MsgBox(confirmMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "Microsoft Outlook")
            ElseIf User = "Lakeshore Law Office" Then
                ' ELNETO-5536 Show popup that is topmost.
                returnValue = MsgBox(confirmMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, m_friendlyName)
            ElseIf User = "Westvale Solicitors" Then
                ' This box has only an OK button, so its result is never No or Cancel and the
                ' function returns False.
                returnValue = MsgBox(confirmMsg, MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, m_friendlyName)
            Else
                Dim iDefaultButton As MsgBoxStyle
                ' DisplayButtonsDefault holds a numeric MsgBoxStyle value, defaulting to
                ' DefaultButton2 so that No is preselected. It is ORed into the Yes/No style.
                iDefaultButton = CType(CInt(GetSetting(YSUtil_GetAppTitle, m_section, "DisplayButtonsDefault", CStr(MsgBoxStyle.DefaultButton2))), MsgBoxStyle)
                returnValue = MsgBox(confirmMsg, MsgBoxStyle.YesNo Or iDefaultButton Or MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, m_friendlyName)
            End If
            ' Declining returns True and resets m_alreadyAskedUser. Agreeing leaves it True and
            ' keeps the False result.
            If returnValue = Microsoft.VisualBasic.MsgBoxResult.No Or returnValue = Microsoft.VisualBasic.MsgBoxResult.Cancel Then
                WriteToLog("CheckForReplyToAllConfirmation", "User cancelled ReplyToAll")
                CheckForReplyToAllConfirmation = True
                m_alreadyAskedUser = False
            Else
                WriteToLog("CheckForReplyToAllConfirmation", "User acknowledged ReplyToAll wanted")
            End If

            ' Cleared after every prompt, whatever the answer, so a later check does not show this
            ' message's external recipients.
            m_listOfExternalRecipients = Nothing
        Else
            WriteToLog("ItemSend", "Recipient is not a DL")

        End If

        Exit Function

        errorhandler:
        ' On any runtime error the user sees the reason, the error is cleared, and the function
        ' returns False.
        Dim ErrInfo As String
        ErrInfo = "Error occurred.  Reason:  " & Err.Description
        YSUtil_MsgBox(ErrInfo, MsgBoxResult.Ok, "ReplyToAllMonitor.CheckForReplyToAllConfirmation")

        Err.Clear()
    End Function

End Class
