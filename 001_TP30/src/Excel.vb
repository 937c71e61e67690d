' Runs a multi-page dialog that collects an Excel data source: a file, one of its sheets, a range,
' whether the first row holds field names, a refresh rate, a set of checked columns, their order
' and an optional row filter. The ActivePage setter swaps the visible panel and loads what that
' page shows, so moving between pages is what triggers reading the workbook. Each list box keeps
' what it was built from in its Tag: the sheet list holds the file path, the column checklist
' holds a key of file, sheet, range and header flag, and the order list holds a copy of that key.
' A list is rebuilt only when its Tag no longer matches, and clearing a Tag forces a rebuild. Bind
' returns the dialog to the first page and marks the order list as current.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports ValneRio
Imports ValneRio.TickerPoint
Imports ValneRio.Utilities
Imports System.IO

Public Class Excel

#Region " Form events"

    ''' <summary>
    ''' Starting on page 1 runs the ActivePage setter, which hides the other panels and disables
    ''' Previous.
    ''' </summary>
    Private Sub Excel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ActivePage = 1

        With OpenFileDialog1
            .Title = "Select a Microsoft Excel file"
            .Multiselect = False
            .Filter = "Excel files|*.xls;*.xlsx|All Files|*.*"
        End With
    End Sub

#End Region

#Region " Navigation in wizard"

    ''' <summary>
    ''' Setting a page shows its panel, hides the rest and sets the navigation buttons. Pages 3 and
    ''' 4 first load the column checklist and page 5 builds the order list, so these loads happen on
    ''' arrival. Page 2 has no case and leaves every control as it was, which is why the Next and
    ''' Previous handlers step over it.
    ''' </summary>
    Private Property ActivePage() As Double
        Get
            Return _ActivePage
        End Get
        Set(ByVal value As Double)
            _ActivePage = value
            Select Case _ActivePage
                Case 1
                    frm1.Visible = True
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = False
                    ButtonPrevious.Enabled = False
                    ButtonNext.Enabled = Valid
                Case 3
                    PopulateDataColumns()
                    frm1.Visible = False
                    frm3.Visible = True
                    frm4.Visible = False
                    frm5.Visible = False
                    ButtonPrevious.Enabled = True
                    ButtonNext.Enabled = (ListBoxDataColumns.CheckedItems.Count > 0)
                Case 4
                    PopulateDataColumns()
                    frm1.Visible = False
                    frm3.Visible = False
                    frm4.Visible = True
                    frm5.Visible = False
                    ButtonPrevious.Enabled = True
                    ' Page 5 orders the columns, so it can be reached only with two or more
                    ' checked. With one checked column Next stays disabled here, and DataColumns
                    ' returns that column directly.
                    ButtonNext.Enabled = (ListBoxDataColumns.CheckedItems.Count > 1)
                Case 5
                    PopulateSortedDataColumns()
                    frm1.Visible = False
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = True
                    ButtonPrevious.Enabled = True
                    ' Page 5 is the last page; the dialog is finished with ButtonClose.
                    ButtonNext.Enabled = False
            End Select
        End Set
    End Property

#End Region

#Region " Form event handlers"

    Public Sub Bind()
        ActivePage = 1
        IsValid()
        ' Copying the tag makes PopulateSortedDataColumns treat the order list as current. If
        ' DataColumns was set earlier, its checks cleared this tag through ItemCheck, and without
        ' this copy the loaded order would be rebuilt away on page 5.
        ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ButtonClose_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles ButtonClose.Click
        If AllValid() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' None keeps the modal form open so the user can correct the entries.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            MsgBox("The information is not complete. Please verify and correct.", , My.Application.Info.ProductName)
        End If
    End Sub

    Private Sub ButtonPrevious_Click(sender As Object, e As EventArgs) Handles ButtonPrevious.Click
        ActivePage -= 1
        ' Page 2 has no panel, so going back from page 3 lands on page 1 in two steps.
        If (ActivePage = 2) Then ActivePage -= 1
        IsValid()
    End Sub

    Private Sub ButtonNext_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles ButtonNext.Click
        ActivePage += 1
        ' For example, Next from page 1 sets 2 and then at once 3, and the setter runs for both
        ' values.
        If (ActivePage = 2) Then ActivePage += 1
        IsValid()
    End Sub

#End Region

