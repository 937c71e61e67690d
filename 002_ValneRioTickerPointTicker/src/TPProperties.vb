Imports ValneRio.TickerPoint.Library
''' <summary>
''' Each instance holds one ticker configuration for one PowerPoint shape: a connection, a
''' connection object and the display settings. The configuration is kept both in fields and in the
''' shape's tags, so it is saved with the presentation. The two-argument constructor reads the tags
''' back. Property setters, WriteTags and PrepareShape write them, and ToTicker and RefreshShape
''' turn the configuration into the text shown in the shape.
''' </summary>
Public Class TPProperties

    'Einige Eigenschaften
    ' - Connection
    ' - ConnectionObject

    'Daraus sind abgeleitet
    ' - Bind
    ' - Columns

    'Zusammensetzen des Linklaufs
    ' - ToTicker

    'Allgemeine Ticker-Eigenschaften

    'Tags mit Tickerkonfiguration
    Friend Const ccTagPrefix As String = "VALNERIO TICKERPOINT "
    ''' <summary>
    ''' Multi-field tags (connection and connection object) join their fields with this line feed,
    ''' and the constructor splits on it. Field order on both sides must match index for index.
    ''' </summary>
    Friend Const ccSeparator As String = vbLf
    ' A line feed inside a text (fixed text, filter, SQL) is stored as this, so it does not split
    ' the tag.
    Friend Const ccLineFeed As String = "##LF##"
    ''' <summary>
    ''' WriteTags stores this name and ccVersion with the tag name itself as the value. They serve
    ''' only as marker tags, and like every other constant they start with ccTagPrefix, which is
    ''' what Enabled looks for.
    ''' </summary>
    Friend Const ccProductName As String = "VALNERIO TICKERPOINT PRODUCTNAME"
    Friend Const ccVersion As String = "VALNERIO TICKERPOINT VERSION"
    Friend Const ccType As String = "VALNERIO TICKERPOINT TYPE"

    ''' <summary>
    ''' The value of this tag starts with the numeric connection type. The fields that follow depend
    ''' on that type. WriteConnectionTag builds it and the constructor parses it.
    ''' </summary>
    Friend Const ccConnectionPrefix As String = "VALNERIO TICKERPOINT CONNECTION"
    ''' <summary>
    ''' The value starts with connection number, description and object type, followed by
    ''' type-specific fields. WriteConnectionObjectTag builds it and the constructor parses it.
    ''' </summary>
    Friend Const ccConnectionObjectPrefix As String = "VALNERIO TICKERPOINT CONNECTIONOBJECT"

    Friend Const ccDatabaseType As String = "VALNERIO TICKERPOINT DATABASETYPE"
    Friend Const ccDatabaseAccessFile As String = "VALNERIO TICKERPOINT DATABASEACCESSTYPE"
    Friend Const ccDatabaseAccessUsername As String = "VALNERIO TICKERPOINT DATABASEACCESSTYPE"
    Friend Const ccDatabaseAccessPassword As String = "VALNERIO TICKERPOINT DATABASEACCESSTYPE"
    Friend Const ccDatabaseAccessWorkgroupFile As String = "VALNERIO TICKERPOINT DATABASEACCESSTYPE"

    ''' <summary>
    ''' These tags hold one plain value each, written by the matching property setter through
    ''' WriteTag.
    ''' </summary>
    Friend Const ccTickerDirection As String = "VALNERIO TICKERPOINT TICKERDIRECTION"
    Friend Const ccColumnSeparatorText As String = "VALNERIO TICKERPOINT COLUMNSEPARATOR"
    Friend Const ccArticleSeparatorText As String = "VALNERIO TICKERPOINT SEPARATOR"
    Friend Const ccEmptyText As String = "VALNERIO TICKERPOINT EMPTYTEXT"
    Friend Const ccErrorText As String = "VALNERIO TICKERPOINT ERRORTEXT"
    Friend Const ccPrefixText As String = "VALNERIO TICKERPOINT PREFIXTEXT"
    Friend Const ccSpeed As String = "VALNERIO TICKERPOINT SPEED"
    Friend Const ccHideShape As String = "VALNERIO TICKERPOINT HIDESHAPE"
    Friend Const ccTop As String = "VALNERIO TICKERPOINT POSITIONTOP"
    Friend Const ccLeft As String = "VALNERIO TICKERPOINT POSITIONLEFT"
    Friend Const ccWidth As String = "VALNERIO TICKERPOINT POSITIONWIDTH"
    Friend Const ccHeight As String = "VALNERIO TICKERPOINT POSITIONHEIGHT"

    Private _presentation As Microsoft.Office.Interop.PowerPoint.Presentation
    ''' <summary>
    ''' Every tag method reads or writes this shape's Tags. It stays Nothing after the parameterless
    ''' constructor, which is why that constructor also switches WriteTag off.
    ''' </summary>
    Private _shape As Microsoft.Office.Interop.PowerPoint.Shape
    Private _conn As TickerPoint.Library.TPConnection
    Private _connobj As TickerPoint.Library.TPConnectionObject

    ''' <summary>
    ''' Builds an instance with no shape, empty placeholder connection objects and run-time mode on.
    ''' Setters then only change fields and never touch tags, which would fail without a shape.
    ''' </summary>
    Public Sub New()
        _conn = New TickerPoint.Library.TPConnection("")
        _connobj = New TickerPoint.Library.TPConnectionObject("", _conn)
        _RunTimeMode = True
    End Sub

    ''' <summary>
    ''' Starts from placeholder connection objects tied to the presentation's file name, then
    ''' replaces them with whatever the shape's tags hold. Run-time mode stays off here, so the
    ''' setters called below also write their values back through WriteTag. That only rewrites a tag
    ''' whose text form changes.
    ''' </summary>
    Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, shape As Microsoft.Office.Interop.PowerPoint.Shape)
        _conn = New TickerPoint.Library.TPConnection(presentation.FullName)
        _connobj = New TickerPoint.Library.TPConnectionObject(presentation.FullName, _conn)
        _presentation = presentation
        _shape = shape
        ' PowerPoint tag collections are 1-based, so the loop runs from 1 to Count.
        For i = 1 To _shape.Tags.Count
            Dim pname As String = _shape.Tags.Name(i)
            Dim pvalue As String = _shape.Tags.Value(i)
            Select Case pname
                Case ccConnectionPrefix
                    Dim pparts() As String = Split(pvalue, ccSeparator)
                    ' A fresh connection replaces the placeholder, so no state from an earlier tag
                    ' carries over. Each shape holds a single connection and a single object, both
                    ' numbered 1.
                    _conn = New TickerPoint.Library.TPConnection(presentation.FullName)
                    _conn.Number = "1"
                    ' Field 0 is the numeric type that WriteConnectionTag wrote with CInt. It is
                    ' converted back implicitly when assigned.
                    _conn.Type = pparts(0)
                    Select Case _conn.Type
                        Case TickerPoint.Library.TPConnection.enumConnectionTypes.FixedText
                            _conn.FixedText = Replace(pparts(1), ccLineFeed, vbLf)
                        Case TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                            ' For database connections, field 1 is the database subtype. The
                            ' indices of the remaining fields depend on it, so each branch below
                            ' reads exactly the positions its counterpart in WriteConnectionTag
                            ' wrote.
                            _conn.Database.Type = CInt(pparts(1))
                            Select Case _conn.Database.Type
                                Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
                                    _conn.Database.Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
                                    ' Access layout: 2 file, 3 user name, 4 protected password, 5
                                    ' workgroup file, 6 filter with ##LF## markers turned back
                                    ' into line feeds.
                                    _conn.Database.Access.File = pparts(2)
                                    _conn.Database.Access.Username = pparts(3)
                                    ' Unprotect returns the stored text unchanged if it cannot be
                                    ' decrypted. Passwords saved in plain text therefore still
                                    ' load.
                                    _conn.Database.Access.Password = Unprotect(pparts(4))
                                    _conn.Database.Access.WorkgroupFile = pparts(5)
                                    _conn.CustomFilter = Replace(pparts(6), ccLineFeed, vbLf)
                                Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                                    _conn.Database.Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                                    ' SQL Server layout: 2 server, 3 NT security flag, 4 user
                                    ' name/password flag, 5 user name, 6 protected password, 7
                                    ' database, 8 filter.
                                    _conn.Database.SQLServer.Server = pparts(2)
                                    _conn.Database.SQLServer.UseNTSecurity = pparts(3)
                                    _conn.Database.SQLServer.UseUsernameAndPassword = pparts(4)
                                    _conn.Database.SQLServer.Username = pparts(5)
                                    _conn.Database.SQLServer.Password = Unprotect(pparts(6))
                                    _conn.Database.SQLServer.Database = pparts(7)
                                    _conn.CustomFilter = Replace(pparts(8), ccLineFeed, vbLf)
                                Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                                    _conn.Database.Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                                    ' OLE DB keeps only the provider at index 2 and the filter at
                                    ' index 3.
                                    _conn.Database.OLEDB.Provider = pparts(2)
                                    _conn.CustomFilter = Replace(pparts(3), ccLineFeed, vbLf)
                                Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                                    _conn.Database.Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                                    ' ODBC layout: 2 server, 3 user name, 4 protected password, 5
                                    ' filter.
                                    _conn.Database.ODBC.Server = pparts(2)
                                    _conn.Database.ODBC.Username = pparts(3)
                                    _conn.Database.ODBC.Password = Unprotect(pparts(4))
                                    _conn.CustomFilter = Replace(pparts(5), ccLineFeed, vbLf)
                            End Select
                        Case TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                            ' Sub-connections are created from the connection, filled in, and only
                            ' then assigned back to it.
                            Dim conn2 As TickerPoint.Library.TPConnection.ExcelConnection = _conn.NewExcelConnection
                            conn2.Filename = pparts(1)
                            _conn.CustomFilter = Replace(pparts(2), ccLineFeed, vbLf)
                            _conn.Excel = conn2
                        Case TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile
                            Dim conn2 As TickerPoint.Library.TPConnection.TextFileConnection = _conn.NewTextFileConnection
                            conn2.Description = pparts(1)
                            ' Text-file layout: 1 description, 2 file name, 3 first-row flag, 4
                            ' separator, 5 refresh rate, 6 column list, 7 filter.
                            conn2.FileName = pparts(2)
                            conn2.FirstRowFieldNames = pparts(3)
                            ' WriteConnectionTag stores a tab separator as the marker ##TAB##, and
                            ' this turns it back into a real tab.
                            If pparts(4) = "##TAB##" Then
                                conn2.Separator = vbTab
                            Else
                                conn2.Separator = pparts(4)
                            End If
                            conn2.RefreshRate = CDbl(pparts(5))
                            ' Columns are joined with "|". An empty column field reads back as a
                            ' list holding one empty string, because Split on an empty string
                            ' returns one empty element.
                            Dim columnparts() As String = Split(pparts(6), "|")
                            conn2.Columns = columnparts.ToList
                            _conn.CustomFilter = Replace(pparts(7), ccLineFeed, vbLf)
                            _conn.Textfile = conn2
                        Case TickerPoint.Library.TPConnection.enumConnectionTypes.XML
                            Dim conn2 As TickerPoint.Library.TPConnection.XMLConnection = _conn.NewXMLConnection
                            conn2.Filename = pparts(1)
                            _conn.CustomFilter = Replace(pparts(2), ccLineFeed, vbLf)
                            _conn.XML = conn2
                        Case TickerPoint.Library.TPConnection.enumConnectionTypes.RSSFeed
                            Dim conn2 As TickerPoint.Library.TPConnection.RSSConnection = _conn.NewRSSConnection
                            conn2.Filename = pparts(1)
                            _conn.CustomFilter = Replace(pparts(2), ccLineFeed, vbLf)
                            _conn.RSS = conn2
                    End Select
                ' Object layout: 0 connection number, 1 description, 2 object type, then
                ' type-specific fields from index 3.
                Case ccConnectionObjectPrefix
                    Dim pparts() As String = Split(pvalue, ccSeparator)
                    _connobj.Number = 1
                    _connobj.ConnectionNumber = pparts(0)
                    _connobj.Description = pparts(1)
                    _connobj.Type = CInt(pparts(2))
                    ' The branches here switch on the object's own type, while the writer switches
                    ' on the connection's type. The indices line up as long as the two types
                    ' agree.
                    Select Case _connobj.Type
                        Case TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                            ' The database type, connection strings and file names below are
                            ' copied from _conn as it stands at this point in the loop. They come
                            ' from the parsed connection only if the connection tag was read
                            ' before this tag. Otherwise they come from the placeholder created at
                            ' the top.
                            _connobj.Database.Type = _conn.Database.Type
                            Select Case _conn.Database.Type
                                Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
                                    _connobj.Database.ConnectionString = _conn.Database.Access.ConnectionString
                                Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                                    _connobj.Database.ConnectionString = _conn.Database.SQLServer.ConnectionString
                                Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                                    _connobj.Database.ConnectionString = _conn.Database.OLEDB.ConnectionString
                                Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                                    _connobj.Database.ConnectionString = _conn.Database.ODBC.ConnectionString
                            End Select
                            _connobj.Database.SQL = Replace(pparts(3), ccLineFeed, vbLf)
                            ' TableDirect was written with CInt, e.g. -1 for True. CBool turns
                            ' "-1" back into True and "0" into False.
                            _connobj.Database.TableDirect = CBool(pparts(4))
                            _connobj.Database.RefreshRate = CDbl(pparts(5))
                            Dim columnparts() As String = Split(pparts(6), "|")
                            _connobj.Database.Columns = columnparts.ToList
                        Case TickerPoint.Library.TPConnectionObject.enumConnectionTypes.ExcelSpreadSheet
                            ' Excel layout: 3 sheet, 4 range, 5 first-row flag, 6 refresh rate, 7
                            ' column list. The file name comes from the connection, not from this
                            ' tag.
                            _connobj.Excel.Filename = _conn.Excel.Filename
                            _connobj.Excel.Sheet = pparts(3)
                            _connobj.Excel.Range = pparts(4)
                            _connobj.Excel.FirstRowFieldNames = pparts(5)
                            _connobj.Excel.RefreshRate = CDbl(pparts(6))
                            Dim columnparts() As String = Split(pparts(7), "|")
                            _connobj.Excel.Columns = columnparts.ToList
                        Case TickerPoint.Library.TPConnectionObject.enumConnectionTypes.XML
                            ' XML and RSS share a layout: 3 data table, 4 refresh rate, 5 column
                            ' list, with the file name taken from the connection.
                            _connobj.XML.Filename = _conn.XML.Filename
                            _connobj.XML.DataTable = pparts(3)
                            _connobj.XML.RefreshRate = CDbl(pparts(4))
                            Dim columnparts() As String = Split(pparts(5), "|")
                            _connobj.XML.Columns = columnparts.ToList
                        Case TickerPoint.Library.TPConnectionObject.enumConnectionTypes.RSSFeed
                            _connobj.RSS.Filename = _conn.RSS.Filename
                            _connobj.RSS.DataTable = pparts(3)
                            _connobj.RSS.RefreshRate = CDbl(pparts(4))
                            Dim columnparts() As String = Split(pparts(5), "|")
                            _connobj.RSS.Columns = columnparts.ToList
                    End Select
                Case ccTickerDirection
                    ' Each simple tag is assigned through its property. The string is converted to
                    ' the property's type and the setter then writes it back.
                    TickerDirection = CInt(pvalue)
                Case ccColumnSeparatorText
                    ColumnSeparator = pvalue
                Case ccArticleSeparatorText
                    ArticleSeparator = pvalue
                Case ccEmptyText
                    EmptyText = pvalue
                Case ccErrorText
                    ErrorText = pvalue
                Case ccPrefixText
                    PrefixText = pvalue
                Case ccSpeed
                    ' A value whose text form changes on the round trip is rewritten. For example,
                    ' a stored "5.0" becomes Single 5, WriteTag receives "5", and the tag is
                    ' replaced.
                    Speed = pvalue
                Case ccTop
                    Top = pvalue
                Case ccLeft
                    Left = pvalue
                Case ccWidth
                    Width = pvalue
                Case ccHeight
                    Height = pvalue
                Case ccHideShape
                    HideShape = pvalue
            End Select
        Next
    End Sub

