' Ribbon handlers that attach a ticker data source to the selected text shape and edit its ticker
' settings. Each source button acts as one member of an exclusive group. It finds the target
' through ActiveShape and loads the shape's stored settings through TPProperties to prefill a
' source dialog. On OK it builds a fresh TPConnection and TPConnectionObject, writes them with
' PrepareShape and WriteTags, refreshes the shape and asks the add-in to enable the ticker
' options. The direction, separator, text and speed controls each write one TPProperties field
' straight to the active shape, while the remaining buttons hide ticker shapes on the master and
' layouts, refresh the shape, or call PPLIB.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Ribbon

Partial Public Class RibbonTP

    ''' <summary>The add-in, handed over by CustomizeRibbon; the source buttons call back through it.</summary>
    Friend Property EventHandler As Global.TP30.ThisAddIn

    ''' <summary>The running add-in, whose Application is PowerPoint.</summary>
    Private ReadOnly Property ThisAddIn As Global.TP30.ThisAddIn
        Get
            ' Globals is read on every access rather than cached, so each call returns the add-in
            ' instance current at that moment.
            Return Globals.ThisAddIn
        End Get
    End Property

    ''' <summary>
    ''' Sets the active shape's source to a fixed string. The dialog is prefilled from
    ''' tpOld.Connection.FixedText with no sub-section check, because the text sits directly on the
    ''' connection. Only the connection's Type and FixedText are set before writing, and no field of
    ''' the connection object is set here.
    ''' </summary>
    Private Sub ToggleButtonFixedText_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonFixedText.Click
        Dim shpActive As PowerPoint.Shape

        ' The other eight source toggles are cleared so the group behaves like radio buttons. This
        ' runs before the shape check, so the toggles are reset even when no eligible shape is
        ' selected.
        ToggleButtonMicrosoftAccess.Checked = False
        ToggleButtonMicrosoftSQLServer.Checked = False
        ToggleButtonODBC.Checked = False
        ToggleButtonOLEDB.Checked = False
        ToggleButtonExcelFiles.Checked = False
        ToggleButtonTextFiles.Checked = False
        ToggleButtonXML.Checked = False
        ToggleButtonRSS.Checked = False

        ' ActiveShape gives Nothing unless a text box or a title, centre-title or subtitle
        ' placeholder is selected, and then the handler ends after resetting the toggles.
        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            ' tpOld holds the settings already stored on the shape; they only prefill the dialog,
            ' and the values written come from the new objects built after OK.
            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
            Dim frmFixedText As New FixedText()

            If shpActive IsNot Nothing Then
                frmFixedText.FixedText = tpOld.Connection.FixedText
                frmFixedText.Bind()

                If frmFixedText.ShowDialog = Windows.Forms.DialogResult.OK Then

                    ' New connection objects, both built with the presentation's FullName, collect
                    ' the dialog result, and the connection object also receives the connection
                    ' instance. Building them here rather than editing tpOld's lets a change of
                    ' source type start from objects this handler fills itself.
                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    ' A fixed-text source needs only its type and the text; no file, table or
                    ' refresh rate is set for it.
                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.FixedText
                    tpconTemp.FixedText = frmFixedText.FixedText

                    ' Order matters: PrepareShape and WriteTags run on the old instance, then a
                    ' new TPProperties is built from the same shape, so RefreshShape runs on an
                    ' instance created after the tags were written rather than on the one that
                    ' loaded the previous settings.
                    tpOld.PrepareShape()
                    tpOld.WriteTags(tpconTemp, tpconobjTemp)
                    tpOld = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpOld.RefreshShape()

                    ' EventHandler is assigned by CustomizeRibbon and must be set before any
                    ' source is written, since every source handler ends with this call.
                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Attaches a Microsoft Access source to the active shape. When the shape already holds Access
    ''' settings they prefill the DatabaseAccess dialog; otherwise the dialog opens without them,
    ''' and whatever it returns on OK replaces the shape's source.
    ''' </summary>
    Private Sub ToggleButtonMicrosoftAccess_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonMicrosoftAccess.Click
        Dim shpActive As PowerPoint.Shape

        ToggleButtonFixedText.Checked = False
        ToggleButtonMicrosoftSQLServer.Checked = False
        ToggleButtonODBC.Checked = False
        ToggleButtonOLEDB.Checked = False
        ToggleButtonExcelFiles.Checked = False
        ToggleButtonTextFiles.Checked = False
        ToggleButtonXML.Checked = False
        ToggleButtonRSS.Checked = False

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim Access As New DatabaseAccess
            Dim tpold As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            If shpActive IsNot Nothing Then
                ' Prefill runs only when an Access section exists; AndAlso keeps the second test
                ' from reading Access on a Nothing Database.
                If tpold.Connection.Database IsNot Nothing AndAlso tpold.Connection.Database.Access IsNot Nothing Then
                    ' The file and credentials are set before PopulateDataObjects, and the stored
                    ' table or SQL choice is assigned only after that list is built. Likewise,
                    ' PopulateDataColumns runs after that choice and before the saved columns are
                    ' applied. Keep this populate-then-select order when adding fields.
                    Access.Database = tpold.Connection.Database.Access.File
                    Access.Username = tpold.Connection.Database.Access.Username
                    Access.Password = tpold.Connection.Database.Access.Password
                    Access.WorkgroupFile = tpold.Connection.Database.Access.WorkgroupFile
                    Access.PopulateDataObjects()
                    Access.TableDirect = tpold.ConnectionObject.Database.TableDirect
                    ' The stored SQL field holds one of two things. With TableDirect True it is
                    ' the entry picked from the object list, for example a table name; with False
                    ' it is the user's own query text. The same split is mirrored when saving.
                    If Access.TableDirect = True Then
                        Access.DataObject = tpold.ConnectionObject.Database.SQL
                    Else
                        Access.CustomSQL = tpold.ConnectionObject.Database.SQL
                    End If
                    Access.RefreshRate = tpold.ConnectionObject.Database.RefreshRate
                    Access.PopulateDataColumns()
                    Access.DataColumns = tpold.ConnectionObject.Database.Columns
                    Access.CustomFilter = tpold.Connection.CustomFilter
                    Access.Bind()
                End If

                ' And, unlike AndAlso, evaluates both sides, so AllValid is read even after
                ' Cancel; the tags are written only when the dialog returned OK and AllValid is
                ' True.
                If Access.ShowDialog = Windows.Forms.DialogResult.OK And Access.AllValid = True Then

                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    ' The connection records the generic DatabaseTable type, the Access sub-type,
                    ' the file and the credentials, while the connection object records the type,
                    ' connection string, query, refresh rate and columns.
                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                    tpconTemp.Database.Type = ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
                    tpconTemp.Database.Access.File = Access.Database
                    tpconTemp.Database.Access.Username = Access.Username
                    tpconTemp.Database.Access.Password = Access.Password
                    tpconTemp.Database.Access.WorkgroupFile = Access.WorkgroupFile

                    tpconobjTemp.Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                    tpconobjTemp.Database.Type = ValneRio.TickerPoint.Library.TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftAccess
                    ' The connection string is taken from the Access section filled just above, so
                    ' those four assignments must stay before this line or the stored string would
                    ' be built before they were set.
                    tpconobjTemp.Database.ConnectionString = tpconTemp.Database.Access.ConnectionString()
                    tpconobjTemp.Database.TableDirect = Access.TableDirect
                    If tpconobjTemp.Database.TableDirect = True Then
                        tpconobjTemp.Database.SQL = Access.DataObject
                    Else
                        tpconobjTemp.Database.SQL = Access.CustomSQL
                    End If
                    tpconobjTemp.Database.RefreshRate = Access.RefreshRate
                    tpconobjTemp.Database.Columns = Access.DataColumns
                    ' The custom filter is kept on the connection, not the connection object,
                    ' matching where the prefill read it from.
                    tpconTemp.CustomFilter = Access.CustomFilter

                    tpold.PrepareShape()
                    tpold.WriteTags(tpconTemp, tpconobjTemp)
                    tpold = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpold.RefreshShape()

                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the Access handler, but for a SQL Server source. Server, security flags,
    ''' credentials and database prefill DatabaseSQLServer, and on OK they are copied into the
    ''' connection's SQLServer section before its ConnectionString is stored on the connection
    ''' object.
    ''' </summary>
    Private Sub ToggleButtonMicrosoftSQLServer_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonMicrosoftSQLServer.Click
        Dim shpActive As PowerPoint.Shape

        ToggleButtonFixedText.Checked = False
        ToggleButtonMicrosoftAccess.Checked = False
        ToggleButtonODBC.Checked = False
        ToggleButtonOLEDB.Checked = False
        ToggleButtonExcelFiles.Checked = False
        ToggleButtonTextFiles.Checked = False
        ToggleButtonXML.Checked = False
        ToggleButtonRSS.Checked = False

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then
            Dim tpSQL As New DatabaseSQLServer()
            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            If shpActive IsNot Nothing Then
                If tpOld.Connection.Database IsNot Nothing AndAlso tpOld.Connection.Database.SQLServer IsNot Nothing Then
                    tpSQL.Server = tpOld.Connection.Database.SQLServer.Server
                    ' Both security flags are copied as stored, so the dialog opens with the same
                    ' combination that was saved, whatever that combination is.
                    tpSQL.UseNTSecurity = tpOld.Connection.Database.SQLServer.UseNTSecurity
                    tpSQL.UseUsernameAndPassword = tpOld.Connection.Database.SQLServer.UseUsernameAndPassword
                    tpSQL.Username = tpOld.Connection.Database.SQLServer.Username
                    tpSQL.Password = tpOld.Connection.Database.SQLServer.Password
                    tpSQL.Database = tpOld.Connection.Database.SQLServer.Database
                    ' The object list is filled only after server, credentials and database are
                    ' all assigned above.
                    tpSQL.PopulateDataObjects()

                    tpSQL.TableDirect = tpOld.ConnectionObject.Database.TableDirect
                    If tpSQL.TableDirect = True Then
                        tpSQL.DataObject = tpOld.ConnectionObject.Database.SQL
                    Else
                        tpSQL.CustomSQL = tpOld.ConnectionObject.Database.SQL
                    End If

                    tpSQL.RefreshRate = tpOld.ConnectionObject.Database.RefreshRate
                    tpSQL.PopulateDataColumns()
                    tpSQL.DataColumns = tpOld.ConnectionObject.Database.Columns
                    tpSQL.CustomFilter = tpOld.Connection.CustomFilter

                    tpSQL.Bind()
                End If

                If tpSQL.ShowDialog = Windows.Forms.DialogResult.OK And tpSQL.AllValid = True Then

                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                    tpconTemp.Database.Type = ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                    tpconTemp.Database.SQLServer.Server = tpSQL.Server
                    tpconTemp.Database.SQLServer.UseNTSecurity = tpSQL.UseNTSecurity
                    tpconTemp.Database.SQLServer.UseUsernameAndPassword = tpSQL.UseUsernameAndPassword
                    tpconTemp.Database.SQLServer.Username = tpSQL.Username
                    tpconTemp.Database.SQLServer.Password = tpSQL.Password
                    tpconTemp.Database.SQLServer.Database = tpSQL.Database

                    tpconobjTemp.Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                    tpconobjTemp.Database.Type = ValneRio.TickerPoint.Library.TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftSQLServer
                    ' This string is read after every SQLServer field above is assigned, so it is
                    ' derived from the dialog's values.
                    tpconobjTemp.Database.ConnectionString = tpconTemp.Database.SQLServer.ConnectionString
                    tpconobjTemp.Database.TableDirect = tpSQL.TableDirect
                    If tpconobjTemp.Database.TableDirect = True Then
                        tpconobjTemp.Database.SQL = tpSQL.DataObject
                    Else
                        tpconobjTemp.Database.SQL = tpSQL.CustomSQL
                    End If
                    tpconobjTemp.Database.RefreshRate = tpSQL.RefreshRate
                    tpconobjTemp.Database.Columns = tpSQL.DataColumns
                    tpconTemp.CustomFilter = tpSQL.CustomFilter

                    tpOld.PrepareShape()
                    tpOld.WriteTags(tpconTemp, tpconobjTemp)
                    tpOld = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpOld.RefreshShape()

                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Takes the first shape of the selection directly rather than through ActiveShape, so none of
    ''' ActiveShape's text box or placeholder filtering applies here. It then branches on the
    ''' connection type stored on that shape.
    ''' </summary>
    Private Sub ButtonConnectionObject_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs)

        Dim shpOld As PowerPoint.Shape
        shpOld = ThisAddIn.Application.ActiveWindow.Selection.ShapeRange(1)
        Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpOld)

        Select Case tpOld.Connection.Type
            Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable

            Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet

            Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile

            Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.XML

        End Select
    End Sub

    ''' <summary>
    ''' Attaches an Excel workbook as the source. The prefill reads the file name from the
    ''' connection, but the sheet, range, header flag, refresh rate and columns from the connection
    ''' object. On save the file name is written to both.
    ''' </summary>
    Private Sub ToggleButtonExcelFiles_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonExcelFiles.Click
        Dim shpActive As PowerPoint.Shape

        ToggleButtonFixedText.Checked = False
        ToggleButtonMicrosoftAccess.Checked = False
        ToggleButtonMicrosoftSQLServer.Checked = False
        ToggleButtonODBC.Checked = False
        ToggleButtonOLEDB.Checked = False
        ToggleButtonTextFiles.Checked = False
        ToggleButtonXML.Checked = False
        ToggleButtonRSS.Checked = False

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then
            Dim tpExcel As New Excel()
            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            If shpActive IsNot Nothing Then
                ' Only Connection.Excel is tested, yet the prefill then reads
                ' ConnectionObject.Excel, so the two sections are expected to be present together.
                If tpOld.Connection.Excel IsNot Nothing Then
                    tpExcel.File = tpOld.Connection.Excel.Filename
                    ' The sheet list is filled from the file before the saved sheet is selected,
                    ' and the columns are populated after sheet and range are set, following the
                    ' same populate-then-select order as the database handlers.
                    tpExcel.PopulateDataSheets()

                    tpExcel.DataSheet = tpOld.ConnectionObject.Excel.Sheet
                    tpExcel.Range = tpOld.ConnectionObject.Excel.Range
                    tpExcel.FirstRowContainsFieldNames = tpOld.ConnectionObject.Excel.FirstRowFieldNames

                    tpExcel.RefreshRate = tpOld.ConnectionObject.Excel.RefreshRate
                    tpExcel.PopulateDataColumns()
                    tpExcel.DataColumns = tpOld.ConnectionObject.Excel.Columns
                    tpExcel.CustomFilter = tpOld.Connection.CustomFilter
                    tpExcel.Bind()
                End If

                If tpExcel.ShowDialog = Windows.Forms.DialogResult.OK And tpExcel.AllValid = True Then

                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                    tpconTemp.Excel.Filename = tpExcel.File

                    tpconobjTemp.Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.ExcelSpreadSheet
                    tpconobjTemp.Excel.Filename = tpExcel.File
                    tpconobjTemp.Excel.Sheet = tpExcel.DataSheet
                    tpconobjTemp.Excel.Range = tpExcel.Range
                    tpconobjTemp.Excel.FirstRowFieldNames = tpExcel.FirstRowContainsFieldNames
                    tpconobjTemp.Excel.RefreshRate = tpExcel.RefreshRate
                    tpconobjTemp.Excel.Columns = tpExcel.DataColumns
                    tpconTemp.CustomFilter = tpExcel.CustomFilter

                    tpOld.PrepareShape()
                    tpOld.WriteTags(tpconTemp, tpconobjTemp)
                    tpOld = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpOld.RefreshShape()

                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Attaches a delimited text file. Every setting, including refresh rate and columns, is read
    ''' from and written to the connection's Textfile section, and no field of the connection object
    ''' is set before WriteTags.
    ''' </summary>
    Private Sub ToggleButtonTextFiles_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonTextFiles.Click
        Dim shpActive As PowerPoint.Shape

        ToggleButtonFixedText.Checked = False
        ToggleButtonMicrosoftAccess.Checked = False
        ToggleButtonMicrosoftSQLServer.Checked = False
        ToggleButtonODBC.Checked = False
        ToggleButtonOLEDB.Checked = False
        ToggleButtonExcelFiles.Checked = False
        ToggleButtonXML.Checked = False
        ToggleButtonRSS.Checked = False

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then
            Dim tpText As New TextFile()
            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            If shpActive IsNot Nothing Then
                If tpOld.Connection.Textfile IsNot Nothing Then
                    tpText.File = tpOld.Connection.Textfile.FileName
                    tpText.FirstRowContainsFieldNames = tpOld.Connection.Textfile.FirstRowFieldNames
                    ' The separator is copied exactly as stored, so the dialog shows the same
                    ' separator saved with the shape.
                    tpText.Separator = tpOld.Connection.Textfile.Separator

                    tpText.RefreshRate = tpOld.Connection.Textfile.RefreshRate
                    ' No object or sheet list applies here; the columns are populated once file,
                    ' header flag and separator have been assigned.
                    tpText.PopulateDataColumns()
                    tpText.DataColumns = tpOld.Connection.Textfile.Columns
                    tpText.CustomFilter = tpOld.Connection.CustomFilter

                    tpText.Bind()
                End If

                If tpText.ShowDialog = Windows.Forms.DialogResult.OK And tpText.AllValid = True Then

                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile
                    tpconTemp.Textfile.FileName = tpText.File
                    tpconTemp.Textfile.FirstRowFieldNames = tpText.FirstRowContainsFieldNames
                    tpconTemp.Textfile.Separator = tpText.Separator
                    tpconTemp.Textfile.RefreshRate = tpText.RefreshRate
                    tpconTemp.Textfile.Columns = tpText.DataColumns
                    tpconTemp.CustomFilter = tpText.CustomFilter

                    tpOld.PrepareShape()
                    tpOld.WriteTags(tpconTemp, tpconobjTemp)
                    tpOld = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpOld.RefreshShape()

                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Attaches an XML file. PopulateTables runs after the file is set and before the saved table
    ''' is chosen, and the columns for that table are populated before the saved column choice is
    ''' applied.
    ''' </summary>
    Private Sub ToggleButtonXML_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonXML.Click
        Dim shpActive As PowerPoint.Shape

        ToggleButtonFixedText.Checked = False
        ToggleButtonMicrosoftAccess.Checked = False
        ToggleButtonMicrosoftSQLServer.Checked = False
        ToggleButtonODBC.Checked = False
        ToggleButtonOLEDB.Checked = False
        ToggleButtonExcelFiles.Checked = False
        ToggleButtonTextFiles.Checked = False
        ToggleButtonRSS.Checked = False

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then
            Dim tpXML As New XMLFile()
            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            If shpActive IsNot Nothing Then
                If tpOld.Connection.XML IsNot Nothing Then
                    tpXML.File = tpOld.Connection.XML.Filename
                    tpXML.PopulateTables()

                    tpXML.DataTable = tpOld.ConnectionObject.XML.DataTable
                    tpXML.RefreshRate = tpOld.ConnectionObject.XML.RefreshRate
                    tpXML.PopulateDataColumns()
                    tpXML.DataColumns = tpOld.ConnectionObject.XML.Columns
                    tpXML.CustomFilter = tpOld.Connection.CustomFilter
                    tpXML.Bind()
                End If

                If tpXML.ShowDialog = Windows.Forms.DialogResult.OK And tpXML.AllValid = True Then

                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.XML
                    ' The file name goes on both the connection and the connection object; table,
                    ' refresh rate and columns go only on the connection object.
                    tpconTemp.XML.Filename = tpXML.File

                    tpconobjTemp.Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.XML
                    tpconobjTemp.XML.Filename = tpXML.File
                    tpconobjTemp.XML.DataTable = tpXML.DataTable
                    tpconobjTemp.XML.RefreshRate = tpXML.RefreshRate
                    tpconobjTemp.XML.Columns = tpXML.DataColumns
                    tpconTemp.CustomFilter = tpXML.CustomFilter

                    tpOld.PrepareShape()
                    tpOld.WriteTags(tpconTemp, tpconobjTemp)
                    tpOld = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpOld.RefreshShape()

                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Attaches an RSS source with the same fields as the XML handler: the file goes on both
    ''' objects, and table, refresh rate and columns go on the connection object. Only the column
    ''' list is populated before the saved values are applied; no table list is filled first.
    ''' </summary>
    Private Sub ToggleButtonRSS_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonRSS.Click
        Dim shpActive As PowerPoint.Shape

        ToggleButtonFixedText.Checked = False
        ToggleButtonMicrosoftAccess.Checked = False
        ToggleButtonMicrosoftSQLServer.Checked = False
        ToggleButtonODBC.Checked = False
        ToggleButtonOLEDB.Checked = False
        ToggleButtonExcelFiles.Checked = False
        ToggleButtonTextFiles.Checked = False
        ToggleButtonXML.Checked = False

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then
            Dim tpRSS As New RSSFile()
            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            If shpActive IsNot Nothing Then
                If tpOld.Connection.RSS IsNot Nothing Then
                    tpRSS.File = tpOld.Connection.RSS.Filename

                    tpRSS.DataTable = tpOld.ConnectionObject.RSS.DataTable
                    tpRSS.RefreshRate = tpOld.ConnectionObject.RSS.RefreshRate
                    tpRSS.PopulateDataColumns()
                    tpRSS.DataColumns = tpOld.ConnectionObject.RSS.Columns
                    tpRSS.CustomFilter = tpOld.Connection.CustomFilter
                    tpRSS.Bind()
                End If

                If tpRSS.ShowDialog = Windows.Forms.DialogResult.OK And tpRSS.AllValid = True Then

                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.RSSFeed
                    tpconTemp.RSS.Filename = tpRSS.File

                    tpconobjTemp.Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.RSSFeed
                    tpconobjTemp.RSS.Filename = tpRSS.File
                    tpconobjTemp.RSS.DataTable = tpRSS.DataTable
                    tpconobjTemp.RSS.RefreshRate = tpRSS.RefreshRate
                    tpconobjTemp.RSS.Columns = tpRSS.DataColumns
                    tpconTemp.CustomFilter = tpRSS.CustomFilter

                    tpOld.PrepareShape()
                    tpOld.WriteTags(tpconTemp, tpconobjTemp)
                    tpOld = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpOld.RefreshShape()

                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Attaches an OLE DB source. Only the provider is kept on the connection; the table or SQL
    ''' choice, refresh rate and columns follow the same path as the other database handlers.
    ''' </summary>
    Private Sub ToggleButtonOLEDB_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonOLEDB.Click
        Dim shpActive As PowerPoint.Shape

        ToggleButtonFixedText.Checked = False
        ToggleButtonMicrosoftAccess.Checked = False
        ToggleButtonMicrosoftSQLServer.Checked = False
        ToggleButtonODBC.Checked = False
        ToggleButtonExcelFiles.Checked = False
        ToggleButtonTextFiles.Checked = False
        ToggleButtonXML.Checked = False
        ToggleButtonRSS.Checked = False

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then
            Dim tpOLEDB As New DatabaseOLEDB()
            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            If shpActive IsNot Nothing Then
                If tpOld.Connection.Database IsNot Nothing AndAlso tpOld.Connection.Database.OLEDB IsNot Nothing Then
                    tpOLEDB.Provider = tpOld.Connection.Database.OLEDB.Provider

                    ' The object list is filled once the provider is known, since the provider is
                    ' the only connection detail this source keeps.
                    tpOLEDB.PopulateDataObjects()
                    tpOLEDB.TableDirect = tpOld.ConnectionObject.Database.TableDirect
                    If tpOLEDB.TableDirect = True Then
                        tpOLEDB.DataObject = tpOld.ConnectionObject.Database.SQL
                    Else
                        tpOLEDB.CustomSQL = tpOld.ConnectionObject.Database.SQL
                    End If
                    tpOLEDB.RefreshRate = tpOld.ConnectionObject.Database.RefreshRate
                    tpOLEDB.PopulateDataColumns()
                    tpOLEDB.DataColumns = tpOld.ConnectionObject.Database.Columns
                    tpOLEDB.CustomFilter = tpOld.Connection.CustomFilter

                    tpOLEDB.Bind()
                End If

                If tpOLEDB.ShowDialog = Windows.Forms.DialogResult.OK And tpOLEDB.AllValid = True Then

                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                    tpconTemp.Database.Type = ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                    tpconTemp.Database.OLEDB.Provider = tpOLEDB.Provider

                    tpconobjTemp.Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                    tpconobjTemp.Database.Type = ValneRio.TickerPoint.Library.TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftOLEDB
                    ' The connection string comes from the provider set just above, so that
                    ' assignment has to come first.
                    tpconobjTemp.Database.ConnectionString = tpconTemp.Database.OLEDB.ConnectionString()
                    tpconobjTemp.Database.TableDirect = tpOLEDB.TableDirect
                    If tpconobjTemp.Database.TableDirect = True Then
                        tpconobjTemp.Database.SQL = tpOLEDB.DataObject
                    Else
                        tpconobjTemp.Database.SQL = tpOLEDB.CustomSQL
                    End If
                    tpconobjTemp.Database.RefreshRate = tpOLEDB.RefreshRate
                    tpconobjTemp.Database.Columns = tpOLEDB.DataColumns
                    tpconTemp.CustomFilter = tpOLEDB.CustomFilter

                    tpOld.PrepareShape()
                    tpOld.WriteTags(tpconTemp, tpconobjTemp)
                    tpOld = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpOld.RefreshShape()

                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Attaches an ODBC source. Server, username and password are kept on the connection, and the
    ''' stored connection string is derived from them; the rest follows the shared database path.
    ''' </summary>
    Private Sub ToggleButtonODBC_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonODBC.Click
        Dim shpActive As PowerPoint.Shape

        ToggleButtonFixedText.Checked = False
        ToggleButtonMicrosoftAccess.Checked = False
        ToggleButtonMicrosoftSQLServer.Checked = False
        ToggleButtonOLEDB.Checked = False
        ToggleButtonExcelFiles.Checked = False
        ToggleButtonTextFiles.Checked = False
        ToggleButtonXML.Checked = False
        ToggleButtonRSS.Checked = False

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then
            Dim tpODBC As New DatabaseODBC()
            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            If shpActive IsNot Nothing Then
                If tpOld.Connection.Database IsNot Nothing AndAlso tpOld.Connection.Database.ODBC IsNot Nothing Then
                    tpODBC.Server = tpOld.Connection.Database.ODBC.Server
                    tpODBC.Username = tpOld.Connection.Database.ODBC.Username
                    tpODBC.Password = tpOld.Connection.Database.ODBC.Password

                    tpODBC.PopulateDataObjects()
                    tpODBC.TableDirect = tpOld.ConnectionObject.Database.TableDirect
                    If tpODBC.TableDirect = True Then
                        tpODBC.DataObject = tpOld.ConnectionObject.Database.SQL
                    Else
                        tpODBC.CustomSQL = tpOld.ConnectionObject.Database.SQL
                    End If
                    tpODBC.RefreshRate = tpOld.ConnectionObject.Database.RefreshRate
                    tpODBC.PopulateDataColumns()
                    tpODBC.DataColumns = tpOld.ConnectionObject.Database.Columns
                    tpODBC.CustomFilter = tpOld.Connection.CustomFilter

                    tpODBC.Bind()
                End If

                If tpODBC.ShowDialog = Windows.Forms.DialogResult.OK And tpODBC.AllValid = True Then

                    Dim tpconTemp As New ValneRio.TickerPoint.Library.TPConnection(ThisAddIn.Application.ActivePresentation.FullName)
                    Dim tpconobjTemp As New ValneRio.TickerPoint.Library.TPConnectionObject(ThisAddIn.Application.ActivePresentation.FullName, tpconTemp)

                    tpconTemp.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                    tpconTemp.Database.Type = ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                    tpconTemp.Database.ODBC.Server = tpODBC.Server
                    tpconTemp.Database.ODBC.Username = tpODBC.Username
                    tpconTemp.Database.ODBC.Password = tpODBC.Password

                    tpconobjTemp.Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                    tpconobjTemp.Database.Type = ValneRio.TickerPoint.Library.TPConnectionObject.DatabaseConnection.enumDatabaseType.ODBC
                    tpconobjTemp.Database.ConnectionString = tpconTemp.Database.ODBC.ConnectionString
                    tpconobjTemp.Database.TableDirect = tpODBC.TableDirect
                    If tpconobjTemp.Database.TableDirect = True Then
                        tpconobjTemp.Database.SQL = tpODBC.DataObject
                    Else
                        tpconobjTemp.Database.SQL = tpODBC.CustomSQL
                    End If
                    tpconobjTemp.Database.RefreshRate = tpODBC.RefreshRate
                    tpconobjTemp.Database.Columns = tpODBC.DataColumns
                    tpconTemp.CustomFilter = tpODBC.CustomFilter

                    tpOld.PrepareShape()
                    tpOld.WriteTags(tpconTemp, tpconobjTemp)
                    tpOld = New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
                    tpOld.RefreshShape()

                    EventHandler.EnableTickerOptions(shpActive)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The two scroll toggles form an exclusive pair: choosing left-to-right writes the direction
    ''' and unchecks the other toggle. Checked is never consulted, so clicking an already checked
    ''' toggle still writes LeftToRight. With no eligible shape selected, nothing is written and the
    ''' opposite toggle keeps its state.
    ''' </summary>
    Private Sub ToggleButtonScrollLeftToRight_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonScrollLeftToRight.Click
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            tpOld.TickerDirection = TPProperties.enumTickerDirection.LeftToRight
            ToggleButtonScrollRightToLeft.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the left-to-right handler: it writes RightToLeft on every click regardless of the
    ''' resulting Checked state and clears the other toggle only when a shape was found.
    ''' </summary>
    Private Sub ToggleButtonScrollRightToLeft_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ToggleButtonScrollRightToLeft.Click
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            tpOld.TickerDirection = TPProperties.enumTickerDirection.RightToLeft
            ToggleButtonScrollLeftToRight.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' When the edit box reports a change, its text is written straight to the active shape as the
    ''' column separator, with no validation. Whatever the box holds is stored as it stands,
    ''' including nothing.
    ''' </summary>
    Private Sub EditBoxColumnSeparator_TextChanged(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles EditBoxColumnSeparator.TextChanged
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            tpOld.ColumnSeparator = EditBoxColumnSeparator.Text
        End If
    End Sub

    ''' <summary>
    ''' The article separator is stored the same way, written from the box text as it stands to a
    ''' TPProperties built fresh for the active shape.
    ''' </summary>
    Private Sub EditBoxArticleSeparator_TextChanged(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles EditBoxArticleSeparator.TextChanged
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            tpOld.ArticleSeparator = EditBoxArticleSeparator.Text
        End If
    End Sub

    ''' <summary>
    ''' Prefix text follows the same immediate write; with no eligible shape selected, the typed
    ''' text stays in the box only and is never stored.
    ''' </summary>
    Private Sub EditBoxPrefixText_TextChanged(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles EditBoxPrefixText.TextChanged
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            tpOld.PrefixText = EditBoxPrefixText.Text
        End If
    End Sub

    ''' <summary>
    ''' The error text is stored the moment the box changes; no earlier value is kept, and the shape
    ''' holds only the latest text.
    ''' </summary>
    Private Sub EditBoxErrorText_TextChanged(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles EditBoxErrorText.TextChanged
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            tpOld.ErrorText = EditBoxErrorText.Text
        End If
    End Sub

    ''' <summary>
    ''' The empty text is written on each change just like the other edit boxes, to the shape
    ''' ActiveShape resolves at that moment.
    ''' </summary>
    Private Sub EditBoxEmptyText_TextChanged(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles EditBoxEmptyText.TextChanged
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            tpOld.EmptyText = EditBoxEmptyText.Text
        End If
    End Sub

    ''' <summary>
    ''' Returns the shape the ticker commands act on. The return value starts as Nothing and is set
    ''' only for a shapes selection whose ShapeRange reports a text box, or a placeholder whose
    ''' first shape is a title, centre title or subtitle. With several shapes selected, the first
    ''' one is returned only if the range's Type still matches.
    ''' </summary>
    Public Function ActiveShape() As PowerPoint.Shape
        Dim pptShapes As PowerPoint.Selection
        pptShapes = ThisAddIn.Application.ActiveWindow.Selection

        ' A caret inside a text box gives a text selection rather than a shapes selection, so the
        ' function returns Nothing until the box itself is selected.
        If pptShapes.Type = PowerPoint.PpSelectionType.ppSelectionShapes Then
            If pptShapes.ShapeRange.Type = MsoShapeType.msoTextBox Then
                ActiveShape = pptShapes.ShapeRange(1)
            ElseIf pptShapes.ShapeRange.Type = MsoShapeType.msoPlaceholder Then
                ' For placeholders, the kind of the first shape decides; body, picture and every
                ' other kind fall through the Select Case and leave the result Nothing.
                Select Case pptShapes.ShapeRange(1).PlaceholderFormat.Type
                    Case PowerPoint.PpPlaceholderType.ppPlaceholderTitle, PowerPoint.PpPlaceholderType.ppPlaceholderCenterTitle, PowerPoint.PpPlaceholderType.ppPlaceholderSubtitle
                        ActiveShape = pptShapes.ShapeRange(1)
                End Select
            End If
        End If

    End Function

    ''' <summary>
    ''' Stores the speed chosen in the drop-down on the active shape, taken from the selected item's
    ''' label rather than from an index or tag.
    ''' </summary>
    Private Sub DropDownSpeed_SelectionChanged(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles DropDownSpeed.SelectionChanged
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then

            Dim tpOld As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)

            Try
                ' CSng converts the label under the current culture; for example, a label of 2
                ' stores 2.0. A non-numeric label or a missing selected item raises inside the
                ' Try, and the empty Catch leaves the stored speed unchanged.
                tpOld.Speed = CSng(DropDownSpeed.SelectedItem.Label)
            Catch
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Hides or shows ticker shapes on the slide master and on each custom layout. For every shape
    ''' whose TPProperties reports Enabled, HideShape takes the check box state and Visible takes
    ''' its opposite, so checked hides and unchecked shows. Shapes placed directly on slides are not
    ''' visited.
    ''' </summary>
    Private Sub CheckBoxShowTPshapes_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles CheckBoxHideTPshapes.Click
        Dim shpSM As PowerPoint.Shape
        Dim tpSM As TPProperties

        ' A TPProperties is built for every master shape, ticker or not, only to test Enabled
        ' before anything is changed.
        For Each shpSM In ThisAddIn.Application.ActivePresentation.SlideMaster.Shapes
            tpSM = New TPProperties(ThisAddIn.Application.ActivePresentation, shpSM)

            If tpSM.Enabled Then
                tpSM.HideShape = CheckBoxHideTPshapes.Checked
                shpSM.Visible = Not CheckBoxHideTPshapes.Checked
            End If
        Next shpSM

        Dim cllSM As PowerPoint.CustomLayout
        Dim shpCL As PowerPoint.Shape
        Dim tpCL As TPProperties

        ' Layouts are walked separately because each custom layout has its own Shapes collection
        ' apart from the master's.
        For Each cllSM In ThisAddIn.Application.ActivePresentation.SlideMaster.CustomLayouts
            For Each shpCL In cllSM.Shapes
                tpCL = New TPProperties(ThisAddIn.Application.ActivePresentation, shpCL)

                If tpCL.Enabled Then
                    tpCL.HideShape = CheckBoxHideTPshapes.Checked
                    shpCL.Visible = Not CheckBoxHideTPshapes.Checked
                End If
            Next shpCL
        Next cllSM

    End Sub

    Private Sub ButtonMiscAbout_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ButtonMiscAbout.Click
        ClickAbout()
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets any failure in the call below pass silently, so a failed about box
    ''' leaves no message.
    ''' </summary>
    Private Sub ClickAbout()
        On Error Resume Next
        With ThisAddIn.Application
            PPLIB.Licensing.ShowAbout(.Left, .Top, .Width, .Height, _Language, PPLIB.OEMProductName, PPLIB.OEMProductLongName, PPLIB.OEMAboutImage, PPLIB.OEMAboutDisableOrderButton, PPLIB.OEMAboutDisableActivateButton, PPLIB.OEMAboutDisableUnlockButton, False, My.Application.Info.Copyright)
        End With
    End Sub

    Private Sub ButtonMiscCheckForUpdates_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ButtonMiscCheckForUpdates.Click
        On Error Resume Next
        Dim ver As Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
        Dim strVersion As String = ver.Major.ToString & "." & ver.Minor.ToString & "." & ver.Build.ToString & "." & ver.Revision.ToString
        PPLIB.Website.CheckForUpdatesURL(_ProductCode, _Language, strVersion)
    End Sub

    ''' <summary>
    ''' Builds the same version string as the update check, separately, and passes it to the support
    ''' page call; any error is skipped.
    ''' </summary>
    Private Sub ButtonMiscHelp_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ButtonMiscHelp.Click
        On Error Resume Next
        Dim ver As Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
        Dim strVersion As String = ver.Major.ToString & "." & ver.Minor.ToString & "." & ver.Build.ToString & "." & ver.Revision.ToString
        PPLIB.Website.OpenSupportPage(_ProductCode, _Language, strVersion)
    End Sub

    ''' <summary>
    ''' Any error raised by the website call is skipped by On Error Resume Next.
    ''' </summary>
    Private Sub ButtonMiscWebsite_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles ButtonMiscWebsite.Click
        On Error Resume Next
        PPLIB.Website.OpenCompanyWebsite("")
    End Sub

    ''' <summary>
    ''' Refreshes the active shape without changing its settings, using a fresh TPProperties read
    ''' from the shape.
    ''' </summary>
    Private Sub ButtonRefresh_Click(sender As Object, e As RibbonControlEventArgs) Handles ButtonRefresh.Click
        Dim shpActive As PowerPoint.Shape

        shpActive = ActiveShape()

        If shpActive IsNot Nothing Then
            Dim tpold As New TPProperties(ThisAddIn.Application.ActivePresentation, shpActive)
            tpold.RefreshShape()
        End If
    End Sub
End Class
