Imports System.Collections.Concurrent
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-in once, through the stand-in's VSTO lifecycle as the host example does, and
''' runs all user actions on one UI thread, where armed timers answer the dialogs they open.
''' </summary>
Public Module Host
    Public ReadOnly App As New PowerPoint.Application
    ''' <summary>Every message box text the tests answered, in order.</summary>
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly _work As New BlockingCollection(Of Action)
    Private _ribbon As RibbonBase

    ''' <summary>Starts the UI thread and the add-in, once; each test class calls it first.</summary>
    Public Sub Start()
        If _ribbon IsNot Nothing Then Return
        Dim t As New Thread(Sub()
                                For Each a As Action In _work.GetConsumingEnumerable()
                                    a()
                                Next
                            End Sub) With {.IsBackground = True}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Ui(Sub()
               OpenPresentation()
               Dim addIn As New TP30.ThisAddIn(New Microsoft.Office.Tools.Factory, New Provider)
               AnswerMessage()
               _ribbon = CType(CType(addIn.Start(), RibbonManager).Ribbons(0), RibbonBase)
           End Sub)
    End Sub

    ''' <summary>Runs the action on the UI thread and waits for it.</summary>
    Public Sub Ui(action As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim
            _work.Add(Sub()
                          Try
                              action()
                          Catch ex As Exception
                              failure = ex
                          End Try
                          done.Set()
                      End Sub)
            If Not done.Wait(TimeSpan.FromSeconds(120)) Then Throw New TimeoutException("UI action did not finish")
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>A new active presentation: a master with a title and a text box, a layout with a text box.</summary>
    Public Function OpenPresentation() As PowerPoint.Presentation
        Dim pres As New PowerPoint.Presentation(App, IO.Path.Combine(IO.Path.GetTempPath(), "Test.pptx"))
        pres.SlideMaster.Shapes.AddPlaceholder("Title 1", PowerPoint.PpPlaceholderType.ppPlaceholderTitle, 40, 20, 880, 80)
        pres.SlideMaster.Shapes.AddPlaceholder("Body 2", PowerPoint.PpPlaceholderType.ppPlaceholderBody, 40, 120, 880, 300)
        pres.SlideMaster.Shapes.AddTextbox("TextBox 3", 100, 480, 760, 40).TextFrame.TextRange.Text = "Footer"
        pres.SlideMaster.CustomLayouts.Add("Title Slide").Shapes.AddTextbox("TextBox 4", 0, 440, 960, 30)
        App.ActivePresentation = pres
        App.ActiveWindow.ActivePane.ViewType = PowerPoint.PpViewType.ppViewSlideMaster
        Return pres
    End Function

    Public Function Shape(name As String) As PowerPoint.Shape
        For Each sh As PowerPoint.Shape In App.ActivePresentation.SlideMaster.Shapes
            If sh.Name = name Then Return sh
        Next
        For Each layout As PowerPoint.CustomLayout In App.ActivePresentation.SlideMaster.CustomLayouts
            For Each sh As PowerPoint.Shape In layout.Shapes
                If sh.Name = name Then Return sh
            Next
        Next
        Return Nothing
    End Function

    Public Function Tag(sh As PowerPoint.Shape, name As String) As String
        For i As Integer = 1 To sh.Tags.Count
            If sh.Tags.Name(i) = name Then Return sh.Tags.Value(i)
        Next
        Return Nothing
    End Function

    ''' <summary>The ribbon control of that designer name.</summary>
    Public Function Control(Of T As RibbonComponent)(name As String) As T
        For Each tab As RibbonTab In _ribbon.Tabs
            If tab.Name = name Then Return CType(CType(tab, Object), T)
            For Each group As RibbonGroup In tab.Groups
                For Each item As RibbonControl In group.Items
                    If item.Name = name Then Return CType(CType(item, Object), T)
                    If TypeOf item Is RibbonBox Then
                        For Each inner As RibbonControl In CType(item, RibbonBox).Items
                            If inner.Name = name Then Return CType(CType(inner, Object), T)
                        Next
                    End If
                Next
            Next
        Next
        Throw New ArgumentException(name)
    End Function

    ''' <summary>The user selects the shape (on the UI thread).</summary>
    Public Sub SelectShape(name As String)
        Ui(Sub() App.SelectShapes(Shape(name)))
    End Sub

    ''' <summary>The user clicks a ribbon control; answer arms the dialog it opens first.</summary>
    Public Sub Click(name As String, Optional answer As Action = Nothing)
        Ui(Sub()
               answer?.Invoke()
               CallByName(Control(Of RibbonComponent)(name), "PerformClick", CallType.Method)
           End Sub)
    End Sub

    ''' <summary>Arms a one-shot timer on the UI thread that hands the next open form of type T to act.</summary>
    Public Sub Answer(Of T As Form)(act As Action(Of T))
        Arm(Function(f) TypeOf f Is T AndAlso f.Visible, Sub(f) act(CType(f, T)))
    End Sub

    ''' <summary>Arms a timer that records the next message box's text and presses its button.</summary>
    Public Sub AnswerMessage()
        Arm(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible,
            Sub(f)
                Dim field As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Messages.Add(If(field IsNot Nothing, CStr(field.GetValue(f)), f.Text))
                f.DialogResult = DialogResult.OK
                f.Close()
            End Sub)
    End Sub

    Private Sub Arm(found As Func(Of Form, Boolean), act As Action(Of Form))
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If found(f) Then
                                           timer.Stop()
                                           timer.Dispose()
                                           act(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>The named control of a dialog.</summary>
    Public Function Find(Of T As Windows.Forms.Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Public Sub Press(form As Form, name As String)
        Find(Of Button)(form, name).PerformClick()
    End Sub

    Public Function TempFile(name As String, content As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "tp30-" & Guid.NewGuid().ToString("N").Substring(0, 8) & "-" & name)
        IO.File.WriteAllText(path, content)
        Return path
    End Function

    Public Function LogText() As String
        Dim log As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ValneRio", "TickerPoint.log")
        Return If(IO.File.Exists(log), IO.File.ReadAllText(log), "")
    End Function

    Private Class Provider
        Implements IServiceProvider
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType Is GetType(PowerPoint.Application), App, Nothing)
        End Function
    End Class
End Module