#Region "Basissachen"
    ''' <summary>
    ''' Replacing the connection here writes no tags. WriteTags has to be called to persist the new
    ''' connection.
    ''' </summary>
    Public Property Connection As TickerPoint.Library.TPConnection
        Get
            Return _conn
        End Get
        Set(value As TickerPoint.Library.TPConnection)
            _conn = value
        End Set
    End Property

    Public Property ConnectionObject As TickerPoint.Library.TPConnectionObject
        Get
            Return _connobj
        End Get
        Set(value As TickerPoint.Library.TPConnectionObject)
            _connobj = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True as soon as any tag name starts with ccTagPrefix, and False for a shape without
    ''' such tags. It reads _shape, so it needs an instance built with a shape.
    ''' </summary>
    Public Function Enabled() As Boolean
        'Ist die Form anhand des Vorhandenseins der Haupttags als ValneRio Ticker-Form erkennbar?
        For i = 1 To _shape.Tags.Count
            Dim pname As String = _shape.Tags.Name(i)
            If pname.StartsWith(ccTagPrefix) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region "Ticker-Eigenschaften"
    ''' <summary>
    ''' Stored in its tag as the integer value: 0 for RightToLeft, 1 for LeftToRight.
    ''' </summary>
    Public Enum enumTickerDirection
        RightToLeft
        LeftToRight
    End Enum
    ''' <summary>
    ''' The initial values of these backing fields are what a shape without the matching tag gets.
    ''' ToTicker reads the fields directly.
    ''' </summary>
    Private _TickerDirection As enumTickerDirection = enumTickerDirection.RightToLeft
    Public Property TickerDirection As enumTickerDirection
        Get
            Return _TickerDirection
        End Get
        Set(value As enumTickerDirection)
            _TickerDirection = value
            ' WriteTag takes a string, so the integer is converted implicitly before it is
            ' compared with the stored tag.
            WriteTag(ccTickerDirection, CInt(value))
        End Set
    End Property
    Private _ColumnSeparator As String = " - "
    Public Property ColumnSeparator As String
        Get
            Return _ColumnSeparator
        End Get
        Set(value As String)
            _ColumnSeparator = value
            WriteTag(ccColumnSeparatorText, value)
        End Set
    End Property
    Private _ArticleSeparator As String = " * "
    Public Property ArticleSeparator As String
        Get
            Return _ArticleSeparator
        End Get
        Set(value As String)
            _ArticleSeparator = value
            WriteTag(ccArticleSeparatorText, value)
        End Set
    End Property
    Private _EmptyText As String = "Currently no information..."
    Public Property EmptyText As String
        Get
            Return _EmptyText
        End Get
        Set(value As String)
            _EmptyText = value
            WriteTag(ccEmptyText, value)
        End Set
    End Property

    Private _ErrorText As String = "Error while retrieving data..."
    Public Property ErrorText As String
        Get
            Return _ErrorText
        End Get
        Set(value As String)
            _ErrorText = value
            WriteTag(ccErrorText, value)
        End Set
    End Property

    Private _PrefixText As String = ""
    Public Property PrefixText As String
        Get
            Return _PrefixText
        End Get
        Set(value As String)
            _PrefixText = value
            WriteTag(ccPrefixText, value)
        End Set
    End Property

    ''' <summary>
    ''' Speed, HideShape and the position values are kept and persisted here, but ToTicker does not
    ''' use them.
    ''' </summary>
    Private _Speed As Single = 5
    Public Property Speed As Single
        Get
            Return _Speed
        End Get
        Set(value As Single)
            _Speed = value
            WriteTag(ccSpeed, value)
        End Set
    End Property

    Private _HideShape As Boolean = False
    Public Property HideShape As Boolean
        Get
            Return _HideShape
        End Get
        Set(value As Boolean)
            _HideShape = value
            WriteTag(ccHideShape, value)
        End Set
    End Property

    ''' <summary>
    ''' The position fields start at 0 until a tag or PrepareShape sets them.
    ''' </summary>
    Private _Top As Single
    Public Property Top As Single
        Get
            Return _Top
        End Get
        Set(value As Single)
            _Top = value
            WriteTag(ccTop, value)
        End Set
    End Property
    Private _Left As Single
    Public Property Left As Single
        Get
            Return _Left
        End Get
        Set(value As Single)
            _Left = value
            WriteTag(ccLeft, value)
        End Set
    End Property
    Private _Width As Single
    Public Property Width As Single
        Get
            Return _Width
        End Get
        Set(value As Single)
            _Width = value
            WriteTag(ccWidth, value)
        End Set
    End Property
    Private _Height As Single
    Public Property Height As Single
        Get
            Return _Height
        End Get
        Set(value As Single)
            _Height = value
            WriteTag(ccHeight, value)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Gate for WriteTag. Only the parameterless constructor sets it to True, which turns every
    ''' setter into a plain field assignment.
    ''' </summary>
    Private _RunTimeMode As Boolean = False

