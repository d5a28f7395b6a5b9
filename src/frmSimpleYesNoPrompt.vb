' Shows a modal Yes/No confirmation that can list up to three external recipients under a warning
' and returns the user's choice. The caller sets ExternalRecipientsList, then calls Ask. Ask fills
' the labels, preselects No and blocks in ShowDialog. The Yes and No click handlers write the
' choice into the shared m_response field and close the form, and Ask then returns it. The Load
' handler runs inside ShowDialog, where it positions the form and brings it to the foreground.
Option Strict Off
Option Explicit On
Imports System.Collections.ObjectModel
Imports ElnetoShared
Friend Class frmSimpleYesNoPrompt
    Inherits System.Windows.Forms.Form

    Const m_friendlyName As String = "Reply To All Monitor"
    ''' <summary>
    ''' Ask sets this to No, and only the two button handlers overwrite it, so closing the window
    ''' any other way reports No.
    ''' </summary>
    Private m_response As MsgBoxResult
    Private m_externalRecipientsList As Collection(Of String)
    Private m_langStrings As Dictionary(Of String, String)
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer

    Public Property LangStrings() As Dictionary(Of String, String)
        Get
            Return m_langStrings
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            m_langStrings = value
        End Set
    End Property

    Public Property ExternalRecipientsList() As Collection(Of String)
        Get
            Return m_externalRecipientsList
        End Get
        Set(ByVal value As Collection(Of String))
            m_externalRecipientsList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the MsgBoxResult widened to Integer, for example 6 for Yes and 7 for No, so it can
    ''' be read after Ask returns.
    ''' </summary>
    Public ReadOnly Property Response() As Integer
        Get
            Return m_response
        End Get
    End Property

    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        m_response = MsgBoxResult.No
        Me.Close()
    End Sub

    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        m_response = MsgBoxResult.Yes
        Me.Close()
    End Sub

    Public Function Ask(ByRef confirmationMessage As String, ByRef buttons As MsgBoxStyle, ByRef friendlyName As String) As MsgBoxResult
        ' Up to three recipients are listed one per line; with four or more, the first three are
        ' shown followed by "and others...". An empty list hides them, as Nothing does.
        If m_externalRecipientsList IsNot Nothing AndAlso m_externalRecipientsList.Count > 0 Then
            If m_externalRecipientsList.Count = 1 Then
                lblWarning.Text = m_externalRecipientsList(0)
            ElseIf m_externalRecipientsList.Count = 2 Then
                lblWarning.Text = m_externalRecipientsList(0) + ControlChars.CrLf + m_externalRecipientsList(1)
            ElseIf m_externalRecipientsList.Count = 3 Then
                lblWarning.Text = m_externalRecipientsList(0) + ControlChars.CrLf + m_externalRecipientsList(1) + ControlChars.CrLf + m_externalRecipientsList(2)
            Else
                lblWarning.Text = m_externalRecipientsList(0) + ControlChars.CrLf + m_externalRecipientsList(1) + ControlChars.CrLf + m_externalRecipientsList(2) + ControlChars.CrLf + "and others..."
            End If
        Else
            ' With no recipients, hiding both warning labels leaves only the confirmation message
            ' on the form.
            lblWarningInstructions.Visible = False
            lblWarning.Visible = False
        End If

        lblWindowMessage.Text = confirmationMessage
        Me.Text = friendlyName
        ' This must be set before ShowDialog, because the dialog can end without either button
        ' handler running.
        m_response = MsgBoxResult.No
        cmdNo.Select()
        ' This blocks until a button handler calls Close, and the Load handler runs first inside
        ' this call.
        Me.ShowDialog()
        Return m_response
    End Function

    Private Sub frmSimpleYesNoPrompt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Any error below shows a critical message box and leaves the handler through PROC_EXIT,
        ' so the dialog still opens.
        On Error GoTo PROC_ERR

        YSUtil_CenterForm(Me)

        SetControlsWithLocalStrings()
        ' The Win32 call brings the window to the front and activates it, so the prompt is not
        ' left behind other windows.
        SetForegroundWindow(Me.Handle.ToInt32)
        ' Focus is placed on No again once the form is loaded, matching the preselection made in
        ' Ask.
        cmdNo.Focus()
        cmdNo.Select()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ReplyToAllMonitor.frmYesNoPrompt.Form_Load")
        Resume PROC_EXIT
    End Sub

    Private Sub SetControlsWithLocalStrings()

    End Sub

    Private Sub lblWindowMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblWindowMessage.Click

    End Sub
End Class
