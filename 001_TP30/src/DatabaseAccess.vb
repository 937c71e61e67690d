' Drives a five-page wizard dialog that collects the settings for reading data from a Microsoft
' Access database: first the file and credentials, then a table or custom SQL, then the columns,
' then their order, along with a refresh rate and an optional row filter. Setting ActivePage swaps
' the visible page panel and loads that page's data, while IsValid and SetControls recompute which
' buttons are enabled after each user change. Lists are reloaded lazily: each list box's Tag
' records the input it was last filled from, so a page queries the database again only when the
' file, table or SQL has changed. Public properties map straight onto the controls, and
' ButtonClose returns OK only when AllValid passes.
Imports ValneRio.TickerPoint.Library

Public Class DatabaseAccess

  'Changed Oct 2016: Read-only (not zet in dialog code), so it won't overwrite the Default property
  Private _ActivePage As Double
  ''' <summary>
  ''' Backing value for Loaded; setting Loaded also reruns IsValid.
  ''' </summary>
  Private _loaded As Boolean
  ''' <summary>
  ''' Result of the last IsValid check for the active page; the Valid setter mirrors it into Next
  ''' and the page's Test button.
  ''' </summary>
  Private _valid As Boolean

#Region "Form & Controls"

  ''' <summary>
  ''' The page-1 setter reads Valid, which is still False at this point, so Next starts disabled
  ''' until IsValid runs.
  ''' </summary>
  Private Sub DatabaseAccess_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    'Changed Oct 2016: Local variable _Activepage, and with the Property ActivePage not this one
    ActivePage = 1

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

  End Sub

  'Added Oct 2016: Read-only ActivePage property 
  Private Property ActivePage() As Double

    Get
      ' Assigning to the property name sets the getter's return value.
      ActivePage = _ActivePage
    End Get

    Set(ByVal value As Double)
      ' The page is stored before the cases run, because SetControls, reached through
      ' PopulateSortedDataColumns, reads _ActivePage.
      _ActivePage = value

      Select Case _ActivePage
        Case 1
          frm1.Visible = True
          frm2.Visible = False
          frm3.Visible = False
          frm4.Visible = False
          frm5.Visible = False
          ButtonPrevious.Enabled = False
          ' Next follows the cached Valid flag from the previous page; the callers run IsValid
          ' right after the page change to refresh it.
          ButtonNext.Enabled = Valid

        Case 2
          ' Loads the tables before the page is shown; nothing is reloaded if the list was already
          ' filled for the current Database.
          PopulateDataObjects()
          frm1.Visible = False
          frm2.Visible = True
          frm3.Visible = False
          frm4.Visible = False
          frm5.Visible = False
          ButtonPrevious.Enabled = True
          ButtonNext.Enabled = Valid

        Case 3
          ' Requeries only when the file, table or SQL has changed, so checks made earlier survive
          ' a return visit.
          PopulateDataColumns()
          frm1.Visible = False
          frm2.Visible = False
          frm3.Visible = True
          frm4.Visible = False
          frm5.Visible = False
          ButtonPrevious.Enabled = True
          ButtonNext.Enabled = (ListBoxDataColumns.CheckedItems.Count > 0)

        Case 4
          PopulateDataColumns()
          frm1.Visible = False
          frm2.Visible = False
          frm3.Visible = False
          frm4.Visible = True
          frm5.Visible = False
          ButtonPrevious.Enabled = True
          ' Page 4 reuses the column list, but Next is enabled only with two or more checked
          ' columns.
          ButtonNext.Enabled = (ListBoxDataColumns.CheckedItems.Count > 1)

        Case 5
          ' The order list is rebuilt from the checks only when its Tag no longer matches the
          ' column list's Tag; Next stays off on the last page.
          PopulateSortedDataColumns()
          frm1.Visible = False
          frm2.Visible = False
          frm3.Visible = False
          frm4.Visible = False
          frm5.Visible = True
          ButtonPrevious.Enabled = True
          ButtonNext.Enabled = False
      End Select

    End Set

  End Property

  ''' <summary>
  ''' Resets to page 1, then copies the column list's Tag into the order list's Tag, so the order
  ''' list counts as current for the column list's present state and is not rebuilt on the next
  ''' PopulateSortedDataColumns call.
  ''' </summary>
  Public Sub Bind()
    'Used for first initialization, so always from Page 1
    ActivePage = 1
    IsValid()
    ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
    SetControls()
  End Sub

