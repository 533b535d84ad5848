Namespace ElnetoTimers

    ''' <summary>
    ''' A timer that raises TimerTick on the thread that started it (the UI thread of Outlook),
    ''' every Interval milliseconds between StartTimer and StopTimer.
    ''' </summary>
    Public Class COutlookTimer

        Private WithEvents m_timer As System.Windows.Forms.Timer
        Private m_interval As Integer = 1000
        Private m_callerSection As String = ""
        Private m_callerFriendlyName As String = ""

        Public Event TimerTick()

        Public Sub New()
            m_timer = New System.Windows.Forms.Timer
            m_timer.Interval = m_interval
        End Sub

        ''' <summary>The time between ticks, in milliseconds.</summary>
        Public Property Interval() As Integer
            Get
                Return m_interval
            End Get
            Set(ByVal value As Integer)
                m_interval = value
                ' Windows Forms refuses an interval below 1.
                If value > 0 Then m_timer.Interval = value
            End Set
        End Property

        ''' <summary>The caller's registry section, named in the log.</summary>
        Public Property CallerSection() As String
            Get
                Return m_callerSection
            End Get
            Set(ByVal value As String)
                m_callerSection = value
            End Set
        End Property

        ''' <summary>The caller's name, named in the log.</summary>
        Public Property CallerFriendlyName() As String
            Get
                Return m_callerFriendlyName
            End Get
            Set(ByVal value As String)
                m_callerFriendlyName = value
            End Set
        End Property

        Public Sub StartTimer()
            m_timer.Stop()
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
