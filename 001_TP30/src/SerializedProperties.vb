Namespace Global.ValneRio.TickerPoint.Library

    ''' <summary>
    ''' One ticker shape's settings, scaled to the screen, as TPRuntime writes them to the file it
    ''' hands TickerPointTicker.exe, which reads them back into a TPProperties.
    ''' </summary>
    <Serializable>
    Public Class SerializedProperties
        ''' <summary>
        ''' TickerDirection and the other fields hold plain values, so they need no binder entry
        ''' beyond this namespace and the listed types.
        ''' </summary>
        Public TickerDirection As Integer
        Public ColumnSeparator As String
        Public ArticleSeparator As String
        Public EmptyText As String
        Public ErrorText As String
        Public PrefixText As String
        Public Speed As Single
        Public Top As Single
        Public Left As Single
        Public Width As Single
        Public Height As Single
        Public FontSize As Single
        ''' <summary>MsoVerticalAnchor's number.</summary>
        Public VerticalAnchor As Integer
        Public FontFamily As String
        Public TickerBackColor As Integer
        Public TickerForeColor As Integer
        ''' <summary>
        ''' These blocks are created with the object, so the writer can set
        ''' Connection.Textfile.Filename and the like without creating blocks first. A read restores
        ''' whatever the file held in their place.
        ''' </summary>
        Public Connection As New ConnectionBlock
        Public ConnectionObject As New ConnectionObjectBlock

        ''' <summary>
        ''' The settings of a TPConnection. TPConnection's Type setter keeps the part of one type
        ''' and sets the others to Nothing. This block instead carries a Textfile, Database, Excel,
        ''' XML and RSS block side by side, each created empty, whatever Type says.
        ''' </summary>
        <Serializable>
        Public Class ConnectionBlock
            Public Presentation As String
            Public Number As String
            Public Type As TPConnection.enumConnectionTypes
            Public FixedText As String
            Public CustomFilter As String
            Public Datatable As DataTable
            Public Modified As Boolean
            Public Textfile As New TextfileBlock
            Public Database As New DatabaseBlock
            ''' <summary>
            ''' At this level Excel, XML and RSS keep just a file name. Sheet, range, table and
            ''' refresh rate are in ConnectionObjectBlock.
            ''' </summary>
            Public Excel As New FileBlock
            Public XML As New FileBlock
            Public RSS As New FileBlock
        End Class

        <Serializable>
        Public Class TextfileBlock
            Public Description As String
            Public Filename As String
            Public FirstRowFieldNames As Boolean
            Public RefreshRate As Double
            Public Separator As String
            Public Columns As List(Of String)
        End Class

        ''' <summary>
        ''' These are TPConnection's own &lt;Serializable&gt; connection classes, written with their
        ''' properties. The binder admits them because their type names lie in this namespace.
        ''' </summary>
        <Serializable>
        Public Class DatabaseBlock
            Public Type As TPConnection.DatabaseConnection.enumDatabaseTypes
            Public Access As TPConnection.DatabaseConnection.AccessConnection
            Public ODBC As TPConnection.DatabaseConnection.ODBCConnection
            Public OLEDB As TPConnection.DatabaseConnection.OLEDBConnection
            Public SQLServer As TPConnection.DatabaseConnection.SQLServerConnection
        End Class

        <Serializable>
        Public Class FileBlock
            Public Filename As String
        End Class

        <Serializable>
        Public Class ConnectionObjectBlock
            Public Number As String
            Public ConnectionNumber As String
            ''' <summary>
            ''' This uses TPConnectionObject's enum. Database there and DatabaseTable in
            ''' ConnectionBlock.Type are both 2.
            ''' </summary>
            Public Type As TPConnectionObject.enumConnectionTypes
            Public Description As String
            Public Datatable As DataTable
            Public KeepAlive As Boolean
            Public Modified As Boolean
            Public Database As New DatabaseObjectBlock
            Public Excel As New ExcelObjectBlock
            ''' <summary>
            ''' XML and RSS share one block shape. TableObjectBlock.DataTable is a table name; for
            ''' an RSS object, TPConnectionObject presets it to "items".
            ''' </summary>
            Public XML As New TableObjectBlock
            Public RSS As New TableObjectBlock
        End Class

        <Serializable>
        Public Class DatabaseObjectBlock
            Public Type As TPConnectionObject.DatabaseConnection.enumDatabaseType
            Public ConnectionString As String
            Public TableDirect As Boolean
            Public SQL As String
            Public Columns As List(Of String)
            Public RefreshRate As Double
        End Class

        <Serializable>
        Public Class ExcelObjectBlock
            Public Filename As String
            Public Sheet As String
            Public FirstRowFieldNames As Boolean
            Public Range As String
            Public RefreshRate As Double
            Public Columns As List(Of String)
        End Class

        <Serializable>
        Public Class TableObjectBlock
            Public Filename As String
            Public DataTable As String
            Public RefreshRate As Double
            Public Columns As List(Of String)
        End Class
    End Class

    ''' <summary>
    ''' Lets a settings file hold only the types SerializedProperties is made of: those of this
    ''' namespace, a DataTable and lists of strings. Any other type stops the read.
    ''' </summary>
    Public Class SerializedPropertiesBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Binds by type name and ignores assemblyName. A name such as
        ''' ValneRio.TickerPoint.Library.SerializedProperties+ConnectionBlock starts with the
        ''' namespace and a dot, so it is looked up in the library's own assembly; nested types pass
        ''' because their names join with +. A name that fails that lookup, or lies outside the
        ''' namespace, must equal the FullName of one of the four listed types. List(Of String)'s
        ''' FullName carries its assembly-qualified type argument, so that match is exact. Anything
        ''' else throws SerializationException, and the read fails.
        ''' </summary>
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            Dim t As Type = Nothing
            If typeName.StartsWith(GetType(SerializedProperties).Namespace & ".") Then t = GetType(SerializedProperties).Assembly.GetType(typeName)
            If t Is Nothing Then t = {GetType(DataTable), GetType(SerializationFormat), GetType(Version), GetType(List(Of String))}.FirstOrDefault(Function(a) a.FullName = typeName)
            If t Is Nothing Then Throw New System.Runtime.Serialization.SerializationException("Not a settings type: " & typeName)
            Return t
        End Function
    End Class

End Namespace
