' Modal yes/no confirmation window. The caller sets ExternalRecipientsList, then calls Ask, which
' fills the warning labels, message and caption, presets the answer to No, and blocks in
' ShowDialog until the form closes. The Yes and No handlers store their answer before closing, and
' Ask returns it. Any other way of closing leaves No. On load the form is themed, centred, raised
' to the foreground and focused on No.
Option Strict Off
Option Explicit On
#Disable Warning IDE0075 ' Simplify conditional expression
Friend Class frmYesNoPrompt
    Inherits System.Windows.Forms.Form
#Disable Warning CA2101 ' Specify marshaling for P/Invoke string arguments
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer
#Enable Warning CA2101 ' Specify marshaling for P/Invoke string arguments

    Private Const m_friendlyName As String = "Reply To All Monitor"
    ''' <summary>
    ''' Reset to No by each Ask, then overwritten only by the two button handlers.
    ''' </summary>
    Private m_response As MsgBoxResult
    Private m_externalRecipientsList As System.Collections.ObjectModel.Collection(Of String)

    Private m_langStrings As System.Collections.ObjectModel.Collection(Of String)

    Public Property LangStrings() As System.Collections.ObjectModel.Collection(Of String)
        Get
            Return m_langStrings
        End Get
        Set(value As System.Collections.ObjectModel.Collection(Of String))
            m_langStrings = value
        End Set
    End Property

    Public Property ExternalRecipientsList() As System.Collections.ObjectModel.Collection(Of String)
        Get
            Return m_externalRecipientsList
        End Get
        Set(ByVal Value As System.Collections.ObjectModel.Collection(Of String))
            m_externalRecipientsList = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer view of the last answer. Read it after Ask returns; before the first Ask it holds
    ''' the enum default of zero.
    ''' </summary>
    Public ReadOnly Property Response() As Integer
        Get
            Response = m_response
        End Get
    End Property

    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        m_response = MsgBoxResult.No
        ' Storing the answer before Close matters, because Close ends the ShowDialog call in Ask,
        ' which then reads m_response.
        Me.Close()
    End Sub

    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        m_response = MsgBoxResult.Yes
        Me.Close()
    End Sub

    Public Function Ask(ByRef confirmationMessage As String, ByRef buttons As MsgBoxStyle, ByRef friendlyName As String) As MsgBoxResult

        ' Nothing or an empty list hides both warning labels. With four or more names, only the
        ' first three are listed, followed by "and others...".
        If Not m_externalRecipientsList Is Nothing AndAlso m_externalRecipientsList.Count > 0 Then
            ' Only the empty-list branch touches lblWarningInstructions, so here it keeps its
            ' designer visibility.
            lblWarning.Visible = True
            If m_externalRecipientsList.Count = 1 Then
                lblWarning.Text = m_externalRecipientsList(0)
            ElseIf m_externalRecipientsList.Count = 2 Then
                lblWarning.Text = m_externalRecipientsList(0) & vbNewLine & m_externalRecipientsList(1)
            ElseIf m_externalRecipientsList.Count = 3 Then
                lblWarning.Text = m_externalRecipientsList(0) & vbNewLine & m_externalRecipientsList(1) & vbNewLine & m_externalRecipientsList(2)
            Else
                lblWarning.Text = m_externalRecipientsList(0) & vbNewLine & m_externalRecipientsList(1) & vbNewLine & m_externalRecipientsList(2) & vbNewLine & "and others..."
            End If
        Else
            lblWarningInstructions.Visible = False
            lblWarning.Visible = False
        End If

        lblWindowMessage.Text = confirmationMessage
        Me.Text = friendlyName

        ' Preset so that closing the window without either button, such as with the title-bar
        ' close box, answers No.
        m_response = MsgBoxResult.No

        Me.ShowDialog()

        Ask = m_response

    End Function

    Private Sub frmYesNoPrompt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo Form_Load_Error

        ElnetoShared.CYSUtil.YSUtil_SetTheme(Me)
        ElnetoShared.CYSUtil.YSUtil_CenterForm(Me)

        Call SetControlsWithLocalStrings()

        ' Raises the prompt so it does not open behind other application windows.
        Call SetForegroundWindow(Me.Handle.ToInt32)

        ' Starting focus on No means pressing Space answers No rather than Yes.
        cmdNo.Select()
        cmdNo.Focus()
        cmdNo.Select()

        Exit Sub

Form_Load_Error:

        ' A failure in theming, centring or focusing lands here. The remaining load steps are
        ' skipped, but the form still opens.
        Call ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "ReplyToAllMonitor.frmYesNoPrompt.Form_Load")

    End Sub

    Private Sub SetControlsWithLocalStrings()

    End Sub

End Class
#Enable Warning IDE0075 ' Simplify conditional expression
