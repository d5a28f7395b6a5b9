' Shows a modal warning dialog whose body is an HTML page built from a template file and displayed
' in an embedded browser. The caller sets the title, message, external address list and flash
' time, then calls Ask, which stores the template variant and shows the form modally. Load runs
' inside ShowDialog and does the work in order: it applies stored settings to the buttons, caption
' and icon, fills the template placeholders, writes the page to a per-user file and navigates the
' browser to it. Each button handler stores a result and closes the form, and Ask then returns
' that result.
#Region "Imports"

Imports ElnetoShared
Imports System.IO

#End Region

Public Class frmHTMLWarningPrompt
#Region "Private Declarations"

    ''' <summary>
    ''' Set by Ask before the dialog is shown and read in Load to pick the template variant. Load
    ''' runs during ShowDialog, so the value must already be in place by then.
    ''' </summary>
    Private m_whichFormWanted As Integer
    Private m_displayTitleText As String
    Private m_messageText As String

    ''' <summary>
    ''' Holds the answer that Ask returns. Ask seeds it with No, so closing the window without a
    ''' button leaves No. The Yes, No, Ok and Continue handlers overwrite it with Yes, No, Ok and
    ''' Cancel.
    ''' </summary>
    Private m_response As MsgBoxResult
    Private m_langStrings As Dictionary(Of String, String)
    Private m_listOfExternalAddresses As Collections.ObjectModel.Collection(Of String)
    Private m_listOfAttachments As Collections.ObjectModel.Collection(Of String)
    ''' <summary>
    ''' In the shown code only the value -1 has an effect: Load then starts Timer1 to flash the
    ''' window.
    ''' </summary>
    Private m_StartFlashTime As Integer
    ''' <summary>
    ''' Counts timer ticks for the flashing and starts at zero for each new form instance.
    ''' </summary>
    Private m_FlashCount As Integer
    ''' <summary>
    ''' Keeps the caption while a tick has blanked it, so the next tick can put it back.
    ''' </summary>
    Private m_WarningTitle As String

    Private Declare Function SetActiveWindow Lib "user32" (ByVal hWnd As Integer) As Integer

    ''' <summary>
    ''' With bInvert set to 1, each call flips the caption between its active and inactive look, so
    ''' repeated calls make the window flash.
    ''' </summary>
    Private Declare Function FlashWindow Lib "user32" (ByVal hwnd As Integer, ByVal bInvert As Integer) As Integer


#End Region

#Region "Public Properties"

    Public Property DisplayTitleText() As String
        Get
            Return m_displayTitleText
        End Get
        Set(value As String)
            m_displayTitleText = value
        End Set
    End Property

    Public Property MessageText() As String
        Get
            Return m_messageText
        End Get
        Set(value As String)
            m_messageText = value
        End Set
    End Property


    Public Property LangStrings() As Dictionary(Of String, String)
        Get
            Return m_langStrings
        End Get
        Set(value As Dictionary(Of String, String))
            m_langStrings = value
        End Set
    End Property


    Public Property ListOfExternalAddresses() As Collections.ObjectModel.Collection(Of String)
        Get
            Return m_listOfExternalAddresses
        End Get
        Set(value As Collections.ObjectModel.Collection(Of String))
            m_listOfExternalAddresses = value
        End Set
    End Property


    Public Property ListOfAttachments() As Collections.ObjectModel.Collection(Of String)
        Get
            Return m_listOfAttachments
        End Get
        Set(value As Collections.ObjectModel.Collection(Of String))
            m_listOfAttachments = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored MsgBoxResult as its Integer value, which is the same result Ask returns.
    ''' </summary>
    Public ReadOnly Property Response As Integer
        Get
            Return m_response
        End Get
    End Property

    ''' <summary>
    ''' Set this to -1 before the dialog is shown to make Load start the flashing.
    ''' </summary>
    Public Property StartFlashTime() As Integer
        Get
            Return m_StartFlashTime
        End Get
        Set(value As Integer)
            m_StartFlashTime = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' On Error Resume Next lets the dialog still close if logging fails.
    ''' </summary>
    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        On Error Resume Next

        '   set the result
        Call WriteToLog("frmHTMLWarningPrompt.cmdNo.Click", "No button clicked")
        Me.m_response = MsgBoxResult.No

        '   and close the dialog
        Me.Close()

    End Sub
    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        On Error Resume Next

        '   set the result
        Call WriteToLog("frmHTMLWarningPrompt.cmdYes.Click", "Yes button clicked")
        Me.m_response = MsgBoxResult.Yes

        '   and close the dialog
        Me.Close()

    End Sub

    Public Function Ask(ByVal buttons As MsgBoxStyle, ByVal friendlyName As String, ByVal whichFormWanted As Integer, Optional ByVal parentWindow As IWin32Window = Nothing) As MsgBoxResult
        On Error GoTo ErrorHandler


        ' For OkOnly, the Yes/No pair is hidden and replaced by Ok and Continue. Enter then
        ' triggers Ok (result Ok) and Esc triggers Continue (result Cancel). Any other style
        ' leaves the buttons as laid out in the designer.
        If buttons = MsgBoxStyle.OkOnly Then
            cmdOk.Visible = True
            cmdContinue.Visible = True
            cmdYes.Visible = False
            cmdNo.Visible = False
            Me.AcceptButton = cmdOk
            Me.CancelButton = cmdContinue
            cmdOk.Focus()
        End If

        ' Must be stored before ShowDialog, because Load reads it to choose the template.
        m_whichFormWanted = whichFormWanted
        Call WriteToLog("Ask", "WhichFormWanted: " & m_whichFormWanted)

        '   set the default result and the caption
        Me.m_response = MsgBoxResult.No
        ' Load later overwrites this caption with the WindowCaption setting, whose default is
        ' "ReplyToAllMonitor".
        Me.Text = friendlyName

        '   show the dialog
        Me.TopLevel = True

        ' ShowDialog blocks until a button handler or the close box closes the form, so m_response
        ' is final when the Return runs.
        If parentWindow IsNot Nothing Then
            Me.ShowDialog(parentWindow)
        Else
            Me.ShowDialog()
        End If

        '   return result
        Return m_response