#Region "Ticker-Funktionalität"
    ''' <summary>
    ''' Acts only when a connection, an object and an object connection number are all present. For
    ''' database connections it opens the object's data through OpenData.
    ''' </summary>
    Public Function Bind()
        If Not _conn Is Nothing AndAlso Not _connobj Is Nothing AndAlso Not _connobj.ConnectionNumber Is Nothing Then
            'Unterscheidung....
            Select Case _conn.Type
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                    _connobj.Database.OpenData()
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.XML
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.RSSFeed
            End Select
        End If
    End Function
    ''' <summary>
    ''' For database connections with loaded data, it returns the column names of the object's
    ''' DataTable in table order.
    ''' </summary>
    Public Function Columns() As List(Of String)
        If Not _conn Is Nothing Then
            'Unterscheidung...
            Select Case _conn.Type
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                    If Not _connobj.Database Is Nothing AndAlso Not _connobj.DataTable Is Nothing Then
                        'DataTable abgleichen, dann wieder Liste zurückgeben...
                        Dim colname As New List(Of String)
                        For Each ccol As DataColumn In _connobj.DataTable.Columns
                            colname.Add(ccol.ColumnName)
                        Next
                        Return colname
                    End If
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.XML
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.RSSFeed
            End Select
        End If
    End Function