#Region " Check and validate control values"

    ''' <summary>
    ''' Storing the flag re-runs the file check, so Next on page 1 matches the current file.
    ''' </summary>
    Public Property Loaded() As Boolean
        Get
            Return _loaded
        End Get
        Set(ByVal value As Boolean)
            _loaded = value
            IsValid()
        End Set
    End Property
    Private _loaded As Boolean

    ''' <summary>
    ''' Only pages 1 and 2 react to the flag; on any other page it is stored without touching a
    ''' button.
    ''' </summary>
    Public Property Valid() As Boolean
        Get
            Return _valid
        End Get
        Set(ByVal value As Boolean)
            _valid = value
            Select Case ActivePage
                Case 1
                    ButtonNext.Enabled = value
                Case 2
                    ButtonTest2.Enabled = value
            End Select
        End Set
    End Property
    Private _valid As Boolean
    ''' <summary>
    ''' Here, valid means only that the file box names an existing file. An empty box skips
    ''' File.Exists. Sheet, range and columns are checked by AllValid.
    ''' </summary>
    Private Sub IsValid()
        Dim blnValid As Boolean = False
        If (TextBoxFile.Text.Length > 0) Then
            If System.IO.File.Exists(TextBoxFile.Text) Then blnValid = True
        End If
        Valid = blnValid
    End Sub

    Private _ActivePage As Double
    ''' <summary>
    ''' The checks run in order and the first failure returns False; passing every check leaves the
    ''' initial True. Refresh rate, column order and filter are not checked.
    ''' </summary>
    Public Function AllValid() As Boolean
        AllValid = True
        If TextBoxFile.Text.Length = 0 Then
            AllValid = False
            Exit Function
        End If
        If Not System.IO.File.Exists(TextBoxFile.Text) Then
            AllValid = False
            Exit Function
        End If
        If ListBoxDataSheet.SelectedIndex = -1 Then
            AllValid = False
            Exit Function
        End If
        If TextBoxRange.Text.Length = 0 Then
            AllValid = False
            Exit Function
        End If
        ' At least one column must be checked.
        If ListBoxDataColumns.CheckedItems.Count = 0 Then
            AllValid = False
            Exit Function
        End If
    End Function

#End Region

#Region " Properties"

    Public Overrides Function ToString() As String
        Return File
    End Function

    Public Property File() As String
        Get
            Return TextBoxFile.Text
        End Get
        Set(ByVal value As String)
            TextBoxFile.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no sheet is selected. Setting a name that is not in the list leaves the
    ''' selection unchanged, so PopulateDataSheets must have filled the list before a name is set.
    ''' </summary>
    Public Property DataSheet As String
        Get
            If (Me.ListBoxDataSheet.SelectedItem Is Nothing) Then Return Nothing
            Return Me.ListBoxDataSheet.SelectedItem.ToString
        End Get
        Set(ByVal value As String)
            For i As Integer = 0 To ListBoxDataSheet.Items.Count - 1
                If ListBoxDataSheet.Items(i).ToString() = value Then
                    ListBoxDataSheet.SelectedIndex = i
                    Exit For
                End If
            Next
        End Set
    End Property

    Public Property Range As String
        Get
            Return TextBoxRange.Text
        End Get
        Set(ByVal value As String)
            TextBoxRange.Text = value
        End Set
    End Property

    Public Property FirstRowContainsFieldNames() As Boolean
        Get
            Return CheckBoxFirstRowContainsFieldNames.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckBoxFirstRowContainsFieldNames.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' The control holds a Decimal, and the value is converted both ways. Setting a value outside
    ''' the control's Minimum and Maximum raises ArgumentOutOfRangeException.
    ''' </summary>
    Public Property RefreshRate() As Double
        Get
            Return NumericUpDownRefreshRate.Value
        End Get
        Set(value As Double)
            NumericUpDownRefreshRate.Value = value
        End Set
    End Property

    ''' <summary>
    ''' With exactly one checked column the result is that column. Otherwise the order comes from
    ''' the page 5 list: for example, with Price and Date checked and the order list showing Date
    ''' then Price, the result is Date, Price.
    ''' </summary>
    Public Property DataColumns() As List(Of String)
        Get
            Dim lstSortedDataColumns As List(Of String)
            lstSortedDataColumns = New List(Of String)
            If (ListBoxDataColumns.CheckedIndices.Count = 1) Then
                With ListBoxDataColumns
                    For datacolumn As Integer = 0 To .Items.Count - 1
                        If (.GetItemChecked(datacolumn)) Then lstSortedDataColumns.Add(.Items(datacolumn).ToString())
                    Next
                End With
            Else
                ' An order page never visited is built from the checks first.
                PopulateSortedDataColumns()
                With ListBoxSortedDataColumns
                    For datacolumn As Integer = 0 To .Items.Count - 1
                        lstSortedDataColumns.Add(.Items(datacolumn).ToString())
                    Next
                End With
            End If
            Return lstSortedDataColumns
        End Get
        Set(ByVal value As List(Of String))
            'Mark checkboxes
            Dim datacolumn As Integer
            ' Only names found in the loaded checklist get checked. Each check raises ItemCheck,
            ' which clears the order list's tag.
            For datacolumn = 0 To ListBoxDataColumns.Items.Count - 1
                If value.Contains(ListBoxDataColumns.Items(datacolumn).ToString()) Then ListBoxDataColumns.SetItemChecked(datacolumn, True)
            Next

            'Re-populate sorted listbox
            For Each strDataColumn As String In value
                ' Every name, found in the checklist or not, is appended to whatever the order
                ' list already holds.
                ListBoxSortedDataColumns.Items.Add(strDataColumn)
            Next
        End Set
    End Property

    ''' <summary>
    ''' An unchecked box yields an empty string even when text was typed. Setting an empty string
    ''' unchecks the box and keeps the old text; a non-empty value checks the box and stores the
    ''' text.
    ''' </summary>
    Public Property CustomFilter As String
        Get
            If Me.CheckBoxCustomFilter.Checked Then
                Return TextBoxCustomFilter.Text
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            Me.CheckBoxCustomFilter.Checked = (value.Length > 0)
            If value.Length > 0 Then Me.TextBoxCustomFilter.Text = value
        End Set
    End Property

#End Region

#Region " File"
    ''' <summary>
    ''' Leaving the file box re-checks the file and reloads the sheets; the sheet list's tag turns
    ''' the reload into a no-op when the path is unchanged.
    ''' </summary>
    Private Sub TextBoxFile_Validated(sender As Object, e As EventArgs) Handles TextBoxFile.Validated
        IsValid()
        PopulateDataSheets()
    End Sub

    Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click
        ' Prefilling FileName shows the current path when the dialog opens.
        OpenFileDialog1.FileName = TextBoxFile.Text
        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            TextBoxFile.Text = OpenFileDialog1.FileName
            IsValid()
            PopulateDataSheets()
        End If
    End Sub

    ''' <summary>
    ''' Builds a connection for the chosen file and opens the data with the current sheet, range and
    ''' header flag. Any exception while building or opening is shown as a failed test, and the
    ''' cursor is reset on both paths.
    ''' </summary>
    Private Sub ButtonTest2_Click(sender As Object, e As EventArgs) Handles ButtonTest2.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim tpc As New TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            tpc.Type = TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
            tpc.Excel.Filename = File

            With New TickerPoint.Library.TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, tpc)
                .Type = TickerPoint.Library.TPConnectionObject.enumConnectionTypes.ExcelSpreadSheet
                .Excel.Filename = File
                .Excel.Sheet = DataSheet
                .Excel.Range = Range
                .Excel.FirstRowFieldNames = FirstRowContainsFieldNames
                .OpenData()
            End With

            Me.Cursor = Cursors.Default
            MsgBox("Successfully tested.", , My.Application.Info.ProductName)

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox("Test failed. " & ex.Message, , My.Application.Info.ProductName)

        End Try
    End Sub

