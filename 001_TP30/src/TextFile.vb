' Runs a multi-page wizard that sets up a text-file data source and lets the user pick and order
' its columns. Assigning ActivePage shows one of the panels for pages 1, 3, 4 and 5 and resets the
' Next and Previous buttons, while the navigation handlers step over the unused number 2. Column
' names are read through a TPConnection and cached in the list boxes' Tags under a key built from
' file, separator and header flag, so each list is rebuilt only when its key stops matching. A
' caller sets the public properties, calls Bind after DataColumns so a preset order is kept, and
' reads the properties back after an OK result.
Imports ValneRio.TickerPoint.Library
Public Class TextFile
    Private Sub TextFile_Load(sender As Object, e As EventArgs) Handles Me.Load
        ActivePage = 1
        With OpenFileDialog1
            .Title = "Select a text file"
            .Multiselect = False
            .Filter = "Text files|*.txt|All Files|*.*"
        End With
    End Sub
    ''' <summary>
    ''' Holds the page number, and the setter does all the page switching; a value with no matching
    ''' Case, such as 2 during navigation, changes only the stored number.
    ''' </summary>
    Private _ActivePage As Double
    Private Property ActivePage As Double
        Get
            Return _ActivePage
        End Get
        Set(value As Double)
            _ActivePage = value
            Select Case _ActivePage
                Case 1
                    frm1.Visible = True
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = False
                    ButtonPrevious.Enabled = False
                    ' Page 1 has no check of its own here and reuses the last result IsValid
                    ' stored in Valid.
                    ButtonNext.Enabled = Valid
                Case 3
                    ' Reads the file only when the file, separator or header setting has changed
                    ' since the last successful read.
                    PopulateDataColumns()
                    frm1.Visible = False
                    frm3.Visible = True
                    frm4.Visible = False
                    frm5.Visible = False
                    ButtonPrevious.Enabled = True
                    ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 0
                Case 4
                    PopulateDataColumns()
                    frm1.Visible = False
                    frm3.Visible = False
                    frm4.Visible = True
                    frm5.Visible = False
                    ButtonPrevious.Enabled = True
                    ' Page 4 leads to the order page, so Next is offered only when two or more
                    ' columns are checked; nothing else on this page re-enables it.
                    ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 1
                Case 5
                    ' Rebuilds the order list from the checks only when its Tag no longer matches
                    ' the column list's Tag, which keeps a user-made order across page changes.
                    PopulateSortedDataColumns()
                    frm1.Visible = False
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = True
                    ButtonPrevious.Enabled = True
                    ButtonNext.Enabled = False
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Resets the wizard to page 1 and marks any order already put in ListBoxSortedDataColumns as
    ''' current for the present column key.
    ''' </summary>
    Public Sub Bind()
        ActivePage = 1
        IsValid()
        ' Setting DataColumns checks items, and ItemCheck blanks this Tag, so copying the key here
        ' stops page 5 from replacing the preset order with the checked items in list order.
        ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
    End Sub
    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' AllValid only re-checks that the file exists; a DialogResult of None keeps the form open so
    ''' the user can correct it.
    ''' </summary>
    Private Sub ButtonClose_Click(eventSender As Object, eventArgs As EventArgs) Handles ButtonClose.Click
        If (AllValid()) Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.None
            MsgBox("The information is not complete. Please verify and correct.", , My.Application.Info.ProductName)
        End If
    End Sub
    Private Sub ButtonPrevious_Click(sender As Object, e As EventArgs) Handles ButtonPrevious.Click
        ' From page 3 this goes 3 to 2 to 1, because page 2 has no panel.
        ActivePage -= 1
        If ActivePage = 2 Then ActivePage -= 1
        IsValid()
    End Sub
    Private Sub ButtonNext_Click(eventSender As Object, eventArgs As EventArgs) Handles ButtonNext.Click
        ' From page 1 this goes 1 to 2 to 3; the setter runs for 2 too but does nothing there.
        ActivePage += 1
        If ActivePage = 2 Then ActivePage += 1
        IsValid()
    End Sub
    Private _loaded As Boolean
    Public Property Loaded As Boolean
        Get
            Return _loaded
        End Get
        Set(value As Boolean)
            _loaded = value
            IsValid()
        End Set
    End Property
    Private _valid As Boolean
    ''' <summary>
    ''' Stores the current page's validity, but only page 1 ties the Next button to it; pages 3 and
    ''' 4 set Next from the checked count instead.
    ''' </summary>
    Public Property Valid As Boolean
        Get
            Return _valid
        End Get
        Set(value As Boolean)
            _valid = value
            Select Case ActivePage
                Case 1
                    ButtonNext.Enabled = value
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Recomputes validity for the current page; on any page other than 1 or 3 the result is False.
    ''' </summary>
    Private Sub IsValid()
        Dim tmp As Boolean = False
        Select Case ActivePage
            Case 1
                ' File.Exists alone already returns False for an empty path; the length test just
                ' skips the disk call.
                If File.Length > 0 AndAlso IO.File.Exists(File) Then
                    tmp = True
                End If
            Case 3
                If ListBoxDataColumns.SelectedIndex > -1 Then
                    tmp = True
                End If
        End Select
        Valid = tmp
    End Sub
    ''' <summary>
    ''' Checks only the file path, not the columns, separator or filter.
    ''' </summary>
    Public Function AllValid() As Boolean
        Dim tmp As Boolean = True
        If TextBoxFile.Text.Length = 0 Then
            tmp = False
        ElseIf Not IO.File.Exists(TextBoxFile.Text) Then
            tmp = False
        End If
        Return tmp
    End Function
    Public Overrides Function ToString() As String
        Return File
    End Function
    Public Property File As String
        Get
            Return TextBoxFile.Text
        End Get
        Set(value As String)
            TextBoxFile.Text = value
        End Set
    End Property
    Public Property FirstRowContainsFieldNames As Boolean
        Get
            Return CheckBoxFirstRowContainsFieldNames.Checked
        End Get
        Set(value As Boolean)
            CheckBoxFirstRowContainsFieldNames.Checked = value
        End Set
    End Property
    Private _separator As String = vbTab
    ''' <summary>
    ''' Derived only from the radio buttons, not from _separator; with no option checked it returns
    ''' Nothing.
    ''' </summary>
    Public Property Separator As String
        Get
            If RadioButtonTabSeparated.Checked Then
                Return vbTab
            ElseIf RadioButtonCommaSeparated.Checked Then
                Return ","
            ElseIf RadioButtonCustomSeparator.Checked Then
                Return TextBoxCustomSeparator.Text
            End If
            Return Nothing
        End Get
        Set(value As String)
            ' Kept so the Shown handler can apply it again; anything other than a tab or a comma
            ' selects the custom option and copies the text into its box.
            _separator = value
            Select Case value
                Case vbTab
                    RadioButtonTabSeparated.Checked = True
                Case ","
                    RadioButtonCommaSeparated.Checked = True
                Case Else
                    RadioButtonCustomSeparator.Checked = True
                    TextBoxCustomSeparator.Text = value
            End Select
        End Set
    End Property
    ''' <summary>
    ''' NumericUpDown holds a Decimal; assigning a value outside its Minimum and Maximum raises an
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Property RefreshRate As Double
        Get
            Return CDbl(NumericUpDownRefreshRate.Value)
        End Get
        Set(value As Double)
            NumericUpDownRefreshRate.Value = CDec(value)
        End Set
    End Property
    ''' <summary>
    ''' Returns the chosen columns in output order.
    ''' </summary>
    Public Property DataColumns As List(Of String)
        Get
            DataColumns = New List(Of String)
            ' With exactly one check there is nothing to order, so the checked item is taken
            ' straight from the column list.
            If ListBoxDataColumns.CheckedIndices.Count = 1 Then
                With ListBoxDataColumns
                    For i As Integer = 0 To .Items.Count - 1
                        If .GetItemChecked(i) Then DataColumns.Add(.Items(i).ToString)
                    Next i
                End With
            Else
                ' An order page never visited is built from the checks first.
                PopulateSortedDataColumns()
                With ListBoxSortedDataColumns
                    For i As Integer = 0 To .Items.Count - 1
                        DataColumns.Add(.Items(i).ToString)
                    Next i
                End With
            End If
            Return DataColumns
        End Get
        Set(value As List(Of String))
            ' Only names found in the column list get checked, so the column list should already
            ' be filled; every name, found or not, is appended to the order list.
            If value IsNot Nothing Then
                With ListBoxDataColumns
                    For i As Integer = 0 To .Items.Count - 1
                        If value.Contains(.Items(i).ToString) Then
                            .SetItemChecked(i, True)
                        End If
                    Next i
                End With
                ' The order list is not cleared first, so setting this twice appends the names
                ' again.
                For Each DataColumn As String In value
                    ListBoxSortedDataColumns.Items.Add(DataColumn)
                Next DataColumn
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns an empty string whenever the filter box is unchecked, whatever text it holds.
    ''' </summary>
    Public Property CustomFilter As String
        Get
            If CheckBoxCustomFilter.Checked Then
                Return TextBoxCustomFilter.Text
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            ' An empty value unchecks the option but leaves any earlier text in the box.
            CheckBoxCustomFilter.Checked = value.Length > 0
            If value.Length > 0 Then TextBoxCustomFilter.Text = value
        End Set
    End Property
    Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click
        OpenFileDialog1.FileName = TextBoxFile.Text
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            TextBoxFile.Text = OpenFileDialog1.FileName
            IsValid()
        End If
    End Sub
    Private Sub TextBoxFile_Validated(sender As Object, e As EventArgs) Handles TextBoxFile.Validated
        IsValid()
    End Sub
    ''' <summary>
    ''' Applies the last Separator value again when the form first appears, tab if none was set, so
    ''' the radio buttons match it.
    ''' </summary>
    Private Sub TextfileConnection_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Separator = _separator
    End Sub

    Private Sub TextBoxCustomSeparator_TextChanged(sender As Object, e As EventArgs) Handles TextBoxCustomSeparator.TextChanged
        ' Typing a custom separator selects the custom option, so the Separator getter returns the
        ' typed text.
        RadioButtonCustomSeparator.Checked = True
        IsValid()
    End Sub

    Private Sub CheckBoxFirstRowContainsFieldNames_Validated(sender As Object, e As EventArgs) Handles CheckBoxFirstRowContainsFieldNames.Validated
        IsValid()
    End Sub

    Private Sub RadioButtonCommaSeparated_Validated(sender As Object, e As EventArgs) Handles RadioButtonCommaSeparated.Validated
        IsValid()
    End Sub

    Private Sub RadioButtonCustomSeparator_Validated(sender As Object, e As EventArgs) Handles RadioButtonCustomSeparator.Validated
        IsValid()
    End Sub

    Private Sub RadioButtonTabSeparated_Validated(sender As Object, e As EventArgs) Handles RadioButtonTabSeparated.Validated
        IsValid()
    End Sub

    Private Sub NumericUpDownRefreshRate_Validated(sender As Object, e As EventArgs)
        IsValid()
    End Sub
    ''' <summary>
    ''' Loads the file's column names into ListBoxDataColumns; the key compared here is file, space,
    ''' separator, space and the header flag text, e.g. "data.txt , True" for a comma file with a
    ''' header row.
    ''' </summary>
    Public Sub PopulateDataColumns()
        If ListBoxDataColumns.Tag <> File & " " & Separator & " " & CheckBoxFirstRowContainsFieldNames.Checked.ToString Then
            Me.Cursor = Cursors.WaitCursor
            ListBoxDataColumns.Items.Clear()
            ' The names show alphabetically, not in file order, which is also the order
            ' DataColumns returns when only one column is checked.
            ListBoxDataColumns.Sorted = True
            Using TPConn As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
                TPConn.Type = TPConnection.enumConnectionTypes.TextFile
                TPConn.Textfile.FileName = File
                TPConn.Textfile.FirstRowFieldNames = FirstRowContainsFieldNames
                TPConn.Textfile.Separator = Separator
                ' A read error is shown and leaves the list empty and the key unset, so the next
                ' visit reads again.
                Try
                    TPConn.Textfile.OpenData()
                    For Each Column As DataColumn In TPConn.DataTable.Columns
                        ListBoxDataColumns.Items.Add(Column.ColumnName)
                    Next Column
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    MsgBox("Error reading the data columns. " & ex.Message, , My.Application.Info.ProductName)
                    Exit Sub
                End Try
                If ListBoxDataColumns.Items.Count > 0 Then
                    ' Selecting the first name raises the selection events, which rerun IsValid
                    ' and SetControls.
                    ListBoxDataColumns.SelectedIndex = 0
                End If
            End Using
            Me.Cursor = Cursors.Default
            ' The key is stored only after a successful read.
            ListBoxDataColumns.Tag = File & " " & Separator & " " & CheckBoxFirstRowContainsFieldNames.Checked.ToString
        End If
    End Sub
    ''' <summary>
    ''' Copies the checked columns, in list order, into the order list and then takes the column
    ''' list's key so the next call skips the rebuild.
    ''' </summary>
    Private Sub PopulateSortedDataColumns()
        If ListBoxSortedDataColumns.Tag <> ListBoxDataColumns.Tag Then
            With ListBoxSortedDataColumns
                .Items.Clear()
                For i As Integer = 0 To ListBoxDataColumns.Items.Count - 1
                    If ListBoxDataColumns.GetItemChecked(i) Then .Items.Add(ListBoxDataColumns.Items(i).ToString)
                Next i
                If .Items.Count > 0 Then .SelectedIndex = 0
            End With
            SetControls()
            ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
        End If
    End Sub
    Private Sub ListBoxDataColumns_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListBoxDataColumns.ItemCheck
        ' Clearing the Tag forces the order list to be rebuilt the next time page 5 opens.
        ' ItemCheck comes before the check changes, so SetControls runs after it.
        ListBoxSortedDataColumns.Tag = ""
        IsValid()
        ' BeginInvoke needs a window handle, so checks made before the form exists, as by the
        ' DataColumns setter, skip the deferred button refresh.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf SetControls))
    End Sub
    Private Sub ListBoxDataColumns_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxDataColumns.SelectedIndexChanged
        IsValid()
        SetControls()
    End Sub
    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        MoveDown()
    End Sub
    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        MoveUp()
    End Sub
    ''' <summary>
    ''' Inserts the selected item one place higher and then removes the old copy, which has moved
    ''' down one place; with [A,B,C] and C selected at 2, the list becomes [A,C,B,C], index 3 is
    ''' removed, giving [A,C,B], and index 1 is selected.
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
    ''' Inserts a copy two places lower, after the selection, so SelectedIndex is unchanged and
    ''' still points at the original; with [A,B,C] and A selected, the list becomes [A,B,A,C], index
    ''' 0 is removed, giving [B,A,C], and index 1 is selected.
    ''' </summary>
    Private Sub MoveDown()
        With ListBoxSortedDataColumns
            If .SelectedIndex < .Items.Count - 1 Then
                Dim i As Integer = .SelectedIndex + 2
                .Items.Insert(i, .SelectedItem)
                .Items.RemoveAt(.SelectedIndex)
                .SelectedIndex = i - 1
            End If
        End With
        SetControls()
    End Sub
    ''' <summary>
    ''' Enables Next on page 3 and sets the filter and move buttons from the current state; Up needs
    ''' a selection below the top, and Down needs one above the bottom.
    ''' </summary>
    Private Sub SetControls()
        If _ActivePage = 3 Then ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 0
        TextBoxCustomFilter.Enabled = CheckBoxCustomFilter.Checked
        ButtonCustomFilter.Enabled = CheckBoxCustomFilter.Checked And TextBoxCustomFilter.Text.Length > 0
        With ListBoxSortedDataColumns
            btnUp.Enabled = .Items.Count > 1 And .SelectedIndex > 0
            btnDown.Enabled = .Items.Count > 1 And .SelectedIndex <> -1 And .SelectedIndex < .Items.Count - 1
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
    ''' Reads the whole file with the current settings and runs the filter through DataTable.Select;
    ''' the rows are discarded, so this only tests whether the expression can be evaluated.
    ''' </summary>
    Private Sub ButtonCustomFilter_Click(sender As Object, e As EventArgs) Handles ButtonCustomFilter.Click
        Try
            Using TPConn As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
                TPConn.Type = TPConnection.enumConnectionTypes.TextFile
                TPConn.Textfile.FileName = File
                TPConn.Textfile.FirstRowFieldNames = FirstRowContainsFieldNames
                TPConn.Textfile.Separator = Separator
                TPConn.Textfile.OpenData()
                ' An expression that cannot be parsed or evaluated throws here and is reported by
                ' the Catch below.
                TPConn.DataTable.Select(TextBoxCustomFilter.Text)
            End Using
            MsgBox("Successfully tested.", , My.Application.Info.ProductName)
        Catch ex As Exception
            MsgBox("Test failed. " & ex.Message, , My.Application.Info.ProductName)
        End Try
    End Sub
    Private Sub ListBoxDataColumns_SelectedValueChanged(sender As Object, e As EventArgs) Handles ListBoxDataColumns.SelectedValueChanged
        IsValid()
        SetControls()
    End Sub
End Class
