' Starts an external ticker program for each enabled ticker shape on the slide master and its
' custom layouts when a full-screen show begins, and undoes this when the show stops. Start works
' out one points-to-pixels factor for the screen the show uses. StartShape then turns each shape's
' TPProperties into a SerializedProperties object, writes it to a temp file with BinaryFormatter
' and passes that file's path to the ticker process. Each launch is recorded as a TPShapeInfo,
' which blanks the shape's text while its ticker runs. Stop calls Reset on each record, which
' kills the process, deletes the temp file and restores the text.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Timers
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Public Class TPRuntime

    ''' <summary>
    ''' The show window; its presentation's SlideShowSettings.ShowType decides which screen the
    ''' helpers below pick and whether StartShape launches anything.
    ''' </summary>
    Private _SlideShowWindow As PowerPoint.SlideShowWindow
    Private _Presentation As PowerPoint.Presentation
    ''' <summary>
    ''' One entry per ticker process that actually started; Stop walks this list to undo each
    ''' launch.
    ''' </summary>
    Private _tickerpointshapes As List(Of TPShapeInfo)
    Private _activeSlide As Single
    Private WithEvents _t As System.Timers.Timer

    ''' <summary>
    ''' Only stores references; no screen, registry or process work happens until Start.
    ''' </summary>
    Sub New(wn As PowerPoint.SlideShowWindow)

        _SlideShowWindow = wn
        _Presentation = wn.Presentation
        _tickerpointshapes = New List(Of TPShapeInfo)

    End Sub

    ''' <summary>
    ''' Returns the started processes, master shapes first and then each custom layout's shapes in
    ''' collection order. If anything throws, a message box shows the error and the function returns
    ''' Nothing rather than an empty list, because the Catch branch has no Return.
    ''' </summary>
    Public Function Start() As List(Of Process)

        Try

            ' Despite the names, lef and top hold the slide width and height in points.
            Dim lef As Double = _SlideShowWindow.Presentation.PageSetup.SlideWidth
            Dim top As Double = _SlideShowWindow.Presentation.PageSetup.SlideHeight

            Dim factorl As Double = 800
            Dim factort As Double = 600

            Dim sz As Size = TickerPointScreen()
            ' The 800/600 defaults are always replaced here. The factors turn slide points into
            ' pixels of the screen the show runs on. The show keeps the slide's aspect ratio, so
            ' both axes take the smaller factor.
            factorl = sz.Width / lef
            sz = TickerPointScreen()
            factort = sz.Height / top
            ' Example: a 960 x 540 pt slide on a 1920 x 1200 px screen gives 2 and about 2.22; the
            ' minimum, 2, makes the slide fill the width and leaves 120 px of height for bands.
            factorl = Math.Min(factorl, factort)
            factort = factorl

            Dim AllShapes As List(Of Process) = New List(Of System.Diagnostics.Process)

            Dim pr As Process

            ' Only master and layout shapes are scanned, so tickers placed directly on ordinary
            ' slides are not started here.
            For Each sh As PowerPoint.Shape In _Presentation.SlideMaster.Shapes
                pr = StartShape(sh, factorl, factort)
                ' StartShape returns Nothing for disabled shapes, windowed show types or a missing
                ' ticker executable, and those are left out of the list.
                If Not pr Is Nothing Then AllShapes.Add(pr)
            Next

            For Each cl As PowerPoint.CustomLayout In _Presentation.SlideMaster.CustomLayouts

                For Each sh As PowerPoint.Shape In cl.Shapes
                    pr = StartShape(sh, factorl, factort)
                    If Not pr Is Nothing Then AllShapes.Add(pr)
                Next

            Next

            Return AllShapes

        Catch ex As Exception
            MsgBox(ex.Message, , My.Application.Info.ProductName)
        End Try

    End Function

    ''' <summary>
    ''' For speaker and kiosk shows, returns False only when the DisplayMonitor value is one of the
    ''' two device strings listed; any other non-empty value is logged and True is still returned.
    ''' Other show types always give True.
    ''' </summary>
    Private Function OnPrimaryScreen() As Boolean

        If _SlideShowWindow.Presentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeSpeaker Or _SlideShowWindow.Presentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeKiosk Then

            Dim s As String = Globals.ThisAddIn.Application.Version

            ' Registry.GetValue returns the "" default when the value name is missing and Nothing
            ' when the key itself is missing, so both checks below are needed.
            Dim reg As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\" & s & "\PowerPoint\Options", "DisplayMonitor", "")

            If Not reg Is Nothing Then
                If reg <> "" Then
                    Select Case reg
                        Case "\\.\DISPLAY1\Monitor0", "\\.\DISPLAY2\Monitor0"

                            Return False

                        Case Else

                            PPLIB.Logging.LogMessageToFile("Start shape unsupported monitor setting " & reg)

                    End Select
                End If
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Gives the pixel size of the screen the show runs on. Only speaker and kiosk shows consult
    ''' the DisplayMonitor setting. The candidate is the first non-primary screen in
    ''' Screen.AllScreens order. If the registry value starts with that screen's device name (case
    ''' is ignored), its bounds are returned; in every other case the primary screen's size is used.
    ''' </summary>
    Private Function TickerPointScreen() As Size

        If _SlideShowWindow.Presentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeSpeaker Or _SlideShowWindow.Presentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeKiosk Then

            Dim s As String = Globals.ThisAddIn.Application.Version

            Dim reg As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\" & s & "\PowerPoint\Options", "DisplayMonitor", "")

            Dim ps As String = Screen.PrimaryScreen.DeviceName

            Dim ss As String = ""
            ' The loop stops at the first non-primary screen; with a single screen, ss stays
            ' empty.
            For Each scr As Screen In Screen.AllScreens

                If scr.Primary Then
                    ps = scr.DeviceName
                Else
                    ss = scr.DeviceName
                    Exit For
                End If
            Next

            If Not reg Is Nothing Then
                If reg <> "" Then
                    If reg.ToString.ToUpper.StartsWith(ss.ToUpper) Then
                        For Each scr As Screen In Screen.AllScreens
                            If scr.DeviceName = ss Then
                                Return New Size(scr.Bounds.Width, scr.Bounds.Height)
                            End If
                        Next
                    End If
                End If
            End If

        End If

        Return New Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)

    End Function

    ''' <summary>
    ''' Uses the same screen choice as TickerPointScreen, but returns the chosen screen's Left and
    ''' Top packed into a Size (Width holds Left, Height holds Top). The primary screen always gives
    ''' 0, 0.
    ''' </summary>
    Private Function TickerPointScreenOffset() As Size

        If _SlideShowWindow.Presentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeSpeaker Or _SlideShowWindow.Presentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeKiosk Then

            Dim s As String = Globals.ThisAddIn.Application.Version

            Dim reg As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\" & s & "\PowerPoint\Options", "DisplayMonitor", "")

            Dim ps As String = Screen.PrimaryScreen.DeviceName

            Dim ss As String = ""
            For Each scr As Screen In Screen.AllScreens

                If scr.Primary Then
                    ps = scr.DeviceName
                Else
                    ss = scr.DeviceName
                    Exit For
                End If
            Next

            If Not reg Is Nothing Then
                If reg <> "" Then
                    If reg.ToString.ToUpper.StartsWith(ss.ToUpper) Then
                        For Each scr As Screen In Screen.AllScreens
                            If scr.DeviceName = ss Then
                                Return New Size(scr.Bounds.Left, scr.Bounds.Top)
                            End If
                        Next
                    End If
                End If
            End If

        End If

        Return New Size(0, 0)

    End Function


    ''' <summary>
    ''' Launches one ticker process for a shape and returns it, or returns Nothing without launching
    ''' when the shape is not enabled, the show is windowed, or the executable is not found.
    ''' </summary>
    Private Function StartShape(sh As PowerPoint.Shape, factorx As Double, factory As Double) As Process

        Dim tpprops As TPProperties = New TPProperties(_Presentation, sh)

        ' Comparison binds tighter than Not, so this reads as "neither windowed type": tickers run
        ' only in full-screen shows.
        If Not _SlideShowWindow.Presentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeWindow And Not _SlideShowWindow.Presentation.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeWindow2 Then

            If tpprops.Enabled Then

                Dim serprops As ValneRio.TickerPoint.Library.SerializedProperties = New ValneRio.TickerPoint.Library.SerializedProperties

                serprops.TickerDirection = tpprops.TickerDirection
                serprops.ColumnSeparator = tpprops.ColumnSeparator
                serprops.ArticleSeparator = tpprops.ArticleSeparator
                serprops.EmptyText = tpprops.EmptyText
                serprops.ErrorText = tpprops.ErrorText
                serprops.PrefixText = tpprops.PrefixText

                serprops.Speed = tpprops.Speed

                ' Slide positions are in points and are scaled by the show's factor. For example,
                ' a 960 pt wide slide on a 1920 px screen gives factorx 2, so a shape at Left
                ' 100 pt starts at 200 px.
                serprops.Top = sh.Top * factory
                serprops.Left = sh.Left * factorx
                serprops.Width = sh.Width * factorx
                serprops.Height = sh.Height * factory

                ' The offset is already in screen pixels, so it is added after scaling. For
                ' example, a secondary screen at Left 1920 and a scaled Left of 200 give 2120.
                ' So is half the black band the show leaves beside or above a slide of another
                ' aspect ratio. Each use re-reads the registry and the screen list.
                Dim screen As Size = TickerPointScreen()
                With serprops
                    ' Example: a 960 x 540 pt slide scaled by 2 on a 1920 x 1200 screen adds (1200
                    ' - 1080) / 2 = 60 px to Top, while Left gets (1920 - 1920) / 2 = 0.
                    .Top += TickerPointScreenOffset.Height + (screen.Height - _Presentation.PageSetup.SlideHeight * factory) / 2
                    .Left += TickerPointScreenOffset.Width + (screen.Width - _Presentation.PageSetup.SlideWidth * factorx) / 2
                End With

                ' Only the next assignment's value reaches the ticker: the point size times the
                ' slide scale, so 18 pt at factor 2 becomes 36.
                serprops.FontSize = sh.TextFrame.TextRange.Font.Size * 96 / 72
                serprops.FontSize = sh.TextFrame.TextRange.Font.Size * factory

                serprops.VerticalAnchor = sh.TextFrame.VerticalAnchor

                serprops.FontFamily = sh.TextFrame.TextRange.Font.Name

                serprops.TickerBackColor = sh.Fill.BackColor.RGB
                serprops.TickerForeColor = sh.TextFrame.TextRange.Font.Color.RGB

                ' Each data-source block is copied only when TPProperties has it. The fields are
                ' written into sub-objects that serprops already holds, so SerializedProperties
                ' must create Textfile, Database, Excel, XML and RSS itself, or these lines throw.
                With serprops.Connection

                    .Presentation = tpprops.Connection.Presentation
                    .Number = tpprops.Connection.Number
                    .Type = tpprops.Connection.Type
                    .FixedText = tpprops.Connection.FixedText
                    .CustomFilter = tpprops.Connection.CustomFilter
                    .Datatable = tpprops.Connection.DataTable
                    .Modified = tpprops.Connection.Modified

                    If Not tpprops.Connection.Textfile Is Nothing Then
                        .Textfile.Description = tpprops.Connection.Textfile.Description
                        .Textfile.Filename = tpprops.Connection.Textfile.FileName
                        .Textfile.FirstRowFieldNames = tpprops.Connection.Textfile.FirstRowFieldNames
                        .Textfile.RefreshRate = tpprops.Connection.Textfile.RefreshRate
                        .Textfile.Separator = tpprops.Connection.Textfile.Separator
                        .Textfile.Columns = tpprops.Connection.Textfile.Columns
                    End If

                    If Not tpprops.Connection.Database Is Nothing Then
                        .Database.Type = tpprops.Connection.Database.Type
                        .Database.Access = tpprops.Connection.Database.Access
                        .Database.ODBC = tpprops.Connection.Database.ODBC
                        .Database.OLEDB = tpprops.Connection.Database.OLEDB
                        .Database.SQLServer = tpprops.Connection.Database.SQLServer
                    End If

                    If Not tpprops.Connection.Excel Is Nothing Then
                        .Excel.Filename = tpprops.Connection.Excel.Filename
                    End If

                    If Not tpprops.Connection.XML Is Nothing Then
                        .XML.Filename = tpprops.Connection.XML.Filename
                    End If

                    If Not tpprops.Connection.RSS Is Nothing Then
                        .RSS.Filename = tpprops.Connection.RSS.Filename
                    End If

                End With

                ' ConnectionObject carries the query side of the source: SQL or table, sheet and
                ' range, columns and refresh rates. The same presence check applies to each block.
                With serprops.ConnectionObject

                    .Number = tpprops.ConnectionObject.Number
                    .ConnectionNumber = tpprops.ConnectionObject.ConnectionNumber
                    .Type = tpprops.ConnectionObject.Type
                    .Description = tpprops.ConnectionObject.Description
                    .Datatable = tpprops.ConnectionObject.DataTable
                    .KeepAlive = tpprops.ConnectionObject.KeepAlive
                    .Modified = tpprops.ConnectionObject.Modified

                    If Not tpprops.ConnectionObject.Database Is Nothing Then
                        .Database.Type = tpprops.ConnectionObject.Database.Type
                        .Database.ConnectionString = tpprops.ConnectionObject.Database.ConnectionString
                        .Database.TableDirect = tpprops.ConnectionObject.Database.TableDirect
                        .Database.SQL = tpprops.ConnectionObject.Database.SQL
                        .Database.Columns = tpprops.ConnectionObject.Database.Columns
                        .Database.RefreshRate = tpprops.ConnectionObject.Database.RefreshRate
                    End If


                    If Not tpprops.ConnectionObject.Excel Is Nothing Then
                        .Excel.Filename = tpprops.ConnectionObject.Excel.Filename
                        .Excel.Sheet = tpprops.ConnectionObject.Excel.Sheet
                        .Excel.FirstRowFieldNames = tpprops.ConnectionObject.Excel.FirstRowFieldNames
                        .Excel.Range = tpprops.ConnectionObject.Excel.Range
                        .Excel.RefreshRate = tpprops.ConnectionObject.Excel.RefreshRate
                        .Excel.Columns = tpprops.ConnectionObject.Excel.Columns
                    End If

                    If Not tpprops.ConnectionObject.XML Is Nothing Then
                        .XML.Filename = tpprops.ConnectionObject.XML.Filename
                        .XML.DataTable = tpprops.ConnectionObject.XML.DataTable
                        .XML.RefreshRate = tpprops.ConnectionObject.XML.RefreshRate
                        .XML.Columns = tpprops.ConnectionObject.XML.Columns
                    End If

                    If Not tpprops.ConnectionObject.RSS Is Nothing Then
                        .RSS.Filename = tpprops.ConnectionObject.RSS.Filename
                        .RSS.DataTable = tpprops.ConnectionObject.RSS.DataTable
                        .RSS.RefreshRate = tpprops.ConnectionObject.RSS.RefreshRate
                        .RSS.Columns = tpprops.ConnectionObject.RSS.Columns
                    End If

                End With


                ' GetTempFileName creates an empty file and returns its path; OpenOrCreate then
                ' writes into it from the start. The file is deleted later by TPShapeInfo.Reset.
                Dim filename As String = System.IO.Path.GetTempFileName

                Dim fs As New System.IO.FileStream(filename, IO.FileMode.OpenOrCreate)
                Dim binfmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                binfmt.Serialize(fs, serprops)
                fs.Close()