#End Region

#Region " DataSheets"

    Public Sub PopulateDataSheets()
        Dim Connection As OleDbConnection = Nothing
        Try
            ' The tag is written only after a full read, so a failed read is tried again the next
            ' time the file box is validated or a file is browsed.
            If ListBoxDataSheet.Tag <> File Then
                ' Get datasheets
                Dim tpc As New TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
                tpc.Type = TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                tpc.Excel.Filename = File
                Connection = New OleDbConnection(tpc.Excel.ConnectionString())
                Connection.Open()
                ' The restriction array sets only the fourth restriction, TABLE_TYPE, so the
                ' schema keeps only the rows whose type is TABLE.
                Dim Schema As DataTable = Connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                ' Populate datasheets
                Me.ListBoxDataSheet.Items.Clear()
                For Each Row As Object In Schema.Rows
                    ' Every dollar sign is removed, and names wrapped in single quotes are
                    ' unwrapped. For example, 'Sales 2$' becomes 'Sales 2' here and then Sales 2
                    ' once the quotes are stripped.
                    Dim sheet As String = Row("Table_Name").ToString.Replace("$", "")
                    If sheet.StartsWith("'") And sheet.EndsWith("'") Then
                        sheet = sheet.Substring(1, sheet.Length - 2)
                    End If
                    ' Names that reduce to the same text are listed once.
                    If Not ListBoxDataSheet.Items.Contains(sheet) Then ListBoxDataSheet.Items.Add(sheet)
                Next
                ' Set default to first table
                If ListBoxDataSheet.Items.Count > 0 Then ListBoxDataSheet.SelectedIndex = 0
                ' Close connection
                Connection.Close()
                ' Set tag so function is only executed when file is changed
                ListBoxDataSheet.Tag = File
            End If
        Catch ex As Exception
            ' Closing here covers a failure after Open. The tag is left unchanged.
            If Connection IsNot Nothing Then Connection.Close()
            MsgBox("Error reading datasheets from file " & TextBoxFile.Text & ". " & ex.Message, , My.Application.Info.ProductName)
        End Try
    End Sub