#Region "Buttons"

  Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
  End Sub

  Private Sub ButtonPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPrevious.Click
    ' The page changes first and IsValid runs after, because IsValid checks the inputs of
    ' whichever page is now active.
    ActivePage -= 1
    IsValid()
  End Sub

  Private Sub ButtonNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonNext.Click
    ActivePage += 1
    IsValid()
  End Sub

  Private Sub ButtonClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonClose.Click
    ' AllValid checks only the file and the table/SQL choice. Setting DialogResult to None keeps
    ' the dialog open so the user can correct the input.
    If Me.AllValid Then
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Else
      Me.DialogResult = System.Windows.Forms.DialogResult.None
      MsgBox("The information is not complete. Please verify and correct.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
    End If
  End Sub

#End Region

#End Region

#Region "Input validity"

  'Changed Oct 2016: Added Loaded property, to avoid that you go through a subform first
  Public Property Loaded() As Boolean
    Get
      Loaded = _loaded
    End Get
    Set(ByVal Value As Boolean)
      _loaded = Value
      ' Rechecks the active page so the buttons reflect the new state.
      IsValid()
    End Set
  End Property

  Public Property Valid() As Boolean
    Get
      Valid = _valid
    End Get
    Set(ByVal Value As Boolean)

      ' Only pages 1 and 2 have a Test button tied to this flag; on other pages the value is
      ' stored but no button changes here, and page 3's Next is handled by SetControls.
      _valid = Value

      'Changed Oct 2016: Read-only ActivePage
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

  ''' <summary>
  ''' Judges the active page only and stores the result through Valid. Pages 4 and 5 have no rule
  ''' and always give False.
  ''' </summary>
  Private Sub IsValid()

    Dim blnValid As Boolean

    blnValid = False

    'Changed Oct 2016: Read-only ActivePage
    Select Case ActivePage

        'Check for valid file name and if file exists
      Case 1
        ' The length test rejects an empty path before the file system is touched; a path to a
        ' missing file is also invalid.
        If TextBoxFile.Text.Length > 0 AndAlso System.IO.File.Exists(TextBoxFile.Text) Then blnValid = True

        'Valid data object or valid custom sql statement
      Case 2
        If RadioButtonDataObjects.Checked Then
          ' Table mode needs a selected table and SQL mode needs non-empty text; with neither
          ' option checked the page stays invalid.
          If ListBoxDataObjects.SelectedIndex > -1 Then blnValid = True
        ElseIf RadioButtonCustomSQL.Checked Then
          If TextBoxCustomSQL.Text.Length > 0 Then blnValid = True
        End If

      ' Page 3 tests the highlighted row, which is separate from the checked rows that SetControls
      ' uses for Next.
      Case 3
        'Check if an item is selected (not checked!)
        If ListBoxDataColumns.SelectedIndex > -1 Then blnValid = True


    End Select

    ' Goes through the Valid setter so the buttons update.
    Valid = blnValid

  End Sub

  'Changed Oct 2016: Loop for the first two only, removed '5' and '3' is not used
  Public Function AllValid() As Boolean

    Dim blnAllValid As Boolean

    ' Starts as True and any failed check clears it. The table/SQL check runs only once the file
    ' is known to exist, and it passes when neither option is checked.
    blnAllValid = True

    'Check for valid file name and if file exists
    If TextBoxFile.Text.Length = 0 Then
      blnAllValid = False
    ElseIf System.IO.File.Exists(TextBoxFile.Text) = False Then
      blnAllValid = False
    Else
      'Valid data object or valid custom sql statement
      If RadioButtonDataObjects.Checked Then
        If ListBoxDataObjects.SelectedIndex = -1 Then blnAllValid = False
      ElseIf RadioButtonCustomSQL.Checked Then
        If TextBoxCustomSQL.Text.Length = 0 Then blnAllValid = False
      End If

    End If

    AllValid = blnAllValid

  End Function

#End Region

#Region "Public settings for the Dialog"

  Public Overrides Function ToString() As String
    ' Converting the dialog to a string yields the chosen file path.
    ToString = Database
  End Function

  Public Property Database() As String
    Get
      ' Reads and writes TextBoxFile directly, so setting it does not rerun IsValid; the list Tags
      ' are compared against this value.
      Database = TextBoxFile.Text
    End Get
    Set(ByVal Value As String)
      TextBoxFile.Text = Value
    End Set
  End Property

  Public Property Username() As String
    Get
      Username = TextBoxUsername.Text
    End Get
    Set(ByVal Value As String)
      TextBoxUsername.Text = Value
    End Set
  End Property

  Public Property Password() As String
    Get
      Password = TextBoxPassword.Text
    End Get
    Set(ByVal Value As String)
      TextBoxPassword.Text = Value
    End Set
  End Property

  Public Property WorkgroupFile() As String
    Get
      WorkgroupFile = TextBoxWorkgroupFile.Text
    End Get
    Set(ByVal Value As String)
      TextBoxWorkgroupFile.Text = Value
    End Set
  End Property


  Public Property DataObject() As String
    Get
      DataObject = ListBoxDataObjects.SelectedItem.ToString
    End Get
    Set(ByVal value As String)
      ' Selects the first entry whose text equals value, matching only the items already loaded;
      ' an unmatched value leaves the selection unchanged. When PopulateDataObjects reloads, it
      ' clears the list and selects the first entry instead.
      For i As Integer = 0 To ListBoxDataObjects.Items.Count - 1
        If ListBoxDataObjects.Items(i).ToString = value Then
          ListBoxDataObjects.SelectedIndex = i
          Exit Property
        End If
      Next
    End Set
  End Property

  Public Property CustomSQL() As String
    Get
      CustomSQL = TextBoxCustomSQL.Text
    End Get
    Set(ByVal Value As String)
      TextBoxCustomSQL.Text = Value
    End Set
  End Property

  Public Property TableDirect() As Boolean
    Get
      ' The getter reports only the table option, so it returns False whenever that option is
      ' unchecked, including when neither option is checked.
      If RadioButtonDataObjects.Checked Then
        TableDirect = True
      Else
        TableDirect = False
      End If
    End Get
    Set(ByVal value As Boolean)
      If value = True Then
        RadioButtonDataObjects.Checked = True
      Else
        RadioButtonCustomSQL.Checked = True
      End If
    End Set
  End Property


  Public Property RefreshRate() As Double
    Get
      ' NumericUpDown.Value is a Decimal converted to and from Double; a value outside the
      ' control's Minimum and Maximum makes the setter throw.
      RefreshRate = NumericUpDownRefreshRate.Value
    End Get
    Set(ByVal Value As Double)
      NumericUpDownRefreshRate.Value = Value
    End Set
  End Property

  Public Property DataColumns() As List(Of String)
    Get
      Dim lst As New List(Of String)
      ' With exactly one checked column the order cannot matter, so the checked list is read
      ' directly. Otherwise the order list is used: with A and C checked and reordered to C, A,
      ' the result is [C, A]. Zero checked also takes the second branch.
      If ListBoxDataColumns.CheckedIndices.Count = 1 Then
        With ListBoxDataColumns
          For i As Integer = 0 To .Items.Count - 1
            If .GetItemChecked(i) Then
              lst.Add(.Items(i).ToString)
            End If
          Next
        End With
      Else
        ' An order page never visited is built from the checks first.
        PopulateSortedDataColumns()
        With ListBoxSortedDataColumns
          For i As Integer = 0 To .Items.Count - 1
            lst.Add(.Items(i).ToString)
          Next
        End With
      End If
      Return lst

    End Get
    Set(ByVal value As List(Of String))
      'Check the items
      For i As Integer = 0 To ListBoxDataColumns.Items.Count - 1
        ' Each SetItemChecked raises ItemCheck, which blanks the order list's Tag; names that are
        ' not in the column list are not checked.
        If value.Contains(ListBoxDataColumns.Items(i).ToString) Then ListBoxDataColumns.SetItemChecked(i, True)
      Next

      'The order is as the order in the value
      For Each dc As String In value
        ' Appends the names in the caller's order; the order list is not cleared first.
        ListBoxSortedDataColumns.Items.Add(dc)
      Next
    End Set
  End Property

  Public Property CustomFilter() As String
    Get
      ' Returns an empty string when the box is unchecked, whatever text it holds. The setter
      ' checks the box only for non-empty input and keeps the old text when given an empty value.
      If CheckBoxCustomFilter.Checked Then
        CustomFilter = TextBoxCustomFilter.Text
      Else
        CustomFilter = ""
      End If
    End Get
    Set(ByVal Value As String)
      CheckBoxCustomFilter.Checked = (Value.Length > 0)
      If Value.Length > 0 Then
        TextBoxCustomFilter.Text = Value
      End If

    End Set
  End Property

#End Region

#Region "Custom GUI control behavior"

  ''' <summary>
  ''' A typed path is revalidated only when focus leaves the box, not on each keystroke.
  ''' </summary>
  Private Sub TextBoxFile_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFile.Validated
    IsValid()
  End Sub

  Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
    ' Opens the picker at the current path.
    OpenFileDialog1.FileName = TextBoxFile.Text
    If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
      TextBoxFile.Text = OpenFileDialog1.FileName
      IsValid()
    End If
  End Sub

  Private Sub ButtonBrowseWorkgroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseWorkgroup.Click
    OpenFileDialog2.FileName = TextBoxWorkgroupFile.Text
    If OpenFileDialog2.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
      TextBoxWorkgroupFile.Text = OpenFileDialog2.FileName
    End If
  End Sub

  ''' <summary>
  ''' Describes an Access connection from the page-1 fields, then opens and closes an OLE DB
  ''' connection with its connection string, reporting either success or the exception message. The
  ''' cursor is restored in both outcomes.
  ''' </summary>
  Private Sub ButtonTest_Click(sender As Object, e As EventArgs) Handles ButtonTest.Click
    Try
      'Set the mouse pointer to "hour glass"
      Me.Cursor = Cursors.WaitCursor

      'Try to open and close the database file
      Dim cn As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
      cn.Type = TPConnection.enumConnectionTypes.DatabaseTable
      With cn.Database
        .Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
        .Access.File = Me.Database
        .Access.Username = Username
        .Access.Password = Password
        .Access.WorkgroupFile = WorkgroupFile
        Dim drvOLE As OleDb.OleDbConnection = New OleDb.OleDbConnection(.Access.ConnectionString)
        drvOLE.Open()
        drvOLE.Close()
      End With

      'Set the mouse pointer back to default
      Me.Cursor = Cursors.Default

      MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)

    Catch ex As Exception
      'Set the mouse pointer back to default
      Me.Cursor = Cursors.Default
      MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
    End Try

  End Sub

  ''' <summary>
  ''' Goes one step further than ButtonTest: it opens the chosen table or SQL through a connection
  ''' object that shares the same connection string, so a wrong table name or bad SQL fails here.
  ''' </summary>
  Private Sub ButtonTest2_Click(sender As Object, e As EventArgs) Handles ButtonTest2.Click
    Try

      Dim cn As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
      cn.Type = TPConnection.enumConnectionTypes.DatabaseTable
      With cn.Database
        .Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
        .Access.File = Me.Database
        .Access.Username = Username
        .Access.Password = Password
        .Access.WorkgroupFile = WorkgroupFile
      End With
      Dim co As New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, cn)

      co.Type = TPConnectionObject.enumConnectionTypes.Database

      With co.Database
        .Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftAccess
        If RadioButtonDataObjects.Checked Then
          .SQL = ListBoxDataObjects.SelectedItem
          .TableDirect = True
        ElseIf RadioButtonCustomSQL.Checked Then
          .SQL = TextBoxCustomSQL.Text
          .TableDirect = False
        End If
        .ConnectionString = cn.Database.Access.ConnectionString
      End With

      co.OpenData()

      MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
    Catch ex As Exception
      MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
    End Try
  End Sub