#End Region

#Region "Connection"
    ''' <summary>
    ''' Writes the marker tags and the type tag first, then the connection tag and the object tag,
    ''' all built from the arguments rather than from this instance's fields.
    ''' </summary>
    Public Sub WriteTags(conn As TickerPoint.Library.TPConnection, connobj As TickerPoint.Library.TPConnectionObject)
        WriteTag(ccProductName, ccProductName)
        WriteTag(ccVersion, ccVersion)
        WriteTag(ccType, CInt(conn.Type))

        WriteConnectionTag(conn, connobj)
        WriteConnectionObjectTag(conn, connobj)
    End Sub
    ''' <summary>
    ''' Must write fields in exactly the order the two-argument constructor reads them. Adding or
    ''' moving a field means changing both places.
    ''' </summary>
    Public Sub WriteConnectionTag(conn As TickerPoint.Library.TPConnection, connobj As TickerPoint.Library.TPConnectionObject)
        Dim tags As Microsoft.Office.Interop.PowerPoint.Tags = _shape.Tags
        Dim connstring As String = ""
        Dim columnstring As String = ""
        ' Field 0 is the connection type as an integer. The implicit conversion to string makes it
        ' the start of the tag text.
        connstring = CInt(conn.Type)
        Select Case conn.Type
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.FixedText
                ' Line feeds inside free text are replaced with ##LF## so they cannot be mistaken
                ' for field separators when the tag is split.
                connstring += ccSeparator + Replace(conn.FixedText, vbLf, ccLineFeed)
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                connstring += ccSeparator & CInt(conn.Database.Type)
                Select Case conn.Database.Type
                    Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
                        connstring += ccSeparator + conn.Database.Access.File
                        connstring += ccSeparator + conn.Database.Access.Username
                        ' Passwords pass through Protect. Its Base64 output never contains a line
                        ' feed, so it cannot break the field split.
                        connstring += ccSeparator + Protect(conn.Database.Access.Password)
                        connstring += ccSeparator + conn.Database.Access.WorkgroupFile
                        connstring += ccSeparator + Replace(conn.CustomFilter, vbLf, ccLineFeed)
                    Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                        connstring += ccSeparator + conn.Database.SQLServer.Server
                        ' The flags are written as integers and read back by implicit conversion
                        ' when the constructor assigns them.
                        connstring += ccSeparator & CInt(conn.Database.SQLServer.UseNTSecurity)
                        connstring += ccSeparator & CInt(conn.Database.SQLServer.UseUsernameAndPassword)
                        connstring += ccSeparator + conn.Database.SQLServer.Username
                        connstring += ccSeparator + Protect(conn.Database.SQLServer.Password)
                        connstring += ccSeparator + conn.Database.SQLServer.Database
                        connstring += ccSeparator + Replace(conn.CustomFilter, vbLf, ccLineFeed)
                    Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                        connstring += ccSeparator + conn.Database.OLEDB.Provider
                        connstring += ccSeparator + Replace(conn.CustomFilter, vbLf, ccLineFeed)
                    Case TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                        connstring += ccSeparator + conn.Database.ODBC.Server
                        connstring += ccSeparator + conn.Database.ODBC.Username
                        connstring += ccSeparator + Protect(conn.Database.ODBC.Password)
                        connstring += ccSeparator + Replace(conn.CustomFilter, vbLf, ccLineFeed)
                End Select
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                connstring += ccSeparator + conn.Excel.Filename
                connstring += ccSeparator + Replace(conn.CustomFilter, vbLf, ccLineFeed)
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile
                connstring += ccSeparator + conn.Textfile.Description
                connstring += ccSeparator + conn.Textfile.FileName
                connstring += ccSeparator & CInt(conn.Textfile.FirstRowFieldNames)
                ' A tab separator is written as the ##TAB## marker, which the constructor turns
                ' back into a tab.
                If conn.Textfile.Separator = vbTab Then
                    connstring += ccSeparator & "##TAB##"
                Else
                    connstring += ccSeparator + conn.Textfile.Separator
                End If
                ' The refresh rate is written in its default string form, which the constructor
                ' reads back with CDbl.
                connstring += ccSeparator & conn.Textfile.RefreshRate

                'Connection-Tag schreiben
                For Each col As String In conn.Textfile.Columns
                    ' Joins column names with "|" and no leading separator. For example, A, B, C
                    ' becomes "A|B|C" and a single column stays "A".
                    If columnstring = "" Then
                        columnstring = col
                    Else
                        columnstring += "|" + col
                    End If
                Next
                connstring += ccSeparator + columnstring
                connstring += ccSeparator + Replace(conn.CustomFilter, vbLf, ccLineFeed)
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.XML
                connstring += ccSeparator + conn.XML.Filename
                connstring += ccSeparator + Replace(conn.CustomFilter, vbLf, ccLineFeed)
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.RSSFeed
                connstring += ccSeparator + conn.RSS.Filename
                connstring += ccSeparator + Replace(conn.CustomFilter, vbLf, ccLineFeed)
        End Select
        ' The finished tag holds the whole connection in one value under the single
        ' ccConnectionPrefix name.
        tags.Add(ccConnectionPrefix, connstring)
        tags = Nothing
    End Sub

    Public Sub WriteConnectionObjectTag(conn As TickerPoint.Library.TPConnection, connobj As TickerPoint.Library.TPConnectionObject)
        Dim tags As Microsoft.Office.Interop.PowerPoint.Tags = _shape.Tags
        Dim connstring As String = ""
        Dim columnstring As String = ""
        ' The old object tag is removed first. For fixed-text and text-file connections no branch
        ' below matches, so the shape is left with no object tag. Those types are read back from
        ' the connection tag alone.
        tags.Delete(ccConnectionObjectPrefix)
        connstring = connobj.ConnectionNumber
        connstring += ccSeparator + connobj.Description
        connstring += ccSeparator & CInt(connobj.Type)
        ' Branches follow the connection's type. The constructor follows the object's type, so
        ' both must agree for the field positions to match.
        Select Case conn.Type
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                connstring += ccSeparator + Replace(connobj.Database.SQL, vbLf, ccLineFeed)
                ' Written as an integer, e.g. -1 for True. The constructor reads it back with
                ' CBool.
                connstring += ccSeparator & CInt(connobj.Database.TableDirect)
                connstring += ccSeparator & connobj.Database.RefreshRate
                For Each col As String In connobj.Database.Columns
                    If columnstring = "" Then
                        columnstring = col
                    Else
                        columnstring += "|" + col
                    End If
                Next
                connstring += ccSeparator + columnstring
                tags.Add(ccConnectionObjectPrefix, connstring)
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                connstring += ccSeparator + connobj.Excel.Sheet
                connstring += ccSeparator + connobj.Excel.Range
                connstring += ccSeparator & CInt(connobj.Excel.FirstRowFieldNames)
                connstring += ccSeparator & connobj.Excel.RefreshRate
                For Each col As String In connobj.Excel.Columns
                    If columnstring = "" Then
                        columnstring = col
                    Else
                        columnstring += "|" + col
                    End If
                Next
                connstring += ccSeparator + columnstring
                tags.Add(ccConnectionObjectPrefix, connstring)
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.XML
                connstring += ccSeparator + connobj.XML.DataTable
                connstring += ccSeparator & connobj.XML.RefreshRate
                For Each col As String In connobj.XML.Columns
                    If columnstring = "" Then
                        columnstring = col
                    Else
                        columnstring += "|" + col
                    End If
                Next
                connstring += ccSeparator + columnstring
                tags.Add(ccConnectionObjectPrefix, connstring)
            Case TickerPoint.Library.TPConnection.enumConnectionTypes.RSSFeed
                connstring += ccSeparator + connobj.RSS.DataTable
                connstring += ccSeparator & connobj.RSS.RefreshRate
                For Each col As String In connobj.RSS.Columns
                    If columnstring = "" Then
                        columnstring = col
                    Else
                        columnstring += "|" + col
                    End If
                Next
                connstring += ccSeparator + columnstring
                tags.Add(ccConnectionObjectPrefix, connstring)
        End Select
        tags = Nothing
    End Sub