' Reached only when something above fails. The function then returns the default value of
' MsgBoxResult, which is 0.
ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description & " Error Number: {" & Err.Number & "}", MsgBoxStyle.OkOnly, "ReplyToAllMonitor.Ask")

    End Function
    Private Sub frmHTMLWarningPrompt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        Dim defaultContentsFileLocation As String
        Dim fileContents As String
        Dim imageFileLocation As String
        Dim editorContentsFileLocation As String
        Dim writeOK As Boolean
        Dim url As Uri

        '   add in theme capability
        YSUtil_SetTheme(Me)


        Dim formBorderStyleWanted As FormBorderStyle
        Dim captionWanted As String
        Dim colorWanted As Color
        Dim buttonBackColor As String
        Dim textColor As String
        Dim listOfRecipients As String
        Dim loops As Integer

        ' Settings come from the per-user Visual Basic settings store, under the app title and
        ' section "ReplyToAllMonitor". Strings such as "False" convert implicitly to Boolean or
        ' enum values. Flat styling touches only the Yes and No buttons.
        If GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "ButtonFlatStyleWanted", "False") Then
            Dim buttonFlatStyle As FlatStyle = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "ButtonFlatStyle", FlatStyle.Flat)
            buttonBackColor = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "ButtonBackColor", "#333333")
            colorWanted = ColorTranslator.FromHtml(buttonBackColor)
            textColor = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "ButtonForeColor", "#333333")
            Dim textColorWanted As Color = ColorTranslator.FromHtml(textColor)
            cmdYes.FlatStyle = buttonFlatStyle
            cmdYes.ForeColor = textColorWanted
            cmdYes.BackColor = colorWanted
            cmdNo.FlatStyle = buttonFlatStyle
            cmdNo.ForeColor = textColorWanted
            cmdNo.BackColor = colorWanted
        End If

        ' Any stored default other than No gives the initial focus to Yes.
        Dim buttonDefault As MsgBoxResult = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "ButtonDefault", MsgBoxResult.No)
        If buttonDefault = MsgBoxResult.No Then
            cmdNo.Select()
        Else
            cmdYes.Select()
        End If

        ' Random.Next(1, 10) returns 1 through 9, and only 1 to 4 set move, so Yes and No trade
        ' places in about four of nine loads. Seeding with the current millisecond varies the
        ' sequence between loads.
        If GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "ButtonRandomPlacementsWanted", "False") Then
            Dim move As Boolean = False
            Dim randomizer As System.Random
            randomizer = New Random(Now.Millisecond)
            Dim number As Integer = randomizer.Next(1, 10)
            randomizer = Nothing
            Call WriteToLog("frmHTMLWarningPromptHTML.Load", "Swapping button randomizer: " & number)
            If number < 5 Then move = True

            If move = True Then
                Call WriteToLog("frmHTMLWarningPromptHTML.Load", "Swapping button locations")
                Dim pt As Point = cmdNo.Location
                cmdNo.Location = cmdYes.Location
                cmdYes.Location = pt
            End If

        End If


        ' These replace the border style and the caption that Ask set from friendlyName.
        formBorderStyleWanted = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "FormBorderStyleWanted", FormBorderStyle.FixedSingle)
        Me.FormBorderStyle = formBorderStyleWanted
        captionWanted = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "WindowCaption", "ReplyToAllMonitor")
        Me.Text = captionWanted

        ' Loads Images\CustomIcon.ico beside the executable. If that file can't be read, control
        ' jumps to the Load error handler and the page is not built.
        If GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "IconCustomizationWanted", "False") Then
            Dim myIcon As Icon = New Icon(My.Application.Info.DirectoryPath & "\Images\CustomIcon.ico")
            If myIcon IsNot Nothing Then Me.Icon = myIcon
        End If

        '   get the file contents
        defaultContentsFileLocation = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "DefaultContentsFileLocation", My.Application.Info.DirectoryPath & "\WarningContents-ReplyToAllMonitor.html")

        '    make decision based on which form is wanted
        Call WriteToLog("frmHTMLWarningPrompt", "m_whichFormWanted: " & m_whichFormWanted)
        ' Each variant swaps the ending "ReplyToAllMonitor.html" for one with OD, BCC or DL. For
        ' example, ...\WarningContents-ReplyToAllMonitor.html becomes
        ' ...\WarningContents-ReplyToAllMonitorBCC.html. A configured path without that ending
        ' stays unchanged, as does the plain monitor variant.
        If m_whichFormWanted = m_whichFormReplyToAllMonitor Then
        ElseIf m_whichFormWanted = m_whichFormReplyToAllOD Then
            defaultContentsFileLocation = defaultContentsFileLocation.Replace("ReplyToAllMonitor.html", "ReplyToAllMonitorOD.html")
        ElseIf m_whichFormWanted = m_whichFormReplyToAllBCC Then
            defaultContentsFileLocation = defaultContentsFileLocation.Replace("ReplyToAllMonitor.html", "ReplyToAllMonitorBCC.html")
        ElseIf m_whichFormWanted = m_whichFormReplyToAllDL Then
            defaultContentsFileLocation = defaultContentsFileLocation.Replace("ReplyToAllMonitor.html", "ReplyToAllMonitorDL.html")
        End If

        Call WriteToLog("frmHTMLWarningPrompt", "Reading base file: " & defaultContentsFileLocation)
        fileContents = ReadContents(defaultContentsFileLocation)
        Call WriteToLog("frmHTMLWarningPrompt", "Baseline contents: " & fileContents)


        imageFileLocation = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "ImageFileLocation", My.Application.Info.DirectoryPath & "\Images\Image-Warning.png")
        ' The template refers to its image as imageplaceholder.png, which is replaced with the
        ' full path taken from settings.
        fileContents = fileContents.Replace("imageplaceholder.png", imageFileLocation)

        Call WriteToLog("frmHTMLWarningPrompt.Load", "Title: " & m_displayTitleText)
        ' The title and message are inserted as given, while the addresses below are HTML-encoded.
        fileContents = fileContents.Replace("%WarningTitle%", m_displayTitleText)

        fileContents = fileContents.Replace("%MessageToDisplay%", m_messageText)

        ' The order matters here. %RecipientsToDisplay% is replaced before the address
        ' placeholders are checked, because its default snippet itself contains
        ' %EmailAddressesOnePerLine%, which is then filled by the block further down.
        Dim recipientsToDisplay As String
        recipientsToDisplay = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "RecipientsToDisplay", "<span style=""color:Black;font-size:10.00pt;font-family:Calibri;font-weight:normal;text-align:left;"">%EmailAddressesOnePerLine%</span>")
        fileContents = fileContents.Replace("%RecipientsToDisplay%", recipientsToDisplay)

        ' Up to max addresses appear, followed by "; ..." only when more are left out. For example,
        ' with 3 and four addresses, indexes 0 to 2 are shown followed by "; ...".
        Dim maxAddressesToShow As Integer = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "MaxAddressesToShow", 3)
        If fileContents.Contains("%EmailAddresses%") Then
            '       this is a single line display.  To be used when showing user the forwarded warning page.
            If m_listOfExternalAddresses IsNot Nothing Then
                listOfRecipients = ""
                For loops = 0 To m_listOfExternalAddresses.Count - 1
                    If loops > 0 Then listOfRecipients = listOfRecipients & "; "
                    ' HtmlEncode keeps characters such as < or & in an address from being read as
                    ' markup.
                    listOfRecipients = listOfRecipients & System.Net.WebUtility.HtmlEncode(m_listOfExternalAddresses(loops))
                    If loops >= maxAddressesToShow - 1 AndAlso loops < m_listOfExternalAddresses.Count - 1 Then
                        listOfRecipients = listOfRecipients & "; ..."
                        Exit For
                    End If
                Next
                fileContents = fileContents.Replace("%EmailAddresses%", listOfRecipients)
            Else
                fileContents = fileContents.Replace("%EmailAddresses%", "")
            End If
        End If

        ' With a limit of 3 and addresses a, b, c, d, e this produces "a<BR />b<BR />c<BR />and
        ' others...". With exactly three addresses no suffix is added, because at index 2 the loop
        ' index is not less than Count - 1.
        If fileContents.Contains("%EmailAddressesOnePerLine%") Then
            '       this is a one address per line display.
            If m_listOfExternalAddresses IsNot Nothing Then
                Call WriteToLog("frmHTMLWarningPrompt.Load", "m_listOfExternalAddresses.Count: " & m_listOfExternalAddresses.Count)
                listOfRecipients = ""
                For loops = 0 To m_listOfExternalAddresses.Count - 1
                    If loops > 0 Then listOfRecipients = listOfRecipients & "<BR />"
                    listOfRecipients = listOfRecipients & System.Net.WebUtility.HtmlEncode(m_listOfExternalAddresses(loops))
                    If loops >= maxAddressesToShow - 1 AndAlso loops < m_listOfExternalAddresses.Count - 1 Then
                        listOfRecipients = listOfRecipients & "<BR />and others..."
                        Exit For
                    End If
                Next
                fileContents = fileContents.Replace("%EmailAddressesOnePerLine%", listOfRecipients)
            Else
                fileContents = fileContents.Replace("%EmailAddressesOnePerLine%", "")
                Call WriteToLog("frmHTMLWarningPrompt.Load", "m_listOfExternalAddresses.Count: Nothing")
            End If
        End If


        ' The finished page goes to a per-user file, by default in the app data folder. A literal
        ' %USERPROFILE% in a configured path is expanded from the environment.
        editorContentsFileLocation = GetSetting(YSUtil_GetAppTitle(), "ReplyToAllMonitor", "EditorContentsLocation", YSUtil_GetAppDataFolder(False) & "WarningPrompt-ReplyToAllMonitor.html")
        editorContentsFileLocation = editorContentsFileLocation.Replace("%USERPROFILE%", Environ("USERPROFILE"))
        ' WriteContents replaces any existing file. If the write fails, it shows its own warning
        ' and returns False.
        writeOK = WriteContents(editorContentsFileLocation, fileContents)

        Call WriteToLog("frmHTMLWarningPrompt", "Writing file: " & editorContentsFileLocation)
        Call WriteToLog("frmHTMLWarningPrompt", "Contents: " & fileContents)

        editorContentsFileLocation = Uri.UnescapeDataString("file:///" & editorContentsFileLocation)

        '  Generate the url
        Call WriteToLog("frmHTMLWarningPrompt", "URL: " & editorContentsFileLocation)
        url = New Uri(editorContentsFileLocation)

        ' A page that could not be written is not shown, since the file left there holds an
        ' earlier warning.
        If writeOK Then WebBrowser1.Navigate(url)
        ' Timer1 ticks every 500 ms and Timer1_Tick stops it after ten ticks, so the flashing
        ' lasts about five seconds.
        If m_StartFlashTime = -1 Then
            Timer1.Interval = 500
            Timer1.Enabled = True
        End If


        Exit Sub

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ReplyToAllMonitor.frmHTMLWarningPrompt.Load")

    End Sub

    ''' <summary>
    ''' Rewrites m_messageText as a "; "-separated list cut to maxShown entries, adds "; ..." and
    ''' XML-escapes the result. stepCounter records progress so the error message can say where it
    ''' stopped. For example, maxShown 3 with "a; b; c; d; e" (upper bound 4) gives bound 2 and the
    ''' result "a; b; c; ...".
    ''' </summary>
    Private Sub LimitNumberShown(ByVal maxShown As Integer)

        Dim recipientArray() As String
        Dim delimeter(0) As String
        Dim loops As Integer
        Dim trimmedValue As String
        Dim bound As Integer
        Dim stepCounter As Integer
        Dim revisedList As String

        On Error GoTo ErrorHandler
        Call WriteToLog("LimitNumberShown", "Raw ListOfRecipients: " & m_messageText)
        stepCounter = 2

        revisedList = ""
        delimeter(0) = "; "
        '   assume string is all delimited by the proper delimiters
        recipientArray = m_messageText.Split(delimeter, StringSplitOptions.RemoveEmptyEntries)

        '   just a safety check to not go past the end
        If recipientArray.GetUpperBound(0) > maxShown Then
            bound = maxShown - 1
        Else
            bound = recipientArray.GetUpperBound(0)
        End If
        stepCounter = 4

        For loops = recipientArray.GetLowerBound(0) To bound
            stepCounter = 6
            trimmedValue = recipientArray(loops)

            '   do this until user specified limit has been reached
            '   add back in the delimeter
            If loops > 0 Then
                revisedList = revisedList & "; " & trimmedValue
            Else
                revisedList = trimmedValue
            End If
        Next
        stepCounter = 8
        '   If there is anything left put the standard "and x others found message"
        If recipientArray.GetUpperBound(0) > (maxShown - 1) Then
            revisedList = revisedList & "; ..."
        End If

        stepCounter = 10

        ' Escaping runs once on the joined list, so the "; ..." suffix passes through unchanged
        ' apart from any & < > in the entries.
        revisedList = XMLEncode(revisedList)

        Call WriteToLog("LimitNumberShown", "New list of recipients: " & revisedList)
        m_messageText = revisedList

        Exit Sub

