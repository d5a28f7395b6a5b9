Imports System.Threading
Imports ElnetoInterfaceEngine
Imports Example
Imports Microsoft.Office.Interop.Outlook
Imports OutlookStandIn

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the tests share: the settings, the engine's start, and a user who answers dialogs.</summary>
Public Module Host
    Public Const AppTitle As String = "Elneto Software"
    Public Const Section As String = "ReplyToAllMonitor"

    ''' <summary>Forgets the module's settings and the switches of section ElnetoSoftware.</summary>
    Public Sub ResetSettings()
        For Each name In {Section, "ElnetoSoftware"}
            Try
                DeleteSetting(AppTitle, name)
            Catch ex As ArgumentException
            End Try
        Next
    End Sub

    Public Sub SetSetting(key As String, value As String)
        SaveSetting(AppTitle, Section, key, value)
    End Sub

    Public Function Setting(key As String) As String
        Return GetSetting(AppTitle, Section, key, "")
    End Function

    ''' <summary>The reply-to-all confirmation as the user sees it.</summary>
    Public Const Prompt As String = "Reply To All Monitor|Are you sure you want to reply to all?|Yes|No"

    ''' <summary>The page the HTML prompt last wrote (EditorContentsLocation's default).</summary>
    Public Function Page() As String
        Return IO.File.ReadAllText(ElnetoShared.CYSUtil.YSUtil_GetAppDataFolder() & "WarningPrompt-ReplyToAllMonitor.html")
    End Function

    ''' <summary>The engine stand-in, loading the module by its ProgId over this Outlook.</summary>
    Public Function StartEngine(app As Application) As Engine
        Return New Engine(app, "CReplyToAllMonitor_NET.CReplyToAllMonitor")
    End Function

    ''' <summary>The user Jane Doe, her colleagues, a partner, lists and her two accounts, in the example's
    ''' mailbox format; a test adds its messages.</summary>
    Public ReadOnly People As String() = {
        "person  Jane Doe | jane.doe@contoso.com | /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=JANE.DOE",
        "person  Ravi Patel | ravi.patel@contoso.com | /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=RAVI.PATEL",
        "person  Mia Wong | mia.wong@contoso.com | /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=MIA.WONG",
        "person  Tom Berg | tom@fabrikam.com",
        "list    All Staff | allstaff@contoso.com | /O=CONTOSO/OU=EXCHANGE/CN=RECIPIENTS/CN=ALLSTAFF | Jane Doe; Ravi Patel; Mia Wong",
        "private Book Club | Tom Berg; lena@example.org",
        "account Jane Doe (Contoso) | Exchange | Jane Doe",
        "account Jane at home | IMAP | jane@example.org"}
End Module

''' <summary>Outlook with the mailbox of People and the lines given, and the engine with the module started.</summary>
Public Class Desk
    Public ReadOnly Property Mailbox As Mailbox
    Public ReadOnly Property Engine As Engine

    Public Sub New(ParamArray lines() As String)
        Mailbox = New Mailbox(People.Concat(lines))
        Engine = StartEngine(Outlook)
    End Sub

    Public ReadOnly Property Outlook As Application
        Get
            Return Mailbox.Outlook
        End Get
    End Property

    ''' <summary>Message n, numbered from 1 in the order of the lines.</summary>
    Public Function Message(n As Integer) As OutlookItem
        Return Mailbox.Messages(n - 1)
    End Function

    ''' <summary>The subjects of the open inspectors' items.</summary>
    Public Function Displayed() As String()
        Return Outlook.Inspectors.Select(Function(inspector) CType(inspector.CurrentItem, OutlookItem).Subject).ToArray()
    End Function
End Class

''' <summary>Each test starts from the module's default settings and leaves them so.</summary>
Public MustInherit Class ModuleTest
    Implements IDisposable

    Protected Sub New()
        ResetSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ResetSettings()
    End Sub
End Class

''' <summary>The user at the screen: answers each dialog that opens with the next answer (a button's
''' text), and notes what each showed. A dialog with no answer left is closed and noted too.</summary>
Public NotInheritable Class User
    Implements IDisposable

    Private ReadOnly m_answers As Queue(Of String)
    Private ReadOnly m_answered As New HashSet(Of Form)
    Private ReadOnly m_watcher As Thread
    Private m_stopped As Boolean

    ''' <summary>Each dialog seen: its caption, then the texts of its labels and buttons, joined by "|".</summary>
    Public ReadOnly Property Seen As New List(Of String)
    ''' <summary>Called with each dialog, on its thread, before it is answered.</summary>
    Public Property Inspect As Action(Of Form)

    Public Sub New(ParamArray answers() As String)
        m_answers = New Queue(Of String)(answers)
        m_watcher = New Thread(AddressOf Watch) With {.IsBackground = True}
        m_watcher.Start()
    End Sub

    Private Sub Watch()
        Do Until m_stopped
            Thread.Sleep(100)
            ' The dialog on top: the last one opened.
            Dim dialog = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
            If dialog IsNot Nothing Then dialog.Invoke(Sub() Answer(dialog))
        Loop
    End Sub

    ''' <summary>Mono's flag that a form's Shown event was raised, after its Load.</summary>
    Private Shared ReadOnly ShownRaised As Reflection.FieldInfo = GetType(Form).GetField("shown_raised", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

    Private Sub Answer(dialog As Form)
        ' Mono makes a dialog visible, and may run this, while its Load is still filling it in.
        If Not dialog.Visible OrElse Not CBool(ShownRaised.GetValue(dialog)) OrElse Not m_answered.Add(dialog) Then Return
        Dim controls = Descendants(dialog)
        ' A message box under Mono draws its text itself, keeping it in a field.
        Dim message = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim texts = controls.Where(Function(c) c.Visible AndAlso c.Text <> "").Select(Function(c) c.Text.Replace("&", ""))
        If message IsNot Nothing Then texts = texts.Prepend(CStr(message.GetValue(dialog)))
        SyncLock Seen
            Seen.Add(String.Join("|", texts.Prepend(dialog.Text)))
        End SyncLock
        Inspect?.Invoke(dialog)
        Dim wanted As String = If(m_answers.Count > 0, m_answers.Dequeue(), Nothing)
        Dim button = controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Visible AndAlso b.Text.Replace("&", "") = wanted)
        If button IsNot Nothing Then button.PerformClick() Else dialog.Close()
    End Sub

    Private Shared Function Descendants(parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        For Each child As Control In parent.Controls
            all.Add(child)
            all.AddRange(Descendants(child))
        Next
        Return all
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_stopped = True
        m_watcher.Join()
    End Sub
End Class
