''' <summary>The ODBC source against the MariaDB DSN that .ci/odbc.sh sets up (job 8).</summary>
Public Class OdbcTests
    ''' <summary>
    ''' xUnit creates a new instance of the class for every Fact, so Host.Start runs before each
    ''' test in this class.
    ''' </summary>
    Public Sub New()
        Host.Start()
    End Sub

    <Fact>
    Public Sub ODBC_DialogListsTheDSN_TestsTheLogin_AndTheTickerShowsTheRows()
        OpenPresentation()
        ' Messages grows as message boxes appear, so saving its count first lets the asserts read
        ' only this test's messages: first is the failed login, first + 1 the passing login and
        ' first + 2 the filter check.
        Dim first As Integer = Messages.Count
        Dim dsns As String() = Nothing, tables As Integer = -1, columns As String() = Nothing
        SelectShape("TextBox 3")
        Click("ToggleButtonODBC", Sub() Answer(Of TP30.DatabaseODBC)(
            Sub(f)
                dsns = Find(Of ListBox)(f, "ListBoxODBC").Items.Cast(Of String).ToArray()
                f.Server = "TickerPointTest"
                f.Username = "ticker"
                ' A wrong password and then the right one make ButtonTest report one failure and
                ' then one success; each AnswerMessage is placed just before the press that shows
                ' a message box.
                f.Password = "wrong"
                AnswerMessage()
                Press(f, "ButtonTest")
                f.Password = "ticker-pw"
                AnswerMessage()
                Press(f, "ButtonTest")
                Press(f, "ButtonNext")
                ' The assert expects this list to be empty for the test login, so the test goes on
                ' with custom SQL instead of a table.
                tables = Find(Of ListBox)(f, "ListBoxDataObjects").Items.Count
                f.TableDirect = False
                f.CustomSQL = "SELECT headline, category FROM news ORDER BY id"
                Press(f, "ButtonNext")
                Dim list As CheckedListBox = Find(Of CheckedListBox)(f, "ListBoxDataColumns")
                ' The assert expects category before headline, the reverse of the SELECT order, so
                ' the column list comes back sorted rather than in query order.
                columns = list.Items.Cast(Of String).ToArray()
                ' Index 1 is headline in that sorted list, so the ticker shows only headlines.
                list.SetItemChecked(1, True)
                list.SelectedIndex = 1
                Press(f, "ButtonNext")
                f.CustomFilter = "category <> 'Weather'"
                AnswerMessage()
                Press(f, "ButtonCustomFilter")
                Press(f, "ButtonClose")
            End Sub))
        Assert.Contains("TickerPointTest", dsns)
        Assert.StartsWith("Test failed. ", Messages(first))
        Assert.Equal("Successfully tested.", Messages(first + 1))
        Assert.Equal(0, tables)
        Assert.Equal({"category", "headline"}, columns)
        Assert.Equal("Successfully tested.", Messages(first + 2))
        ' The filter drops the Weather rows, and the remaining headlines are joined with " * " in
        ' the id order of the custom SQL.
        Assert.Equal("Markets open higher * Team wins final", Shape("TextBox 3").TextFrame.TextRange.Text)
        Assert.True(Control(Of RibbonToggleButton)("ToggleButtonODBC").Checked)
    End Sub

    <Fact>
    Public Sub ODBC_TableDirectReadsTheTable_AndAFilterOnAnUnknownColumnThrows()
        ' The connection and its connection object are built in code without the dialog, with an
        ' empty string as the presentation name.
        Dim connection As New TPConnection("")
        connection.Type = TPConnection.enumConnectionTypes.DatabaseTable
        connection.Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
        connection.Database.ODBC.Server = "TickerPointTest"
        connection.Database.ODBC.Username = "ticker"
        connection.Database.ODBC.Password = "ticker-pw"
        Dim table As New TPConnectionObject("", connection) With {.Type = TPConnectionObject.enumConnectionTypes.Database}
        table.Database.Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.ODBC
        table.Database.ConnectionString = connection.Database.ODBC.ConnectionString
        table.Database.TableDirect = True
        table.Database.SQL = "news"
        ' Only one column is chosen and "id = 2" matches a single row, so neither separator
        ' appears in the result.
        Assert.Equal("Rain expected", table.ToTicker(" - ", " * ", New List(Of String) From {"headline"}, "id = 2"))
        ' A filter naming a column the table lacks must raise an exception rather than return
        ' text; ThrowsAny accepts any exception type.
        Assert.ThrowsAny(Of Exception)(Function() table.ToTicker(" - ", " * ", New List(Of String) From {"headline"}, "colour = 'red'"))
    End Sub
End Class