#End Region

#Region " Page 2: Data"

    Private Sub NumericUpDownRefreshRate_Validated(sender As Object, e As EventArgs) Handles NumericUpDownRefreshRate.Validated
        IsValid()
    End Sub

    Private Sub CheckBoxFirstRowContainsFieldNames_Validated(sender As Object, e As EventArgs) Handles CheckBoxFirstRowContainsFieldNames.Validated
        IsValid()
    End Sub

    Private Sub ListBoxDataSheet_Validated(sender As Object, e As EventArgs) Handles ListBoxDataSheet.Validated
        IsValid()
    End Sub

    ''' <summary>
    ''' Loads the column names of the chosen sheet and range into the checklist. The tag key joins
    ''' file, sheet, range and header flag, for example C:\x.xlsx Sheet1 A1:D10 True. While the key
    ''' matches, revisits keep the list and its checks; any change reloads the list and drops the
    ''' checks.
    ''' </summary>
    Public Sub PopulateDataColumns()
        If (ListBoxDataColumns.Tag <> String.Concat(File, " ", DataSheet, " ", Range, " ", CheckBoxFirstRowContainsFieldNames.Checked.ToString())) Then
            ' Initialize
            Me.Cursor = Cursors.WaitCursor
            Me.ListBoxDataColumns.Items.Clear()
            ' Sorting makes the list alphabetical, so its order need not match the sheet's.
            Me.ListBoxDataColumns.Sorted = True

            ' Connect to Excel file
            Dim tpc As New TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            Dim tpo As New TickerPoint.Library.TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, tpc)
            tpc.Type = TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
            tpc.Excel.Filename = File
            With tpo
                .Type = TickerPoint.Library.TPConnectionObject.enumConnectionTypes.ExcelSpreadSheet
                .Excel.Filename = Me.File
                .Excel.Sheet = Me.DataSheet
                .Excel.Range = Me.Range
                .Excel.FirstRowFieldNames = Me.FirstRowContainsFieldNames

                'Populate datacolumns listbox
                Try
                    ' A failed read is shown and leaves the list empty and the tag unset, so the
                    ' next visit reads again.
                    .Excel.OpenData()
                    For Each column As DataColumn In .DataTable.Columns
                        ListBoxDataColumns.Items.Add(column.ColumnName)
                    Next
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    MsgBox("Error reading the data columns. " & ex.Message, , My.Application.Info.ProductName)
                    Exit Sub
                End Try
                ' Selecting the first item raises SelectedIndexChanged, which refreshes validity
                ' and the buttons.
                If ListBoxDataColumns.Items.Count > 0 Then ListBoxDataColumns.SelectedIndex = 0

            End With

            ' Done
            Me.Cursor = Cursors.Default
            ' A new key also differs from the order list's tag, so the next visit to page 5
            ' rebuilds that list.
            ListBoxDataColumns.Tag = String.Concat(File, " ", DataSheet, " ", Range, " ", CheckBoxFirstRowContainsFieldNames.Checked.ToString())
        End If
    End Sub

#End Region

#Region " Page 3: Custom filters"
    ''' <summary>
    ''' Whenever its tag differs from the checklist's key, rebuilds the order list from the checked
    ''' columns in checklist order. While the tags are equal, any order the user set is kept.
    ''' </summary>
    Private Sub PopulateSortedDataColumns()
        If ListBoxSortedDataColumns.Tag <> ListBoxDataColumns.Tag Then
            ' Initialize
            With ListBoxSortedDataColumns

                ' Clear
                .Items.Clear()

                ' Fill with checked columns from datacolumns
                For datacolumn As Integer = 0 To ListBoxDataColumns.Items.Count - 1
                    If ListBoxDataColumns.GetItemChecked(datacolumn) Then
                        .Items.Add(ListBoxDataColumns.Items(datacolumn).ToString())
                    End If
                Next

                ' Set default to first column
                If .Items.Count > 0 Then .SelectedIndex = 0

            End With
            ' SetControls runs after the rebuild so the up and down buttons match the new
            ' selection.
            SetControls()
            ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
        End If

    End Sub

    Private Sub ListBoxDataColumns_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListBoxDataColumns.ItemCheck
        ' Clearing the tag forces page 5 to rebuild its list from the checked columns. That
        ' rebuild discards any order set with the up and down buttons. Next follows the check
        ' once it is made.
        ListBoxSortedDataColumns.Tag = ""
        ' BeginInvoke needs a window handle, so checks made before the form has one, as by the
        ' DataColumns setter, skip the deferred button update.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf SetControls))
    End Sub

    Private Sub ListBoxDataColumns_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxDataColumns.SelectedIndexChanged
        IsValid()
        SetControls()
    End Sub

