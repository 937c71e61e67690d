''' <summary>
''' Starts the ticker from a settings file given on the command line, using the shared `pplib`
''' object for logging and licensing. Control runs in order: the last argument becomes the file
''' path, then `pplib` is created, then the license is checked. Next the file is deserialized into a
''' `SerializedProperties`. Its values are copied into a fresh `TPProperties`: general settings
''' first, then `Connection`, then `ConnectionObject`, which points back at that `Connection`.
''' Window geometry, font and colour follow, and finally the window is shown and the ticker started.
''' Any exception in startup is logged and shown in a message box, and dispatcher-level unhandled
''' exceptions get their own message box.
''' </summary>
Class Application

    ''' <summary>
    ''' Path of the settings file. It holds the last command-line argument, or stays empty when
    ''' there are no arguments, and the rest of startup is skipped while it is empty.
    ''' </summary>
    Dim configurationfile As String = ""

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)

        Try

            Dim i As Int32

            ' Each argument overwrites the previous one, so only the last counts. For example,
            ' arguments "a.tmp b.tmp" leave "b.tmp", and no arguments leave the field empty.
            For i = 0 To e.Args.Length - 1
                configurationfile = e.Args(i)
            Next

            ' `pplib` is assigned here before anything logs, because every later step, including
            ' the outer Catch, writes through `pplib.Logging`.
            pplib = New ValneRio.Library.Application

            With pplib
                .Company = _ProgramCompany
                .ProgramName = _ProgramName

                .Logging.LogDeleteThreshold = 15

                .Logging.LogMessageToFile("Starting " & _ProgramName)
            End With

            With pplib.Licensing
                .password = "LICENSE_PASSWORD_PLACEHOLDER"

                ' With an empty `_ProductCode` the code is not assigned and the license test below
                ' is skipped entirely, so startup goes on unlicensed.
                If _ProductCode <> "" Then
                    .ProductCode = _ProductCode
                End If
                .ProductName = pplib.ProgramName
                ' The licensing version comes from the running assembly's version, so it changes
                ' with every build number.
                .ProductVersion = My.Application.Info.Version.ToString
                .Language = _Language

                If _ProductCode <> "" Then
                    ' The run is refused only when it is neither licensed nor a demo. Each
                    ' reaction sits in its own empty Try so that a failure in logging or the
                    ' message box still lets the shutdown request run.
                    If Not .IsLicensed() AndAlso Not .IsDemo Then
                        Try
                            pplib.Logging.LogMessageToFile("License problem or period expired.")
                        Catch
                        End Try
                        Try
                            MsgBox("License problem or period expired.", vbOKOnly, _ProgramGroupName)
                        Catch
                        End Try
                        Try
                            My.Application.Shutdown()
                        Catch
                        End Try
                    End If
                End If

            End With

            ' When no argument was given on one particular machine name, a fixed temporary file
            ' path is used instead, so the ticker can start without arguments there.
            If My.Computer.Name.ToLower = "devstation.example" And configurationfile = "" Then
                configurationfile = "C:\Users\devuser\AppData\Local\Temp\tmpBBFD.tmp"
            End If

            pplib.Logging.LogMessageToFile("Configuration file " & configurationfile)

            ' With no file path nothing more happens: no window is created and startup ends after
            ' the log line above.
            If configurationfile <> "" Then
                pplib.Logging.LogMessageToFile("KXD 1")

                If IO.File.Exists(configurationfile) Then
                    pplib.Logging.LogMessageToFile("KXD 2")

                    pplib.Logging.LogMessageToFile("Opening configuration file " & configurationfile)

                    pplib.Logging.LogMessageToFile("KXD 3")

                    ' The stream opens an existing file only. The Finally below closes it even
                    ' when deserialization throws, and that exception then reaches the outer
                    ' Catch.
                    Dim s As New System.IO.FileStream(configurationfile, System.IO.FileMode.Open)
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter With {.Binder = New TickerPoint.Library.SerializedPropertiesBinder}

                    Dim sp As TickerPoint.Library.SerializedProperties
                    Try
                        ' `Deserialize` returns Object, which is converted to
                        ' `SerializedProperties` on assignment. Types in the stream are resolved
                        ' through the binder set above, and a mismatching object fails here into
                        ' the outer Catch.
                        sp = bf.Deserialize(s)
                    Finally
                        s.Close()
                    End Try

                    Dim w As New MainWindow

                    ' A new `TPProperties` is filled from `sp` group by group. Sub-objects are
                    ' copied only when the new instance already has them (the Is Nothing checks
                    ' below), so the new object's shape decides what is restored.
                    w.TickerProperties = New TPProperties
                    With w.TickerProperties
                        pplib.Logging.LogMessageToFile("Applying general settings")
                        .TickerDirection = sp.TickerDirection
                        .ColumnSeparator = sp.ColumnSeparator
                        .ArticleSeparator = sp.ArticleSeparator
                        .EmptyText = sp.EmptyText
                        .ErrorText = sp.ErrorText
                        .PrefixText = sp.PrefixText
                        ' The values are assigned before this Try, so if calling ToString on a
                        ' Nothing value throws, only the remaining log lines of this group are
                        ' lost, never the settings.
                        Try
                            pplib.Logging.LogMessageToFile("TickerDirection " & .TickerDirection.ToString)
                            pplib.Logging.LogMessageToFile("Column Separator " & .ColumnSeparator.ToString)
                            pplib.Logging.LogMessageToFile("Article Separator " & .ArticleSeparator.ToString)
                            pplib.Logging.LogMessageToFile("EmptyText " & .EmptyText.ToString)
                            pplib.Logging.LogMessageToFile("ErrorText " & .ErrorText.ToString)
                            pplib.Logging.LogMessageToFile("PrefixText " & .PrefixText.ToString)
                        Catch ex As Exception

                        End Try

                        With .Connection
                            pplib.Logging.LogMessageToFile("Applying connection settings")

                            ' Connection is filled before `ConnectionObject` because
                            ' `ConnectionObject.Connection` is later set to this very instance and
                            ' must already hold these values.
                            .Presentation = sp.Connection.Presentation
                            .Number = sp.Connection.Number
                            .Type = sp.Connection.Type
                            .FixedText = sp.Connection.FixedText
                            .CustomFilter = sp.Connection.CustomFilter
                            .DataTable = sp.Connection.Datatable
                            .Modified = sp.Connection.Modified
                            Try
                                pplib.Logging.LogMessageToFile("Presentation " & .Presentation.ToString)
                                pplib.Logging.LogMessageToFile("Number " & .Number.ToString)
                                pplib.Logging.LogMessageToFile("Type " & .Type.ToString)
                                ' `FixedText` and `CustomFilter` are checked for Nothing so that a
                                ' missing value does not end the log group early, as it would for
                                ' the fields above.
                                If Not .FixedText Is Nothing Then
                                    pplib.Logging.LogMessageToFile("FixedText " & .FixedText.ToString)
                                End If
                                If Not .CustomFilter Is Nothing Then
                                    pplib.Logging.LogMessageToFile("CustomFilter " & .CustomFilter.ToString)
                                End If
                            Catch ex As Exception

                            End Try

                            Select Case .Type
                                Case TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile

                                Case TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable

                                Case TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                                    .KeepAlive = True
                            End Select

                            ' The check is on the new instance only. If `sp.Connection.Textfile`
                            ' is Nothing while the new one is not, reading its members throws and
                            ' the whole startup goes to the outer Catch. The same holds for the
                            ' Database, Excel, XML and RSS blocks.
                            If Not .Textfile Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying text file settings")
                                .Textfile.Description = sp.Connection.Textfile.Description
                                .Textfile.FileName = sp.Connection.Textfile.Filename
                                .Textfile.FirstRowFieldNames = sp.Connection.Textfile.FirstRowFieldNames
                                .Textfile.RefreshRate = sp.Connection.Textfile.RefreshRate
                                .Textfile.Separator = sp.Connection.Textfile.Separator
                                .Textfile.Columns = sp.Connection.Textfile.Columns
                                Try
                                    pplib.Logging.LogMessageToFile("Description " & .Textfile.Description.ToString)
                                    pplib.Logging.LogMessageToFile("FileName " & .Textfile.FileName.ToString)
                                    pplib.Logging.LogMessageToFile("FirstRowFieldNames " & .Textfile.FirstRowFieldNames.ToString)
                                    pplib.Logging.LogMessageToFile("RefreshRate " & .Textfile.RefreshRate.ToString)
                                    pplib.Logging.LogMessageToFile("Separator " & .Textfile.Separator.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                            If Not .Database Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying database settings")
                                .Database.Type = sp.Connection.Database.Type
                                .Database.Access = sp.Connection.Database.Access
                                .Database.ODBC = sp.Connection.Database.ODBC
                                .Database.OLEDB = sp.Connection.Database.OLEDB
                                .Database.SQLServer = sp.Connection.Database.SQLServer
                                ' Only the database type is logged. The Access, ODBC, OLEDB and
                                ' SQLServer settings are copied but not written to the log.
                                Try
                                    pplib.Logging.LogMessageToFile("Type " & .Database.Type.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                            If Not .Excel Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying Excel settings")
                                .Excel.Filename = sp.Connection.Excel.Filename
                                Try
                                    pplib.Logging.LogMessageToFile("Filename " & .Excel.Filename.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                            If Not .XML Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying XML settings")
                                .XML.Filename = sp.Connection.XML.Filename
                                Try
                                    pplib.Logging.LogMessageToFile("Filename " & .XML.Filename.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                            If Not .RSS Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying RSS settings")
                                .RSS.Filename = sp.Connection.RSS.Filename
                                Try
                                    pplib.Logging.LogMessageToFile("Filename " & .RSS.Filename.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                        End With

                        With .ConnectionObject
                            pplib.Logging.LogMessageToFile("Applying connection object settings")

                            ' The object shares the `Connection` filled above rather than the
                            ' deserialized one, so both properties of `TickerProperties` refer to
                            ' the same connection instance.
                            .Connection = w.TickerProperties.Connection
                            .Number = sp.ConnectionObject.Number
                            .ConnectionNumber = sp.ConnectionObject.ConnectionNumber
                            .Type = sp.ConnectionObject.Type
                            .Description = sp.ConnectionObject.Description
                            .DataTable = sp.ConnectionObject.Datatable
                            .KeepAlive = sp.ConnectionObject.KeepAlive
                            ' For Database, RSSFeed and XML objects the saved `KeepAlive` is
                            ' overridden with True. Any other type keeps the value copied on the
                            ' line before. `Modified` is copied after this so it reflects the
                            ' saved state.
                            Select Case .Type
                                Case TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                                    .KeepAlive = True

                                Case TickerPoint.Library.TPConnectionObject.enumConnectionTypes.RSSFeed
                                    .KeepAlive = True

                                Case TickerPoint.Library.TPConnectionObject.enumConnectionTypes.XML
                                    .KeepAlive = True

                            End Select
                            .Modified = sp.ConnectionObject.Modified
                            Try
                                pplib.Logging.LogMessageToFile("Number " & .Number.ToString)
                                pplib.Logging.LogMessageToFile("ConnectionNumber " & .ConnectionNumber.ToString)
                                pplib.Logging.LogMessageToFile("Type " & .Type.ToString)
                                pplib.Logging.LogMessageToFile("Description " & .Description.ToString)
                            Catch ex As Exception

                            End Try

                            If Not .Database Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying database object settings")
                                .Database.Type = sp.ConnectionObject.Database.Type
                                .Database.ConnectionString = sp.ConnectionObject.Database.ConnectionString
                                .Database.TableDirect = sp.ConnectionObject.Database.TableDirect
                                .Database.SQL = sp.ConnectionObject.Database.SQL
                                .Database.Columns = sp.ConnectionObject.Database.Columns
                                .Database.RefreshRate = sp.ConnectionObject.Database.RefreshRate
                                Try
                                    ' Password values are masked before logging. For example,
                                    ' "Server=s;Password = 'a;b';x=1" becomes
                                    ' "Server=s;Password=***;x=1". Quoted values are matched whole
                                    ' so a semicolon inside them is masked too, and `$1` keeps the
                                    ' key's original spelling.
                                    pplib.Logging.LogMessageToFile("ConnectionString " & Text.RegularExpressions.Regex.Replace(.Database.ConnectionString.ToString, "(?i)(pwd|password)\s*=\s*(""[^""]*""|'[^']*'|[^;]*)", "$1=***"))
                                    pplib.Logging.LogMessageToFile("TableDirect " & .Database.TableDirect.ToString)
                                    pplib.Logging.LogMessageToFile("SQL " & .Database.SQL.ToString)
                                    pplib.Logging.LogMessageToFile("RefreshRate " & .Database.RefreshRate.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                            If Not .Excel Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying excel object settings")
                                ' Excel, XML and RSS object settings follow the same pattern as
                                ' Database: copy every field first, then log inside a Try so a
                                ' Nothing value cannot undo the copy.
                                .Excel.Filename = sp.ConnectionObject.Excel.Filename
                                .Excel.Sheet = sp.ConnectionObject.Excel.Sheet
                                .Excel.FirstRowFieldNames = sp.ConnectionObject.Excel.FirstRowFieldNames
                                .Excel.Range = sp.ConnectionObject.Excel.Range
                                .Excel.RefreshRate = sp.ConnectionObject.Excel.RefreshRate
                                .Excel.Columns = sp.ConnectionObject.Excel.Columns
                                Try
                                    pplib.Logging.LogMessageToFile("Filename " & .Excel.Filename.ToString)
                                    pplib.Logging.LogMessageToFile("Sheet " & .Excel.Sheet.ToString)
                                    pplib.Logging.LogMessageToFile("FirstRowFieldNames " & .Excel.FirstRowFieldNames.ToString)
                                    pplib.Logging.LogMessageToFile("Range " & .Excel.Range.ToString)
                                    pplib.Logging.LogMessageToFile("RefreshRate " & .Excel.RefreshRate.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                            If Not .XML Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying xml object settings")
                                .XML.Filename = sp.ConnectionObject.XML.Filename
                                .XML.DataTable = sp.ConnectionObject.XML.DataTable
                                .XML.RefreshRate = sp.ConnectionObject.XML.RefreshRate
                                .XML.Columns = sp.ConnectionObject.XML.Columns
                                Try
                                    pplib.Logging.LogMessageToFile("Filename " & .XML.Filename.ToString)
                                    pplib.Logging.LogMessageToFile("DataTable " & .XML.DataTable.ToString)
                                    pplib.Logging.LogMessageToFile("RefreshRate " & .XML.RefreshRate.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                            If Not .RSS Is Nothing Then
                                pplib.Logging.LogMessageToFile("Applying rss object settings")
                                .RSS.Filename = sp.ConnectionObject.RSS.Filename
                                .RSS.DataTable = sp.ConnectionObject.RSS.DataTable
                                .RSS.RefreshRate = sp.ConnectionObject.RSS.RefreshRate
                                .RSS.Columns = sp.ConnectionObject.RSS.Columns
                                Try
                                    pplib.Logging.LogMessageToFile("Filename " & .RSS.Filename.ToString)
                                    pplib.Logging.LogMessageToFile("DataTable " & .RSS.DataTable.ToString)
                                    pplib.Logging.LogMessageToFile("RefreshRate " & .RSS.RefreshRate.ToString)
                                Catch ex As Exception

                                End Try

                            End If

                        End With

                    End With

                    With w
                        pplib.Logging.LogMessageToFile("Applying dimensions")
                        ' Position and size are applied before `Show()`, so the window first
                        ' appears at the saved place.
                        .Top = sp.Top
                        .Left = sp.Left
                        .Width = sp.Width
                        .Height = sp.Height
                        .VerticalAnchor = sp.VerticalAnchor

                        ' The saved speed is scaled by 20 before being handed to the window, so a
                        ' saved speed of 3 gives a `TickerSpeed` of 60.
                        .TickerSpeed = sp.Speed * 20
                        pplib.Logging.LogMessageToFile("Top: " & w.Top)
                        pplib.Logging.LogMessageToFile("Left: " & w.Left)
                        pplib.Logging.LogMessageToFile("Width: " & w.Width)
                        pplib.Logging.LogMessageToFile("Height: " & w.Height)
                        pplib.Logging.LogMessageToFile("TickerSpeed: " & w.TickerSpeed)
                        .TickerFontSize = sp.FontSize
                        .TickerFontFamily = sp.FontFamily
                        pplib.Logging.LogMessageToFile("TickerFontSize: " & w.TickerFontSize)
                        pplib.Logging.LogMessageToFile("TickerFontFamily: " & w.TickerFontFamily)
                        ' The stored colour is an integer, and its R, G and B bytes are extracted
                        ' through `System.Drawing.Color`. The alpha byte is ignored because
                        ' `FromRgb` builds an opaque colour.
                        Dim r As Integer = System.Drawing.Color.FromArgb(sp.TickerForeColor).R
                        Dim g As Integer = System.Drawing.Color.FromArgb(sp.TickerForeColor).G
                        Dim b As Integer = System.Drawing.Color.FromArgb(sp.TickerForeColor).B

                        ' The channels are passed as (b, g, r), so the stored R byte becomes blue
                        ' and the B byte becomes red. For example, a stored value whose R is 255
                        ' and B is 0 gives a brush with blue 255 and red 0.
                        .TickerForeGround = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(b, g, r))
                        ' The window's direction is taken from `TickerProperties`, which was
                        ' filled from `sp` above, so this line depends on that block having run
                        ' first.
                        .TickerDirection = .TickerProperties.TickerDirection
                        pplib.Logging.LogMessageToFile("TickerForeGround: " & w.TickerForeGround.ToString)
                        pplib.Logging.LogMessageToFile("TickerDirection: " & w.TickerDirection.ToString)
                    End With

                    pplib.Logging.LogMessageToFile("Show ticker")
                    ' The window is shown before the ticker starts, and `StartTicker` is called
                    ' with True. Anything thrown in either call ends up in the outer Catch after
                    ' the window may already be visible.
                    w.Show()

                    pplib.Logging.LogMessageToFile("Start ticker")
                    w.StartTicker(True)
                    pplib.Logging.LogMessageToFile("Done")

                Else
                    ' The path was given but no such file exists. This is only logged, and no
                    ' window or message box is shown.
                    pplib.Logging.LogMessageToFile("KXD 9")
                End If

            End If

        Catch ex As Exception
            ' The full exception text, with stack trace, is both logged and shown to the user.
            ' Whatever was created before the failure is left as it was.
            pplib.Logging.LogMessageToFile("Error while starting ticker: " & ex.ToString)
            MsgBox("Error while starting ticker: " & ex.ToString, MsgBoxStyle.Critical, My.Application.Info.ProductName)
        End Try

    End Sub

    ''' <summary>
    ''' The handler only shows the exception and leaves `e.Handled` unset, so WPF still treats the
    ''' exception as unhandled once the message box is closed.
    ''' </summary>
    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        MsgBox("Sorry but we cannot continue. DispatcherUnhandledException: " & e.Exception.ToString, MsgBoxStyle.Critical, My.Application.Info.ProductName)
    End Sub


End Class
