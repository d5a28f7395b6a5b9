' Shows a modal Yes/No warning and returns the user's choice through the same flow as the simple
' prompt. Ask sets the title and message, preselects No and blocks in ShowDialog until a button
' handler stores the result in m_response and closes the form. Ask always hides the warning label
' and does not display the recipient list. When the title differs from the built-in name, the
' buttons get French/English captions.
Option Strict Off
Option Explicit On
Imports ElnetoShared

Friend Class frmWarningYesNoPrompt
	Inherits System.Windows.Forms.Form

	Const m_friendlyName As String = "Reply To All Monitor"
	Private m_response As MsgBoxResult
	Private m_externalRecipientsList As Collection
	Private m_langStrings As Collection
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer

	Public Property LangStrings() As Collection
		Get
			Return m_langStrings
		End Get
		Set(ByVal value As Collection)
			m_langStrings = value
		End Set
	End Property

	Public Property ExternalRecipientsList() As Collection
		Get
			Return m_externalRecipientsList
		End Get
		Set(ByVal value As Collection)
			m_externalRecipientsList = value
		End Set
	End Property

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
		' This label is hidden on every call, whatever ExternalRecipientsList holds.
		lblWarning.Visible = False
		Me.Text = friendlyName

		' A title of exactly "Reply To All Monitor" keeps the designer captions, and any other
		' title switches to bilingual ones. The changed captions persist on this instance for
		' later calls.
		If friendlyName <> m_friendlyName Then
			cmdYes.Text = "Oui / Yes"
			cmdNo.Text = "Non / No"
		End If
		lblWindowMessage.Text = confirmationMessage

		' Closing the window without a button leaves this No.
		m_response = MsgBoxResult.No
		cmdNo.Select()
		Me.ShowDialog()
		Return m_response
	End Function

	Private Sub frmWarningYesNoPrompt_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' On any error, a critical message box is shown and the handler exits, but the dialog
		' still appears.
		On Error GoTo PROC_ERR

		YSUtil_SetTheme(Me)

        YSUtil_CenterForm(Me)

		SetControlsWithLocalStrings()
        SetForegroundWindow(Me.Handle.ToInt32)

		cmdNo.Select()

PROC_EXIT:
		Exit Sub

PROC_ERR:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ReplyToAllMonitor.frmYesNoPrompt.Form_Load")
		Resume PROC_EXIT
	End Sub

	Private Sub SetControlsWithLocalStrings()

	End Sub

End Class
