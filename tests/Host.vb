Imports System.Threading
Imports ElnetoInterfaceEngine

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

    ''' <summary>The engine stand-in, loading the module by its ProgId over this Outlook.</summary>
    Public Function StartEngine(app As Microsoft.Office.Interop.Outlook.Application) As Engine
        Return New Engine(app, "CReplyToAllMonitor_NET.CReplyToAllMonitor")
    End Function
End Module

''' <summary>The user at the screen: answers each dialog that opens with the next answer (a button's
''' text), and notes what each showed. A dialog with no answer left is closed and noted too.</summary>
Public NotInheritable Class User
    Implements IDisposable

    Private ReadOnly m_answers As Queue(Of String)
    Private ReadOnly m_watcher As Thread
    Private m_stopped As Boolean

    ''' <summary>Each dialog seen: its caption, then the texts of its labels and buttons, joined by "|".</summary>
    Public ReadOnly Property Seen As New List(Of String)

    Public Sub New(ParamArray answers() As String)
        m_answers = New Queue(Of String)(answers)
        m_watcher = New Thread(AddressOf Watch) With {.IsBackground = True}
        m_watcher.Start()
    End Sub

    Private Sub Watch()
        Do Until m_stopped
            Thread.Sleep(100)
            For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                dialog.Invoke(Sub() Answer(dialog))
            Next
        Loop
    End Sub

    Private Sub Answer(dialog As Form)
        If Not dialog.Visible Then Return
        Dim controls = Descendants(dialog)
        SyncLock Seen
            Seen.Add(String.Join("|", {dialog.Text}.Concat(controls.Where(Function(c) c.Visible AndAlso c.Text <> "").Select(Function(c) c.Text.Replace("&", "")))))
        End SyncLock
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
