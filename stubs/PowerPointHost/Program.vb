' The host example: plays PowerPoint's part over the Office stand-in. It makes a presentation,
' loads the add-in through the VSTO lifecycle, then reads one command a line from standard input
' and does what PowerPoint would do for each, printing what changed.
Module Program
    Private app As New PowerPoint.Application
    Private addIn As TP30.ThisAddIn
    Private ribbon As RibbonBase

    <STAThread>
    Sub Main()
        Dim pres As PowerPoint.Presentation = SamplePresentation("Sample.pptx")
        addIn = New TP30.ThisAddIn(New Microsoft.Office.Tools.Factory, New Host)
        ribbon = CType(CType(addIn.Start(), RibbonManager).Ribbons(0), RibbonBase)
        app.RaisePresentationOpen(pres)
        Console.WriteLine("Ready. Commands: view master|slide, select NAME, click CONTROL, type CONTROL TEXT, choose CONTROL LABEL, show, new, open, slideshow speaker|window|kiosk|window2, next, endshow, quit")

        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            Dim before As List(Of String) = State()
            Dim words() As String = line.Trim().Split(New Char() {" "c}, 3)
            Try
                Select Case words(0).ToLowerInvariant()
                    Case "view" : app.ActiveWindow.ActivePane.ViewType = If(words(1) = "master", PowerPoint.PpViewType.ppViewSlideMaster, PowerPoint.PpViewType.ppViewSlide)
                    Case "select" : app.SelectShapes(AllShapes().First(Function(s) s.Name = line.Trim().Substring(7)))
                    Case "click" : CallByName(Control(words(1)), "PerformClick", CallType.Method)
                    Case "type" : CType(Control(words(1)), RibbonEditBox).PerformTextChange(If(words.Length > 2, words(2), ""))
                    Case "choose" : CType(Control(words(1)), RibbonDropDown).PerformSelect(words(2))
                    Case "show" : before = New List(Of String)
                    Case "new" : app.NewPresentationFile(IO.Path.GetFullPath("New.pptx"))
                    ' Raises PresentationOpen again for the presentation that is already active
                    ' and opens no file, whereas PowerPoint raises that event when a file is
                    ' opened.
                    Case "open" : app.RaisePresentationOpen(app.ActivePresentation)
                    Case "slideshow"
                        app.ActivePresentation.SlideShowSettings.ShowType = [Enum].Parse(GetType(PowerPoint.PpSlideShowType), "ppShowType" & words(1), True)
                        app.ActivePresentation.SlideShowSettings.Run()
                    Case "next" : app.ActivePresentation.SlideShowWindow.View.Next()
                    Case "endshow" : app.ActivePresentation.SlideShowWindow.View.Exit()
                    Case "quit" : Exit While
                    Case Else : Console.WriteLine("Unknown command: " & line)
                End Select
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
            End Try
            For Each change As String In State().Except(before)
                Console.WriteLine(change)
            Next
            line = Console.ReadLine()
        End While
        addIn.Stop()
    End Sub

    ''' <summary>A master with a title placeholder and a text box, and one layout with a text box.</summary>
    Private Function SamplePresentation(fileName As String) As PowerPoint.Presentation
        Dim pres As PowerPoint.Presentation = New PowerPoint.Presentation(app, IO.Path.GetFullPath(fileName))
        Dim title As PowerPoint.Shape = pres.SlideMaster.Shapes.AddPlaceholder("Title 1", PowerPoint.PpPlaceholderType.ppPlaceholderTitle, 40, 20, 880, 80)
        Dim box As PowerPoint.Shape = pres.SlideMaster.Shapes.AddTextbox("TextBox 2", 0, 480, 960, 40)
        Dim layoutBox As PowerPoint.Shape = pres.SlideMaster.CustomLayouts.Add("Title Slide").Shapes.AddTextbox("TextBox 3", 0, 440, 960, 30)
        title.TextFrame.TextRange.Text = "Click to edit Master title style"
        title.TextFrame.TextRange.Font.Size = 44
        title.TextFrame.TextRange.Font.Color.RGB = &H0
        box.TextFrame.TextRange.Font.Name = "Verdana"
        box.TextFrame.TextRange.Font.Color.RGB = &HFF
        layoutBox.TextFrame.TextRange.Font.Color.RGB = &HFF0000
        Return pres
    End Function

    Private Function AllShapes() As IEnumerable(Of PowerPoint.Shape)
        Dim master As PowerPoint.Master = app.ActivePresentation.SlideMaster
        Return master.Shapes.Cast(Of PowerPoint.Shape)().Concat(master.CustomLayouts.Cast(Of PowerPoint.CustomLayout)().SelectMany(Function(l) l.Shapes.Cast(Of PowerPoint.Shape)()))
    End Function

    Private Function Controls() As IEnumerable(Of RibbonComponent)
        Dim found As New List(Of RibbonComponent)
        For Each tab As RibbonTab In ribbon.Tabs
            found.Add(tab)
            For Each group As RibbonGroup In tab.Groups
                For Each item As RibbonControl In group.Items
                    found.Add(item)
                    If TypeOf item Is RibbonBox Then found.AddRange(CType(item, RibbonBox).Items)
                Next
            Next
        Next
        Return found
    End Function

    Private Function Control(name As String) As RibbonComponent
        Return Controls().First(Function(c) c.Name = name)
    End Function

    ''' <summary>One line a shape and a ribbon control.</summary>
    Private Function State() As List(Of String)
        Dim lines As New List(Of String)
        For Each sh As PowerPoint.Shape In AllShapes()
            Dim tags As New List(Of String)
            For i As Integer = 1 To sh.Tags.Count
                tags.Add(sh.Tags.Name(i) & "=" & sh.Tags.Value(i).Replace(vbLf, "|"))
            Next
            lines.Add(String.Format("shape {0}: visible={1} text=""{2}"" tags=[{3}]", sh.Name, sh.Visible = Microsoft.Office.Core.MsoTriState.msoTrue, sh.TextFrame.TextRange.Text, String.Join("; ", tags)))
        Next
        For Each c As RibbonComponent In Controls()
            Dim value As String = ""
            If TypeOf c Is RibbonToggleButton Then value = " checked=" & CType(c, RibbonToggleButton).Checked
            If TypeOf c Is RibbonEditBox Then value = " text=""" & CType(c, RibbonEditBox).Text & """"
            If TypeOf c Is RibbonDropDown Then value = " selected=" & CType(c, RibbonDropDown).SelectedItem?.Label
            lines.Add(String.Format("control {0}: label=""{1}"" enabled={2}{3}", c.Name, c.Label, c.Enabled, value))
        Next
        Return lines
    End Function

    ''' <summary>What the VSTO runtime answers the add-in's GetHostItem with: PowerPoint's Application.</summary>
    Private Class Host
        Implements IServiceProvider
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            ' Any other service type gets Nothing here, so the add-in can only obtain PowerPoint's
            ' Application through GetHostItem.
            Return If(serviceType Is GetType(PowerPoint.Application), app, Nothing)
        End Function
    End Class
End Module
