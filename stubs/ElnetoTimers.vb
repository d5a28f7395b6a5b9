' Stand-in for the maker's ElnetoTimers library, which cannot be had here: COutlookTimer, a timer
' that ticks on the UI thread (a Windows Forms timer) while messages are pumped, as Outlook pumps them.
Namespace ElnetoTimers

    Public Class COutlookTimer
        Private WithEvents m_timer As New System.Windows.Forms.Timer()

        Public Event TimerTick()

        Public Property CallerSection As String
        Public Property CallerFriendlyName As String

        ''' <summary>Milliseconds between ticks.</summary>
        Public Property Interval As Integer
            Get
                Return m_timer.Interval
            End Get
            Set(value As Integer)
                m_timer.Interval = value
            End Set
        End Property

        Public Sub StartTimer()
            m_timer.Start()
        End Sub

        Public Sub StopTimer()
            m_timer.Stop()
        End Sub

        Private Sub m_timer_Tick(sender As Object, e As EventArgs) Handles m_timer.Tick
            RaiseEvent TimerTick()
        End Sub
    End Class

End Namespace
