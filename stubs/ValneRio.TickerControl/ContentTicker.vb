' Stand-in for the maker's WPF ticker control: ContentTicker scrolls TickerTextToDisplay once
' across its width per Start, in Direction at Rate (pixels a second), and raises the routed event
' AnimationFinished when the pass ends.
Imports System.Windows.Media.Animation

Namespace ValneRio.TickerControl

    Public Enum TickerDirection
        RightToLeft
        LeftToRight
    End Enum

    Public Class ContentTicker
        Inherits UserControl

        Public Shared ReadOnly AnimationFinishedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("AnimationFinished", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(ContentTicker))

        Private ReadOnly _canvas As New Canvas With {.ClipToBounds = True}
        Private ReadOnly _text As New TextBlock

        Public Property Direction As TickerDirection = TickerDirection.RightToLeft
        Public Property Rate As Double = 100
        Public Property TickerFontFamily As FontFamily
        Public Property TickerFontSize As Double = 30
        Public Property TickerForecolor As Brush
        Public Property TickerTextToDisplay As String = ""
        Public Property TickerTopSpace As Double

        Public Custom Event AnimationFinished As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](AnimationFinishedEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](AnimationFinishedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
                MyBase.RaiseEvent(e)
            End RaiseEvent
        End Event

        Public Sub New()
            _canvas.Children.Add(_text)
            Content = _canvas
        End Sub

        Public Sub Start()
            If TickerFontFamily IsNot Nothing Then _text.FontFamily = TickerFontFamily
            _text.FontSize = TickerFontSize
            If TickerForecolor IsNot Nothing Then _text.Foreground = TickerForecolor
            _text.Text = TickerTextToDisplay
            Canvas.SetTop(_text, TickerTopSpace)
            _text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))

            Dim textWidth As Double = _text.DesiredSize.Width
            Dim fromX As Double = ActualWidth, toX As Double = -textWidth
            If Direction = TickerDirection.LeftToRight Then
                fromX = -textWidth
                toX = ActualWidth
            End If
            Dim pass As New DoubleAnimation(fromX, toX, New Duration(TimeSpan.FromSeconds((ActualWidth + textWidth) / Math.Max(Rate, 1))))
            AddHandler pass.Completed, Sub() RaiseEvent AnimationFinished(Me, New RoutedEventArgs(AnimationFinishedEvent, Me))
            _text.BeginAnimation(Canvas.LeftProperty, pass)
        End Sub
    End Class

End Namespace
