''' <summary>The rules of ValneRio.TickerPoint.Library and the tags it is stored in, on data the tests make.</summary>
Public Class LibraryTests
    Public Sub New()
        ' The tags test needs App and OpenPresentation, so the shared host must be running.
        Host.Start()
    End Sub

    Private Shared Function TextFileConnection(file As String, header As Boolean, refreshRate As Double) As TPConnection
        Dim conn As New TPConnection("") With {.Type = TPConnection.enumConnectionTypes.TextFile}
        conn.Textfile.FileName = file
        conn.Textfile.FirstRowFieldNames = header
        ' Every file made with this helper uses ";" between fields.
        conn.Textfile.Separator = ";"
        conn.Textfile.RefreshRate = refreshRate
        Return conn
    End Function

    <Fact>
    Public Sub ToTicker_ReloadsOnlyAfterTheRefreshRate_AndNoRowsGiveAnEmptyText()
        Dim file As String = TempFile("rate.txt", "Name;Age" & vbCr & "Ann;30" & vbCr & "Bob;40")
        Dim conn As TPConnection = TextFileConnection(file, True, 1)
        Dim columns As New List(Of String) From {"Age", "Name"}
        ' Columns come out in the listed order, not the file's: Age ": " Name gives "30: Ann",
        ' rows joined by " | ".
        Assert.Equal("30: Ann | 40: Bob", conn.ToTicker(": ", " | ", columns, ""))
        ' The filter "Age > 35" is expected to keep only Bob's row.
        Assert.Equal("40: Bob", conn.ToTicker(": ", " | ", columns, "Age > 35"))
        IO.File.WriteAllText(file, "Name;Age")
        ' The file now holds only its header, but less than the 1 second refresh rate has passed,
        ' so the rows loaded before are expected to be reused.
        Assert.Equal("30: Ann | 40: Bob", conn.ToTicker(": ", " | ", columns, ""))
        Threading.Thread.Sleep(1100)
        ' After 1.1 s the file is read again; with no data rows the result is an empty string with
        ' no separators.
        Assert.Equal("", conn.ToTicker(": ", " | ", columns, ""))
    End Sub

    <Fact>
    Public Sub TextFileWithoutHeader_TakesItsColumnsFromTheWidestLine()
        ' No header: the first line has two fields and the second three, and the columns F1 to F3
        ' are expected to come from the wider line.
        Dim conn As TPConnection = TextFileConnection(TempFile("wide.txt", "a;b" & vbCr & "c;d;e"), False, 60)
        conn.Textfile.OpenData()
        Assert.Equal({"F1", "F2", "F3"}, conn.DataTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        ' Worked case: row "a;b" has no F3, giving "b" and the separator, "b-"; row "c;d;e" gives
        ' "d-e"; joined: "b- * d-e".
        Assert.Equal("b- * d-e", conn.ToTicker("-", " * ", New List(Of String) From {"F2", "F3"}, ""))
    End Sub

    <Fact>
    Public Sub XMLSource_AMissingTableGivesNoText_AndAMissingFileThrows()
        Dim obj As New TPConnectionObject("", Nothing) With {.Type = TPConnectionObject.enumConnectionTypes.XML}
        obj.XML.Filename = TempFile("t.xml", "<r><row><a>1</a></row></r>")
        ' The file's repeated element is "row", so asking for table "other" is expected to give no
        ' text rather than an error.
        obj.XML.DataTable = "other"
        Assert.Equal("", obj.ToTicker(" ", " ", New List(Of String) From {"a"}, ""))
        obj.XML.Filename &= ".missing"
        ' The loaded table is cleared so the second call starts from no data and must open the
        ' renamed file, which is expected to throw.
        obj.DataTable = Nothing
        Assert.ThrowsAny(Of Exception)(Function() obj.ToTicker(" ", " ", New List(Of String) From {"a"}, ""))
    End Sub

    <Theory>
    <InlineData("FixedText")>
    <InlineData("Access")>
    <InlineData("SQLServer")>
    <InlineData("OLEDB")>
    <InlineData("ODBC")>
    <InlineData("Excel")>
    <InlineData("TextFile")>
    <InlineData("XML")>
    <InlineData("RSS")>
    Public Sub Tags_WrittenByWriteTags_AreReadBackWithTheConnectionString(source As String)
        ' Each case opens a new presentation, so tags written by another case never reach this
        ' shape.
        Dim pres As PowerPoint.Presentation = OpenPresentation()
        Dim sh As PowerPoint.Shape = Shape("TextBox 3")
        Dim conn As New TPConnection(pres.FullName)
        Dim obj As New TPConnectionObject(pres.FullName, conn)
        Dim columns As New List(Of String) From {"b", "a"}
        ' A filter spanning two lines checks that a line break inside a value survives the tag
        ' round trip; a fixed-text ticker is not expected to keep it.
        conn.CustomFilter = "a > 1" & vbCrLf & "or a < 0"
        Select Case source
            Case "FixedText"
                conn.Type = TPConnection.enumConnectionTypes.FixedText
                conn.FixedText = "Fixed"
            ' Settings are split here: the file name goes on the connection, sheet, range, header,
            ' rate and columns on the connection object; a text file keeps all of its settings on
            ' the connection.
            Case "Excel"
                conn.Type = TPConnection.enumConnectionTypes.ExcelSpreadSheet
                conn.Excel.Filename = "/data/book.xlsx"
                obj.Type = TPConnectionObject.enumConnectionTypes.ExcelSpreadSheet
                obj.Excel.Sheet = "Sheet1"
                obj.Excel.Range = "A1:B9"
                obj.Excel.FirstRowFieldNames = True
                obj.Excel.RefreshRate = 30
                obj.Excel.Columns = columns
            Case "TextFile"
                conn.Type = TPConnection.enumConnectionTypes.TextFile
                conn.Textfile.FileName = "/data/list.txt"
                conn.Textfile.FirstRowFieldNames = True
                conn.Textfile.Separator = vbTab
                conn.Textfile.RefreshRate = 30
                conn.Textfile.Columns = columns
            Case "XML", "RSS"
                conn.Type = If(source = "XML", TPConnection.enumConnectionTypes.XML, TPConnection.enumConnectionTypes.RSSFeed)
                obj.Type = If(source = "XML", TPConnectionObject.enumConnectionTypes.XML, TPConnectionObject.enumConnectionTypes.RSSFeed)
                ' table is typed Object so the same three assignments work by late binding on
                ' either the XML or the RSS settings.
                Dim table As Object = If(source = "XML", CObj(obj.XML), CObj(obj.RSS))
                If source = "XML" Then conn.XML.Filename = "/data/feed" Else conn.RSS.Filename = "/data/feed"
                table.DataTable = "items"
                table.RefreshRate = 30
                table.Columns = columns
            Case Else
                conn.Type = TPConnection.enumConnectionTypes.DatabaseTable
                obj.Type = TPConnectionObject.enumConnectionTypes.Database
                Select Case source
                    Case "Access"
                        conn.Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
                        conn.Database.Access.File = "/data/news.accdb"
                        conn.Database.Access.Username = "Admin"
                        conn.Database.Access.WorkgroupFile = "/data/system.mdw"
                    Case "SQLServer"
                        conn.Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                        conn.Database.SQLServer.Server = "db1"
                        conn.Database.SQLServer.Database = "news"
                    Case "OLEDB"
                        conn.Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                        conn.Database.OLEDB.Provider = "Provider=Any;Data Source=x"
                    Case "ODBC"
                        conn.Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                        conn.Database.ODBC.Server = "NewsDSN"
                        conn.Database.ODBC.Username = "u"
                        ' The password must never appear in the connection tag, yet it is expected
                        ' back in the ODBC connection string read from the tags.
                        conn.Database.ODBC.Password = "secret-pw"
                End Select
                obj.Database.Type = conn.Database.Type
                obj.Database.SQL = "SELECT *" & vbCrLf & "FROM news"
                obj.Database.TableDirect = True
                obj.Database.RefreshRate = 30
                obj.Database.Columns = columns
        End Select
        Dim writer As New TP30.TPProperties(pres, sh)
        ' WriteTags stores both objects on the shape; a second TPProperties on the same shape then
        ' reads them back.
        writer.WriteTags(conn, obj)

        Assert.DoesNotContain("secret-pw", Tag(sh, "VALNERIO TICKERPOINT CONNECTION"))
        Dim read As New TP30.TPProperties(pres, sh)
        Assert.True(read.Enabled())
        Assert.Equal(conn.Type, read.Connection.Type)
        If source <> "FixedText" Then Assert.Equal("a > 1" & vbCrLf & "or a < 0", read.Connection.CustomFilter)
        Select Case source
            Case "FixedText"
                Assert.Equal("Fixed", read.ToTicker())
            Case "Excel"
                Assert.Equal("/data/book.xlsx", read.ConnectionObject.Excel.Filename)
                Assert.Equal({"Sheet1", "A1:B9", "True", "30"}, {read.ConnectionObject.Excel.Sheet, read.ConnectionObject.Excel.Range, CStr(read.ConnectionObject.Excel.FirstRowFieldNames), CStr(read.ConnectionObject.Excel.RefreshRate)})
                Assert.Equal(columns, read.ConnectionObject.Excel.Columns)
                ' The Excel connection string is expected to be built from the file name alone,
                ' with the ACE provider and "Excel 8.0" extended properties.
                Assert.Equal("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=/data/book.xlsx;Extended Properties=""Excel 8.0;""", read.Connection.Excel.ConnectionString())
            Case "TextFile"
                Assert.Equal(vbTab, read.Connection.Textfile.Separator)
                Assert.True(read.Connection.Textfile.FirstRowFieldNames)
                Assert.Equal(30.0, read.Connection.Textfile.RefreshRate)
                Assert.Equal(columns, read.Connection.Textfile.Columns)
            Case "XML"
                Assert.Equal({"/data/feed", "items"}, {read.ConnectionObject.XML.Filename, read.ConnectionObject.XML.DataTable})
                Assert.Equal(columns, read.ConnectionObject.XML.Columns)
            Case "RSS"
                Assert.Equal({"/data/feed", "items"}, {read.ConnectionObject.RSS.Filename, read.ConnectionObject.RSS.DataTable})
                Assert.Equal(columns, read.ConnectionObject.RSS.Columns)
            Case Else
                Assert.Equal(CInt(conn.Database.Type), CInt(read.ConnectionObject.Database.Type))
                Assert.Equal({"SELECT *" & vbCrLf & "FROM news", "True", "30"}, {read.ConnectionObject.Database.SQL, CStr(read.ConnectionObject.Database.TableDirect), CStr(read.ConnectionObject.Database.RefreshRate)})
                Assert.Equal(columns, read.ConnectionObject.Database.Columns)
                Dim expected As String = ""
                Select Case source
                    ' Access is expected to add the workgroup file as the system database, the
                    ' user name, and an empty password since none was set.
                    Case "Access" : expected = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=/data/news.accdb;Jet OLEDB:System Database=/data/system.mdw;User ID=Admin;Password="
                    ' With no user name given, SQL Server is expected to use integrated security.
                    Case "SQLServer" : expected = "Data Source=db1;Initial Catalog=news;Integrated Security=True"
                    ' For OLEDB the Provider field holds the whole connection string, which is
                    ' expected back unchanged.
                    Case "OLEDB" : expected = "Provider=Any;Data Source=x"
                    Case "ODBC" : expected = "DSN=NewsDSN;UID=u;PWD=secret-pw"
                End Select
                Assert.Equal(expected, read.ConnectionObject.Database.ConnectionString)
        End Select
    End Sub

    <Fact>
    Public Sub ReadIni_FindsTheKeyInItsSection_ElseTheDefault()
        ' "Server" first appears under [General], the wrong section; the [proxy] header is lower
        ' case and its key is padded with spaces, so a match has to ignore case and trim.
        Dim ini As String = TempFile("TP30.INI", "[General]" & vbCrLf & "Server=wrong" & vbCrLf & "[proxy]" & vbCrLf & " server = proxy.local " & vbCrLf & "Port=3128")
        Assert.Equal("proxy.local", TP30.modFunctions.ReadIni(ini, "Proxy", "Server", ""))
        Assert.Equal("none", TP30.modFunctions.ReadIni(ini, "Proxy", "User", "none"))
        ' A missing file is expected to give the default rather than throw.
        Assert.Equal("x", TP30.modFunctions.ReadIni(ini & ".missing", "Proxy", "Server", "x"))
    End Sub
End Class
