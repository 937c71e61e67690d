' Displays one line of text scrolling across a canvas inside a WPF user control. A caller sets the
' public properties (text source, parent size, vertical anchor, speed, direction, font, colours)
' and then calls StartTicker. StartTicker lays the text out, derives a duration from speed and
' width, and starts a DoubleAnimation on Canvas.Left or Canvas.Right. When that animation
' completes, daX_Completed raises TickerEnded and calls StartTicker again, so passes repeat until
' Stopping is true at the end of a pass. Failures inside StartTicker are reported through LogEvent
' instead of being thrown.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Office.Core

Public Class ucTicker

    Public Enum enumTickerDirection
        LeftToRight
        RightToLeft
    End Enum

    Private _fontsize As Double = 30
    Private _fontfamily As New Media.FontFamily("Arial")
    Private _foreground As Color = Color.White
    Private _background As Color = Color.Black
    Private _text As String = ""
    ''' <summary>
    ''' Taken from the primary screen once, when the control is created; the Double setters below
    ''' round to a whole number when storing.
    ''' </summary>
    Private _ScreenXmax As Integer = Windows.Forms.Screen.PrimaryScreen.Bounds.Width
    Private _ScreenYmax As Integer = Windows.Forms.Screen.PrimaryScreen.Bounds.Height
    Private _speed As Double = 1

    ''' <summary>
    ''' Defaults to LeftToRight, the enum's first value.
    ''' </summary>
    Private _direction As enumTickerDirection
    Private _ParentTop As Single
    Private _ParentLeft As Single
    Private _ParentWidth As Single
    Private _ParentHeight As Single
    ''' <summary>
    ''' Compared against MsoVerticalAnchor values in StartTicker; any other value leaves the canvas
    ''' alignment as it was.
    ''' </summary>
    Private _VerticalAnchor As Single
    Private _Repeating As Boolean
    ''' <summary>
    ''' Read only when an animation completes; StartTicker clears it, so a stop has to be requested
    ''' during a pass.
    ''' </summary>
    Private _stopping As Boolean
    Private _tpprops As TPProperties
    ''' <summary>
    ''' Replaced on every StartTicker(True); because the field is WithEvents, the Completed handler
    ''' follows each new animation.
    ''' </summary>
    Private WithEvents daX As Media.Animation.DoubleAnimation
    Public Event LogEvent(ByVal Type As System.Diagnostics.EventLogEntryType, ByVal Message As String)
    Public Event LogDebug(ByVal Message As String)
    Public Event TickerEnded()
    Public Property TickerProperties() As TPProperties
        Get
            Return _tpprops
        End Get
        Set(ByVal Value As TPProperties)
            _tpprops = Value
        End Set
    End Property

    Public Property ParentTop() As Single
        Get
            Return _ParentTop
        End Get
        Set(ByVal Value As Single)
            _ParentTop = Value
        End Set
    End Property

    Public Property ParentLeft() As Single
        Get
            Return _ParentLeft
        End Get
        Set(ByVal Value As Single)
            _ParentLeft = Value
        End Set
    End Property

    Public Property ParentWidth() As Single
        Get
            Return _ParentWidth
        End Get
        Set(ByVal Value As Single)
            _ParentWidth = Value
        End Set
    End Property

    Public Property ParentHeight() As Single
        Get
            Return _ParentHeight
        End Get
        Set(ByVal Value As Single)
            _ParentHeight = Value
        End Set
    End Property

    Public Property VerticalAnchor() As Single
        Get
            Return _VerticalAnchor
        End Get
        Set(ByVal Value As Single)
            _VerticalAnchor = Value
        End Set
    End Property

    Public Property Repeating() As Boolean
        Get
            Return _Repeating
        End Get
        Set(ByVal Value As Boolean)
            _Repeating = Value
        End Set
    End Property

    Public Property Stopping() As Boolean
        Get
            Return _stopping
        End Get
        Set(ByVal Value As Boolean)
            _stopping = Value
        End Set
    End Property

    Public Property TickerSpeed() As Double
        Get
            Return _speed
        End Get
        Set(ByVal Value As Double)
            _speed = Value
        End Set
    End Property

    Public Property TickerDirection() As enumTickerDirection
        Get
            Return _direction
        End Get
        Set(ByVal Value As enumTickerDirection)
            _direction = Value
        End Set
    End Property

    Public Property TickerFontSize() As Double
        Get
            Return _fontsize
        End Get
        Set(ByVal Value As Double)
            _fontsize = Value
        End Set
    End Property

    Public Property TickerFontFamily() As String
        Get
            Return _fontfamily.ToString
        End Get
        Set(ByVal Value As String)
            ' If building the family throws, for example on Nothing, the error is swallowed and
            ' the previous family stays.
            Try
                Dim f As New Media.FontFamily(Value)
                If Not f Is Nothing Then _fontfamily = f
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property TickerBackground() As Color
        Get
            Return _background
        End Get
        Set(ByVal Value As Color)
            _background = Value
        End Set
    End Property

    Public Property TickerForeGround() As Color
        Get
            Return _foreground
        End Get
        Set(ByVal Value As Color)
            _foreground = Value
        End Set
    End Property

    Public Property ScreenXmax() As Double
        Get
            Return _ScreenXmax
        End Get
        Set(ByVal Value As Double)
            _ScreenXmax = Value
        End Set
    End Property

    Public Property ScreenYmax() As Double
        Get
            Return _ScreenYmax
        End Get
        Set(ByVal Value As Double)
            _ScreenYmax = Value
        End Set
    End Property

    Public Sub StartTicker(Run As Boolean)

        Try

            Dim complete As Double
            Dim tickerspan As Duration

            Stopping = False

            Me.VerticalAlignment = Windows.VerticalAlignment.Center
            ' _tpprops must be set before this call; otherwise the exception is caught, reported
            ' through LogEvent, and nothing starts. Line breaks become spaces so the text stays on
            ' one line.
            Ticker.Text = OneLineText(_tpprops.ToTicker)

            Ticker.FontFamily = _fontfamily
            Ticker.FontSize = _fontsize
            ' Forces a layout pass so Ticker.ActualWidth reflects the new text and font before it
            ' is used for the distance and duration below.
            Ticker.UpdateLayout()

            canvas1.Width = _ParentWidth
            canvas1.Height = _ParentHeight

            Select Case _VerticalAnchor
                Case MsoVerticalAnchor.msoAnchorTop
                    canvas1.VerticalAlignment = VerticalAlignment.Top
                Case MsoVerticalAnchor.msoAnchorMiddle
                    canvas1.VerticalAlignment = VerticalAlignment.Center
                Case MsoVerticalAnchor.msoAnchorBottom
                    canvas1.VerticalAlignment = VerticalAlignment.Bottom
            End Select

            ' Milliseconds per unit of travel: speed 1 gives 19.8, speed 50 gives 10, speed 99
            ' gives 0.2, and speed 100 or more gives 0 or less and is set to 1.
            complete = (100 - _speed) / 5
            If complete <= 0 Then complete = 1

            ' With Run False only the text, font, canvas size and alignment are updated; colours
            ' are left as they are and no animation starts.
            If Run Then

                Me.Foreground = ConvertToBrush(_foreground)
                Me.Background = ConvertToBrush(_background)


                ' Multiply the move-distance (ParentWidth + Ticker.ActualWidth) by a factor of 'complete'

                tickerspan = New Duration(TimeSpan.FromMilliseconds((_ParentWidth + Ticker.ActualWidth) * complete))

                ' The end point lies 50 px beyond the parent width, which the canvas has just been
                ' given, so the text has fully left the edge before Completed fires.
                Dim ts As Integer = 50

                Select Case _direction
                    Case enumTickerDirection.LeftToRight
                        ' Starts with the text fully hidden past the left edge; travel is
                        ' ParentWidth + ActualWidth + 50, e.g. width 800, text 400, speed 50 moves
                        ' 1250 units in 12000 ms.
                        daX = New Media.Animation.DoubleAnimation(0 - Ticker.ActualWidth, _ParentWidth + ts, tickerspan)
                        Ticker.BeginAnimation(Canvas.LeftProperty, daX)
                    Case enumTickerDirection.RightToLeft
                        daX = New Media.Animation.DoubleAnimation(0 - Ticker.ActualWidth, _ParentWidth + ts, tickerspan)
                        ' Animates Canvas.Right over the same range, so the text enters at the
                        ' right edge and moves left. A Canvas.Left held from a left-to-right pass would
                        ' win over Canvas.Right, so it is removed first.
                        Ticker.BeginAnimation(Canvas.LeftProperty, Nothing)
                        Ticker.BeginAnimation(Canvas.RightProperty, daX)
                End Select

            End If

            Exit Sub
        Catch ex As Exception
            ' Not rethrown, so callers learn of a failure only through LogEvent.
            RaiseEvent LogEvent(EventLogEntryType.Error, "StartTicker failed: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Copies alpha, red, green and blue one to one from the GDI+ colour into a new WPF brush.
    ''' </summary>
    Private Function ConvertToBrush(ByVal c As Drawing.Color) As System.Windows.Media.Brush
        On Error Resume Next
        Dim m As New System.Windows.Media.SolidColorBrush

        m.Color = Media.Color.FromArgb(c.A, c.R, c.G, c.B)

        Return m

    End Function

    ''' <summary>
    ''' CRLF is replaced first so a Windows line break becomes one space rather than two, e.g. "a"
    ''' CRLF "b" gives "a b"; Nothing is returned unchanged.
    ''' </summary>
    Private Function OneLineText(ByVal s As String) As String
        On Error Resume Next

        If Not s Is Nothing Then
            s = s.Replace(vbCrLf, " ")
            s = s.Replace(vbLf, " ")
            s = s.Replace(vbCr, " ")
        End If

        Return s

    End Function

    ''' <summary>
    ''' Each completed pass raises TickerEnded and then rebuilds the next pass from the current
    ''' properties, so changes to text, speed or direction take effect on the next pass.
    ''' </summary>
    Private Sub daX_Completed(sender As Object, e As EventArgs) Handles daX.Completed
        If Stopping = False Then
            RaiseEvent LogDebug("Ticker ended. Will be restarted.")
            RaiseEvent TickerEnded()
            StartTicker(True)
        Else
            RaiseEvent LogDebug("Ticker ended. Will not be restarted due to stop event.")
        End If
    End Sub

End Class
