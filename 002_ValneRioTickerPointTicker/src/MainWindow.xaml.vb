' Hosts a scrolling ticker control and feeds it settings and text. Callers set the ticker
' properties and then call StartTicker, which copies them onto contentTicker and starts it. When
' an animation pass ends, the handler reads the text again, restarts the control and brings the
' window to the front as topmost, so the ticker loops with fresh text. Text is always flattened to
' one line before display. Exceptions are logged and swallowed, not raised.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow
    Inherits System.Windows.Window
    ''' <summary>
    ''' Source of the ticker text, read again on every start and every restart, so changes to it
    ''' appear on the next pass.
    ''' </summary>
    Private _tpprops As TPProperties

    Public Property TickerProperties As TPProperties
        Get
            Return _tpprops
        End Get
        Set(value As TPProperties)
            _tpprops = value
        End Set
    End Property
    ''' <summary>
    ''' Handed to the control's Rate; defaults to 1.
    ''' </summary>
    Private _speed As Double = 1
    Public Property TickerSpeed As Double
        Get
            Return _speed
        End Get
        Set(value As Double)
            _speed = value
        End Set
    End Property
    Private _direction As TPProperties.enumTickerDirection = TPProperties.enumTickerDirection.RightToLeft
    Public Property TickerDirection As TPProperties.enumTickerDirection
        Get
            Return _direction
        End Get
        Set(value As TPProperties.enumTickerDirection)
            _direction = value
        End Set
    End Property
    Private _fontsize As Double = 30

    Public Property TickerFontSize As Double
        Get
            Return _fontsize
        End Get
        Set(value As Double)
            _fontsize = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a FontFamily but exposed as a string, and StartTicker builds a new FontFamily from
    ''' that string.
    ''' </summary>
    Private _fontfamily As FontFamily = New FontFamily("Arial")
    Public Property TickerFontFamily As String
        Get
            Return _fontfamily.ToString
        End Get
        Set(value As String)
            ' A name that cannot become a FontFamily throws here; the exception is swallowed and
            ' the previous family (Arial by default) is kept.
            Try
                Dim f As New FontFamily(value)
                If f IsNot Nothing Then
                    _fontfamily = f
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property
    Private _foreground As Brush
    Public Property TickerForeGround As Brush
        Get
            Return _foreground
        End Get
        Set(value As Brush)
            _foreground = value
        End Set
    End Property
    ''' <summary>
    ''' Compared with the Office MsoVerticalAnchor values, and only msoAnchorTop is tested.
    ''' </summary>
    Private _verticalAnchor As Single

    Public Property VerticalAnchor As Single
        Get
            Return _verticalAnchor
        End Get
        Set(value As Single)
            _verticalAnchor = value
        End Set
    End Property

    Public Sub StartTicker(Run As Boolean)
        Try
            pplib.Logging.LogMessageToFile("Show ticker")
            With contentTicker
                ' Only these two directions are mapped, and any other value leaves the control's
                ' current direction unchanged.
                Select Case TickerDirection
                    Case TPProperties.enumTickerDirection.RightToLeft
                        .Direction = Global.ValneRio.TickerControl.ValneRio.TickerControl.TickerDirection.RightToLeft

                    Case TPProperties.enumTickerDirection.LeftToRight
                        .Direction = Global.ValneRio.TickerControl.ValneRio.TickerControl.TickerDirection.LeftToRight
                End Select
                .Rate = TickerSpeed
                .TickerFontFamily = New FontFamily(TickerFontFamily)
                .TickerFontSize = TickerFontSize
                .TickerForecolor = TickerForeGround
                ' Reads from _tpprops, so TickerProperties must be set first; if it is Nothing,
                ' the exception is caught and logged and Start is never reached.
                .TickerTextToDisplay = OneLineText(_tpprops.ToTicker)
                pplib.Logging.LogMessageToFile("Ticker text: " & .TickerTextToDisplay)
                .TickerTopSpace = 0

                If _verticalAnchor = Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorTop Then
                    .TickerTopSpace = 0
                End If

                .Start()
                pplib.Logging.LogMessageToFile("StartTicker initiated")
            End With
        Catch ex As Exception
            pplib.Logging.LogMessageToFile("StartTicker failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the text from TickerProperties on every pass, so updated text shows without another
    ''' StartTicker call.
    ''' </summary>
    Private Sub contentTicker_AnimationFinished(sender As Object, e As RoutedEventArgs)
        Try
            pplib.Logging.LogMessageToFile("AnimationFinished")

            With contentTicker
                .TickerTextToDisplay = OneLineText(_tpprops.ToTicker)
                .Start()
                pplib.Logging.LogMessageToFile("Ticker text: " & .TickerTextToDisplay)
            End With
            ' Invoke runs BringToFront synchronously on the window's dispatcher at Normal
            ' priority, before Topmost is set.
            Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf BringToFront))

            pplib.Logging.LogMessageToFile("topmost set")
            Topmost = True
            pplib.Logging.LogMessageToFile("topmost set done")

        Catch ex As Exception
            pplib.Logging.LogMessageToFile("contentTicker_AnimationFinished error: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the state to Normal first so that a minimized or maximized window is restored before it
    ''' is activated.
    ''' </summary>
    Private Sub BringToFront()
        Try
            WindowState = Windows.WindowState.Normal
            Activate()
        Catch ex As Exception
            pplib.Logging.LogMessageToFile("BringToFront error: " & ex.Message)
        End Try
    End Sub

    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub

    Private Sub contentTicker_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles contentTicker.SizeChanged
        ' Errors are ignored, so logging a size change never raises.
        On Error Resume Next
        pplib.Logging.LogMessageToFile("contentTicker_SizeChanged" & e.NewSize.Height & " " & e.NewSize.Width)
    End Sub

    ''' <summary>
    ''' Replaces CRLF before the single characters so that each pair becomes one space, not two; for
    ''' example, "a" &amp; vbCrLf &amp; "b" gives "a b". Nothing is returned unchanged.
    ''' </summary>
    Private Function OneLineText(ByVal s As String) As String
        On Error Resume Next
        If s IsNot Nothing Then
            s = s.Replace(vbCrLf, " ")
            s = s.Replace(vbLf, " ")
            s = s.Replace(vbCr, " ")
        End If
        Return s
    End Function
End Class