#If DEBUG Then

                ' The ticker executable is looked up in the folder of the add-in assembly;
                ' CodeBase is a URI, so LocalPath turns it back into a file path.
                Dim tickerpointticker As String = Path.Combine(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath), "TickerPointTicker.exe")

                If My.Computer.Name.ToLower = "dev-workstation" Then

                    tickerpointticker = "C:\ValneRio\Products\TP30\ValneRio.TickerPointTicker\bin\Debug\TickerPointTicker.exe"

                End If

#Else
            Dim tickerpointticker As String = Path.Combine(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath), "TickerPointTicker.exe")

#End If

                Dim psi As New System.Diagnostics.ProcessStartInfo

                If IO.File.Exists(tickerpointticker) Then

                    psi.FileName = tickerpointticker

                    ' Quoting keeps a temp path that contains spaces together as a single
                    ' argument.
                    psi.Arguments = """" & filename & """"

                    PPLIB.Logging.LogMessageToFile("Start shape (1) " & tickerpointticker & " " & IO.File.Exists(tickerpointticker))
                    PPLIB.Logging.LogMessageToFile("Start shape (2) " & filename & " " & IO.File.Exists(filename))

                    Dim tickerpoint As Process = Process.Start(psi)

                    ' The slide index is always 0 here. The constructor also blanks the shape's
                    ' text, so only the external ticker shows the content during the show.
                    Dim tpshapeinfo As TPShapeInfo = New TPShapeInfo(sh, tpprops, 0, filename, tickerpoint)

                    _tickerpointshapes.Add(tpshapeinfo)

                    Return tickerpoint

                Else
                    PPLIB.Logging.LogMessageToFile("Could not locate file " & tickerpointticker)
                    Application.DoEvents()

                End If


            End If

        End If

    End Function

    ''' <summary>
    ''' Fits the viewer form f to the chosen screen: top edge at 0, centred horizontally on the show
    ''' window's width, with the screen height minus 50. The Width expression reduces to the show
    ''' window width. Example: a 1920 px screen and a 1440 px window give Left 240 and Width 1440.
    ''' </summary>
    Private Sub ResizeForm(shape As PowerPoint.Shape, Ticker As ucfTicker, wn As PowerPoint.Presentation, AreaShape As PowerPoint.Shape)

        Dim lef As Double = wn.PageSetup.SlideWidth
        Dim top As Double = wn.PageSetup.SlideHeight
        Dim wwidth As Double = wn.SlideShowWindow.Width
        Dim wheight As Double = wn.SlideShowWindow.Height

        With f
            Dim wa As System.Drawing.Size = TickerPointScreen()
            .Top = 0
            .Left = 0 + (wa.Width - wn.SlideShowWindow.Width) / 2
            .Width = wa.Width - (wa.Width - wn.SlideShowWindow.Width)
            .Height = wa.Height - 50

        End With

    End Sub


    ''' <summary>
    ''' Stops and disposes the timer if there is one, hides the viewer form if one exists, then
    ''' resets every recorded ticker shape.
    ''' </summary>
    Public Sub [Stop]()

        If Not _t Is Nothing Then
            _t.Stop()
            _t.Dispose()
        End If

        If Not f Is Nothing Then
            f.Hide()
        End If

        For Each si As TPShapeInfo In _tickerpointshapes

            si.Reset()

        Next

    End Sub

    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer



    ''' <summary>
    ''' Plain storage for a slide number, kept as a Single.
    ''' </summary>
    Public Property ActiveSlide() As Single
        Get
            Return _activeSlide
        End Get
        Set(ByVal value As Single)
            _activeSlide = value
        End Set
    End Property


    ''' <summary>
    ''' Copies the shape's geometry into tpprops so that ResetState can put it back later.
    ''' ResetState must therefore follow a SaveState, or it writes back whatever tpprops already
    ''' held.
    ''' </summary>
    Private Sub SaveState(Shape As PowerPoint.Shape, tpprops As TPProperties)

        tpprops.Top = Shape.Top
        tpprops.Left = Shape.Left
        tpprops.Width = Shape.Width
        tpprops.Height = Shape.Height

    End Sub

    Private Sub ResetState(Shape As PowerPoint.Shape, tpprops As TPProperties)

        Shape.Top = tpprops.Top
        Shape.Left = tpprops.Left
        Shape.Width = tpprops.Width
        Shape.Height = tpprops.Height

    End Sub


    ''' <summary>
    ''' Holds everything UpdateShape needs, so that a timer tick can refresh one shape. As a nested
    ''' class it can call the parent's private UpdateShape. System.Timers.Timer raises Elapsed on a
    ''' thread-pool thread when no SynchronizingObject is set, so that call runs off the UI thread.
    ''' </summary>
    Class TimerEntry


        Friend Parent As TPRuntime
        Friend Type As enumShapeType
        Friend Presentation As PowerPoint.Presentation
        Friend Shape As PowerPoint.Shape
        Friend tpprops As TPProperties

        Friend WithEvents Timer As System.Timers.Timer
        Friend Duration As Single

        Friend Sub StartTimer()

        End Sub

        Friend Sub StopTimer()
            If Not Timer Is Nothing Then
                Timer.Stop()
            End If
        End Sub

        ''' <summary>
        ''' Stores the duration UpdateShape computes for this shape, then calls StartTimer again.
        ''' </summary>
        Private Sub Timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles Timer.Elapsed
            Duration = Parent.UpdateShape(Type, Presentation, Shape, tpprops)
            Me.StartTimer()
        End Sub

    End Class


    ''' <summary>
    ''' Only shapes with a text frame get updated; the duration returned is kept in a local
    ''' variable.
    ''' </summary>
    Private Sub AddShape(FirstTime As Boolean, ShapeType As enumShapeType, Presentation As PowerPoint.Presentation, Shape As PowerPoint.Shape, tpprops As TPProperties)

        Dim Entry As Single

        If Shape.HasTextFrame Then
            Entry = UpdateShape(ShapeType, Presentation, Shape, tpprops)

        End If

    End Sub

    ''' <summary>
    ''' Writes the ticker text into the shape, then scans the master's main sequence from last to
    ''' first for an effect triggered on a media bookmark whose shape has the same name. The first
    ''' such effect gets a duration of Width / 100 seconds, so a 500 pt wide shape gives 5 s, and
    ''' that value is returned; if nothing matches, the result is 0.
    ''' </summary>
    Private Function UpdateShape(ShapeType As enumShapeType, Presentation As PowerPoint.Presentation, Shape As PowerPoint.Shape, tpprops As TPProperties) As Single

        Dim duration As Single

        Shape.TextFrame.TextRange.Text = tpprops.ToTicker()

#If DEBUG Then
        ' Debug builds move the shape so its right edge sits at the slide's left edge.
        Shape.Left = -Shape.Width
#Else
#End If
        For iSeq As Integer = _Presentation.SlideMaster.TimeLine.MainSequence.Count To 1 Step -1

            If TypeOf _Presentation.SlideMaster.TimeLine.MainSequence(iSeq) Is PowerPoint.Sequence Then
                Dim seq As PowerPoint.Sequence = _Presentation.SlideMaster.TimeLine.MainSequence(iSeq)
                For i As Integer = seq.Count To 1 Step -1

                    Dim animationEffect As PowerPoint.Effect = seq.Item(i)


                    If animationEffect.Timing.TriggerType = Microsoft.Office.Interop.PowerPoint.MsoAnimTriggerType.msoAnimTriggerOnMediaBookmark AndAlso animationEffect.Shape.Name = Shape.Name Then
                        With animationEffect
                            .Timing.Duration = Shape.Width / (100)
                            duration = .Timing.Duration
                        End With
                        Return duration

                    End If
                Next
            End If
        Next

        Return duration

    End Function


    Private Sub _t_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _t.Elapsed

    End Sub

    ''' <summary>
    ''' One launched ticker: the shape, its properties, the temp configuration file, the process and
    ''' the shape's original text, kept so that Reset can undo the launch.
    ''' </summary>
    Class TPShapeInfo

        Private _shape As PowerPoint.Shape
        Private _tpprops As TPProperties
        Private _slideindex As Single
        Private _configurationfile As String
        Private _text As String
        Private _process As Process
        Private _wasVisible As Boolean

        Friend Sub New(Shape As PowerPoint.Shape, TPProps As TPProperties, SlideIndex As Single, ConfigurationFile As String, Process As Process)
            _shape = Shape
            _tpprops = TPProps
            _slideindex = SlideIndex
            _configurationfile = ConfigurationFile
            ' The original text is captured before it is cleared below; Reset compares against it
            ' and restores it.
            _text = Shape.TextFrame.TextRange.Text
            _process = Process

            If Shape.TextFrame.TextRange.Text <> "" Then
                ' The Saved flag of the active presentation is read first and written back
                ' afterwards, so clearing the text does not mark the presentation as changed.
                Dim c As Boolean = Globals.ThisAddIn.Application.ActivePresentation.Saved
                Shape.TextFrame.TextRange.Text = ""
                Globals.ThisAddIn.Application.ActivePresentation.Saved = c
            End If

        End Sub


        Friend Property Shape As PowerPoint.Shape
            Get
                Return _shape
            End Get
            Set(ByVal value As PowerPoint.Shape)
                _shape = value
            End Set
        End Property

        Friend Property TPProperties() As TPProperties
            Get
                Return _tpprops
            End Get
            Set(ByVal value As TPProperties)
                _tpprops = value
            End Set
        End Property

        ''' <summary>
        ''' Three independent Try blocks mean a failure in one step, such as Kill on a process that
        ''' has already exited, a file still in use or a deleted shape, does not skip the others.
        ''' Every error is swallowed. The text is written back only when it differs, again keeping
        ''' the Saved flag.
        ''' </summary>
        Friend Sub Reset()
            Try
                If Not _process Is Nothing Then
                    _process.Kill()
                End If
            Catch
            End Try

            Try
                If IO.File.Exists(_configurationfile) Then
                    IO.File.Delete(_configurationfile)
                End If
            Catch
            End Try

            Try
                If Not Shape Is Nothing Then
                    If Shape.TextFrame.TextRange.Text <> _text Then
                        Dim c As Boolean = Globals.ThisAddIn.Application.ActivePresentation.Saved
                        Shape.TextFrame.TextRange.Text = _text
                        Globals.ThisAddIn.Application.ActivePresentation.Saved = c
                    End If
                End If
            Catch
            End Try

        End Sub


    End Class


#Region " User Interface "


    ''' <summary>
    ''' Passed along to UpdateShape and AddShape to say whether a shape comes from the master or
    ''' from a slide.
    ''' </summary>
    Friend Enum enumShapeType

        Master
        Slide

    End Enum
    ''' <summary>
    ''' The viewer form that ResizeForm positions; Stop hides it only when it is set.
    ''' </summary>
    Private f As TP30.frmViewer

#End Region

End Class
