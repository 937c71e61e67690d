' Loads tabular data into DataTable objects from delimited text files, Excel workbooks, OLE DB,
' SQL Server and ODBC databases, XML files and RSS feeds, and lists the table and view names a
' database offers. Each public entry point wraps a matching Work function in a retry loop that
' makes up to ccRetries attempts, pausing 25 ms after each failure and rethrowing the last one.
' The database Work functions close their connection on both success and failure. The text, Excel,
' database, schema, XML and RSS Work functions rethrow any error as a plain Exception carrying
' only the original message. The RSS path also strips markup from item fields, trims them to
' column limits and parses publication dates as en-US.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Text.RegularExpressions


Module Database

   ''' <summary>
   ''' Number of attempts every public wrapper makes; with 3, a source that fails twice and then
   ''' succeeds still returns data after 50 ms of waiting in total.
   ''' </summary>
   Private Const ccRetries = 3

   ''' <summary>
   ''' Failures before the last attempt are swallowed and followed by a 25 ms pause. On attempt
   ''' ccRetries the caught exception is rethrown, so the loop ends with either a return or a throw.
   ''' </summary>
   Public Function OpenTextFile(ByVal file As String, ByVal firstrowfieldnames As Boolean, ByVal separator As String) As DataTable
      For i As Integer = 1 To ccRetries
         Try
            Return OpenTextFileWork(file, firstrowfieldnames, separator)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   ''' <summary>
   ''' Same retry pattern around OpenExcelFileWork; a new connection is built and opened on every
   ''' attempt.
   ''' </summary>
   Public Function OpenExcelFile(ByVal file As String, ByVal Sheet As String, ByVal Range As String, ByVal firstrowfieldnames As Boolean) As DataTable
      For i As Integer = 1 To ccRetries
         Try
            Return OpenExcelFileWork(file, Sheet, Range, firstrowfieldnames)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   '---oleDB
   Public Function OpenDatabaseOLEDB(ByVal connectionstring As String, ByVal sql As String, ByVal TableDirect As Boolean) As DataTable
      ' Nothing from the Work function, meaning no result set, is returned at once and is not
      ' retried, because only exceptions trigger another attempt.
      For i As Integer = 1 To ccRetries
         Try
            Return OpenDatabaseOLEDBWork(connectionstring, sql, TableDirect)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   '---SQL Server
   Public Function OpenDatabaseSQLServer(ByVal connectionstring As String, ByVal sql As String, ByVal TableDirect As Boolean) As DataTable
      ' With TableDirect True, sql is taken as a table name and the Work function puts SELECT *
      ' FROM in front of it.
      For i As Integer = 1 To ccRetries
         Try
            Return OpenDatabaseSQLServerWork(connectionstring, sql, TableDirect)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   '---ODBC
   Public Function OpenDatabaseODBC(ByVal connectionstring As String, ByVal sql As String, ByVal TableDirect As Boolean) As DataTable
      ' Same contract as the SQL Server wrapper, including the SELECT * FROM emulation of
      ' TableDirect.
      For i As Integer = 1 To ccRetries
         Try
            Return OpenDatabaseODBCWork(connectionstring, sql, TableDirect)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   '---oleDB
   Public Function DatabaseSchemaOLEDB(ByVal connectionstring As String) As List(Of String)
      ' Returns tables, views and some procedure names; a failure while reading procedures alone
      ' does not cause a retry, because the Work function swallows it.
      For i As Integer = 1 To ccRetries
         Try
            Return DatabaseSchemaOLEDBWork(connectionstring)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   '---SQL Server
   Public Function DatabaseSchemaSQLServer(ByVal connectionstring As String) As List(Of String)
      ' Retries the INFORMATION_SCHEMA query that lists base tables and views.
      For i As Integer = 1 To ccRetries
         Try
            Return DatabaseSchemaSQLServerWork(connectionstring)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   '---ODBC
   Public Function DatabaseSchemaODBC(ByVal connectionstring As String) As List(Of String)
      ' Retries the ODBC GetSchema listing; that list has no filter on table type.
      For i As Integer = 1 To ccRetries
         Try
            Return DatabaseSchemaODBCWork(connectionstring)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   ''' <summary>
   ''' A file that loads but has no table of the requested name gives Nothing, not an exception, so
   ''' no retry happens.
   ''' </summary>
   Public Function OpenXMLFile(ByVal file As String, ByVal DataTable As String) As DataTable
      For i As Integer = 1 To ccRetries
         Try
            Return OpenXMLFileWork(file, DataTable)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   ''' <summary>
   ''' The file argument is handed unchanged to the feed reader's GetFeed call.
   ''' </summary>
   Public Function OpenRSS(ByVal file As String, ByVal DataTable As String) As DataTable
      For i As Integer = 1 To ccRetries
         Try
            Return OpenRSSWork(file, DataTable)
         Catch ex As Exception
            If i = ccRetries Then Throw ex
            Threading.Thread.Sleep(25)
         End Try
      Next
   End Function

   ''' <summary>
   ''' The whole file is read into memory and split into lines, and a table with only String columns
   ''' is built from them. With firstrowfieldnames the first line supplies the column names;
   ''' otherwise the columns are named F1 to Fn, where n is the field count of the widest line.
   ''' </summary>
   Public Function OpenTextFileWork(ByVal file As String, ByVal firstrowfieldnames As Boolean, ByVal separator As String) As DataTable
      Try
         Dim table As New DataTable
         Dim filecontent() As String
         ' FileShare.Read lets other readers open the file at the same time but refuses writers
         ' while it is open.
         Dim stream As IO.FileStream = New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
         Dim streamrd As IO.StreamReader = New IO.StreamReader(stream)
         Dim FieldCount As Double

         ' Empty lines, such as the one after a final line end, are dropped, so an empty file
         ' gives no rows.
         filecontent = streamrd.ReadToEnd().Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
         stream.Close()
         streamrd.Close()

         If filecontent.Count > 0 Then
            If firstrowfieldnames = True Then

               ' Every header field becomes a column. Two identical names make Columns.Add throw,
               ' so the load fails on every retry.
               Dim fieldarray() As String = filecontent(0).Split(separator)

               For Each field As String In fieldarray
                  table.Columns.Add(field, Type.GetType("System.String"))
               Next

            Else

               ' FieldCount holds the highest field index found, which is the field count minus
               ' one. For example, lines "a,b" and "c,d,e" give upper bounds 1 and 2, so
               ' FieldCount ends at 2.
               FieldCount = 0

               For i As Double = 0 To filecontent.Count - 1
                  Dim fieldarray() As String = filecontent(i).Split(separator)
                  If FieldCount < fieldarray.GetUpperBound(0) Then
                     FieldCount = fieldarray.GetUpperBound(0)
                  End If
               Next

               ' The loop runs from 0 to FieldCount inclusive, and i + 1 makes the names
               ' one-based; in the example above it creates F1, F2 and F3.
               For i As Double = 0 To FieldCount
                  table.Columns.Add("F" + CStr(i + 1), Type.GetType("System.String"))
               Next

            End If

            ' Index of the first data line: 1 skips the header line, 0 treats every line as data.
            Dim firstrowofvalues As Double
            If firstrowfieldnames = True Then firstrowofvalues = 1 Else firstrowofvalues = 0

            ' Values fill columns from the left, and a short line leaves its remaining columns
            ' DBNull. In header mode, a data line with more fields than the header has columns
            ' makes row(j) fail, and the whole load fails with it.
            For i As Integer = firstrowofvalues To filecontent.Count - 1
               Dim valuearray() As String = filecontent(i).Split(separator)
               Dim row As DataRow = table.NewRow

               For j As Integer = valuearray.GetLowerBound(0) To valuearray.GetUpperBound(0)
                  row(j) = If(valuearray(j) Is Nothing, "", valuearray(j))
               Next

               table.Rows.Add(row)
            Next

         End If

         Return table

      Catch ex As Exception
         ' Only the message is kept; the original exception type and stack trace do not reach the
         ' caller.
         Throw New Exception(ex.Message)
      End Try
   End Function

   'Open Excel file as data
   Public Function OpenExcelFileWork(ByVal file As String, ByVal Sheet As String, ByVal Range As String, ByVal firstrowfieldnames As Boolean) As DataTable
      ' Declared outside the Try so the Catch can close a connection that was opened before the
      ' failure.
      Dim excelConnection As OleDbConnection = Nothing
      Try

         Dim excelConnectionstring As String
         Dim excelCommand As OleDbCommand
         Dim excelAdapter As OleDbDataAdapter
         Dim excelDataset As DataSet = New DataSet

         ' The file path is appended to the ACE OLE DB connection string exactly as given.
         excelConnectionstring = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + file

         ' HDR tells the provider whether the first sheet row holds column names. IMEX=1 asks it
         ' to read columns with mixed types as text.
         If firstrowfieldnames = True Then
            excelConnectionstring = excelConnectionstring + ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1;"""
         Else
            excelConnectionstring = excelConnectionstring + ";Extended Properties=""Excel 8.0;HDR=No;IMEX=1;"""
         End If

         excelConnection = New OleDbConnection(excelConnectionstring)
         excelConnection.Open()

         excelCommand = New OleDbCommand
         excelCommand.CommandType = CommandType.Text
         excelCommand.Connection = excelConnection

         ' The sheet name gets "$" so it addresses the worksheet. For example, Sheet "Data" with
         ' Range "A1:C10" queries [Data$A1:C10], while a Range of Nothing or "" queries the whole
         ' [Data$].
         If Range Is Nothing Then
            excelCommand.CommandText = "Select * from [" & Sheet & "$]"
         Else
            excelCommand.CommandText = "Select * from [" & Sheet & "$" & Range & "]"
         End If

         excelAdapter = New OleDbDataAdapter(excelCommand)
         excelAdapter.Fill(excelDataset)

         ' Trailing blank rows are removed by scanning upward from the last row. A row in which
         ' every cell is empty is deleted, and the first row holding any value stops the scan, so
         ' blank rows between data rows stay. For example, with rows x, blank, blank, rows 2 and 1
         ' are deleted and row 0 stops the loop.
         If excelDataset.Tables(0).Rows.Count > 0 Then

            Dim bFoundAValue As Boolean = False

            For r As Integer = excelDataset.Tables(0).Rows.Count - 1 To 0 Step -1

               For c As Integer = 0 To excelDataset.Tables(0).Columns.Count - 1

                  ' Concatenating with "" turns DBNull into "", so null cells and empty-text cells
                  ' both count as empty.
                  If excelDataset.Tables(0).Rows(r).Item(c) & "" <> "" Then
                     bFoundAValue = True
                     Exit For
                  End If

               Next

               If Not bFoundAValue Then excelDataset.Tables(0).Rows(r).Delete() Else Exit For

            Next

            ' Fill leaves the loaded rows Unchanged, so GetChanges is Nothing unless rows were
            ' deleted. Delete only marks a row, and AcceptChanges removes the marked rows so
            ' Rows.Count matches the trimmed table.
            Dim dsChanges As DataTable = excelDataset.Tables(0).GetChanges

            If Not (dsChanges Is Nothing) Then
               If dsChanges.Rows.Count > 0 Then
                  excelDataset.Tables(0).AcceptChanges()
               End If
            End If

         End If

         excelConnection.Close()
         Return excelDataset.Tables(0)

      Catch ex As Exception
         If excelConnection IsNot Nothing Then excelConnection.Close()
         Throw New Exception(ex.Message)
      End Try
   End Function

   'Open Database as data
   Private Function OpenDatabaseOLEDBWork(ByVal connectionstring As String, ByVal sql As String, ByVal TableDirect As Boolean) As DataTable
      ' Kept outside the Try so the Catch can close a connection that opened before the error.
      Dim oledbConnection As OleDbConnection = Nothing
      Try

         Dim dataset As DataSet = New DataSet
         Dim command As OleDbCommand
         Dim adapter As OleDbDataAdapter

         oledbConnection = New OleDbConnection(connectionstring)
         oledbConnection.Open()

         command = New OleDbCommand
         command.Connection = oledbConnection
         ' Only the OLE DB path passes TableDirect to the provider itself; the SQL Server and ODBC
         ' versions turn a table name into SELECT * FROM instead.
         If TableDirect = False Then
            command.CommandType = CommandType.Text
         Else
            command.CommandType = CommandType.TableDirect
         End If
         command.CommandText = sql

         adapter = New OleDbDataAdapter(command)
         adapter.Fill(dataset)
         ' The adapter has already copied the rows into the DataSet, so the returned table stays
         ' usable after the connection closes.
         oledbConnection.Close()

         ' Tables is empty when the command produced no result set, and the caller then receives
         ' Nothing.
         If dataset.Tables.Count > 0 Then
            Return dataset.Tables(0)
         Else
            Return Nothing
         End If

      Catch ex As Exception
         If oledbConnection IsNot Nothing Then oledbConnection.Close()
         Throw New Exception(ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Same flow as the OLE DB version: open, fill a DataSet, close, and return the first table or
   ''' Nothing.
   ''' </summary>
   Private Function OpenDatabaseSQLServerWork(ByVal connectionstring As String, ByVal sql As String, ByVal TableDirect As Boolean) As DataTable
      Dim SQLConnection As SqlConnection = Nothing
      Try

         Dim dataset As DataSet = New DataSet
         Dim command As SqlCommand
         Dim adapter As SqlDataAdapter

         SQLConnection = New SqlConnection(connectionstring)
         SQLConnection.Open()

         command = New SqlCommand
         command.Connection = SQLConnection
         If TableDirect = False Then
            command.CommandType = CommandType.Text
            command.CommandText = sql
         Else
            command.CommandType = CommandType.Text
            ' The name is concatenated without quoting, so a table name containing spaces or a
            ' schema prefix must already be written in SQL Server syntax.
            command.CommandText = "SELECT * FROM " + sql
         End If

         adapter = New SqlDataAdapter(command)
         adapter.Fill(dataset)
         SQLConnection.Close()

         If dataset.Tables.Count > 0 Then
            Return dataset.Tables(0)
         Else
            Return Nothing
         End If

      Catch ex As Exception
         If SQLConnection IsNot Nothing Then SQLConnection.Close()
         Throw New Exception(ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Mirrors the SQL Server version with ODBC classes, including the SELECT * FROM handling of
   ''' TableDirect.
   ''' </summary>
   Private Function OpenDatabaseODBCWork(ByVal connectionstring As String, ByVal sql As String, ByVal TableDirect As Boolean) As DataTable
      Dim ODBCConnection As OdbcConnection = Nothing
      Try

         Dim dataset As DataSet = New DataSet
         Dim command As OdbcCommand
         Dim adapter As OdbcDataAdapter

         ODBCConnection = New OdbcConnection(connectionstring)
         ODBCConnection.Open()

         command = New OdbcCommand
         command.Connection = ODBCConnection
         If TableDirect = False Then
            command.CommandType = CommandType.Text
            command.CommandText = sql
         Else
            command.CommandType = CommandType.Text
            command.CommandText = "SELECT * FROM " + sql
         End If

         adapter = New OdbcDataAdapter(command)
         adapter.Fill(dataset)
         ODBCConnection.Close()

         If dataset.Tables.Count > 0 Then
            Return dataset.Tables(0)
         Else
            Return Nothing
         End If

      Catch ex As Exception
         If ODBCConnection IsNot Nothing Then ODBCConnection.Close()
         Throw New Exception(ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' All four restriction values are Nothing, so the schema rowset lists tables from every catalog
   ''' and schema. Rows are then filtered by type, so system tables are left out. ToUpper makes the
   ''' type comparison case-insensitive.
   ''' </summary>
   Private Function DatabaseSchemaOLEDBWork(ByVal connectionstring As String) As List(Of String)
      Dim oledbConnection As OleDbConnection = Nothing
      Try
         Dim list As New List(Of String)
         Dim datatable As New DataTable

         oledbConnection = New OleDbConnection(connectionstring)
         oledbConnection.Open()
         datatable = oledbConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New [Object]() {Nothing, Nothing, Nothing, Nothing})

         Dim row As DataRow
         For Each row In datatable.Rows
            If row("table_type").ToString().ToUpper() = "TABLE" Or _
               row("table_type").ToString().ToUpper() = "PASS-THROUGH" Or _
               row("table_type").ToString().ToUpper() = "VIEW" Or _
               row("table_type").ToString().ToUpper() = "LINK" Then
               list.Add(row("Table_Name").ToString())
            End If
         Next

         ' Procedures are read in their own Try. Any failure there is swallowed and the table
         ' names already collected are still returned.
         Try
            datatable = oledbConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Procedures, New [Object]() {Nothing})
            Dim row2 As DataRow
            For Each row2 In datatable.Rows
               ' Only procedure rows whose Procedure_type equals 2 are added, and they come after
               ' all tables in the list.
               If row2("Procedure_type") = 2 Then
                  list.Add(row2("Procedure_Name").ToString())
               End If
            Next
         Catch
            '-----Non-critical. ignore
         End Try

         oledbConnection.Close()
         Return list

      Catch ex As Exception
         If oledbConnection IsNot Nothing Then oledbConnection.Close()
         Throw New Exception(ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Reads INFORMATION_SCHEMA.TABLES and keeps BASE TABLE and VIEW rows. Only TABLE_NAME is
   ''' returned without its schema, so one name present in two schemas appears twice.
   ''' </summary>
   Private Function DatabaseSchemaSQLServerWork(ByVal connectionstring As String) As List(Of String)
      Dim SQLConnection As SqlConnection = Nothing
      Try
         Dim list As New List(Of String)
         Dim dataset As New DataSet
         Dim command As SqlCommand
         Dim adapter As SqlDataAdapter

         SQLConnection = New SqlConnection(connectionstring)
         SQLConnection.Open()

         command = New SqlCommand
         command.Connection = SQLConnection
         command.CommandType = CommandType.Text
         command.CommandText = "SELECT * FROM INFORMATION_SCHEMA.TABLES"

         adapter = New SqlDataAdapter(command)
         adapter.Fill(dataset)
         SQLConnection.Close()

         If dataset.Tables.Count > 0 Then
            For Each row As DataRow In dataset.Tables(0).Rows
               If row("TABLE_TYPE").ToString().ToUpper() = "BASE TABLE" Or _
                  row("TABLE_TYPE").ToString().ToUpper() = "VIEW" Then
                  list.Add(row("Table_Name").ToString())
               End If
            Next
         End If

         SQLConnection.Close()
         Return list

      Catch ex As Exception
         If SQLConnection IsNot Nothing Then SQLConnection.Close()
         Throw New Exception(ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Every row of the driver's "tables" schema collection is added, whatever its type.
   ''' </summary>
   Private Function DatabaseSchemaODBCWork(ByVal connectionstring As String) As List(Of String)
      Dim ODBCConnection As OdbcConnection = Nothing
      Try
         Dim list As New List(Of String)
         Dim datatable As New DataTable

         ODBCConnection = New OdbcConnection(connectionstring)
         ODBCConnection.Open()
         datatable = ODBCConnection.GetSchema("tables")
         For Each row As DataRow In datatable.Rows
            list.Add(row("Table_Name").ToString())
         Next
         ODBCConnection.Close()

         Return list

      Catch ex As Exception
         If ODBCConnection IsNot Nothing Then ODBCConnection.Close()
         Throw New Exception(ex.Message)
      End Try
   End Function


   ''' <summary>
   ''' ReadXml infers the tables from the file's content. When no table with the requested name
   ''' exists, the function reaches its end and returns Nothing.
   ''' </summary>
   Public Function OpenXMLFileWork(ByVal file As String, ByVal Datatable As String) As DataTable
      Try
         Dim dataset As DataSet = New DataSet

         dataset.ReadXml(file)

         If dataset.Tables.Contains(Datatable) Then
            Return dataset.Tables(Datatable)
         End If

      Catch ex As Exception
         Throw New Exception(ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Fetches a feed and copies its items into a new table named "items", one row per item in feed
   ''' order.
   ''' </summary>
   Public Function OpenRSSWork(ByVal file As String, ByVal Datatable As String) As DataTable
      Try
         Dim irss As nsoftware.IPWorksSSL.Rsss = New nsoftware.IPWorksSSL.Rsss
         irss.RuntimeLicense = "YOUR_IPWORKS_RUNTIME_LICENSE"
         irss.Timeout = 60

         ' Proxy and firewall auto-detection sit in their own Try, so a failure there does not
         ' stop the feed from being fetched.
         Try
            irss.Proxy.AutoDetect = True
            irss.Firewall.AutoDetect = True

         Catch ex As Exception
         End Try

         ' Manual proxy settings come from TP30.INI in the user's Documents folder, and "" is
         ' passed as the default for every key. A failed read leaves the values at "".
         Dim IniFile As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments.ToString + "\TP30.INI"
         Dim ProxyServer As String = ""
         Dim ProxyPort As String = ""
         Dim ProxyUsername As String = ""
         Dim ProxyPassword As String = ""

         Try
            ProxyServer = modFunctions.ReadIni(IniFile, "Proxy", "Server", "")
            ProxyPort = modFunctions.ReadIni(IniFile, "Proxy", "Port", "")
            ProxyUsername = modFunctions.ReadIni(IniFile, "Proxy", "Username", "")
            ProxyPassword = modFunctions.ReadIni(IniFile, "Proxy", "Password", "")
         Catch
         End Try

         Try
            ' The manual proxy is used only when both server and port are non-empty; & "" turns
            ' Nothing into "". A non-numeric port makes Integer.Parse throw after Server has been
            ' set, and because that throw is swallowed, user and password stay unset.
            If ProxyServer & "" <> "" And ProxyPort & "" <> "" Then
               irss.Proxy.Server = ProxyServer
               irss.Proxy.Port = Integer.Parse(ProxyPort)
               irss.Proxy.User = ProxyUsername
               irss.Proxy.Password = ProxyPassword
            End If
         Catch
         End Try

         ' & "" turns a Nothing argument into an empty string before the fetch.
         irss.GetFeed(file & "")

         Dim table As New DataTable("items")

         With table
            ' Sequence is Double and PubDate is DateTime; every other column takes the default
            ' String type.
            .Columns.Add("Sequence", Type.GetType("System.Double"))
            .Columns.Add("Author")
            .Columns.Add("Category")
            .Columns.Add("CategoryDomain")
            .Columns.Add("Comments")
            .Columns.Add("Description")
            .Columns.Add("Link")
            .Columns.Add("PubDate", Type.GetType("System.DateTime"))
            .Columns.Add("Source")
            .Columns.Add("SourceURL")
            .Columns.Add("Title")
         End With

         For i As Integer = 0 To irss.Items.Count - 1

            ' Each item's fields are cleaned in place on the feed object before being copied into
            ' the row.
            irss.Items(i).Author = StripTags(irss.Items(i).Author)
            irss.Items(i).Category = StripTags(irss.Items(i).Category)
            irss.Items(i).CategoryDomain = StripTags(irss.Items(i).CategoryDomain)
            irss.Items(i).Comments = StripTags(irss.Items(i).Comments)
            irss.Items(i).Description = StripTags(irss.Items(i).Description)
            irss.Items(i).Link = StripTags(irss.Items(i).Link)
            irss.Items(i).Source = StripTags(irss.Items(i).Source)
            irss.Items(i).Title = StripTags(irss.Items(i).Title)

            Dim row As DataRow = table.NewRow()

            ' Sequence is the item's one-based position in the feed.
            row("Sequence") = i + 1
            ' A default String column has MaxLength -1, so TrimLength returns these values uncut
            ' unless a limit is set on the column; it still turns Nothing into "". Comments,
            ' Description and Title skip TrimLength.
            row("Author") = TrimLength(irss.Items(i).Author, table.Columns("Author").MaxLength)
            row("Category") = TrimLength(irss.Items(i).Category, table.Columns("Category").MaxLength)
            row("CategoryDomain") = TrimLength(irss.Items(i).CategoryDomain, table.Columns("CategoryDomain").MaxLength)
            row("Comments") = irss.Items(i).Comments
            row("Description") = irss.Items(i).Description
            row("Link") = TrimLength(irss.Items(i).Link, table.Columns("Link").MaxLength)

            ' The IsDate test runs under the thread's current culture, but the value is parsed as
            ' en-US.
            If IsDate(irss.Items(i).PubDate) Then
               row("PubDate") = ConvertDateToLocalCulture(irss.Items(i).PubDate)
            Else
               row("PubDate") = DBNull.Value
            End If

            row("Source") = TrimLength(irss.Items(i).Source, table.Columns("Source").MaxLength)
            row("SourceURL") = TrimLength(irss.Items(i).SourceURL, table.Columns("SourceURL").MaxLength)
            row("Title") = irss.Items(i).Title

            table.Rows.Add(row)
         Next

         Return table

      Catch ex As Exception
         Throw New Exception(ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Entity order matters: named entities are replaced first, then numeric references for a fixed
   ''' run of accented letters, then any remaining entity of 2 to 6 characters is deleted, and tags
   ''' are removed last. Because &amp;lsaquo; and &amp;rsaquo; become angle brackets before tag
   ''' removal, "&amp;lsaquo;b&amp;rsaquo;" ends up as "&lt;b&gt;" and is then stripped. Nothing is
   ''' returned unchanged.
   ''' </summary>
   Private Function StripTags(ByVal HTML As String) As String
      If HTML Is Nothing Then
         Return Nothing
      Else

         'Replace special tags: 
         HTML = Regex.Replace(HTML, "&nbsp;", " ", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&bull;", " * ", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&lsaquo;", "<", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&rsaquo;", ">", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&trade;", "(tm)", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&frasl;", "/", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&copy;", "(c)", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&reg;", "(r)", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&reg;", "(r)", RegexOptions.IgnoreCase)
         ' Only references 224 to 239 are translated. Any other numeric reference, such as &#240;,
         ' matches the later catch-all and is deleted instead of being converted.
         HTML = Regex.Replace(HTML, "&#224;", "à", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#225;", "á", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#226;", "â", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#227;", "ã", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#228;", "ä", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#229;", "å", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#230;", "æ", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#231;", "ç", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#232;", "è", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#233;", "é", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#234;", "ê", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#235;", "ë", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#236;", "ì", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#237;", "í", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#238;", "î", RegexOptions.IgnoreCase)
         HTML = Regex.Replace(HTML, "&#239;", "ï", RegexOptions.IgnoreCase)

         'Replace any other unrecognised tags:
         HTML = Regex.Replace(HTML, "&(.{2,6});", String.Empty, RegexOptions.IgnoreCase)

         'Replace valid HTML:
         Return Regex.Replace(HTML, "<[^>]*>", "")
      End If
   End Function

   ''' <summary>
   ''' In VB, Nothing compares equal to "", so a Nothing argument also returns 0.
   ''' </summary>
   Private Function ConvertDoubleToLocalCulture(ByVal d As String) As Double
      If d <> "" Then
         ' Parsed as en-US; the calling thread's culture is left as it is. An empty string gives 0
         ' without parsing.
         Return Convert.ToDouble(d, New System.Globalization.CultureInfo("en-US"))
      Else
         Return 0
      End If
   End Function


   ''' <summary>
   ''' A string that IsDate accepted under a day-first culture, with a day above 12, fails here, and
   ''' OpenRSSWork then reports the whole feed as failed.
   ''' </summary>
   Private Function ConvertDateToLocalCulture(ByVal d As String) As DateTime
      ' Parsed as en-US; the calling thread's culture is left as it is.
      Return Convert.ToDateTime(d, New System.Globalization.CultureInfo("en-US"))
   End Function

   ''' <summary>
   ''' The date and time strings are joined by one space and parsed together as a single en-US
   ''' value.
   ''' </summary>
   Private Function ConvertDateToLocalCulture(ByVal d As String, ByVal t As String) As DateTime
      Return Convert.ToDateTime(d + " " + t, New System.Globalization.CultureInfo("en-US"))
   End Function

   ''' <summary>
   ''' Nothing becomes "". Otherwise the string is cut only when MaxLength is 0 or more and the
   ''' length is at least MaxLength. For example, MaxLength 5 turns "abcdefg" into "abcde" and
   ''' leaves "abc" as it is, MaxLength 0 gives "", and -1 means no limit.
   ''' </summary>
   Private Function TrimLength(ByVal s As String, ByVal MaxLength As Double) As String
      If s Is Nothing Then
         Return ""
      Else
         If s.Length < MaxLength Then
            Return s
         Else
            If MaxLength > -1 Then
               Return s.Substring(0, MaxLength)
            Else
               Return s
            End If
         End If
      End If
   End Function

End Module
