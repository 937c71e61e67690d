''' <summary>The add-in's start, the ribbon and the options (jobs 1-4, 13-16).</summary>
Public Class AddInTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, but Host.Start returns at once after its first
    ''' run, so all tests share one add-in, one ribbon and one Messages list.
    ''' </summary>
    Public Sub New()
        Host.Start()
    End Sub

    <Fact>
    Public Sub Start_ShowsTheLicenceMessage_LabelsTheTab_AndConnectsTheEvents()
        ' Messages(0) is the first message box answered by the AnswerMessage timer, which
        ' Host.Start arms just before the add-in starts; the stub's IsLicensed always returns
        ' False, so that first box is expected to be the licence message.
        Assert.Equal("License problem or period expired.", Messages(0))
        Assert.Contains("License problem or period expired.", LogText())
        Assert.Equal("TickerPoint", Control(Of RibbonTab)("Tab1").Label)
        ' WindowSelectionChange reaches its handler: slide view disables the source buttons.
        OpenPresentation()
        ' OpenPresentation leaves the pane in slide master view, where a text box enables the
        ' source buttons; switching to slide view first is what makes the selection below disable
        ' them.
        App.ActiveWindow.ActivePane.ViewType = PowerPoint.PpViewType.ppViewSlide
        SelectShape("TextBox 3")
        Assert.False(Control(Of RibbonToggleButton)("ToggleButtonTextFiles").Enabled)
    End Sub

    <Fact>
    Public Sub Selection_EnablesSourcesForTextBoxesAndTitles_AndFillsTheOptionsOfATicker()
        ' The slide master view set by OpenPresentation is the one view in these tests where a
        ' selected text box or title enables the source buttons.
        OpenPresentation()
        SelectShape("Title 1")
        Assert.True(Control(Of RibbonToggleButton)("ToggleButtonFixedText").Enabled)

        FixedTextTicker("TextBox 3", "Hello")
        ' Setting Text directly raises no change event, so nothing is stored; leaving for Title 1
        ' and coming back makes the ribbon be refilled from TextBox 3's own ticker, whose
        ' untouched options are expected to read " - " and speed "5".
        Ui(Sub() Control(Of RibbonEditBox)("EditBoxPrefixText").Text = "")
        SelectShape("Title 1")
        SelectShape("TextBox 3")
        Assert.True(Control(Of RibbonButton)("ButtonRefresh").Enabled)
        Assert.True(Control(Of RibbonToggleButton)("ToggleButtonFixedText").Checked)
        Assert.Equal(" - ", Control(Of RibbonEditBox)("EditBoxColumnSeparator").Text)
        Assert.Equal("5", Control(Of RibbonDropDown)("DropDownSpeed").SelectedItem.Label)

        ' A body placeholder leaves the ribbon as it was; another view disables it.
        SelectShape("Body 2")
        Assert.True(Control(Of RibbonButton)("ButtonRefresh").Enabled)
        ' In normal view even a shape that holds a ticker is expected to disable Refresh and the
        ' source buttons.
        App.ActiveWindow.ActivePane.ViewType = PowerPoint.PpViewType.ppViewNormal
        SelectShape("TextBox 3")
        Assert.False(Control(Of RibbonButton)("ButtonRefresh").Enabled)
        Assert.False(Control(Of RibbonToggleButton)("ToggleButtonFixedText").Enabled)
    End Sub

    <Fact>
    Public Sub OpenAndNew_SetTheHideCheckBoxFromTheStoredTickers()
        OpenPresentation()
        ' TextBox 4 sits on the "Title Slide" layout, not on the master, so stored tickers are
        ' looked for on layouts too.
        FixedTextTicker("TextBox 4", "Layout ticker")
        Click("CheckBoxHideTPshapes")
        ' Raising PresentationOpen for the same presentation makes the add-in set the check box
        ' again from the tickers' stored hide choice; the new file has no tickers, so it comes
        ' back unchecked.
        Ui(Sub() App.RaisePresentationOpen(App.ActivePresentation))
        Assert.True(Control(Of RibbonCheckBox)("CheckBoxHideTPshapes").Checked)
        Ui(Sub() App.NewPresentationFile("New.pptx"))
        Assert.False(Control(Of RibbonCheckBox)("CheckBoxHideTPshapes").Checked)
    End Sub

    <Fact>
    Public Sub FixedText_IsStoredOnTheShapeAndShown()
        OpenPresentation()
        FixedTextTicker("TextBox 3", "Breaking news")
        Dim sh As PowerPoint.Shape = Shape("TextBox 3")
        Assert.Equal("Breaking news", sh.TextFrame.TextRange.Text)
        ' The exact tag text is pinned, the value "1", a line feed, then the text, so any change
        ' to how the connection tag is written fails here.
        Assert.Equal("1" & vbLf & "Breaking news", Tag(sh, "VALNERIO TICKERPOINT CONNECTION"))
        Assert.Equal(Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorMiddle, sh.TextFrame.VerticalAnchor)
        ' Reopening the dialog shows the stored text; Cancel keeps it.
        Dim shown As String = Nothing
        SelectShape("TextBox 3")
        ' Answer runs inside Click's UI action before PerformClick; its timer then fires on the
        ' same UI thread once the dialog is visible, reads the value it was opened with, edits it
        ' and presses Cancel.
        Click("ToggleButtonFixedText", Sub() Answer(Of TP30.FixedText)(Sub(f)
                                                                          shown = f.FixedText
                                                                          f.FixedText = "Changed"
                                                                          Press(f, "cmdCancel")
                                                                      End Sub))
        ' shown proves the dialog was filled from the stored tag; the shape text proves Cancel
        ' wrote nothing back.
        Assert.Equal("Breaking news", shown)
        Assert.Equal("Breaking news", sh.TextFrame.TextRange.Text)
    End Sub

    <Fact>
    Public Sub Options_AreStoredOnTheShapeAndUsedByTheTickerText()
        OpenPresentation()
        ' Rows end in vbCr; the first column is not "F1", so TextFileTicker marks the first row as
        ' field names and it never reaches the ticker text.
        Dim rows As String = TempFile("news.txt", "Title,Place" & vbCr & "Sun,Rome" & vbCr & "Rain,Oslo" & vbCr)
        TextFileTicker("TextBox 3", rows, {"Title", "Place"})
        Dim sh As PowerPoint.Shape = Shape("TextBox 3")
        Ui(Sub()
               ' PerformTextChange raises the change event, unlike the plain Text assignment in
               ' the selection test, so each option is written to the shape.
               Control(Of RibbonEditBox)("EditBoxColumnSeparator").PerformTextChange(" in ")
               Control(Of RibbonEditBox)("EditBoxArticleSeparator").PerformTextChange(" / ")
               Control(Of RibbonEditBox)("EditBoxPrefixText").PerformTextChange("Weather: ")
               Control(Of RibbonEditBox)("EditBoxEmptyText").PerformTextChange("Nothing")
               Control(Of RibbonEditBox)("EditBoxErrorText").PerformTextChange("Oops")
               Control(Of RibbonDropDown)("DropDownSpeed").PerformSelect("8")
               Control(Of RibbonToggleButton)("ToggleButtonScrollLeftToRight").PerformClick()
           End Sub)
        ' A fresh TPProperties reads only the shape's tags, so these asserts check what was
        ' stored, not what the ribbon shows.
        Dim props As New TP30.TPProperties(App.ActivePresentation, sh)
        Assert.Equal(TP30.TPProperties.enumTickerDirection.LeftToRight, props.TickerDirection)
        Assert.False(Control(Of RibbonToggleButton)("ToggleButtonScrollRightToLeft").Checked)
        Assert.Equal(8.0F, props.Speed)
        ' Worked case: "Sun" and "Rome" joined by " in " give "Sun in Rome", the two rows joined
        ' by " / " and prefixed give "Weather: Sun in Rome / Rain in Oslo".
        Assert.Equal("Weather: Sun in Rome / Rain in Oslo", props.ToTicker())
        Assert.Equal("Nothing", Tag(sh, "VALNERIO TICKERPOINT EMPTYTEXT"))
        IO.File.Delete(rows)
        ' TextFileTicker set a refresh rate of 1, so after 1.1 s the next call reloads, finds the
        ' file gone and is expected to start with the error text and a space.
        Threading.Thread.Sleep(1100)
        Assert.StartsWith("Oops ", props.ToTicker())
    End Sub

    <Fact>
    Public Sub HideShapes_HidesAndShowsEveryTickerShape_AndStoresTheChoice()
        OpenPresentation()
        FixedTextTicker("TextBox 3", "One")
        FixedTextTicker("TextBox 4", "Two")
        Click("CheckBoxHideTPshapes")
        ' Only ticker shapes are hidden: Title 1 holds no ticker and stays visible, while TextBox
        ' 4 on the layout is hidden and its choice stored.
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoFalse, Shape("TextBox 3").Visible)
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoFalse, Shape("TextBox 4").Visible)
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoTrue, Shape("Title 1").Visible)
        Assert.True(New TP30.TPProperties(App.ActivePresentation, Shape("TextBox 4")).HideShape)
        Click("CheckBoxHideTPshapes")
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoTrue, Shape("TextBox 4").Visible)
    End Sub

    <Fact>
    Public Sub Refresh_ShowsTheCurrentTickerText()
        OpenPresentation()
        ' With "F1" as the only column, TextFileTicker reads the file as having no header, so the
        ' single line "Old" is the data.
        Dim file As String = TempFile("refresh.txt", "Old")
        TextFileTicker("TextBox 3", file, {"F1"})
        Assert.Equal("Old", Shape("TextBox 3").TextFrame.TextRange.Text)
        IO.File.WriteAllText(file, "New")
        ' No wait follows the rewrite, so Refresh is expected to show the new content without
        ' waiting out the 1 second refresh rate.
        Click("ButtonRefresh")
        Assert.Equal("New", Shape("TextBox 3").TextFrame.TextRange.Text)
    End Sub

    <Fact>
    Public Sub MiscButtons_GoThroughTheMakersLibrary()
        Dim about As String = Nothing
        Click("ButtonMiscAbout", Sub() Answer(Of Form)(Sub(f)
                                                           about = f.Controls.OfType(Of Label).Single().Text
                                                           f.Close()
                                                       End Sub))
        Assert.Contains("Copyright", about)
        Click("ButtonMiscCheckForUpdates")
        Click("ButtonMiscHelp")
        Click("ButtonMiscWebsite")
        Dim log As String = LogText()
        ' The stub's Website logs "Open " and the full address; these product, language and
        ' version values contain nothing Uri.EscapeDataString would change, so the query appears
        ' in the log as written.
        Assert.Contains("updates?product=TP30&language=EN&version=3.0.0.0", log)
        Assert.Contains("support?product=TP30&language=EN&version=3.0.0.0", log)
    End Sub

    ''' <summary>Selects the shape and gives it a fixed-text ticker through the dialog.</summary>
    Public Shared Sub FixedTextTicker(shapeName As String, text As String)
        SelectShape(shapeName)
        Click("ToggleButtonFixedText", Sub() Answer(Of TP30.FixedText)(Sub(f)
                                                                          f.FixedText = text
                                                                          ' cmdNext accepts the dialog and the text becomes
                                                                          ' the ticker.
                                                                          Press(f, "cmdNext")
                                                                      End Sub))
    End Sub

    ''' <summary>Selects the shape and gives it a text-file ticker (header row, comma) through the dialog.</summary>
    Public Shared Sub TextFileTicker(shapeName As String, file As String, columns As String())
        SelectShape(shapeName)
        Click("ToggleButtonTextFiles", Sub() Answer(Of TP30.TextFile)(Sub(f)
                                                                         f.File = file
                                                                         ' "F1" is the name a file without a header row gives
                                                                         ' its first column (see LibraryTests), so any other
                                                                         ' first name means a header row.
                                                                         f.FirstRowContainsFieldNames = columns(0) <> "F1"
                                                                         f.Separator = ","
                                                                         ' A refresh rate of 1 is why the tests wait 1100 ms
                                                                         ' before expecting a reload.
                                                                         f.RefreshRate = 1
                                                                         ' The file's columns are read before the chosen ones
                                                                         ' are set and bound, and the dialog is closed only
                                                                         ' after Bind.
                                                                         f.PopulateDataColumns()
                                                                         f.DataColumns = columns.ToList()
                                                                         f.Bind()
                                                                         Press(f, "ButtonClose")
                                                                     End Sub))
    End Sub
End Class
