' Hosts the WPF ticker control in a Windows Forms control, forwarding its settings to
' usercontrolticker and re-raising its LogEvent, LogDebug and TickerEnded events. Animate and the
' timer's Elapsed handler both queue AnimateRun on the WPF control's dispatcher, which starts a
' pass and then sizes this control to the text height.
Imports System.Timers

Public Class ucfTicker

    Public Delegate Sub AnimateDelegate(Run As Boolean)
    Public Event LogEvent(ByVal Type As System.Diagnostics.EventLogEntryType, ByVal Message As String)
    Public Event LogDebug(ByVal Message As String)
    Public Event TickerEnded()

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, which is why the handler goes
    ''' through the dispatcher.
    ''' </summary>
    Private WithEvents timerAnimation As New Timer

    '***** TICKER OBJECT *****

    Public Property TickerDirection As Double
        Get
            Return usercontrolticker.TickerDirection
        End Get
        Set(value As Double)
            usercontrolticker.TickerDirection = value
        End Set
    End Property

    Public Property TickerProperties() As TPProperties
        Get
            Return usercontrolticker.TickerProperties
        End Get
        Set(ByVal Value As TPProperties)
            usercontrolticker.TickerProperties = Value
        End Set
    End Property

    Public Property Speed As Double
        Get
            Return usercontrolticker.TickerSpeed
        End Get
        Set(value As Double)
            usercontrolticker.TickerSpeed = value
        End Set
    End Property

    Public Property FontSize As Double
        Get
            Return usercontrolticker.TickerFontSize
        End Get
        Set(value As Double)
            usercontrolticker.TickerFontSize = value
        End Set
    End Property

    Public Property FontFamily As String
        Get
            Return usercontrolticker.TickerFontFamily
        End Get
        Set(value As String)
            usercontrolticker.TickerFontFamily = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the brush directly on the WPF control, but StartTicker(True) replaces it from
    ''' TickerBackground on each pass.
    ''' </summary>
    Public Property TickerBackColor As System.Windows.Media.Brush
        Get
            Return usercontrolticker.Background
        End Get
        Set(value As System.Windows.Media.Brush)
            usercontrolticker.Background = value
        End Set
    End Property

    ''' <summary>
    ''' Set on the text element itself, so it takes precedence over the control-level Foreground
    ''' that StartTicker applies.
    ''' </summary>
    Public Property TickerForeColor As System.Windows.Media.Brush
        Get
            Return usercontrolticker.Ticker.Foreground
        End Get
        Set(value As System.Windows.Media.Brush)
            usercontrolticker.Ticker.Foreground = value
        End Set
    End Property


    Public Sub Animate()

        Try
            Dim a As New AnimateDelegate(AddressOf Me.AnimateRun)
            ' BeginInvoke returns at once; the pass starts later on the control's thread, and a
            ' failure to queue it is ignored.
            usercontrolticker.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, a, True)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub AnimateRun(Run As Boolean)

        Try
            usercontrolticker.StartTicker(Run)
            ' Read after StartTicker has laid out the text, so this control is sized to one line
            ' of text.
            Me.Height = usercontrolticker.Ticker.ActualHeight
        Catch ex As Exception
            PPLIB.Logging.LogMessageToFile("Ticker start failed: " & ex.Message)
        End Try

    End Sub

    Private Sub timerAnimation_Elapsed(sender As Object, e As ElapsedEventArgs) Handles timerAnimation.Elapsed
        ' Stopped and disabled first so each arming of the timer starts one pass only.
        timerAnimation.Stop()
        timerAnimation.Enabled = False
        Dim a As New AnimateDelegate(AddressOf Me.AnimateRun)
        usercontrolticker.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, a, True)
    End Sub

    Private Sub usercontrolticker_LogDebug(Message As String) Handles usercontrolticker.LogDebug
        RaiseEvent LogDebug(Message)
    End Sub

    Private Sub usercontrolticker_LogEvent(Type As EventLogEntryType, Message As String) Handles usercontrolticker.LogEvent
        RaiseEvent LogEvent(Type, Message)
    End Sub

    Private Sub usercontrolticker_TickerEnded() Handles usercontrolticker.TickerEnded
        RaiseEvent TickerEnded()
    End Sub

End Class
