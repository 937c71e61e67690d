Imports System.Net

''' <summary>The source dialogs, from the ribbon click to the shape (jobs 5-7, 9-12).</summary>
Public Class SourceTests
    ''' <summary>
    ''' Each Fact gets its own instance, so Host.Start runs before every source dialog test.
    ''' </summary>
    Public Sub New()
        Host.Start()
    End Sub

    <Fact>
    Public Sub TextFile_DialogRules_AndTheTickerFollowsTheChosenColumnOrder()
        OpenPresentation()
        ' The header row names the columns City, Sky and Degrees, in that order in the file.
        Dim file As String = TempFile("weather.csv", "City,Sky,Degrees" & vbCrLf & "Rome,Sun,24" & vbCrLf & "Oslo,Rain,9")
        Dim nextWhenMissing As Boolean, nextWhenFound As Boolean, nextWithOneColumn As Boolean, columns As String() = Nothing
        Dim filterMessage As Integer
        SelectShape("TextBox 3")
        Click("ToggleButtonTextFiles", Sub() Answer(Of TP30.TextFile)(
            Sub(f)
                Find(Of TextBox)(f, "TextBoxFile").Text = file & ".missing"
                ' ValidateChildren runs the text box validation, which sets whether Next is
                ' enabled; a missing file must leave it disabled.
                f.ValidateChildren()
                nextWhenMissing = Find(Of Button)(f, "ButtonNext").Enabled
                Find(Of TextBox)(f, "TextBoxFile").Text = file
                f.ValidateChildren()
                nextWhenFound = Find(Of Button)(f, "ButtonNext").Enabled
                f.FirstRowContainsFieldNames = True
                f.Separator = ","
                Press(f, "ButtonNext")
                Dim list As CheckedListBox = Find(Of CheckedListBox)(f, "ListBoxDataColumns")
                ' The assert expects City, Degrees, Sky, which is alphabetical, not the file's
                ' column order.
                columns = list.Items.Cast(Of String).ToArray()
                list.SetItemChecked(list.Items.IndexOf("City"), True)
                ' DoEvents lets the item-check handlers run before Next's Enabled is read, and the
                ' assert shows that one checked column is enough.
                Application.DoEvents()
                nextWithOneColumn = Find(Of Button)(f, "ButtonNext").Enabled
                list.SetItemChecked(list.Items.IndexOf("Sky"), True)
                Press(f, "ButtonNext")
                Find(Of CheckBox)(f, "CheckBoxCustomFilter").Checked = True
                Find(Of TextBox)(f, "TextBoxCustomFilter").Text = "City = 'Rome'"
                AnswerMessage()
                ' The count is taken right before the filter press, so Messages(filterMessage) is
                ' that press's result.
                filterMessage = Messages.Count
                Press(f, "ButtonCustomFilter")
                Press(f, "ButtonNext")
                Dim order As ListBox = Find(Of ListBox)(f, "ListBoxSortedDataColumns")
                order.SelectedItem = "City"
                ' Moving City down puts it below Sky, so the order page gives Sky, City.
                Press(f, "btnDown")
                ' City stays selected: up, then down again.
                Press(f, "btnUp")
                Press(f, "btnDown")
                Press(f, "ButtonClose")
            End Sub))
        Assert.False(nextWhenMissing)
        Assert.True(nextWhenFound)
        Assert.True(nextWithOneColumn)
        Assert.Equal({"City", "Degrees", "Sky"}, columns)
        Assert.Equal("Successfully tested.", Messages(filterMessage))
        ' The filter keeps only the Rome row, and Sky then City joined with " - " gives "Sun -
        ' Rome".
        Assert.Equal("Sun - Rome", Shape("TextBox 3").TextFrame.TextRange.Text)
        Assert.True(Control(Of RibbonToggleButton)("ToggleButtonTextFiles").Checked)
        ' Reopened, a third column is checked and the dialog closed without the order page.
        Click("ToggleButtonTextFiles", Sub() Answer(Of TP30.TextFile)(
            Sub(f)
                Dim list As CheckedListBox = Find(Of CheckedListBox)(f, "ListBoxDataColumns")
                list.SetItemChecked(list.Items.IndexOf("Degrees"), True)
                Press(f, "ButtonClose")
            End Sub))
        ' Closing without the order page brings back the alphabetical order City, Degrees, Sky and
        ' drops the earlier custom order, while the Rome filter is kept: "Rome - 24 - Sun".
        Assert.Equal("Rome - 24 - Sun", Shape("TextBox 3").TextFrame.TextRange.Text)
    End Sub

    <Fact>
    Public Sub XMLFile_TableAndColumnsBecomeTheTicker()
        OpenPresentation()
        Dim file As String = TempFile("news.xml", "<news><item><title>Alpha</title><source>A</source></item><item><title>Beta</title><source>B</source></item><meta><owner>x</owner></meta></news>")
        Dim tables As String() = Nothing, incomplete As Integer
        SelectShape("TextBox 4")
        Click("ToggleButtonXML", Sub() Answer(Of TP30.XMLFile)(
            Sub(f)
                ' Another file is loaded first, so the assert that "row" is missing shows the
                ' table list is refreshed when File changes.
                f.File = TempFile("other.xml", "<r><row><a>1</a></row><row><a>2</a></row></r>")
                f.File = file
                tables = Find(Of ListBox)(f, "ListBoxTables").Items.Cast(Of String).ToArray()
                f.DataTable = "item"
                f.PopulateDataColumns()
                AnswerMessage()
                incomplete = Messages.Count
                ' Closing with no columns chosen shows the incomplete message and leaves the
                ' dialog open, so the second Close below can run.
                Press(f, "ButtonClose")
                f.DataColumns = New List(Of String) From {"title"}
                f.CustomFilter = "source = 'B'"
                Press(f, "ButtonClose")
            End Sub))
        Dim sh As PowerPoint.Shape = Shape("TextBox 4")
        Assert.DoesNotContain("row", tables)
        Assert.Equal("The information is not complete. Please verify and correct.", Messages(incomplete))
        Assert.Equal("Beta", sh.TextFrame.TextRange.Text)
        ' The connection tag holds fields separated by line feeds: a type value, the file path and
        ' the filter.
        Assert.Equal("5" & vbLf & file & vbLf & "source = 'B'", Tag(sh, "VALNERIO TICKERPOINT CONNECTION"))
        ' Changed into a fixed-text ticker, the shape keeps no XML part.
        AddInTests.FixedTextTicker("TextBox 4", "Quiet day")
        ' The shape is selected again so the ribbon reads its state from the shape's current tags.
        SelectShape("TextBox 4")
        Assert.Equal("Quiet day", sh.TextFrame.TextRange.Text)
        Assert.True(Control(Of RibbonToggleButton)("ToggleButtonFixedText").Checked)
    End Sub

    <Fact>
    Public Sub RSSFeed_ServedOnThisMachine_BecomesTheTicker()
        Dim listener As New HttpListener
        ' The port is picked at random between 18000 and 18999 to make clashes with other
        ' listeners less likely.
        Dim port As Integer = 18000 + New Random().Next(1000)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim feed As String = "<rss version=""2.0""><channel><title>T</title>" &
            "<item><title>First &amp;amp; foremost</title><category domain=""d"">World</category><pubDate>Mon, 14 Dec 2026 08:00:00 GMT</pubDate></item>" &
            "<item><title>&lt;b&gt;Second&lt;/b&gt;</title><category>Local</category></item></channel></rss>"
        ' Every request gets the same feed until Stop. The exception GetContext then throws is
        ' swallowed by the empty Catch, and the loop ends once IsListening is false.
        Dim server As Threading.Tasks.Task = Threading.Tasks.Task.Run(
            Sub()
                While listener.IsListening
                    Try
                        Dim ctx As HttpListenerContext = listener.GetContext()
                        Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(feed)
                        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        ctx.Response.Close()
                    Catch
                    End Try
                End While
            End Sub)
        Dim culture As String = Nothing, original As Globalization.CultureInfo = Nothing, incomplete As Integer
        Try
            OpenPresentation()
            SelectShape("Title 1")
            Ui(Sub()
                   ' The culture is set to en-GB and checked afterwards, so reading the feed and
                   ' its pubDate must leave the thread culture as it was.
                   original = Threading.Thread.CurrentThread.CurrentCulture
                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
               End Sub)
            Click("ToggleButtonRSS", Sub() Answer(Of TP30.RSSFile)(
                Sub(f)
                    f.File = "http://127.0.0.1:" & port & "/feed"
                    f.PopulateDataColumns()
                    AnswerMessage()
                    incomplete = Messages.Count
                    Press(f, "ButtonClose")
                    ' Category then Title gives "World - First  foremost * Local - Second". The
                    ' decoded "&amp;" is removed, leaving two spaces, and the escaped bold tags
                    ' around Second are stripped.
                    f.DataColumns = New List(Of String) From {"Category", "Title"}
                    Press(f, "ButtonClose")
                End Sub))
            Ui(Sub() culture = Threading.Thread.CurrentThread.CurrentCulture.Name)
            Assert.Equal("World - First  foremost * Local - Second", Shape("Title 1").TextFrame.TextRange.Text)
            Assert.Equal("en-GB", culture)
            Assert.Equal("The information is not complete. Please verify and correct.", Messages(incomplete))
        Finally
            ' The Finally block restores the culture and stops the listener even when an assert
            ' fails, and stopping the listener also ends the server loop.
            If original IsNot Nothing Then Ui(Sub() Threading.Thread.CurrentThread.CurrentCulture = original)
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SQLServer_SettingsBecomeTags_AndTheDialogReportsTheFailure()
        OpenPresentation()
        Dim first As Integer = Messages.Count, integratedValid As Boolean
        SelectShape("TextBox 3")
        ' The ribbon then binds the new ticker's database, which cannot be reached here.
        Dim bindFailure As Exception = Record.Exception(Sub() Click("ToggleButtonMicrosoftSQLServer", Sub() Answer(Of TP30.DatabaseSQLServer)(
            Sub(f)
                ' Port 1 on the local machine is used so that every connection attempt fails.
                f.Server = "127.0.0.1,1"
                f.TableDirect = False
                f.CustomSQL = "SELECT headline FROM news"
                f.UseNTSecurity = True
                ' Integrated security with no username already counts as valid.
                integratedValid = f.AllValid()
                f.UseUsernameAndPassword = True
                f.Username = "reader"
                f.Password = "secret"
                ' The user opens the database list, which asks the server.
                AnswerMessage()
                ' OnDropDown is protected, so reflection calls it to act like opening the list,
                ' which queries the server and shows the failure message answered above.
                GetType(ComboBox).GetMethod("OnDropDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Find(Of ComboBox)(f, "ComboBoxDatabase"), {EventArgs.Empty})
                Press(f, "ButtonClose")
            End Sub)))
        Assert.NotNull(bindFailure)
        Assert.True(integratedValid)
        Assert.StartsWith("Failed to retrieve list of databases. ", Messages(first))
        Dim props As New TP30.TPProperties(App.ActivePresentation, Shape("TextBox 3"))
        Assert.Equal("127.0.0.1,1", props.Connection.Database.SQLServer.Server)
        Assert.Equal("SELECT headline FROM news", props.ConnectionObject.Database.SQL)
        Dim cs As New Data.SqlClient.SqlConnectionStringBuilder(props.ConnectionObject.Database.ConnectionString)
        Assert.Equal("reader", cs.UserID)
        ' The username choice was made after the integrated one, and the stored string keeps the
        ' last choice.
        Assert.False(cs.IntegratedSecurity)
        ' The failed bind leaves an error text in the shape instead of data.
        Assert.StartsWith("Error while retrieving data... ", Shape("TextBox 3").TextFrame.TextRange.Text)
    End Sub

    <Fact>
    Public Sub Access_SettingsBecomeTagsAndTheConnectionString()
        OpenPresentation()
        ' An empty file is enough, because only its path is stored and the database is never
        ' opened successfully.
        Dim db As String = TempFile("news.accdb", "")
        SelectShape("TextBox 3")
        ' The ribbon then binds the new ticker's database, which cannot be reached here.
        Dim bindFailure As Exception = Record.Exception(Sub() Click("ToggleButtonMicrosoftAccess", Sub() Answer(Of TP30.DatabaseAccess)(
            Sub(f)
                f.Database = db
                f.Password = "pw"
                f.TableDirect = False
                f.CustomSQL = "SELECT * FROM news"
                Press(f, "ButtonClose")
            End Sub)))
        Assert.NotNull(bindFailure)
        Dim sh As PowerPoint.Shape = Shape("TextBox 3")
        Assert.StartsWith("2" & vbLf & "1" & vbLf & db & vbLf & vbLf, Tag(sh, "VALNERIO TICKERPOINT CONNECTION"))
        ' The password is not stored as its own tag field, yet TPProperties rebuilds the
        ' connection string with it, as the next assert shows.
        Assert.DoesNotContain(vbLf & "pw" & vbLf, Tag(sh, "VALNERIO TICKERPOINT CONNECTION"))
        Dim props As New TP30.TPProperties(App.ActivePresentation, sh)
        Assert.Equal("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & db & ";Jet OLEDB:Database Password=pw", props.ConnectionObject.Database.ConnectionString)
        Assert.True(Control(Of RibbonToggleButton)("ToggleButtonMicrosoftAccess").Checked)
    End Sub

    <Fact>
    Public Sub OLEDB_TheTypedConnectionStringIsKept()
        OpenPresentation()
        SelectShape("TextBox 4")
        ' The ribbon then binds the new ticker's database, which cannot be reached here.
        Dim bindFailure As Exception = Record.Exception(Sub() Click("ToggleButtonOLEDB", Sub() Answer(Of TP30.DatabaseOLEDB)(
            Sub(f)
                ' Provider takes a whole connection string, and the test expects it to be stored
                ' unchanged.
                f.Provider = "Provider=SQLOLEDB;Data Source=db;Initial Catalog=news"
                f.TableDirect = False
                f.CustomSQL = "SELECT title FROM items"
                Press(f, "ButtonClose")
            End Sub)))
        Assert.NotNull(bindFailure)
        Dim props As New TP30.TPProperties(App.ActivePresentation, Shape("TextBox 4"))
        Assert.Equal(TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB, props.Connection.Database.Type)
        Assert.Equal("Provider=SQLOLEDB;Data Source=db;Initial Catalog=news", props.ConnectionObject.Database.ConnectionString)
        Assert.False(props.ConnectionObject.Database.TableDirect)
    End Sub

    <Fact>
    Public Sub Excel_DialogOpens_AndWithoutASheetNothingIsStored()
        OpenPresentation()
        Dim opened As Boolean, first As Integer = Messages.Count
        SelectShape("TextBox 3")
        Click("ToggleButtonExcelFiles", Sub() Answer(Of TP30.Excel)(
            Sub(f)
                opened = True
                ' Reading sheets from the empty workbook fails with the first message, so its
                ' answer is queued before File is set.
                f.File = TempFile("book.xlsx", "")
                AnswerMessage()
                f.ValidateChildren()
                f.Range = "A1:B4"
                AnswerMessage()
                ' Close with no sheet shows the incomplete message and keeps the dialog open;
                ' Cancel then closes it.
                Press(f, "ButtonClose")
                Press(f, "ButtonCancel")
            End Sub))
        Assert.True(opened)
        Assert.StartsWith("Error reading datasheets from file ", Messages(first))
        Assert.Equal("The information is not complete. Please verify and correct.", Messages.Last())
        ' No tags on the shape confirm that cancelling after the failed steps stored nothing.
        Assert.Equal(0, Shape("TextBox 3").Tags.Count)
    End Sub
End Class