#End Region

#Region "Custom GUI behavior"

  ''' <summary>
  ''' Tag holds the file path the list was last filled from, so returning to page 2 with the same
  ''' file keeps the user's selection. Tag is set last, so a failure partway leaves the list marked
  ''' for a reload.
  ''' </summary>
  Public Sub PopulateDataObjects()

    If ListBoxDataObjects.Tag <> Database Then

      'Set the mouse pointer to "hour glass"
      Me.Cursor = Cursors.WaitCursor

      ListBoxDataObjects.Items.Clear()
      ' Sorting is turned on before the items are added, so index 0 is the first name
      ' alphabetically.
      ListBoxDataObjects.Sorted = True

      Dim cn As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
      cn.Type = TPConnection.enumConnectionTypes.DatabaseTable
      With cn.Database
        .Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
        .Access.File = Me.Database
        .Access.Username = Username
        .Access.Password = Password
        .Access.WorkgroupFile = WorkgroupFile
      End With

      Dim lst As List(Of String) = cn.DataObjects()
      For i As Integer = 0 To lst.Count - 1
        ListBoxDataObjects.Items.Add(lst(i))
      Next

      ' Preselecting the first entry makes page 2 valid at once in table mode when IsValid runs
      ' after the page change.
      If ListBoxDataObjects.Items.Count > 0 Then ListBoxDataObjects.SelectedIndex = 0

      'Set the mouse pointer back to default
      Me.Cursor = Cursors.Default

      ListBoxDataObjects.Tag = Database
    End If

  End Sub

  Public Sub PopulateDataColumns()

    Dim strSQL As String

    ' Example: with file Sales.mdb and table Orders the Tag becomes "Sales.mdb Orders"; choosing
    ' another table, editing the SQL or changing the file gives a different key and forces a
    ' reload.
    If RadioButtonDataObjects.Checked Then
      strSQL = ListBoxDataObjects.SelectedItem
    ElseIf RadioButtonCustomSQL.Checked Then
      strSQL = TextBoxCustomSQL.Text
    End If

    ' Tag holds the file and the table name or SQL last queried. A new query clears the list and
    ' with it all checks.
    If ListBoxDataColumns.Tag <> Me.Database & " " & strSQL Then

      'Set the mouse pointer to "hour glass"
      Me.Cursor = Cursors.WaitCursor

      ListBoxDataColumns.Items.Clear()
      ListBoxDataColumns.Sorted = True

      Dim cn As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
      Dim co As New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, cn)

      cn.Type = TPConnection.enumConnectionTypes.DatabaseTable
      With cn.Database
        .Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
        .Access.File = Me.Database
        .Access.Username = Username
        .Access.Password = Password
        .Access.WorkgroupFile = WorkgroupFile
      End With

      With co
        .Type = TPConnectionObject.enumConnectionTypes.Database
        With .Database
          .Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftAccess
          .ConnectionString = cn.Database.Access.ConnectionString
          If RadioButtonDataObjects.Checked Then
            .SQL = ListBoxDataObjects.SelectedItem
            .TableDirect = True
          ElseIf RadioButtonCustomSQL.Checked Then
            .SQL = TextBoxCustomSQL.Text
            .TableDirect = False
          End If
        End With

        Try
          ' On error the method exits with the list already cleared and its Tag unchanged, so the
          ' page shows no columns and the next visit queries again.
          co.Database.OpenData()
          For Each dc As DataColumn In .DataTable.Columns
            ListBoxDataColumns.Items.Add(dc.ColumnName)
          Next

        Catch ex As Exception
          Me.Cursor = Cursors.Default
          MsgBox("Error reading the data columns. " & ex.Message, , My.Application.Info.ProductName)
          Exit Sub
        End Try

      End With

      ' Highlighting the first column lets page 3 pass IsValid's selection test.
      If ListBoxDataColumns.Items.Count > 0 Then ListBoxDataColumns.SelectedIndex = 0

      'Set the mouse pointer back to default
      Me.Cursor = Cursors.Default

      ' Set only when the query ran; a failure was shown above.
      ListBoxDataColumns.Tag = Me.Database & " " & strSQL

    End If

  End Sub

  ''' <summary>
  ''' Copies the checked columns into the order list, in the column list's sorted order, whenever
  ''' the two Tags differ; any reordering made earlier is discarded. ItemCheck blanks the order Tag,
  ''' so every check change leads to a rebuild.
  ''' </summary>
  Private Sub PopulateSortedDataColumns()
    If ListBoxSortedDataColumns.Tag <> ListBoxDataColumns.Tag Then
      With ListBoxSortedDataColumns
        .Items.Clear()
        For i As Integer = 0 To ListBoxDataColumns.Items.Count - 1
          If ListBoxDataColumns.GetItemChecked(i) Then .Items.Add(ListBoxDataColumns.Items(i).ToString)
        Next
        ' Selecting the first entry lets SetControls enable Down immediately when there are two or
        ' more items.
        If .Items.Count > 0 Then .SelectedIndex = 0
      End With

      'Call setcontrols to set the buttons
      SetControls()

      ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag

    End If
  End Sub

  ''' <summary>
  ''' ItemCheck fires before the new state is applied, so CheckedItems still holds the old count
  ''' here; BeginInvoke defers SetControls until after the change. The IsHandleCreated test skips
  ''' this for checks set before the form has a window, such as those from the DataColumns setter.
  ''' </summary>
  Private Sub ListBoxDataColumns_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListBoxDataColumns.ItemCheck
    ' Clearing the Tag marks the order list for a rebuild on the next visit to page 5. Next
    ' follows the check once it is made.
    ListBoxSortedDataColumns.Tag = ""
    If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf SetControls))
  End Sub

  ''' <summary>
  ''' Rechecks page 3 and the buttons whenever the highlighted column changes.
  ''' </summary>
  Private Sub ListBoxDataColumns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxDataColumns.SelectedIndexChanged
    IsValid()
    SetControls()
  End Sub

