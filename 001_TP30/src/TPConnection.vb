Imports System.Data.Common

Namespace Global.ValneRio.TickerPoint.Library

    ''' <summary>
    ''' A ticker's source: fixed text, or the settings of a database, Excel, text, XML or RSS
    ''' source. Setting Type creates the part of that type and leaves the others Nothing. Text
    ''' files are read here; the other sources are read through a TPConnectionObject.
    ''' </summary>
    Public Class TPConnection
        Implements IDisposable

        ''' <summary>Stored as numbers in the shape's tags; in the same order as TPConnectionObject's.</summary>
        Public Enum enumConnectionTypes
            ''' <summary>
            ''' FixedText is 1 and the rest follow as 2 to 6. No member is 0, so a new TPConnection,
            ''' whose _type starts at 0, has no part until Type is set.
            ''' </summary>
            FixedText = 1
            DatabaseTable
            ExcelSpreadSheet
            TextFile
            XML
            RSSFeed
        End Enum

        Private _type As enumConnectionTypes
        ''' <summary>
        ''' Stays MinValue until the file is first read. TextFileConnection.OpenData, a nested
        ''' class, writes this private field after each read.
        ''' </summary>
        Private _loaded As DateTime = DateTime.MinValue

        Public Property Presentation As String
        Public Property Number As String
        Public Property FixedText As String = ""
        Public Property CustomFilter As String = ""
        Public Property DataTable As DataTable
        Public Property Modified As Boolean
        Public Property KeepAlive As Boolean
        Public Property Database As DatabaseConnection
        Public Property Excel As ExcelConnection
        Public Property Textfile As TextFileConnection
        Public Property XML As XMLConnection
        Public Property RSS As RSSConnection

        Public Sub New(presentationFullName As String)
            Presentation = presentationFullName
        End Sub

        ''' <summary>
        ''' The setter rebuilds the parts on every set, even to the same value, so a part's settings
        ''' are lost when Type is assigned again. Set Type first and fill the part after. FixedText
        ''' gets no part, leaving all five Nothing.
        ''' </summary>
        Public Property Type As enumConnectionTypes
            Get
                Return _type
            End Get
            Set(value As enumConnectionTypes)
                _type = value
                Database = If(value = enumConnectionTypes.DatabaseTable, New DatabaseConnection, Nothing)
                Excel = If(value = enumConnectionTypes.ExcelSpreadSheet, NewExcelConnection(), Nothing)
                ' The text-file part is built with this connection because its OpenData writes
                ' DataTable and the load time back here.
                Textfile = If(value = enumConnectionTypes.TextFile, NewTextFileConnection(), Nothing)
                XML = If(value = enumConnectionTypes.XML, NewXMLConnection(), Nothing)
                RSS = If(value = enumConnectionTypes.RSSFeed, NewRSSConnection(), Nothing)
            End Set
        End Property

        ''' <summary>
        ''' These functions give a new part without storing it; only the Type setter stores one.
        ''' </summary>
        Public Function NewExcelConnection() As ExcelConnection
            Return New ExcelConnection
        End Function

        Public Function NewTextFileConnection() As TextFileConnection
            Return New TextFileConnection(Me)
        End Function

        Public Function NewXMLConnection() As XMLConnection
            Return New XMLConnection
        End Function

        Public Function NewRSSConnection() As RSSConnection
            Return New RSSConnection
        End Function

        ''' <summary>The tables and views of the database part; empty when the source cannot list them.</summary>
        Public Function DataObjects() As List(Of String)
            ' Database is Nothing unless Type is DatabaseTable; the resulting
            ' NullReferenceException lands in the Catch, which gives the empty list. A
            ' Database.Type of 0 matches no Case and also ends in the empty list, without a log
            ' entry. Access and OLE DB share the OLE DB schema reader.
            Try
                Select Case Database.Type
                    Case DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
                        Return Global.TP30.Database.DatabaseSchemaOLEDB(Database.Access.ConnectionString)
                    Case DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                        Return Global.TP30.Database.DatabaseSchemaOLEDB(Database.OLEDB.ConnectionString)
                    Case DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                        Return Global.TP30.Database.DatabaseSchemaSQLServer(Database.SQLServer.ConnectionString)
                    Case DatabaseConnection.enumDatabaseTypes.ODBC
                        Return Global.TP30.Database.DatabaseSchemaODBC(Database.ODBC.ConnectionString)
                End Select
            Catch ex As Exception
                ' When PPLIB is Nothing, the ?. skips the log and the empty list is still
                ' returned.
                Global.TP30.PPLIB?.Logging.LogMessageToFile("Data objects not listed: " & ex.Message)
            End Try
            Return New List(Of String)
        End Function

        ''' <summary>The text-file ticker text, reloading the file once RefreshRate seconds have passed.</summary>
        Public Function ToTicker(columnSeparator As String, articleSeparator As String, columns As List(Of String), filter As String) As String
            ' Textfile must exist, so this is for a TextFile connection. With RefreshRate 30 and a
            ' read at 10:00:00, calls up to 10:00:29 reuse the table and one at 10:00:30 reads
            ' again; with 0 the file is read on each call. If OpenData throws, the exception
            ' leaves here and DataTable keeps its old rows.
            If DataTable Is Nothing OrElse DateTime.Now >= _loaded.AddSeconds(Textfile.RefreshRate) Then Textfile.OpenData()
            Return TickerText.FromRows(DataTable, columnSeparator, articleSeparator, columns, filter)
        End Function

        ''' <summary>
        ''' After this, DataTable is Nothing, so a later ToTicker reads the file again rather than
        ''' failing.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            DataTable?.Dispose()
            DataTable = Nothing
        End Sub

        Public Class DatabaseConnection
            ''' <summary>Stored as numbers in the shape's tags; in the same order as TPConnectionObject's.</summary>
            Public Enum enumDatabaseTypes
                ''' <summary>
                ''' Numbered 1 to 4. The Type setter below creates the matching connection class and
                ''' sets the other three to Nothing, as TPConnection.Type does for its parts.
                ''' </summary>
                MicrosoftAccess = 1
                MicrosoftSQLServer
                MicrosoftOLEDB
                ODBC
            End Enum

            Private _type As enumDatabaseTypes
            Public Property Access As AccessConnection
            Public Property SQLServer As SQLServerConnection
            Public Property OLEDB As OLEDBConnection
            Public Property ODBC As ODBCConnection

            Public Property Type As enumDatabaseTypes
                Get
                    Return _type
                End Get
                Set(value As enumDatabaseTypes)
                    _type = value
                    Access = If(value = enumDatabaseTypes.MicrosoftAccess, New AccessConnection, Nothing)
                    SQLServer = If(value = enumDatabaseTypes.MicrosoftSQLServer, New SQLServerConnection, Nothing)
                    OLEDB = If(value = enumDatabaseTypes.MicrosoftOLEDB, New OLEDBConnection, Nothing)
                    ODBC = If(value = enumDatabaseTypes.ODBC, New ODBCConnection, Nothing)
                End Set
            End Property

            ''' <summary>An Access file through the ACE OLE DB provider, with its workgroup file or database password.</summary>
            <Serializable>
            Public Class AccessConnection
                Public Property File As String = ""
                Public Property Username As String = ""
                Public Property Password As String = ""
                Public Property WorkgroupFile As String = ""

                ''' <summary>
                ''' With WorkgroupFile set, Username and Password go in as the workgroup user.
                ''' Without it, a non-empty Password becomes the database password and Username is
                ''' left out. With neither, only Provider and Data Source are written. The builder
                ''' quotes a value that contains a semicolon or quote.
                ''' </summary>
                Public Function ConnectionString() As String
                    Dim builder As New DbConnectionStringBuilder
                    builder("Provider") = "Microsoft.ACE.OLEDB.12.0"
                    builder("Data Source") = File
                    If WorkgroupFile <> "" Then
                        builder("Jet OLEDB:System Database") = WorkgroupFile
                        builder("User ID") = Username
                        builder("Password") = Password
                    ElseIf Password <> "" Then
                        builder("Jet OLEDB:Database Password") = Password
                    End If
                    Return builder.ConnectionString
                End Function
            End Class

            <Serializable>
            Public Class SQLServerConnection
                Public Property Server As String = ""
                Public Property UseNTSecurity As Boolean = True
                Public Property UseUsernameAndPassword As Boolean
                Public Property Username As String = ""
                Public Property Password As String = ""
                Public Property Database As String = ""

                Public Function ConnectionString() As String
                    Dim builder As New DbConnectionStringBuilder
                    builder("Data Source") = Server
                    builder("Initial Catalog") = Database
                    ' Integrated Security is used while UseNTSecurity is True, its default;
                    ' Username and Password reach the string only when it is False.
                    If UseNTSecurity Then
                        builder("Integrated Security") = "True"
                    Else
                        builder("User ID") = Username
                        builder("Password") = Password
                    End If
                    Return builder.ConnectionString
                End Function
            End Class

            ''' <summary>Provider holds the whole connection string the user typed.</summary>
            <Serializable>
            Public Class OLEDBConnection
                Public Property Provider As String = ""

                Public Function ConnectionString() As String
                    Return Provider
                End Function
            End Class

            ''' <summary>Server is the DSN.</summary>
            <Serializable>
            Public Class ODBCConnection
                Public Property Server As String = ""
                Public Property Username As String = ""
                Public Property Password As String = ""

                Public Function ConnectionString() As String
                    ' DSN, UID and PWD are written even when empty.
                    Dim builder As New DbConnectionStringBuilder
                    builder("DSN") = Server
                    builder("UID") = Username
                    builder("PWD") = Password
                    Return builder.ConnectionString
                End Function
            End Class
        End Class

        Public Class ExcelConnection
            Public Property Filename As String = ""

            ''' <summary>
            ''' Excel 8.0 is the ACE provider's setting for .xls workbooks. The builder wraps that
            ''' value in quotes because it contains a semicolon.
            ''' </summary>
            Public Function ConnectionString() As String
                Dim builder As New DbConnectionStringBuilder
                builder("Provider") = "Microsoft.ACE.OLEDB.12.0"
                builder("Data Source") = Filename
                builder("Extended Properties") = "Excel 8.0;"
                Return builder.ConnectionString
            End Function
        End Class

        Public Class TextFileConnection
            ''' <summary>
            ''' The owning connection; OpenData fills the owner's DataTable rather than one of this
            ''' part's own.
            ''' </summary>
            Private ReadOnly _connection As TPConnection
            Public Property Description As String = ""
            Public Property FileName As String = ""
            Public Property FirstRowFieldNames As Boolean
            Public Property Separator As String = vbTab
            ''' <summary>Seconds between two reads of the file.</summary>
            Public Property RefreshRate As Double
            Public Property Columns As New List(Of String)

            ''' <summary>
            ''' This is Friend, so outside this assembly a text-file part comes from
            ''' NewTextFileConnection or the Type setter.
            ''' </summary>
            Friend Sub New(connection As TPConnection)
                _connection = connection
            End Sub

            ''' <summary>Reads the file into the connection's DataTable.</summary>
            Public Sub OpenData()
                ' The read comes first and the time second. A failed read therefore leaves
                ' DataTable and _loaded as they were, and the next ToTicker tries again.
                _connection.DataTable = Global.TP30.Database.OpenTextFile(FileName, FirstRowFieldNames, Separator)
                _connection._loaded = DateTime.Now
            End Sub
        End Class

        Public Class XMLConnection
            Public Property Filename As String = ""
        End Class

        Public Class RSSConnection
            Public Property Filename As String = ""
        End Class

    End Class

    ''' <summary>The rows of a source as ticker text.</summary>
    Friend Module TickerText
        ''' <summary>
        ''' Each row (those DataTable.Select(filter) gives when a filter is set) as the values of
        ''' columns in that order joined by columnSeparator, and the rows joined by articleSeparator.
        ''' </summary>
        Friend Function FromRows(table As DataTable, columnSeparator As String, articleSeparator As String, columns As List(Of String), filter As String) As String
            If table Is Nothing Then Return ""
            ' A Nothing table and a table without matching rows both give "". The filter uses
            ' DataColumn.Expression syntax, as in "Price > 10".
            Dim rows() As DataRow = If(String.IsNullOrEmpty(filter), table.Select(), table.Select(filter))
            Dim articles As New List(Of String)
            For Each row As DataRow In rows
                Dim values As New List(Of String)
                For Each column As String In columns
                    ' A name in columns that the table lacks throws here; DBNull values give ""
                    ' through ToString.
                    values.Add(row(column).ToString())
                Next
                articles.Add(String.Join(columnSeparator, values))
            Next
            ' With columns {"Name", "Price"}, columnSeparator " - " and articleSeparator " +++ ",
            ' rows (A, 1) and (B, 2) give "A - 1 +++ B - 2". An empty columns list turns the same
            ' two rows into " +++ " alone.
            Return String.Join(articleSeparator, articles)
        End Function
    End Module

End Namespace