#End Region

#Region "Tagmanagement"
    ''' <summary>
    ''' Passwords are stored in the tags encrypted for the current Windows user, so others who
    ''' get the presentation cannot read them. An empty password stays empty.
    ''' </summary>
    Private Shared Function Protect(password As String) As String
        ' Encrypts the UTF-8 bytes with the Windows data protection API for the current user and
        ' stores them as Base64. Only the same user on the same machine can decrypt them. Null and
        ' empty passwords both become an empty string.
        If String.IsNullOrEmpty(password) Then Return ""
        Return Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(password), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' A password that cannot be decrypted, such as one stored in plain text, is taken as it
    ''' stands.
    ''' </summary>
    Private Shared Function Unprotect(stored As String) As String
        Try
            ' Any failure, whether in Base64 decoding or in decryption, falls through to returning
            ' the stored text. For example, a password protected under another user comes back as
            ' its Base64 text.
            Return System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(stored), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch
            Return stored
        End Try
    End Function

    ''' <summary>
    ''' Does nothing in run-time mode. Otherwise it scans every tag and remembers the last value
    ''' stored under this name. The tag is deleted and re-added only when the new text differs, and
    ''' added when it is missing.
    ''' </summary>
    Private Sub WriteTag(name As String, value As String)
        If _RunTimeMode = False Then
            Dim found As Boolean = False
            Dim vfound As String = ""
            For i = 1 To _shape.Tags.Count
                Dim pname As String = _shape.Tags.Name(i)
                Dim pvalue As String = _shape.Tags.Value(i)
                If pname = name Then
                    found = True
                    vfound = pvalue
                End If
            Next
            If found Then
                If value <> vfound Then
                    _shape.Tags.Delete(name)
                    _shape.Tags.Add(name, value)
                End If
            Else
                _shape.Tags.Add(name, value)
            End If
        End If
    End Sub

    Private Sub DeleteAllTags()
        ' Runs backwards so that deleting a tag does not shift the positions of tags still to be
        ' visited.
        For i = _shape.Tags.Count To 1 Step -1
            Dim name As String = _shape.Tags.Name(i)
            If name.StartsWith(ccTagPrefix) Then
                _shape.Tags.Delete(name)
            End If
        Next
    End Sub
#End Region

#Region "Tickerfunktionen"
    ''' <summary>
    ''' Turns off auto-size and word wrap, centres text vertically and shows the placeholder
    ''' "Ticker". It then copies the shape's position and size into the properties, which persist
    ''' them as tags. A shape without a text frame is left alone.
    ''' </summary>
    Public Sub PrepareShape()
        With _shape
            If .HasTextFrame Then
                .TextFrame.AutoSize = Microsoft.Office.Interop.PowerPoint.PpAutoSize.ppAutoSizeNone
                .TextFrame.VerticalAnchor = Microsoft.Office.Core.MsoVerticalAnchor.msoAnchorMiddle
                .TextFrame.WordWrap = Microsoft.Office.Core.MsoTriState.msoFalse
                .TextFrame.TextRange.Text = "Ticker"
                Top = .Top
                Left = .Left
                Width = .Width
                Height = .Height
            End If
        End With
    End Sub

    ''' <summary>
    ''' Replaces the shape's text with the current ticker text. Shapes without a text frame are
    ''' skipped.
    ''' </summary>
    Public Sub RefreshShape()
        With _shape
            If .HasTextFrame Then
                .TextFrame.TextRange.Text = ToTicker()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the ticker text from the configured source, using the column and article separators
    ''' and the connection's custom filter.
    ''' </summary>
    Public Function ToTicker() As String
        Try
            Dim text As String = ""
            Select Case _conn.Type
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.FixedText
                    text = _conn.FixedText
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                    text = _connobj.ToTicker(_ColumnSeparator, _ArticleSeparator, _connobj.Database.Columns, _conn.CustomFilter)
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                    text = _connobj.ToTicker(_ColumnSeparator, _ArticleSeparator, _connobj.Excel.Columns, _conn.CustomFilter)
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile
                    ' Text files are rendered by the connection itself, with the connection's own
                    ' column list. WriteConnectionObjectTag does not store an object for this
                    ' type.
                    text = _conn.ToTicker(_ColumnSeparator, _ArticleSeparator, _conn.Textfile.Columns, _conn.CustomFilter)
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.XML
                    text = _connobj.ToTicker(_ColumnSeparator, _ArticleSeparator, _connobj.XML.Columns, _conn.CustomFilter)
                Case TickerPoint.Library.TPConnection.enumConnectionTypes.RSSFeed
                    text = _connobj.ToTicker(_ColumnSeparator, _ArticleSeparator, _connobj.RSS.Columns, _conn.CustomFilter)
            End Select
            ' Empty or missing text is replaced by EmptyText if that is not empty. The prefix is
            ' added only to real content. For example, prefix "News: " and text "A - B" give
            ' "News: A - B", while an empty result with the default settings gives "Currently no
            ' information...".
            If text Is Nothing OrElse text.Length = 0 Then
                If _EmptyText.Length > 0 Then
                    text = _EmptyText
                End If
            Else
                If _PrefixText.Length > 0 Then
                    text = _PrefixText + text
                End If
            End If
            Return text
        Catch ex As Exception
            ' Any exception from the sources above is reported as ErrorText, a space and the
            ' exception message. With the default text that is "Error while retrieving data..."
            ' followed by the message.
            If _ErrorText.Length > 0 Then
                Return _ErrorText + " " + ex.Message
            End If
        End Try
    End Function
#End Region

End Class