#Region "ListboxSorting"

  Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
    MoveDown()
  End Sub

  Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
    MoveUp()
  End Sub

  ''' <summary>
  ''' Does nothing when the top item or no item is selected; SetControls runs either way.
  ''' </summary>
  Private Sub MoveUp()
    Dim insel As Integer
    With ListBoxSortedDataColumns
      If .SelectedIndex > 0 Then
        insel = .SelectedIndex - 1
        ' The insert pushes the selected original one place down, to insel + 2, where RemoveAt
        ' drops it. Example: [A,B,C] with B at 1 gives [B,A,B,C], then [B,A,C] with 0 selected.
        .Items.Insert(insel, .SelectedItem)
        .Items.RemoveAt(insel + 2)
        .SelectedIndex = insel
      End If
      SetControls() 'Enable/disable buttons
    End With
  End Sub

  Private Sub MoveDown()
    Dim insel As Integer
    With ListBoxSortedDataColumns
      If .SelectedIndex < (.Items.Count - 1) Then
        ' Inserting at SelectedIndex + 2 puts a copy after the next item, and removing the
        ' original shifts that copy to SelectedIndex + 1. Example: [A,B,C] with A at 0 gives
        ' [A,B,A,C], then [B,A,C] with 1 selected.
        insel = .SelectedIndex + 2
        .Items.Insert(insel, .SelectedItem)
        .Items.RemoveAt(.SelectedIndex)
        .SelectedIndex = insel - 1
      End If
      SetControls() 'Enable/disable buttons
    End With
  End Sub

  ''' <summary>
  ''' Runs from many handlers and derives every state from the current control values, keeping no
  ''' state of its own. Next is set here only on page 3; on other pages ActivePage and Valid set it.
  ''' </summary>
  Private Sub SetControls()

    If _ActivePage = 3 Then
      ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 0
    End If


    TextBoxCustomFilter.Enabled = CheckBoxCustomFilter.Checked
    ' The filter test button needs both the box checked and some filter text.
    ButtonCustomFilter.Enabled = CheckBoxCustomFilter.Checked And (TextBoxCustomFilter.Text.Length > 0)

    With ListBoxSortedDataColumns
      btnUp.Enabled = (.Items.Count > 1) And (.SelectedIndex > 0)
      ' Down also needs a real selection, because -1 is below Count - 1 and would otherwise pass.
      btnDown.Enabled = (.Items.Count > 1) And (.SelectedIndex <> -1) And (.SelectedIndex < .Items.Count - 1)
    End With

  End Sub

  Private Sub ListBoxSortedDataColumns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxSortedDataColumns.SelectedIndexChanged
    SetControls()
  End Sub

#End Region

#Region "Custom filter"
  ''' <summary>
  ''' Both filter controls call SetControls, so the filter box and its test button follow the
  ''' checkbox and the text.
  ''' </summary>
  Private Sub CheckBoxCustomFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxCustomFilter.CheckedChanged
    SetControls()
  End Sub

  Private Sub TextBoxCustomFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxCustomFilter.TextChanged
    SetControls()
  End Sub

  ''' <summary>
  ''' Loads the chosen data and runs DataTable.Select with the filter text, so a syntax error or an
  ''' unknown column in the filter raises an exception and is shown as a failure. The selected rows
  ''' themselves are discarded.
  ''' </summary>
  Private Sub ButtonCustomFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCustomFilter.Click
    Try

      Dim cn As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
      cn.Type = TPConnection.enumConnectionTypes.DatabaseTable
      With cn.Database
        .Type = TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
        .Access.File = Me.Database
        .Access.Username = Username
        .Access.Password = Password
        .Access.WorkgroupFile = WorkgroupFile
      End With

      Dim co As New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, cn)

      co.Type = TPConnectionObject.enumConnectionTypes.Database
      With co.Database
        .Type = TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftAccess
        If RadioButtonDataObjects.Checked Then
          .SQL = ListBoxDataObjects.SelectedItem
          .TableDirect = True
        ElseIf RadioButtonCustomSQL.Checked Then
          .SQL = TextBoxCustomSQL.Text
          .TableDirect = False
        End If

        .ConnectionString = cn.Database.Access.ConnectionString
      End With

      co.OpenData()
      co.DataTable.Select(TextBoxCustomFilter.Text)

      MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
    Catch ex As Exception
      MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
    End Try
  End Sub
#End Region

  ''' <summary>
  ''' Each keystroke in the SQL text revalidates page 2, so Next and the second Test button follow
  ''' whether the text is empty.
  ''' </summary>
  Private Sub TextBoxCustomSQL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxCustomSQL.TextChanged
    IsValid()
    SetControls()
  End Sub


#End Region

  Private Sub frm5_Enter(sender As Object, e As EventArgs) Handles frm5.Enter

  End Sub
End Class
