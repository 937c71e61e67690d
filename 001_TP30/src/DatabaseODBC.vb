' Runs a five-page wizard dialog that picks an ODBC data source (DSN) and its credentials, a table
' or custom SQL text, and the columns to use in a chosen order, plus a refresh rate and an
' optional row filter. All page changes go through ActivePage, which shows one frame, loads that
' page's data on demand and sets the navigation buttons. IsValid has to run after each change so
' that Next and the test buttons on pages 1 and 2 follow the current input. Loaded lists are
' cached in each list box's Tag: data objects by DSN, columns by DSN plus object name or SQL, and
' the column order by the columns' Tag. Every database access builds a TPConnection for the active
' presentation's file and, except the plain connection test, wraps it in a TPConnectionObject.
Imports System.IO
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Data.Odbc
Imports ValneRio.TickerPoint.Library

Public Class DatabaseODBC

    ''' <summary>
    ''' Kind of DSN, stored as the value for each name in the registry lists; PopulateODBCs reads
    ''' only the keys.
    ''' </summary>
    Private Enum DataSourceType
        System
        User
    End Enum

    ''' <summary>
    ''' The page is set before PopulateODBCs, so selecting the first DSN raises
    ''' SelectedIndexChanged, and IsValid then enables Next for page 1 against the correct page.
    ''' </summary>
    Private Sub DatabaseODBC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Get a list of data sources.
        Me.ActivePage = 1
        ' The first dialog is set up for Access database files and the second for workgroup files,
        ' both single-select.
        With OpenFileDialog1
            .Title = "Select a Microsoft Access database"
            .Multiselect = False
            .Filter = "Microsoft Access databases|*.mdb;*.mde;*.accdb|All Files|*.*"
        End With
        With OpenFileDialog2
            .Title = "Select a Microsoft Access workgroup file"
            .Multiselect = False
            .Filter = "Workgroup files|*.mdw|All Files|*.*"
        End With
        PopulateODBCs()

    End Sub


    ''' <summary>
    ''' Page number 1 to 5. A value outside that range is stored, but the setter's Select changes no
    ''' control for it.
    ''' </summary>
    Private _ActivePage As Double
    ''' <summary>
    ''' Setting a page hides the other four frames and first loads whatever that page lists: data
    ''' objects for 2, columns for 3 and 4, the ordered columns for 5. Next on pages 1 and 2 takes
    ''' the current Valid flag, which ButtonNext_Click and ButtonPrevious_Click refresh through
    ''' IsValid right after the change.
    ''' </summary>
    Private Property ActivePage() As Double
        Get
            Return _ActivePage
        End Get
        Set(ByVal Value As Double)
            _ActivePage = Value
            Select Case _ActivePage
                Case 1
                    frm1.Visible = True
                    frm2.Visible = False
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = False

                    ButtonPrevious.Enabled = False
                    ButtonNext.Enabled = Valid

                Case 2
                    frm1.Visible = False
                    frm2.Visible = True
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = False
                    PopulateDataObjects()
                    ButtonPrevious.Enabled = True
                    ButtonNext.Enabled = Valid

                Case 3
                    ' Loading runs before the frame is shown, so the wait cursor covers a slow
                    ' query and the column list is full when it appears.
                    PopulateDataColumns()
                    frm1.Visible = False
                    frm2.Visible = False
                    frm3.Visible = True
                    frm4.Visible = False
                    frm5.Visible = False
                    ButtonPrevious.Enabled = True
                    ' At least one column must be checked to leave page 3.
                    ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 0

                Case 4
                    PopulateDataColumns()
                    frm1.Visible = False
                    frm2.Visible = False
                    frm3.Visible = False
                    frm4.Visible = True
                    frm5.Visible = False
                    ButtonPrevious.Enabled = True
                    ' Page 4 requires two or more checked columns before Next opens page 5, since
                    ' ordering needs more than one.
                    ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 1
                Case 5
                    PopulateSortedDataColumns()
                    frm1.Visible = False
                    frm2.Visible = False
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = True
                    ButtonPrevious.Enabled = True
                    ' Page 5 is the last one, so Next stays disabled.
                    ButtonNext.Enabled = False
            End Select
        End Set
    End Property
    'When binding, set the form back to page 1, set the sorted list box tag (so that columns don't need to be populated again)
    Public Sub Bind()
        ' Copying the columns' Tag marks the sorted list as current, so PopulateSortedDataColumns
        ' keeps an order already placed there (for example by the DataColumns setter) instead of
        ' rebuilding it from the checks.
        Me.ActivePage = 1
        IsValid()
        Me.ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
        SetControls()
    End Sub
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
    Private Sub ButtonPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPrevious.Click
        ActivePage -= 1
        IsValid()
    End Sub


    Private Sub ButtonNext_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ButtonNext.Click
        ActivePage += 1
        IsValid()
    End Sub
    ''' <summary>
    ''' With AllValid true, setting DialogResult to OK closes a modal dialog. Setting None keeps it
    ''' open while the message is shown.
    ''' </summary>
    Private Sub ButtonClose_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ButtonClose.Click
        If AllValid() Then
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            DialogResult = Windows.Forms.DialogResult.None
            MsgBox("The information is not complete. Please verify and correct.", , My.Application.Info.ProductName)
        End If
    End Sub

    'Flags
    Private _loaded As Boolean
    Public Property Loaded() As Boolean
        Get
            Return _loaded
        End Get
        Set(ByVal Value As Boolean)
            _loaded = Value
            IsValid()
        End Set
    End Property
    Private _valid As Boolean
    ''' <summary>
    ''' The setter only touches buttons on pages 1 and 2. On page 1 ButtonTest stays enabled
    ''' regardless of the flag, while ButtonTest2 on page 2 follows it.
    ''' </summary>
    Public Property Valid() As Boolean
        Get
            Return _valid
        End Get
        Set(ByVal Value As Boolean)
            _valid = Value


            Select Case ActivePage
                Case 1
                    ButtonNext.Enabled = Value
                    ButtonTest.Enabled = True
                Case 2
                    ButtonNext.Enabled = Value
                    ButtonTest2.Enabled = Value
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Works out validity for the current page only. On pages 3 to 5 it always yields False, which
    ''' the Valid setter ignores there.
    ''' </summary>
    Private Sub IsValid()
        Dim bValid As Boolean = False
        'Basic details
        Select Case ActivePage
            Case 1
                If ListBoxODBC.SelectedIndex > -1 Then bValid = True
            Case 2
                ' VB's And binds tighter than Or, so this reads (objects chosen And an item
                ' selected) Or (custom SQL chosen And text entered).
                If (RadioButtonDataObjects.Checked = True And ListBoxDataObjects.SelectedItem IsNot Nothing Or RadioButtonCustomSQL.Checked = True And TextBoxCustomSQL.Text.Length > 0) Then bValid = True
        End Select
        Valid = bValid
    End Sub
    ''' <summary>
    ''' Checks every page's input regardless of the page shown. A DSN must be selected. If neither
    ''' radio button is checked, only the DSN is required, so the function returns True.
    ''' </summary>
    Public Function AllValid() As Boolean
        AllValid = True
        'ODBC
        If ListBoxODBC.SelectedIndex = -1 Then Return False
        'Data Objects
        If RadioButtonDataObjects.Checked = True Then
            If ListBoxDataObjects.SelectedIndex = -1 Then Return False
        ElseIf RadioButtonCustomSQL.Checked = True Then
            If TextBoxCustomSQL.Text.Length = 0 Then Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the selected DSN name, or Nothing when none is selected.
    ''' </summary>
    Public Overrides Function toString() As String
        Return Me.Server
    End Function
#Region "Connection Setting Properties"
    Public Property Server() As String
        Get
            If ListBoxODBC.SelectedItem Is Nothing Then
                Return Nothing
            Else
                Return CType(ListBoxODBC.SelectedItem, String)
            End If
        End Get
        Set(ByVal Value As String)
            ' Selects the first list entry equal to Value. With no match, the current selection is
            ' left as it was.
            For i As Integer = 0 To ListBoxODBC.Items.Count - 1
                If ListBoxODBC.Items(i) = Value Then
                    ListBoxODBC.SelectedIndex = i
                    Exit For
                End If
            Next
        End Set
    End Property
    Public Property Username() As String
        Get
            Return TextBoxUsername.Text
        End Get
        Set(ByVal Value As String)
            TextBoxUsername.Text = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return TextBoxPassword.Text
        End Get
        Set(ByVal Value As String)
            TextBoxPassword.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter reads the selected item directly. The setter selects the first item whose text
    ''' matches and otherwise leaves the selection as it was.
    ''' </summary>
    Public Property DataObject() As String
        Get
            Return ListBoxDataObjects.SelectedItem.ToString
        End Get
        Set(ByVal Value As String)
            For i As Integer = 0 To ListBoxDataObjects.Items.Count - 1
                If ListBoxDataObjects.Items.Item(i).ToString = Value Then
                    ListBoxDataObjects.SelectedIndex = i
                    Exit For
                End If
            Next
        End Set
    End Property
    Public Property CustomSQL() As String
        Get
            Return TextBoxCustomSQL.Text
        End Get
        Set(ByVal Value As String)
            TextBoxCustomSQL.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' True means a table or view chosen from the list, False means the custom SQL text. Setting
    ''' False checks the custom SQL radio button.
    ''' </summary>
    Public Property TableDirect() As Boolean
        Get
            If RadioButtonDataObjects.Checked Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                RadioButtonDataObjects.Checked = True
            Else
                RadioButtonCustomSQL.Checked = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The control holds a Decimal and the value is converted both ways. NumericUpDown rejects a
    ''' value outside its Minimum and Maximum with an exception.
    ''' </summary>
    Public Property RefreshRate() As Double
        Get
            Return CType(NumericUpDownRefreshRate.Value, Double)
        End Get
        Set(ByVal Value As Double)
            NumericUpDownRefreshRate.Value = Value
        End Set
    End Property

    ''' <summary>
    ''' With exactly one checked column, that column is returned directly. Otherwise the order comes
    ''' from the sorted list, which is rebuilt from the checks only when its Tag differs. With no
    ''' checks and a rebuilt list, the result is empty.
    ''' </summary>
    Public Property DataColumns() As List(Of String)
        Get
            Dim ColumnNames As List(Of String) = New List(Of String)
            If ListBoxDataColumns.CheckedIndices.Count = 1 Then
                With ListBoxDataColumns
                    For i As Integer = 0 To .Items.Count - 1
                        If (.GetItemChecked(i)) Then
                            ColumnNames.Add(.Items.Item(i).ToString)
                        End If
                    Next
                End With
            Else 'Get the data columns from the sorted columns listbox
                ' An order page never visited is built from the checks first.
                PopulateSortedDataColumns()
                With ListBoxSortedDataColumns
                    For i As Integer = 0 To .Items.Count - 1
                        ColumnNames.Add(.Items.Item(i).ToString)
                    Next
                End With
            End If
            Return ColumnNames
        End Get
        Set(ByVal value As List(Of String))
            ' Only columns already loaded into the check list can be checked here. Every name in
            ' value is still appended to the sorted list, whose earlier entries are kept.
            For i As Integer = 0 To ListBoxDataColumns.Items.Count - 1
                If value.Contains(ListBoxDataColumns.Items.Item(i).ToString) Then
                    ListBoxDataColumns.SetItemChecked(i, True)
                End If
            Next
            For Each columnName As String In value
                With ListBoxSortedDataColumns
                    .Items.Add(columnName)
                End With
            Next
        End Set
    End Property
    ''' <summary>
    ''' The getter returns "" when the filter box is unchecked, whatever text the box holds.
    ''' </summary>
    Public Property CustomFilter() As String
        Get
            If CheckBoxCustomFilter.Checked Then
                Return TextBoxCustomFilter.Text
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            ' An empty value unchecks the filter and leaves any earlier text in the box untouched.
            CheckBoxCustomFilter.Checked = value.Length > 0
            If value.Length > 0 Then
                TextBoxCustomFilter.Text = value
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Tests only the DSN and credentials: the TPConnection's ODBC connection string is opened and
    ''' closed at once, and any exception is shown with its message.
    ''' </summary>
    Private Sub ButtonTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTest.Click
        Try
            Cursor = Cursors.WaitCursor
            With New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
                .Type = TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                .Database.ODBC.Server = Me.Server
                .Database.ODBC.Username = Me.Username
                .Database.ODBC.Password = Me.Password
                With New OdbcConnection(.Database.ODBC.ConnectionString)
                    .Open()
                    .Close()
                End With
            End With
            Cursor = Cursors.Default
            MsgBox("Successfully tested.", , My.Application.Info.ProductName)
        Catch e1 As Exception
            Cursor = Cursors.Default
            MsgBox("Test failed. " & e1.Message, , My.Application.Info.ProductName)
        End Try
    End Sub

    ''' <summary>
    ''' Tests page 2 by opening the selected table or SQL through a TPConnectionObject that uses the
    ''' same connection string as the TPConnection.
    ''' </summary>
    Private Sub ButtonTest2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTest2.Click
        Try
            Dim connection As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            connection.Type = TPConnection.enumConnectionTypes.DatabaseTable
            With connection
                .Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                .Database.ODBC.Server = Me.Server
                .Database.ODBC.Username = Me.Username
                .Database.ODBC.Password = Me.Password
            End With
            With New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, connection)
                .Type = TPConnectionObject.enumConnectionTypes.Database
                .Database.Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.ODBC
                If RadioButtonDataObjects.Checked Then
                    .Database.SQL = ListBoxDataObjects.SelectedItem
                    .Database.TableDirect = True
                ElseIf RadioButtonCustomSQL.Checked Then
                    .Database.SQL = TextBoxCustomSQL.Text
                    .Database.TableDirect = False
                End If
                .Database.ConnectionString = connection.Database.ODBC.ConnectionString
                .OpenData()
            End With
            MsgBox("Successfully tested.", , My.Application.Info.ProductName)
        Catch e1 As Exception
            MsgBox("Test failed. " & e1.Message, , My.Application.Info.ProductName)
        End Try
    End Sub


#Region "Data Object Page"

    'Populate page 2 with a list of objects from the selected data source
    Public Sub PopulateDataObjects()
        ' Only the DSN name is compared, so coming back to page 2 with the same DSN keeps the
        ' loaded list and its selection. Tag starts unset, so the first visit loads.
        If ListBoxDataObjects.Tag <> Me.Server Then
            Cursor = Cursors.WaitCursor
            ListBoxDataObjects.Items.Clear()
            ListBoxDataObjects.Sorted = True
            Dim objectNames As List(Of String)
            With New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
                .Type = TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                .Database.ODBC.Server = Me.Server
                .Database.ODBC.Username = Me.Username
                .Database.ODBC.Password = Me.Password
                ' The names come from TPConnection.DataObjects. Nothing is treated as an empty
                ' list.
                objectNames = .DataObjects
            End With
            If objectNames IsNot Nothing Then
                For i As Integer = 0 To objectNames.Count - 1
                    ListBoxDataObjects.Items.Add(objectNames(i))
                Next
            End If
            ' Selecting the first object makes page 2 valid at once when the source has any
            ' objects.
            If ListBoxDataObjects.Items.Count > 0 Then ListBoxDataObjects.SelectedIndex = 0
            Cursor = Cursors.Default
            ListBoxDataObjects.Tag = Me.Server
            Cursor = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Reads the machine-wide DSN names from the standard ODBC registry key. Each level is opened
    ''' in turn, and a missing key yields an empty list.
    ''' </summary>
    Private Function GetSystemDataSourceNames() As SortedList
        ' Create list to store the system data source names.
        Dim dataSources As New SortedList

        ' Get a list of all values under the "Software\ODBC\ODBC.INI\ODBC Data Sources\" subkey.  The values are ordered by
        ' name.  The name of each value is the name of a data source, while the value of each value is the 
        ' ODBC driver that it is connected to.
        Dim tSubKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software")
        If tSubKey IsNot Nothing Then
            tSubKey = tSubKey.OpenSubKey("ODBC")
            If tSubKey IsNot Nothing Then
                tSubKey = tSubKey.OpenSubKey("ODBC.INI")
                If tSubKey IsNot Nothing Then
                    tSubKey = tSubKey.OpenSubKey("ODBC Data Sources")
                    If tSubKey IsNot Nothing Then
                        ' Each value name under this key is a DSN name. A SortedList keeps them in
                        ' name order and cannot hold a name twice.
                        For Each value As String In tSubKey.GetValueNames()
                            dataSources.Add(value, DataSourceType.System)
                        Next value
                    End If

                    ' Close the ODBC Data Sources subkey.
                    Try
                        ' When the final key is missing, tSubKey is Nothing here, and the empty
                        ' Catch absorbs the resulting exception.
                        tSubKey.Close()
                    Catch
                    End Try
                End If
            End If
        End If
        Return dataSources
    End Function

    ' Get the names of all of the ODBC user DSNs.
    Private Function GetUserDataSourceNames() As SortedList
        ' Create list to store the user data source names.
        Dim dataSources As New SortedList

        ' Get a list of all values under the "Software\ODBC\ODBC.INI\ODBC Data Sources\" subkey.  The values are ordered by
        ' name.  The name of each value is the name of a data source, while the value of each value is the 
        ' ODBC driver that it is connected to.
        Dim tSubKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software")
        If tSubKey IsNot Nothing Then
            tSubKey = tSubKey.OpenSubKey("ODBC")
            If tSubKey IsNot Nothing Then
                tSubKey = tSubKey.OpenSubKey("ODBC.INI")
                If tSubKey IsNot Nothing Then
                    tSubKey = tSubKey.OpenSubKey("ODBC Data Sources")
                    If tSubKey IsNot Nothing Then
                        For Each value As String In tSubKey.GetValueNames()
                            dataSources.Add(value, DataSourceType.User)
                        Next value
                    End If

                    ' Close the ODBC Data Sources subkey.
                    Try
                        tSubKey.Close()
                    Catch
                    End Try
                End If
            End If
        End If
        Return dataSources
    End Function
    ' show list of ODBCs on form
    Private Sub PopulateODBCs()
        Dim aryKeys As SortedList = GetSystemDataSourceNames()
        Dim aryKeys2 As SortedList = GetUserDataSourceNames()
        ' Each element of a SortedList is a DictionaryEntry, read late-bound here through .key.
        Dim tItem
        Dim tItem2

        Cursor = Cursors.WaitCursor

        ListBoxODBC.Items.Clear()
        ' With Sorted set, system and user names are merged into one alphabetical list as they are
        ' added.
        ListBoxODBC.Sorted = True

        ' Add ODBC names to listbox, sorted alphabetically.
        For Each tItem In aryKeys
            ListBoxODBC.Items.Add(tItem.key)
        Next

        For Each tItem2 In aryKeys2
            ListBoxODBC.Items.Add(tItem2.key)
        Next
        ' Selecting the first DSN raises SelectedIndexChanged, which runs IsValid.
        If ListBoxODBC.Items.Count > 0 Then ListBoxODBC.SelectedIndex = 0
        Cursor = Cursors.Default

    End Sub


    Private Sub ListBoxODBC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxODBC.SelectedIndexChanged
        IsValid()
    End Sub
    Private Sub ListBoxODBC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxODBC.Validated
        IsValid()
    End Sub


#End Region
#Region "Security page"
    Private Sub TextBoxUsername_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles TextBoxUsername.HelpRequested
        IsValid()
    End Sub
    Private Sub TextBoxPassword_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxPassword.Validated
        IsValid()
    End Sub

#End Region

#Region "Data Column Page & events"

    ''' <summary>
    ''' Loads the column names of the chosen table or SQL text by opening its data and reading the
    ''' DataTable's columns. The list is kept while the DSN and source are the same. For example,
    ''' DSN Sales with table Orders gives the Tag "Sales Orders".
    ''' </summary>
    Public Sub PopulateDataColumns()
        Dim DataObjectName As String
        If RadioButtonDataObjects.Checked Then
            DataObjectName = ListBoxDataObjects.SelectedItem
        ElseIf RadioButtonCustomSQL.Checked Then
            DataObjectName = TextBoxCustomSQL.Text
        End If
        ' The Tag holds the DSN and the table name or SQL text the columns came from. Changing
        ' either forces a reload.
        If ListBoxDataColumns.Tag <> Me.Server & " " & DataObjectName Then
            Cursor = Cursors.WaitCursor
            ListBoxDataColumns.Items.Clear()
            ' Sorted shows the column names alphabetically. The order used for the result is set
            ' on the sorted list instead.
            ListBoxDataColumns.Sorted = True
            Dim connection As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            With New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, connection)
                connection.Type = TPConnection.enumConnectionTypes.DatabaseTable
                With connection
                    .Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                    .Database.ODBC.Server = Me.Server
                    .Database.ODBC.Username = Me.Username
                    .Database.ODBC.Password = Me.Password
                End With
                .Type = TPConnectionObject.enumConnectionTypes.Database
                .Database.Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.ODBC
                .Database.ConnectionString = connection.Database.ODBC.ConnectionString
                If RadioButtonDataObjects.Checked Then
                    .Database.SQL = ListBoxDataObjects.SelectedItem
                    .Database.TableDirect = True
                ElseIf RadioButtonCustomSQL.Checked Then
                    .Database.SQL = TextBoxCustomSQL.Text
                    .Database.TableDirect = False
                End If
                ' A failure while opening the data is shown and leaves the column list empty and
                ' the Tag unset, so the next visit to page 3 tries again.
                Try
                    .Database.OpenData()
                    For Each column As DataColumn In .DataTable.Columns
                        ListBoxDataColumns.Items.Add(column.ColumnName)
                    Next
                Catch ex As Exception
                    Cursor = Cursors.Default
                    MsgBox("Error reading the data columns. " & ex.Message, , My.Application.Info.ProductName)
                    Exit Sub
                End Try
                ' Selecting the first column raises SelectedIndexChanged, which runs IsValid and
                ' SetControls.
                If ListBoxDataColumns.Items.Count > 0 Then ListBoxDataColumns.SelectedIndex = 0
            End With
            Cursor = Cursors.Default
            ' The Tag is set only after a successful load. The sorted list compares against this
            ' same value.
            ListBoxDataColumns.Tag = Me.Server & " " & DataObjectName
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the ordered list from the checked columns, in their check-list order, whenever its
    ''' Tag differs from the columns' Tag. An order the user has set survives as long as no check
    ''' changes and the source is the same.
    ''' </summary>
    Private Sub PopulateSortedDataColumns()
        'Only if the selected columns have changed
        If Me.ListBoxSortedDataColumns.Tag <> Me.ListBoxDataColumns.Tag Then
            'Add the checked items from the checklistbox to the sortedlistbox
            With ListBoxSortedDataColumns
                .Items.Clear()
                For i As Integer = 0 To ListBoxDataColumns.Items.Count - 1
                    If ListBoxDataColumns.GetItemChecked(i) Then
                        .Items.Add(ListBoxDataColumns.Items(i).ToString)
                    End If
                Next
                If .Items.Count > 0 Then .SelectedIndex = 0
            End With
            SetControls()
            Me.ListBoxSortedDataColumns.Tag = Me.ListBoxDataColumns.Tag
        End If

    End Sub
    'When an item is checked or unchecked, clear the tag so that it gets re-generated.
    Private Sub ListBoxDataColumns_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListBoxDataColumns.ItemCheck
        ' "" differs from any non-empty object name or SQL text, so PopulateSortedDataColumns
        ' rebuilds the list on the next visit to page 5. Next follows the check once it is made.
        ListBoxSortedDataColumns.Tag = ""
        ' ItemCheck is raised before the new state is stored, so a direct call would count the old
        ' checks. BeginInvoke needs a window handle, hence the guard.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf SetControls))
    End Sub

    Private Sub ListBoxDataColumns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxDataColumns.SelectedIndexChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        MoveDown()
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        MoveUp()
    End Sub
    ''' <summary>
    ''' Swaps the selected entry with the one above it. For example, with [A, B, C] and C selected
    ''' (index 2), C is inserted at 1 to give [A, C, B, C], the old copy at 3 is removed to leave
    ''' [A, C, B], and index 1 is selected.
    ''' </summary>
    Private Sub MoveUp()

        With ListBoxSortedDataColumns
            If .SelectedIndex > 0 Then
                Dim i As Integer = .SelectedIndex - 1
                .Items.Insert(i, .SelectedItem)
                .Items.RemoveAt(i + 2)
                .SelectedIndex = i
            End If
            SetControls()
        End With

    End Sub

    ''' <summary>
    ''' Swaps the selected entry with the one below it. For example, with [A, B, C] and A selected
    ''' (index 0), A is inserted at 2 to give [A, B, A, C]; the selection stays at 0, so that copy
    ''' is removed to leave [B, A, C], and index 1 is selected.
    ''' </summary>
    Private Sub MoveDown()
        With ListBoxSortedDataColumns
            If .SelectedIndex < .Items.Count - 1 Then
                Dim i As Integer = .SelectedIndex + 2
                .Items.Insert(i, .SelectedItem)
                .Items.RemoveAt(.SelectedIndex)
                .SelectedIndex = i - 1
            End If
            SetControls()
        End With
    End Sub
    ''' <summary>
    ''' Refreshes controls that depend on check and filter state. Next is set only on page 3, where
    ''' it follows the check count, because the other pages set Next in ActivePage and Valid.
    ''' </summary>
    Private Sub SetControls()
        If _ActivePage = 3 Then
            ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 0
        End If
        TextBoxCustomFilter.Enabled = CheckBoxCustomFilter.Checked
        ' The filter can be tested only when it is switched on and has text.
        ButtonCustomFilter.Enabled = CheckBoxCustomFilter.Checked And TextBoxCustomFilter.Text.Length > 0
        With ListBoxSortedDataColumns
            ' For example, with three entries, index 0 enables only Down, index 2 enables only Up,
            ' and no selection enables neither.
            btnUp.Enabled = (.Items.Count > 1) And (.SelectedIndex > 0)
            btnDown.Enabled = (.Items.Count > 1) And (.SelectedIndex <> -1) And (.SelectedIndex < .Items.Count - 1)
        End With
    End Sub

    Private Sub ListBoxSortedDataColumns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxSortedDataColumns.SelectedIndexChanged
        SetControls()
    End Sub

    Private Sub CheckBoxCustomFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxCustomFilter.CheckedChanged
        SetControls()
    End Sub

    Private Sub TextBoxCustomFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxCustomFilter.TextChanged
        SetControls()
    End Sub


    ''' <summary>
    ''' Tests the filter by loading the chosen data and passing the filter text to DataTable.Select.
    ''' An expression that the DataTable filter syntax cannot parse or evaluate throws, and the
    ''' message is shown.
    ''' </summary>
    Private Sub ButtonCustomFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCustomFilter.Click
        Try
            Dim connection As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            connection.Type = TPConnection.enumConnectionTypes.DatabaseTable
            With connection
                .Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                .Database.ODBC.Server = Me.Server
                .Database.ODBC.Username = Me.Username
                .Database.ODBC.Password = Me.Password
            End With
            With New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, connection)
                .Type = TPConnectionObject.enumConnectionTypes.Database
                .Database.Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.ODBC
                If RadioButtonDataObjects.Checked Then
                    .Database.SQL = ListBoxDataObjects.SelectedItem
                    .Database.TableDirect = True
                ElseIf RadioButtonCustomSQL.Checked Then
                    .Database.SQL = TextBoxCustomSQL.Text
                    .Database.TableDirect = False
                End If
                .Database.ConnectionString = connection.Database.ODBC.ConnectionString
                .OpenData()
                ' The returned rows are not used. The call only checks that the expression can be
                ' applied.
                .DataTable.Select(TextBoxCustomFilter.Text)
            End With
            MsgBox("Successfully tested.", , My.Application.Info.ProductName)
        Catch e1 As Exception
            MsgBox("Test failed. " & e1.Message, , My.Application.Info.ProductName)
        End Try
    End Sub
#End Region

#Region "Data Object Page"

    Private Sub ListBoxDataObjects_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxDataObjects.SelectedIndexChanged
        IsValid()
        SetControls()
    End Sub

    ''' <summary>
    ''' Both radio buttons raise CheckedChanged when the choice switches, so page 2 validity is
    ''' worked out again on each of them.
    ''' </summary>
    Private Sub RadioButtonDataObjects_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonDataObjects.CheckedChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub RadioButtonCustomSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCustomSQL.CheckedChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub TextBoxCustomSQL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxCustomSQL.TextChanged
        IsValid()
        SetControls()
    End Sub

#End Region

End Class