ErrorHandler:
        Call WriteToLog("LimitNumberShown", "Error occurred at line " & stepCounter & ".  Reason: " & Err.Description)
        YSUtil_MsgBox("Error occurred at line " & stepCounter & ".  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.LimitNumberShown")
    End Sub

    ''' <summary>
    ''' Reads the whole file as one string. On failure it shows a message and returns Nothing, the
    ''' default for a String function.
    ''' </summary>
    Private Function ReadContents(fileName As String) As String

        On Error GoTo ErrorHandler
        Dim myStream As System.IO.StreamReader
        Dim logWanted As Boolean = False

        myStream = New System.IO.StreamReader(fileName)
        ReadContents = myStream.ReadToEnd()
        myStream.Close()
        myStream.Dispose()
        myStream = Nothing

        Exit Function

ErrorHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.ReadContents")
    End Function

    ''' <summary>
    ''' Opening with append set to False replaces existing content. Returns True only when the open,
    ''' write, flush and close all succeed. On error it shows a warning, clears the error and
    ''' returns the default False.
    ''' </summary>
    Private Function WriteContents(fullPathName As String, content As String) As Boolean

        Dim file As System.IO.StreamWriter
        Dim success As Boolean = False

WriteToFile:
        On Error GoTo ErrorHandler
        '   overwrite the file
        file = My.Computer.FileSystem.OpenTextFileWriter(fullPathName, False)
        file.Write(content)
        file.Flush()
        file.Close()
        file.Dispose()
        file = Nothing

        Return True

ErrorHandler:
        YSUtil_MsgBox("Warning: Could not write to file '" & fullPathName & "'.  Reason: " & Err.Description, MsgBoxResult.Ok, "ReplyToAllMonitor.WriteToXMLFile")
        Err.Clear()

    End Function

    '-------------------------------------------------------------------
    ' This function returns a string with the following escaped for XML:
    ' &, <, and > characters.
    '-------------------------------------------------------------------
    Public Function XMLEncode(expression As String) As String

        ' The & replacement must run first. Otherwise the "&lt;" produced next would turn into
        ' "&amp;lt;".
        XMLEncode = expression
        XMLEncode = Replace(XMLEncode, "&", "&amp;")
        XMLEncode = Replace(XMLEncode, "<", "&lt;")
        XMLEncode = Replace(XMLEncode, ">", "&gt;")

    End Function

    ''' <summary>
    ''' Each tick flashes the window and toggles the caption between the saved title and blank. The
    ''' first nine ticks raise m_FlashCount from 0 to 9. The tenth tick finds 9, stops the timer and
    ''' sets the title back, so the flashing ends with the caption visible.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        FlashWindow(Me.Handle, 1)

        If Me.Text.Length <> 0 Then
            m_WarningTitle = Me.Text
            Me.Text = ""
        Else
            Me.Text = m_WarningTitle
        End If

        If m_FlashCount < 9 Then
            m_FlashCount += 1
        Else
            Me.Timer1.Enabled = False
            Me.Text = m_WarningTitle
        End If

    End Sub

    ''' <summary>
    ''' Continue maps to Cancel, so the caller can tell it apart from Ok in the OkOnly layout.
    ''' </summary>
    Private Sub cmdContinue_Click(sender As Object, e As EventArgs) Handles cmdContinue.Click

        On Error Resume Next
        '   set the result
        Call WriteToLog("frmHTMLWarningPrompt.cmdNo.Click", "Continue button clicked")
        Me.m_response = MsgBoxResult.Cancel

        '   and close the dialog
        Me.Close()

    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        On Error Resume Next

        '   set the result
        Call WriteToLog("frmHTMLWarningPrompt.cmdNo.Click", "Continue button clicked")
        Me.m_response = MsgBoxResult.Ok

        '   and close the dialog
        Me.Close()
    End Sub
End Class
