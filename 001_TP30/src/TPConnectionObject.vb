Namespace Global.ValneRio.TickerPoint.Library

    ''' <summary>
    ''' What a ticker reads from its connection: the table or query of a database, the sheet and
    ''' range of an Excel file, the table of an XML file or the items of an RSS feed. Setting Type
    ''' creates the part of that type; its OpenData fills DataTable.
    ''' </summary>
    Public Class TPConnectionObject

        ''' <summary>Stored as numbers in the shape's tags; in the same order as TPConnection's.</summary>
        Public Enum enumConnectionTypes
            ''' <summary>
            ''' Database = 2 here lines up with DatabaseTable = 2 in TPConnection, so one stored
            ''' number means the same in both. FixedText and TextFile create no part here, so
            ''' OpenData does nothing for them and RefreshRate gives 0.
            ''' </summary>
            FixedText = 1
            Database
            ExcelSpreadSheet
            TextFile
            XML
            RSSFeed
        End Enum

        Private _type As enumConnectionTypes
        ''' <summary>
        ''' Written only by Fill, which the parts call after a read.
        ''' </summary>
        Private _loaded As DateTime = DateTime.MinValue

        Public Property Connection As TPConnection
        Public Property Number As String
        Public Property ConnectionNumber As String
        Public Property Description As String = ""
        Public Property DataTable As DataTable
        Public Property KeepAlive As Boolean
        Public Property Modified As Boolean
        Public Property Database As DatabaseConnection
        Public Property Excel As ExcelConnection
        Public Property XML As XMLConnection
        Public Property RSS As RSSConnection

        Public Sub New(presentationFullName As String, connection As TPConnection)
            Me.Connection = connection
        End Sub

        ''' <summary>
        ''' As in TPConnection.Type, each set replaces the parts with fresh ones owned by this
        ''' object and drops the old part's settings.
        ''' </summary>
        Public Property Type As enumConnectionTypes
            Get
                Return _type
            End Get
            Set(value As enumConnectionTypes)
                _type = value
                Database = If(value = enumConnectionTypes.Database, New DatabaseConnection(Me), Nothing)
                Excel = If(value = enumConnectionTypes.ExcelSpreadSheet, New ExcelConnection(Me), Nothing)
                XML = If(value = enumConnectionTypes.XML, New XMLConnection(Me), Nothing)
                RSS = If(value = enumConnectionTypes.RSSFeed, New RSSConnection(Me), Nothing)
            End Set
        End Property

        ''' <summary>Fills DataTable from the part of the current type.</summary>
        Public Sub OpenData()
            ' A type with no part, or Type 0, matches no Case and leaves DataTable as it is.
            Select Case Type
                Case enumConnectionTypes.Database
                    Database.OpenData()
                Case enumConnectionTypes.ExcelSpreadSheet
                    Excel.OpenData()
                Case enumConnectionTypes.XML
                    XML.OpenData()
                Case enumConnectionTypes.RSSFeed
                    RSS.OpenData()
            End Select
        End Sub

        ''' <summary>The ticker text, reloading the source once the part's RefreshRate seconds have passed.</summary>
        Public Function ToTicker(columnSeparator As String, articleSeparator As String, columns As List(Of String), filter As String) As String
            ' For FixedText, DataTable is Nothing, OpenData does nothing, and FromRows gets
            ' Nothing and returns ""; the next call does the same. For a part with RefreshRate 60,
            ' a table read at 09:00:00 is reused until 09:01:00.
            If DataTable Is Nothing OrElse DateTime.Now >= _loaded.AddSeconds(RefreshRate()) Then OpenData()
            Return TickerText.FromRows(DataTable, columnSeparator, articleSeparator, columns, filter)
        End Function

        ''' <summary>
        ''' Gives 0 for a type with no part or for Type 0.
        ''' </summary>
        Private Function RefreshRate() As Double
            Select Case Type
                Case enumConnectionTypes.Database
                    Return Database.RefreshRate
                Case enumConnectionTypes.ExcelSpreadSheet
                    Return Excel.RefreshRate
                Case enumConnectionTypes.XML
                    Return XML.RefreshRate
                Case enumConnectionTypes.RSSFeed
                    Return RSS.RefreshRate
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Private, yet the nested part classes reach it through their owner reference. The time is
        ''' taken once the table is in hand, so a reader that throws leaves the old table and time
        ''' in place.
        ''' </summary>
        Private Sub Fill(table As DataTable)
            DataTable = table
            _loaded = DateTime.Now
        End Sub

        Public Class DatabaseConnection
            ''' <summary>Stored as numbers in the shape's tags; in the same order as TPConnection's.</summary>
            Public Enum enumDatabaseType
                MicrosoftAccess = 1
                MicrosoftSQLServer
                MicrosoftOLEDB
                ODBC
            End Enum

            Private ReadOnly _owner As TPConnectionObject
            ''' <summary>
            ''' A plain property, unlike TPConnection's database Type: it creates nothing and only
            ''' chooses the reader in OpenData. Access and OLE DB share the OLE DB reader. A value
            ''' of 0 matches no Case, and OpenData then leaves the table unchanged.
            ''' </summary>
            Public Property Type As enumDatabaseType
            ''' <summary>
            ''' Passed to the reader as it stands.
            ''' </summary>
            Public Property ConnectionString As String = ""
            ''' <summary>True: SQL is a table or view name; False: SQL is a query.</summary>
            Public Property TableDirect As Boolean
            Public Property SQL As String = ""
            Public Property Columns As New List(Of String)
            Public Property RefreshRate As Double

            Friend Sub New(owner As TPConnectionObject)
                _owner = owner
            End Sub

            Public Sub OpenData()
                Select Case Type
                    Case enumDatabaseType.MicrosoftAccess, enumDatabaseType.MicrosoftOLEDB
                        _owner.Fill(Global.TP30.Database.OpenDatabaseOLEDB(ConnectionString, SQL, TableDirect))
                    Case enumDatabaseType.MicrosoftSQLServer
                        _owner.Fill(Global.TP30.Database.OpenDatabaseSQLServer(ConnectionString, SQL, TableDirect))
                    Case enumDatabaseType.ODBC
                        _owner.Fill(Global.TP30.Database.OpenDatabaseODBC(ConnectionString, SQL, TableDirect))
                End Select
            End Sub
        End Class

        Public Class ExcelConnection
            Private ReadOnly _owner As TPConnectionObject
            Public Property Filename As String = ""
            Public Property Sheet As String = ""
            Public Property Range As String = ""
            Public Property FirstRowFieldNames As Boolean
            Public Property RefreshRate As Double
            Public Property Columns As New List(Of String)

            Friend Sub New(owner As TPConnectionObject)
                _owner = owner
            End Sub

            Public Sub OpenData()
                ' Filename, Sheet, Range and FirstRowFieldNames go to the reader together.
                _owner.Fill(Global.TP30.Database.OpenExcelFile(Filename, Sheet, Range, FirstRowFieldNames))
            End Sub
        End Class

        Public Class XMLConnection
            ''' <summary>
            ''' Protected so RSSConnection's override can call Fill on the same owner.
            ''' </summary>
            Protected ReadOnly Owner As TPConnectionObject
            Public Property Filename As String = ""
            ''' <summary>The name of the table read from the file.</summary>
            Public Property DataTable As String = ""
            Public Property RefreshRate As Double
            Public Property Columns As New List(Of String)

            Friend Sub New(owner As TPConnectionObject)
                Me.Owner = owner
            End Sub

            Public Overridable Sub OpenData()
                Owner.Fill(Global.TP30.Database.OpenXMLFile(Filename, DataTable))
            End Sub
        End Class

        ''' <summary>An RSS feed, read as the table "items".</summary>
        Public Class RSSConnection
            Inherits XMLConnection

            Friend Sub New(owner As TPConnectionObject)
                MyBase.New(owner)
                ' Set after the base constructor and still settable, so OpenRSS receives whatever
                ' table name is held when OpenData runs.
                DataTable = "items"
            End Sub

            ''' <summary>
            ''' Because OpenData is overridable, TPConnectionObject.OpenData reaches OpenRSS through
            ''' RSS.OpenData, while plain XML parts use OpenXMLFile.
            ''' </summary>
            Public Overrides Sub OpenData()
                Owner.Fill(Global.TP30.Database.OpenRSS(Filename, DataTable))
            End Sub
        End Class

    End Class

End Namespace
