' Stand-in for PowerPoint's object model (Microsoft.Office.Interop.PowerPoint): an in-memory
' application, presentation, slide master, layouts and shapes, with the members the add-in calls
' and the ones a host uses to play PowerPoint's part. Enum values are Office's documented numbers.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpViewType
        ppViewSlide = 1
        ppViewSlideMaster = 2
        ppViewNormal = 9
    End Enum

    Public Enum PpSelectionType
        ppSelectionNone = 0
        ppSelectionSlides = 1
        ppSelectionShapes = 2
        ppSelectionText = 3
    End Enum

    Public Enum PpPlaceholderType
        ppPlaceholderTitle = 1
        ppPlaceholderBody = 2
        ppPlaceholderCenterTitle = 3
        ppPlaceholderSubtitle = 4
    End Enum

    Public Enum PpSlideShowType
        ppShowTypeSpeaker = 1
        ppShowTypeWindow = 2
        ppShowTypeKiosk = 3
        ppShowTypeWindow2 = 4
    End Enum

    Public Enum PpSlideShowState
        ppSlideShowRunning = 1
        ppSlideShowPaused = 2
        ppSlideShowDone = 5
    End Enum

    Public Enum PpSlideShowPointerType
        ppSlideShowPointerNone = 0
        ppSlideShowPointerArrow = 1
        ppSlideShowPointerAlwaysHidden = 3
    End Enum

    Public Enum PpAutoSize
        ppAutoSizeNone = 0
        ppAutoSizeShapeToFitText = 1
    End Enum

    Public Enum MsoAnimTriggerType
        msoAnimTriggerNone = 0
        msoAnimTriggerOnPageClick = 1
        msoAnimTriggerOnMediaBookmark = 5
    End Enum

    Public Class Application
        Public Event NewPresentation(Pres As Presentation)
        Public Event PresentationOpen(Pres As Presentation)
        Public Event SlideShowBegin(Wn As SlideShowWindow)
        Public Event SlideShowNextSlide(Wn As SlideShowWindow)
        Public Event SlideShowEnd(Pres As Presentation)
        Public Event WindowSelectionChange(Sel As Selection)

        ''' <summary>
        ''' Fixed here; PowerPoint reports the version that is running.
        ''' </summary>
        Public Property Version As String = "16.0"
        Public Property ActivePresentation As Presentation
        Public Property ActiveWindow As New DocumentWindow
        Public ReadOnly Property SlideShowWindows As New SlideShowWindows
        Public Property Left As Single = 0
        Public Property Top As Single = 0
        Public Property Width As Single = 1024
        Public Property Height As Single = 768

        ''' <summary>Makes a new presentation the active one, as File > New does.</summary>
        Public Function NewPresentationFile(fullName As String) As Presentation
            ActivePresentation = New Presentation(Me, fullName)
            RaiseEvent NewPresentation(ActivePresentation)
            Return ActivePresentation
        End Function

        Public Sub RaisePresentationOpen(Pres As Presentation)
            ActivePresentation = Pres
            RaiseEvent PresentationOpen(Pres)
        End Sub

        ''' <summary>The user selects these shapes: the selection changes and the event follows.</summary>
        Public Sub SelectShapes(ParamArray shapes() As Shape)
            ActiveWindow.Selection = New Selection(shapes)
            RaiseEvent WindowSelectionChange(ActiveWindow.Selection)
        End Sub

        Friend Sub OnSlideShowBegin(Wn As SlideShowWindow)
            SlideShowWindows.Items.Add(Wn)
            RaiseEvent SlideShowBegin(Wn)
        End Sub

        Friend Sub OnSlideShowNextSlide(Wn As SlideShowWindow)
            RaiseEvent SlideShowNextSlide(Wn)
        End Sub

        Friend Sub OnSlideShowEnd(Wn As SlideShowWindow)
            SlideShowWindows.Items.Remove(Wn)
            Wn.Presentation.SlideShowWindow = Nothing
            RaiseEvent SlideShowEnd(Wn.Presentation)
        End Sub
    End Class

    Public Class Presentation
        Public ReadOnly Property Application As Application
        Public Property FullName As String
        ''' <summary>The file name without its folder, as in the window titles.</summary>
        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(FullName)
            End Get
        End Property
        ''' <summary>
        ''' Stays msoTrue here whatever changes, whereas PowerPoint sets msoFalse once the
        ''' presentation is edited.
        ''' </summary>
        Public Property Saved As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property SlideMaster As New Master
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property SlideShowSettings As SlideShowSettings
        Public Property SlideShowWindow As SlideShowWindow

        Public Sub New(app As Application, fullName As String)
            Application = app
            Me.FullName = fullName
            SlideShowSettings = New SlideShowSettings(Me)
        End Sub
    End Class

    Public Class PageSetup
        Public Property SlideWidth As Single = 960
        Public Property SlideHeight As Single = 540
    End Class

    Public Class Master
        Public ReadOnly Property Shapes As New Shapes
        Public ReadOnly Property CustomLayouts As New CustomLayouts
        Public ReadOnly Property TimeLine As New TimeLine
    End Class

    Public Class CustomLayouts
        Implements IEnumerable
        Private ReadOnly _items As New List(Of CustomLayout)
        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As CustomLayout
            Get
                Return _items(index - 1)
            End Get
        End Property
        Public Function Add(name As String) As CustomLayout
            Dim layout As New CustomLayout With {.Name = name}
            _items.Add(layout)
            Return layout
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class CustomLayout
        Public Property Name As String
        Public ReadOnly Property Shapes As New Shapes
    End Class

    Public Class Shapes
        Implements IEnumerable
        Private ReadOnly _items As New List(Of Shape)
        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Shape
            Get
                Return _items(index - 1)
            End Get
        End Property
        ''' <summary>
        ''' PowerPoint's AddTextbox takes a text orientation first and names the shape itself; here
        ''' the first argument is the shape's name.
        ''' </summary>
        Public Function AddTextbox(name As String, left As Single, top As Single, width As Single, height As Single) As Shape
            Return Add(New Shape(name, MsoShapeType.msoTextBox, left, top, width, height))
        End Function
        ''' <summary>
        ''' PowerPoint's AddPlaceholder has no name argument and restores a deleted placeholder of
        ''' the given type; this one adds a new shape under the given name.
        ''' </summary>
        Public Function AddPlaceholder(name As String, type As PpPlaceholderType, left As Single, top As Single, width As Single, height As Single) As Shape
            Dim sh As New Shape(name, MsoShapeType.msoPlaceholder, left, top, width, height)
            sh.PlaceholderFormat.Type = type
            Return Add(sh)
        End Function
        Private Function Add(sh As Shape) As Shape
            _items.Add(sh)
            Return sh
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class Shape
        Public Property Name As String
        Public Property Type As MsoShapeType
        Public ReadOnly Property PlaceholderFormat As New PlaceholderFormat
        Public Property HasTextFrame As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property TextFrame As New TextFrame
        Public ReadOnly Property Fill As New FillFormat
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Property Visible As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property Tags As New Tags

        Public Sub New(name As String, type As MsoShapeType, left As Single, top As Single, width As Single, height As Single)
            Me.Name = name
            Me.Type = type
            Me.Left = left
            Me.Top = top
            Me.Width = width
            Me.Height = height
        End Sub
    End Class

    Public Class PlaceholderFormat
        Public Property Type As PpPlaceholderType
    End Class

    Public Class TextFrame
        Public Property AutoSize As PpAutoSize = PpAutoSize.ppAutoSizeShapeToFitText
        Public Property VerticalAnchor As MsoVerticalAnchor = MsoVerticalAnchor.msoAnchorTop
        Public Property WordWrap As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property TextRange As New TextRange
    End Class

    Public Class TextRange
        Public Property Text As String = ""
        Public ReadOnly Property Font As New Font
    End Class

    Public Class Font
        Public Property Size As Single = 18
        Public Property Name As String = "Arial"
        Public ReadOnly Property Color As New ColorFormat
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer
    End Class

    Public Class FillFormat
        Public ReadOnly Property BackColor As New ColorFormat
    End Class

    ''' <summary>Names are stored upper-cased, as PowerPoint does; Add replaces a value in place.</summary>
    Public Class Tags
        Private ReadOnly _names As New List(Of String)
        Private ReadOnly _values As New List(Of String)
        Public ReadOnly Property Count As Integer
            Get
                Return _names.Count
            End Get
        End Property
        Public Sub Add(Name As String, Value As String)
            Dim i As Integer = _names.IndexOf(Name.ToUpperInvariant())
            If i >= 0 Then
                _values(i) = Value
            Else
                _names.Add(Name.ToUpperInvariant())
                _values.Add(Value)
            End If
        End Sub
        Public Sub Delete(Name As String)
            Dim i As Integer = _names.IndexOf(Name.ToUpperInvariant())
            If i >= 0 Then
                _names.RemoveAt(i)
                _values.RemoveAt(i)
            End If
        End Sub
        Public Function Name(Index As Integer) As String
            Return _names(Index - 1)
        End Function
        Public Function Value(Index As Integer) As String
            Return _values(Index - 1)
        End Function
    End Class

    Public Class DocumentWindow
        Public Property Selection As New Selection()
        Public ReadOnly Property ActivePane As New Pane
    End Class

    Public Class Pane
        Public Property ViewType As PpViewType = PpViewType.ppViewNormal
    End Class

    Public Class Selection
        Public ReadOnly Property ShapeRange As ShapeRange
        Public Sub New(ParamArray shapes() As Shape)
            ShapeRange = New ShapeRange(shapes)
        End Sub
        ''' <summary>
        ''' Gives only ppSelectionShapes or ppSelectionNone here; PowerPoint also reports slide and
        ''' text selections.
        ''' </summary>
        Public ReadOnly Property Type As PpSelectionType
            Get
                Return If(ShapeRange.Count > 0, PpSelectionType.ppSelectionShapes, PpSelectionType.ppSelectionNone)
            End Get
        End Property
    End Class

    ''' <summary>Type and PlaceholderFormat are the first shape's, as for a single selection.</summary>
    Public Class ShapeRange
        Private ReadOnly _shapes As List(Of Shape)
        Public Sub New(shapes() As Shape)
            _shapes = New List(Of Shape)(shapes)
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _shapes.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Shape
            Get
                Return _shapes(index - 1)
            End Get
        End Property
        ''' <summary>
        ''' With several shapes of different types, PowerPoint gives msoShapeTypeMixed; this stub
        ''' answers with the first shape's type.
        ''' </summary>
        Public ReadOnly Property Type As MsoShapeType
            Get
                Return _shapes(0).Type
            End Get
        End Property
        Public ReadOnly Property PlaceholderFormat As PlaceholderFormat
            Get
                Return _shapes(0).PlaceholderFormat
            End Get
        End Property
    End Class

    Public Class SlideShowSettings
        Private ReadOnly _presentation As Presentation
        Public Property ShowType As PpSlideShowType = PpSlideShowType.ppShowTypeSpeaker
        Public Sub New(presentation As Presentation)
            _presentation = presentation
        End Sub
        ''' <summary>Starts the show: a slide show window opens and SlideShowBegin is raised.</summary>
        Public Function Run() As SlideShowWindow
            Dim wn As New SlideShowWindow(_presentation)
            _presentation.SlideShowWindow = wn
            _presentation.Application.OnSlideShowBegin(wn)
            Return wn
        End Function
    End Class

    Public Class SlideShowWindows
        Friend ReadOnly Items As New List(Of SlideShowWindow)
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As SlideShowWindow
            Get
                Return Items(index - 1)
            End Get
        End Property
    End Class

    Public Class SlideShowWindow
        Public ReadOnly Property Presentation As Presentation
        Public ReadOnly Property View As SlideShowView
        Public Property Width As Single = 1024
        Public Property Height As Single = 768
        Public Sub New(presentation As Presentation)
            Me.Presentation = presentation
            View = New SlideShowView(Me)
        End Sub
        ''' <summary>
        ''' Empty here; in PowerPoint it brings the slide show window to the front.
        ''' </summary>
        Public Sub Activate()
        End Sub
    End Class

    Public Class SlideShowView
        Private ReadOnly _window As SlideShowWindow
        Public Property CurrentShowPosition As Integer = 1
        Public Property State As PpSlideShowState = PpSlideShowState.ppSlideShowRunning
        Public Property PointerType As PpSlideShowPointerType = PpSlideShowPointerType.ppSlideShowPointerArrow
        Public Sub New(window As SlideShowWindow)
            _window = window
        End Sub
        Public Sub [Next]()
            CurrentShowPosition += 1
            _window.Presentation.Application.OnSlideShowNextSlide(_window)
        End Sub
        ''' <summary>Ends the show: the window closes and SlideShowEnd is raised.</summary>
        Public Sub [Exit]()
            State = PpSlideShowState.ppSlideShowDone
            _window.Presentation.Application.OnSlideShowEnd(_window)
        End Sub
    End Class

    Public Class TimeLine
        Public ReadOnly Property MainSequence As New Sequence
    End Class

    ''' <summary>
    ''' No member adds an effect, so this sequence stays empty with Count 0. PowerPoint's main
    ''' sequence lists the animations set on the slide master.
    ''' </summary>
    Public Class Sequence
        Private ReadOnly _effects As New List(Of Effect)
        Public ReadOnly Property Count As Integer
            Get
                Return _effects.Count
            End Get
        End Property
        ''' <summary>
        ''' Returns Object where PowerPoint returns Effect, so callers reach the effect late-bound.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As Object
            Get
                Return _effects(index - 1)
            End Get
        End Property
    End Class

    Public Class Effect
        Public Property Shape As Shape
        Public ReadOnly Property Timing As New Timing
    End Class

    Public Class Timing
        Public Property TriggerType As MsoAnimTriggerType = MsoAnimTriggerType.msoAnimTriggerOnPageClick
        Public Property Duration As Single
    End Class

End Namespace
