Option Explicit On


Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data
Imports ValneRio.TickerPoint.Library

Public Class DatabaseOLEDB

    ''' <summary>
    ''' Pages run from 1 to 5 and change only by whole steps, so this holds integral values only.
    ''' </summary>
    Private _ActivePage As Double
    Private Sub DatabaseOLEDB_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set properties on start
        ActivePage = 1

        ' Configure the OpenFileDialog for selecting Access databases
        With Me.OpenFileDialog1
            .Title = "Select a Microsoft Access database"
            .Multiselect = False
            .Filter = "Microsoft Access databases|*.mdb;*.mde;*.accdb|All Files|*.*"
        End With
        ' Configure the OpenFileDialog for selecting Access workgroup files
        With Me.OpenFileDialog2
            .Title = "Select a Microsoft Access workgroup file"
            .Multiselect = False
            .Filter = "Workgroup files|*.mdw|All Files|*.*"
        End With
    End Sub
    ' The form is navigatable. Therefore, we track th active page
    Private Property ActivePage() As Double
        Get
            Return _ActivePage
        End Get
        Set(ByVal Value As Double)
            _ActivePage = Value
            Select Case _ActivePage
                Case 1 ' Set the connectionstring
                    ' Show the correct frame and hide the others
                    Me.frm1.Visible = True
                    Me.frm2.Visible = False
                    Me.frm3.Visible = False
                    Me.frm4.Visible = False
                    Me.frm5.Visible = False
                    ' Disable previous button 
                    Me.ButtonPrevious.Enabled = False
                    ' Set correct validation of the next button
                    Me.ButtonNext.Enabled = Valid
                Case 2 ' Set a data object
                    ' Show the correct frame and hide the others
                    Me.frm1.Visible = False
                    Me.frm2.Visible = True
                    Me.frm3.Visible = False
                    Me.frm4.Visible = False
                    Me.frm5.Visible = False
                    ' Populate the list of data objects. This is done here in case the connectionstring changed
                    PopulateDataObjects()
                    ' Enable the previous button
                    Me.ButtonPrevious.Enabled = True
                    ' Disable the next button
                    Me.ButtonNext.Enabled = False
                Case 3 ' Select the data columns and filters
                    ' Populate the list of columns.
                    PopulateDataColumns()

                    ' Show the correct frame and hide the others
                    Me.frm1.Visible = False
                    Me.frm2.Visible = False
                    Me.frm3.Visible = True
                    Me.frm4.Visible = False
                    Me.frm5.Visible = False
                    ' Enable the previous button
                    Me.ButtonPrevious.Enabled = True
                    ' Set correct validation of the next button
                    Me.ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 0
                Case 4 ' Select the data columns and filters
                    ' Populate the list of columns.
                    PopulateDataColumns()

                    ' Show the correct frame and hide the others
                    Me.frm1.Visible = False
                    Me.frm2.Visible = False
                    Me.frm3.Visible = False
                    Me.frm4.Visible = True
                    Me.frm5.Visible = False
                    ' Enable the previous button
                    Me.ButtonPrevious.Enabled = True
                    ' Set correct validation of the next button
                    Me.ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 1
                Case 5
                    ' Populate the sorted list of columns.
                    PopulateSortedDataColumns()

                    ' Show the correct frame and hide the others
                    Me.frm1.Visible = False
                    Me.frm2.Visible = False
                    Me.frm3.Visible = False
                    Me.frm4.Visible = False
                    Me.frm5.Visible = True
                    ' Enable the previous button
                    Me.ButtonPrevious.Enabled = True
                    ' Disable the next button
                    Me.ButtonNext.Enabled = False
            End Select
        End Set
    End Property


    '######################################################################################################################################
    ' Databinding
    '######################################################################################################################################
    Public Sub Bind()
        ' Setting DataColumns checks items, and each check raises ItemCheck, which clears the
        ' sorted list's tag. Copying the tag back below makes the two lists count as in step, so
        ' page 5 keeps the order loaded through DataColumns instead of rebuilding it. Call Bind
        ' after the properties are set.
        ActivePage = 1
        IsValid()
        ' Set the tag of the sorted list to the list of the data columns.
        ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
        ' Set the controls for en and up and down buttons
        SetControls()
    End Sub
    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub ButtonPrevious_Click(sender As Object, e As EventArgs) Handles ButtonPrevious.Click
        ' The same order applies here: move to the page first, then let IsValid set the buttons
        ' for it.
        ActivePage = ActivePage - 1
        IsValid()
    End Sub

    Private Sub ButtonNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonNext.Click
        ' The page must change before IsValid runs, because the Valid setter enables the buttons
        ' of whichever page is active at that moment.
        ActivePage = ActivePage + 1
        IsValid()
    End Sub

    Private Sub ButtonClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonClose.Click
        ' AllValid covers only the connection string and the data source; the column choice and
        ' the filter are not checked.
        If AllValid() Then
            Me.DialogResult = DialogResult.OK
        Else
            ' None keeps the dialog open, overriding the OK result the designer gives this button.
            Me.DialogResult = DialogResult.None
            MsgBox("The information is not complete. Please verify and correct.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End If
    End Sub
    '######################################################################################################################################
    ' End Databinding
    '######################################################################################################################################


    '######################################################################################################################################
    ' Validation
    '######################################################################################################################################
    ' Flag if the form has loaded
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

    ' Flag if the information of the active page is valid
    Private _valid As Boolean
    Public Property Valid() As Boolean
        Get
            Return _valid
        End Get
        Set(ByVal Value As Boolean)
            _valid = Value
            ' Only pages 1 and 2 are driven by Valid. Page 3 sets Next in SetControls, and pages 4
            ' and 5 set it in the ActivePage setter.
            Select Case ActivePage
                Case 1
                    ButtonNext.Enabled = Value
                    ButtonTest.Enabled = Value
                Case 2
                    ButtonNext.Enabled = Value
                    ButtonTest2.Enabled = Value
            End Select
        End Set
    End Property

    ' Check the validity of the current page. This will set the property Valid, which in it's turn, will toggle the next and test buttons
    Private Sub IsValid()
        Dim v As Boolean = False
        Select Case ActivePage
            Case 1
                ' Only checks that the box is not empty; ButtonTest checks whether the string
                ' actually connects.
                If TextBoxProvider.Text.Length > 0 Then
                    v = True
                End If
            Case 2
                If RadioButtonDataObjects.Checked And Not ListBoxDataObjects.SelectedItem Is Nothing Then
                    v = True
                ElseIf RadioButtonCustomSQL.Checked And TextBoxCustomSQL.Text.Length > 0 Then
                    v = True
                End If
        End Select
        Valid = v
    End Sub
    ' Check the validity of all pages. This function will be called if the user clicks on the Close button to decide if the DialogResult property can be set to OK or not.
    Public Function AllValid() As Boolean
        Dim v As Boolean = True

        If TextBoxProvider.Text.Length = 0 Then
            v = False
        Else
            If RadioButtonDataObjects.Checked Then
                If ListBoxDataObjects.SelectedIndex = -1 Then
                    v = False
                End If
            ElseIf RadioButtonCustomSQL.Checked Then
                If TextBoxCustomSQL.Text.Length = 0 Then
                    v = False
                End If
            End If
        End If
        Return v
    End Function
    '######################################################################################################################################
    ' End Validation
    '######################################################################################################################################


    '######################################################################################################################################
    ' Class properties
    '######################################################################################################################################
    ' Return a string representation of the connection. It is used when adding objects to the combo boxes in the RibbonDropDownItems.
    Public Overrides Function ToString() As String
        Return Me.Provider
    End Function
    ' The provider
    Public Property Provider() As String
        Get
            Return TextBoxProvider.Text
        End Get
        Set(ByVal Value As String)
            TextBoxProvider.Text = Value
        End Set
    End Property
    ' The data object.
    Public Property DataObject() As String
        Get
            ' Throws when nothing is selected, for instance in custom SQL mode, so check
            ' TableDirect first.
            Return ListBoxDataObjects.SelectedItem.ToString
        End Get
        Set(ByVal Value As String)
            ' Matches on display text, and the list must already be filled. With no match the
            ' selection is left as it is. A later PopulateDataObjects for a different connection
            ' string clears this choice and selects the first item.
            For i As Integer = 0 To ListBoxDataObjects.Items.Count - 1
                If ListBoxDataObjects.Items.Item(i).ToString = Value Then
                    ListBoxDataObjects.SelectedIndex = i
                    Exit For
                End If
            Next
        End Set
    End Property
    ' The custom SQL
    Public Property CustomSQL() As String
        Get
            Return TextBoxCustomSQL.Text
        End Get
        Set(ByVal Value As String)
            TextBoxCustomSQL.Text = Value
        End Set
    End Property
    ' Is the data object from the list selected. Otherwise the custom sql is used.
    Public Property TableDirect() As Boolean
        Get
            If RadioButtonDataObjects.Checked Then Return True Else Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                RadioButtonDataObjects.Checked = True
            Else
                RadioButtonCustomSQL.Checked = True
            End If
        End Set
    End Property
    ' The refresh rate
    Public Property RefreshRate() As Double
        Get
            Return NumericUpDownRefreshRate.Value
        End Get
        Set(ByVal Value As Double)
            ' NumericUpDown throws for values outside its range of 1 to 9,999,999,999 seconds.
            NumericUpDownRefreshRate.Value = Value
        End Set
    End Property
    ' The columns
    Public Property DataColumns() As List(Of String)
        Get
            Dim v As New List(Of String)
            ' Only one column selected
            If ListBoxDataColumns.CheckedIndices.Count = 1 Then
                With Me.ListBoxDataColumns
                    For i As Integer = 0 To .Items.Count - 1 Step 1
                        If .GetItemChecked(i) Then ' item(i) is checked
                            v.Add(.Items.Item(i).ToString)
                        End If
                    Next
                End With
            Else
                ' An order page never visited is built from the checks first.
                Me.PopulateSortedDataColumns()
                ' Multiple columns selected
                With Me.ListBoxSortedDataColumns
                    For i As Integer = 0 To .Items.Count - 1 Step 1
                        v.Add(.Items.Item(i).ToString)
                    Next
                End With
            End If
            Return v
        End Get
        Set(ByVal Value As List(Of String))
            ' Set the checkboxes in the checklistbox
            Dim i As Integer
            For i = 0 To ListBoxDataColumns.Items.Count - 1 Step 1
                ' Only sets checks and never clears them; names that are not in the list are
                ' skipped.
                If Value.Contains(ListBoxDataColumns.Items(i).ToString) Then
                    ListBoxDataColumns.SetItemChecked(i, True)
                End If
            Next
            ' Fill the sorted listbox
            For Each Column As String In Value
                ' Appended without clearing, in the given order, including names that are missing
                ' from the columns list.
                ListBoxSortedDataColumns.Items.Add(Column)
            Next
        End Set
    End Property
    ' The custon filter
    Public Property CustomFilter() As String
        Get
            ' An unchecked filter reads as empty even when text remains in the box.
            If CheckBoxCustomFilter.Checked Then
                Return TextBoxCustomFilter.Text
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ' An empty string unchecks the filter but keeps any earlier text, and Nothing throws
            ' on Length.
            CheckBoxCustomFilter.Checked = Value.Length > 0
            If Value.Length > 0 Then TextBoxCustomFilter.Text = Value
        End Set
    End Property
    '######################################################################################################################################
    ' End Class properties
    '######################################################################################################################################


    '######################################################################################################################################
    ' New Connectionstring
    '######################################################################################################################################
    Private Sub TextBoxProvider_TextChanged(sender As Object, e As EventArgs) Handles TextBoxProvider.TextChanged
        IsValid()
    End Sub
    Private Sub ButtonTest_Click(sender As Object, e As EventArgs) Handles ButtonTest.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim c As OleDbConnection

            c = New OleDbConnection(Provider)
            ' Opening and closing only proves that the string connects; no table is read.
            c.Open()
            c.Close()
            Me.Cursor = Cursors.Default
            MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Try
    End Sub
    '######################################################################################################################################
    ' End New Connectionstring
    '######################################################################################################################################


    '######################################################################################################################################
    ' New Data object
    '######################################################################################################################################
    Private Sub ButtonTest2_Click(sender As Object, e As EventArgs) Handles ButtonTest2.Click
        Try
            ' Create temporary connection
            Dim tpTestConnection As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            ' Set creator application
            With tpTestConnection
                .Type = TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                .Database.OLEDB.Provider = Me.Provider
            End With
            ' Create temporary data object
            Dim TestConnectionObject As TPConnectionObject
            TestConnectionObject = New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, tpTestConnection)
            With TestConnectionObject
                .Type = TPConnectionObject.enumConnectionTypes.Database
                .Database.Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftOLEDB
                If RadioButtonDataObjects.Checked Then
                    .Database.SQL = ListBoxDataObjects.SelectedItem
                    .Database.TableDirect = True
                ElseIf RadioButtonCustomSQL.Checked Then
                    .Database.SQL = TextBoxCustomSQL.Text
                    .Database.TableDirect = False
                End If
                ' Set connectionstring at last because it'l test the connectionstring.
                .Database.ConnectionString = tpTestConnection.Database.OLEDB.ConnectionString()
                ' Open the recordset
                .OpenData()
            End With
            MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        Catch ex As Exception
            MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Try
    End Sub

    Public Sub PopulateDataObjects()
        ' Check if the tag of the listbox equals the connectionstring.
        ' If so, the list has not yet been updated
        If Me.ListBoxDataObjects.Tag <> Provider Then
            Me.Cursor = Cursors.WaitCursor
            ' Clear the list
            ListBoxDataObjects.Items.Clear()
            ' Specify that the list should be sorted.
            ListBoxDataObjects.Sorted = True
            Dim l As List(Of String)
            With New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
                .Type = TPConnection.enumConnectionTypes.DatabaseTable
                With .Database
                    .Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                    .OLEDB.Provider = Me.Provider
                End With
                l = .DataObjects
            End With
            ' Add the data objects of the connectionstring to the list
            For i As Integer = 0 To l.Count - 1
                ListBoxDataObjects.Items.Add(l(i))
            Next
            ' Set the selected index to the first item of the list
            If ListBoxDataObjects.Items.Count > 0 Then
                ' Selecting the first item raises SelectedIndexChanged, so IsValid runs and page 2
                ' starts valid when the source has objects.
                ListBoxDataObjects.SelectedIndex = 0
            End If
            Me.Cursor = Cursors.Default
            ' Update the tag of the listbox to match the current connectionstring
            ListBoxDataObjects.Tag = Provider
        End If
    End Sub
    '######################################################################################################################################
    ' End New Data object
    '######################################################################################################################################


    '######################################################################################################################################
    ' New Data columns
    '######################################################################################################################################
    Public Sub PopulateDataColumns()
        Dim SQL As String = Nothing
        ' Get the SQL from the data source page
        If RadioButtonDataObjects.Checked Then
            SQL = ListBoxDataObjects.SelectedItem
        ElseIf RadioButtonCustomSQL.Checked Then
            SQL = TextBoxCustomSQL.Text
        End If

        ' Check if the tag of the listbox equals the connectionstring and SQL.
        ' If not, the list has not yet been updated
        If Me.ListBoxDataColumns.Tag <> Me.Provider & " " & SQL Then
            ' Columns are listed alphabetically because Sorted is set, not in source order, so the
            ' order on page 5 starts from that.
            Me.Cursor = Cursors.WaitCursor
            ' Clear the list
            ListBoxDataColumns.Items.Clear()
            ' Specify that the list should be sorted.
            ListBoxDataColumns.Sorted = True
            ' Create temporary connection
            Dim tpSource As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            Dim tpTestDataConnection As New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, tpSource)
            ' Set provider
            With tpSource
                .Type = TPConnection.enumConnectionTypes.DatabaseTable
                With .Database
                    .Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                    .OLEDB.Provider = Me.Provider
                End With
            End With

            With tpTestDataConnection
                .Type = TPConnectionObject.enumConnectionTypes.Database
                .Database.Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftOLEDB
                .Database.ConnectionString = tpSource.Database.OLEDB.ConnectionString
                If RadioButtonDataObjects.Checked Then
                    .Database.SQL = ListBoxDataObjects.SelectedItem
                    .Database.TableDirect = True
                ElseIf RadioButtonCustomSQL.Checked Then
                    .Database.SQL = TextBoxCustomSQL.Text
                    .Database.TableDirect = False
                End If
                ' Open the database and get all the column names
                Try
                    ' An error is shown and leaves the list empty and the tag unset, so the next
                    ' visit to page 3 reads again.
                    .Database.OpenData()
                    For Each Column As DataColumn In .DataTable.Columns
                        ListBoxDataColumns.Items.Add(Column.ColumnName)
                    Next
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    MsgBox("Error reading the data columns. " & ex.Message, , My.Application.Info.ProductName)
                    Exit Sub
                End Try

                ' Set the selected index to the first item of the list
                If ListBoxDataColumns.Items.Count > 0 Then
                    ListBoxDataColumns.SelectedIndex = 0
                End If
            End With
            Me.Cursor = Cursors.Default
            ' Update the tag of the listbox to match the current connectionstring
            ListBoxDataColumns.Tag = Me.Provider & " " & SQL
        End If
    End Sub

    ''' <summary>
    ''' Rebuilt from the checked items in the alphabetical order of the columns list whenever the
    ''' tags differ, which discards any order set with the up and down buttons.
    ''' </summary>
    Private Sub PopulateSortedDataColumns()
        Dim Column As String
        ' Check if the tag of the sorted listbox does not equal the tag of the data columns listbox
        ' If so, the list has not yet been updated
        If Me.ListBoxSortedDataColumns.Tag <> Me.ListBoxDataColumns.Tag Then
            With Me.ListBoxSortedDataColumns
                ' Clear the list
                .Items.Clear()
                ' Add the checked items to the list
                For i As Integer = 0 To (Me.ListBoxDataColumns.Items.Count - 1)
                    If ListBoxDataColumns.GetItemChecked(i) Then
                        Column = ListBoxDataColumns.Items(i).ToString
                        .Items.Add(Column)
                    End If
                Next
                ' Set the selected index to the first item of the list
                If .Items.Count > 0 Then .SelectedIndex = 0
            End With
            SetControls()
            ' Update the tag of the sorted list to match the one of the data columns listbox
            ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
        End If
    End Sub
    ''' <summary>
    ''' Any check change therefore resets the column order chosen on page 5.
    ''' </summary>
    Private Sub ListBoxDataColumns_ItemCheck(ByVal sender As Object, e As ItemCheckEventArgs) Handles ListBoxDataColumns.ItemCheck
        ' It's the user who changes the items of the ListBoxDataColumns.
        ' So set the tag of the SortedListBox to nothing and this will
        ' Update the SortedListbox and adjust the tag. Next follows the check once it is made.
        ListBoxSortedDataColumns.Tag = ""
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf SetControls))
    End Sub
    Private Sub ListBoxDataColumns_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxDataColumns.SelectedIndexChanged
        ' On page 3 IsValid changes no buttons; SetControls does the work there.
        IsValid()
        SetControls()
    End Sub

    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        Me.MoveDown()
    End Sub

    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        Me.MoveUp()
    End Sub

    Private Sub MoveUp()
        ' Insert works here only because this list is not Sorted; a sorted ListBox throws on
        ' Insert.
        With Me.ListBoxSortedDataColumns
            If .SelectedIndex > 0 Then
                Dim newIndex As Integer = .SelectedIndex - 1
                ' The copy goes in before the selected item, which moves the original to
                ' newIndex + 2, where RemoveAt drops it. Example: A, B, C with C at 2 becomes A, C,
                ' B, C with the original at 3, then A, C, B with C selected at 1.
                .Items.Insert(newIndex, .SelectedItem)
                .Items.RemoveAt(newIndex + 2)
                .SelectedIndex = newIndex
            End If
            SetControls()
        End With
    End Sub

    Private Sub MoveDown()
        With Me.ListBoxSortedDataColumns
            ' btnDown is enabled only when an item other than the last is selected, so this is not
            ' reached with index -1.
            If .SelectedIndex < (.Items.Count - 1) Then
                ' Inserting two places down puts the copy after the next item while the original
                ' keeps its index, so removing the original pulls the copy back by one. Example:
                ' A, B, C with A at 0 becomes A, B, A, C, then B, A, C with A selected at 1.
                Dim newIndex As Integer = .SelectedIndex + 2
                .Items.Insert(newIndex, .SelectedItem)
                .Items.RemoveAt(.SelectedIndex)
                .SelectedIndex = (newIndex - 1)
            End If
            SetControls()
        End With
    End Sub

    Private Sub SetControls()
        ' Page 3 needs at least one checked column to continue.
        If _ActivePage = 3 Then ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 0
        TextBoxCustomFilter.Enabled = CheckBoxCustomFilter.Checked
        ButtonCustomFilter.Enabled = CheckBoxCustomFilter.Checked And TextBoxCustomFilter.Text.Length > 0
        With ListBoxSortedDataColumns
            btnUp.Enabled = (.Items.Count > 1 And .SelectedIndex > 0)
            btnDown.Enabled = (.Items.Count > 1 And .SelectedIndex <> -1 And .SelectedIndex < .Items.Count - 1)
        End With
    End Sub

    Private Sub ListBoxSortedDataColumns_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxSortedDataColumns.SelectedIndexChanged
        SetControls()
    End Sub

    Private Sub CheckBoxCustomFilter_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCustomFilter.CheckedChanged
        SetControls()
    End Sub

    Private Sub TextBoxCustomFilter_TextChanged(sender As Object, e As EventArgs) Handles TextBoxCustomFilter.TextChanged
        SetControls()
    End Sub
    Private Sub ButtonCustomFilter_Click(sender As Object, e As EventArgs) Handles ButtonCustomFilter.Click
        Try
            ' Create temporary connection
            Dim tpTestConnection As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            ' Set creator application
            With tpTestConnection
                .Type = TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                .Database.OLEDB.Provider = Me.Provider
            End With
            ' Create temporary data object
            Dim TestConnectionObject As TPConnectionObject
            TestConnectionObject = New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, tpTestConnection)
            With TestConnectionObject
                .Type = TPConnectionObject.enumConnectionTypes.Database
                .Database.Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftOLEDB
                If RadioButtonDataObjects.Checked Then
                    .Database.SQL = ListBoxDataObjects.SelectedItem
                    .Database.TableDirect = True
                ElseIf RadioButtonCustomSQL.Checked Then
                    .Database.SQL = TextBoxCustomSQL.Text
                    .Database.TableDirect = False
                End If
                ' Set connectionstring at last because it'l test the connectionstring.
                .Database.ConnectionString = tpTestConnection.Database.OLEDB.ConnectionString()
                ' Open the recordset
                .OpenData()
                ' The filter is a DataTable expression evaluated on the loaded rows, not SQL sent
                ' to the database. The selected rows are dropped; only an exception counts as
                ' failure.
                .DataTable.Select(TextBoxCustomFilter.Text)
            End With

            MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        Catch ex As Exception
            MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Try
    End Sub
    '######################################################################################################################################
    ' End New Data columns
    '######################################################################################################################################


    Private Sub ListBoxDataObjects_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxDataObjects.SelectedIndexChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub RadioButtonDataObjects_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonDataObjects.CheckedChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub RadioButtonCustomSQL_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonCustomSQL.CheckedChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub TextBoxCustomSQL_TextChanged(sender As Object, e As EventArgs) Handles TextBoxCustomSQL.TextChanged
        IsValid()
        SetControls()
    End Sub
End Class