#End Region

#Region " Page 4 Sorting"

    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        MoveDown()
    End Sub

    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        MoveUp()
    End Sub

    ''' <summary>
    ''' Moves the selection up one place by inserting a copy above it and removing the original,
    ''' which has shifted down by one. For example, [A, B, C] with B selected becomes [B, A, B, C];
    ''' removing index 2 gives [B, A, C], and B is reselected at index 0. The first row stays where
    ''' it is.
    ''' </summary>
    Private Sub MoveUp()
        With ListBoxSortedDataColumns
            Dim intInsert As Integer
            If .SelectedIndex > 0 Then
                intInsert = .SelectedIndex - 1
                .Items.Insert(intInsert, .SelectedItem)
                .Items.RemoveAt(intInsert + 2)
                .SelectedIndex = intInsert
            End If
            SetControls()
        End With
    End Sub

    ''' <summary>
    ''' Inserts a copy two places below the selection, then removes the original, whose index the
    ''' insert left unchanged. For example, [A, B, C] with A selected becomes [A, B, A, C]; removing
    ''' index 0 gives [B, A, C], and A is reselected at index 1. SetControls enables Down only when
    ''' a row other than the last is selected.
    ''' </summary>
    Private Sub MoveDown()
        With ListBoxSortedDataColumns
            Dim intInsert As Integer
            If .SelectedIndex < .Items.Count - 1 Then
                intInsert = .SelectedIndex + 2
                .Items.Insert(intInsert, .SelectedItem)
                .Items.RemoveAt(.SelectedIndex)
                .SelectedIndex = intInsert - 1
            End If
            SetControls()
        End With
    End Sub

    ' Private methods


    ' Set control's enabled property
    Private Sub SetControls()

        ' First page
        If (Me._ActivePage = 3) Then _
            Me.ButtonNext.Enabled = (Me.ListBoxDataColumns.CheckedItems.Count > 0)

        ' Second page
        Me.TextBoxCustomFilter.Enabled = Me.CheckBoxCustomFilter.Checked
        ' The filter test button needs both a checked box and some filter text.
        Me.ButtonCustomFilter.Enabled = Me.CheckBoxCustomFilter.Checked And Me.TextBoxCustomFilter.Text.Length > 0

        ' Third page
        With Me.ListBoxSortedDataColumns
            ' Up needs a row above the selection; Down needs a selection that is not the last row.
            ' With one row or none, both stay disabled.
            Me.btnUp.Enabled = (.Items.Count > 1) And (.SelectedIndex > 0)
            Me.btnDown.Enabled = (.Items.Count > 1) And (.SelectedIndex <> -1) And (.SelectedIndex < .Items.Count - 1)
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

    ''' <summary>
    ''' Opens the data as the Test button does, then runs the filter text through DataTable.Select.
    ''' A syntax error or an unknown column raises an exception, which is shown as a failed test;
    ''' the selected rows are not kept.
    ''' </summary>
    Private Sub ButtonCustomFilter_Click(sender As Object, e As EventArgs) Handles ButtonCustomFilter.Click
        Try
            Dim tpc As New TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            tpc.Type = TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
            tpc.Excel.Filename = File

            With New TickerPoint.Library.TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, tpc)
                .Type = TickerPoint.Library.TPConnectionObject.enumConnectionTypes.ExcelSpreadSheet
                .Excel.Filename = File
                .Excel.Sheet = DataSheet
                .Excel.Range = Range
                .Excel.FirstRowFieldNames = FirstRowContainsFieldNames
                .OpenData()
                .DataTable.Select(TextBoxCustomFilter.Text)
            End With

            MsgBox("Successfully tested.", , My.Application.Info.ProductName)

        Catch ex As Exception
            MsgBox("Test failed. " & ex.Message, , My.Application.Info.ProductName)

        End Try
    End Sub

#End Region

End Class
