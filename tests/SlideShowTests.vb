Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>The slide show (job 17) and the settings file the ticker program reads (job 18).</summary>
Public Class SlideShowTests
    ''' <summary>
    ''' xUnit builds a fresh instance for every Fact, so the host is started before each slide show
    ''' test.
    ''' </summary>
    Public Sub New()
        Host.Start()
    End Sub

    <Fact>
    Public Sub SlideShowBegin_WithTheLicenceRefused_ShowsTheMessageAndStartsNothing()
        Dim pres As PowerPoint.Presentation = OpenPresentation()
        AddInTests.FixedTextTicker("TextBox 3", "Show me")
        Dim first As Integer = Messages.Count
        Ui(Sub()
               ' Starting the show raises the licence message, so its answer is queued inside the
               ' same block, before Run.
               AnswerMessage()
               pres.SlideShowSettings.Run()
           End Sub)
        Assert.Equal("License problem or period expired.", Messages(first))
        ' The text is the same during the show and after Exit, so no ticker was started and
        ' nothing needed restoring.
        Assert.Equal("Show me", Shape("TextBox 3").TextFrame.TextRange.Text)
        Ui(Sub() pres.SlideShowWindow.View.Exit())
        Assert.Equal("Show me", Shape("TextBox 3").TextFrame.TextRange.Text)
    End Sub

    <Fact>
    Public Sub TPRuntime_StartsATickerPerShape_WithItsScaledSettings_AndStopRestoresTheShape()
        Dim pres As PowerPoint.Presentation = OpenPresentation()
        Dim file As String = TempFile("show.txt", "Headline" & vbCr & "Sun" & vbCr & "Rain")
        AddInTests.TextFileTicker("TextBox 3", file, {"Headline"})
        Dim sh As PowerPoint.Shape = Shape("TextBox 3")
        ' A colour is set on the shape so that the settings file can be checked to carry the same
        ' value to the ticker program.
        sh.TextFrame.TextRange.Font.Color.RGB = &HFF
        ' A 4:3 slide on the 16:9 screen: the show scales both axes by 2 and centres the slide.
        pres.PageSetup.SlideWidth = 720
        ' The presentation is marked saved so the last assert can check that emptying and
        ' restoring the shape text leaves it saved.
        pres.Saved = Microsoft.Office.Core.MsoTriState.msoTrue
        Dim runtime As New TP30.TPRuntime(New PowerPoint.SlideShowWindow(pres))
        ' Start returns the processes it launched; only TextBox 3 holds a ticker, so one process
        ' is expected.
        Dim processes As List(Of Process) = runtime.Start()

        Assert.Equal(1, processes.Count)
        ' The process argument is the quoted path of the settings file, and Trim removes the
        ' surrounding quotes.
        Dim settingsFile As String = processes(0).StartInfo.Arguments.Trim(""""c)
        Assert.EndsWith("TickerPointTicker.exe", processes(0).StartInfo.FileName)
        ' While the external ticker runs, the shape's own text is emptied.
        Assert.Equal("", sh.TextFrame.TextRange.Text)
        Dim sp As SerializedProperties
        Using s As New IO.FileStream(settingsFile, IO.FileMode.Open)
            ' The file is read with a BinaryFormatter and SerializedPropertiesBinder, and the
            ' result is cast to SerializedProperties.
            sp = CType(New BinaryFormatter With {.Binder = New SerializedPropertiesBinder}.Deserialize(s), SerializedProperties)
        End Using
        ' These are screen coordinates after the scaling and centring described in the comment
        ' above, not slide points, so changing the slide size or the screen changes them.
        Assert.Equal(440.0F, sp.Left)
        Assert.Equal(1520.0F, sp.Width)
        Assert.Equal(960.0F, sp.Top)
        Assert.Equal(&HFF, sp.TickerForeColor)
        Assert.Equal(CInt(Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorMiddle), sp.VerticalAnchor)
        ' The settings keep the source file path unchanged, so the ticker program reads the same
        ' file.
        Assert.Equal(file, sp.Connection.Textfile.Filename)

        ' Stop must put the ticker text back into the shape, delete the settings file and keep the
        ' saved flag, as the next three asserts check.
        runtime.Stop()
        ' The header row "Headline" is left out, and the two data rows Sun and Rain are joined
        ' with " * ".
        Assert.Equal("Sun * Rain", sh.TextFrame.TextRange.Text)
        Assert.False(IO.File.Exists(settingsFile))
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoTrue, pres.Saved)
    End Sub

    <Fact>
    Public Sub TPRuntime_AWindowedShowStartsNoTicker()
        Dim pres As PowerPoint.Presentation = OpenPresentation()
        AddInTests.FixedTextTicker("TextBox 3", "Windowed")
        ' In a windowed show, Start returns an empty list and the shape keeps its fixed text.
        pres.SlideShowSettings.ShowType = PowerPoint.PpSlideShowType.ppShowTypeWindow
        Assert.Empty(New TP30.TPRuntime(New PowerPoint.SlideShowWindow(pres)).Start())
        Assert.Equal("Windowed", Shape("TextBox 3").TextFrame.TextRange.Text)
    End Sub

    <Fact>
    Public Sub SettingsFile_RebuildsTheTickerPropertiesAndItsText()
        Dim pres As PowerPoint.Presentation = OpenPresentation()
        Dim file As String = TempFile("ticker.xml", "<news><item><title>One</title></item><item><title>Two</title></item></news>")
        Dim sh As PowerPoint.Shape = Shape("TextBox 4")
        Dim stored As New TP30.TPProperties(pres, sh)
        Dim conn As New TPConnection(pres.FullName) With {.Type = TPConnection.enumConnectionTypes.XML}
        conn.XML.Filename = file
        Dim obj As New TPConnectionObject(pres.FullName, conn) With {.Type = TPConnectionObject.enumConnectionTypes.XML}
        obj.XML.Filename = file
        obj.XML.DataTable = "item"
        obj.XML.Columns = New List(Of String) From {"title"}
        ' WriteTags stores the XML connection and object on the shape, and Start later builds the
        ' settings file from what is stored there.
        stored.WriteTags(conn, obj)
        ' The separator is set after WriteTags and still reaches the settings file, so this setter
        ' must also store its value on the shape.
        stored.ArticleSeparator = " + "
        Dim runtime As New TP30.TPRuntime(New PowerPoint.SlideShowWindow(pres))
        ' Only TextBox 4 holds a ticker here, so the first process belongs to it.
        Dim settingsFile As String = runtime.Start()(0).StartInfo.Arguments.Trim(""""c)

        ' What TickerPointTicker's Application_Startup does with the file, below the window.
        Dim sp As SerializedProperties
        Using s As New IO.FileStream(settingsFile, IO.FileMode.Open)
            sp = CType(New BinaryFormatter With {.Binder = New SerializedPropertiesBinder}.Deserialize(s), SerializedProperties)
        End Using
        ' Only the XML fields and the two text settings are copied; anything else in the file is
        ' ignored by this rebuild.
        Dim props As New TP30.TPProperties With {.ArticleSeparator = sp.ArticleSeparator, .PrefixText = sp.PrefixText}
        props.Connection.Type = sp.Connection.Type
        props.Connection.XML.Filename = sp.Connection.XML.Filename
        With props.ConnectionObject
            .Type = sp.ConnectionObject.Type
            .XML.Filename = sp.ConnectionObject.XML.Filename
            .XML.DataTable = sp.ConnectionObject.XML.DataTable
            .XML.RefreshRate = sp.ConnectionObject.XML.RefreshRate
            .XML.Columns = sp.ConnectionObject.XML.Columns
        End With
        ' Stop runs before the assert because the file has already been read, and it deletes the
        ' settings file and restores the shape. The two items One and Two, joined with " + ", give
        ' "One + Two".
        runtime.Stop()
        Assert.Equal("One + Two", props.ToTicker())
    End Sub
End Class
