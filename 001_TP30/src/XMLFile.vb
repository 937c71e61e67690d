''' <summary>
''' A multi-page wizard dialog collects the settings for reading an XML data source: a local path or
''' http/https address, one table from it, the data columns to use and their order, an optional row
''' filter and a refresh rate. The ActivePage property drives navigation by showing one frame at a
''' time and setting Previous and Next, and both buttons skip page 2. Each list is filled lazily and
''' cached through its Tag: the tables list is keyed by the file text, the columns list by file plus
''' table, and the ordered list by the columns list's key, so a list is rebuilt only when its source
''' changes. ButtonClose returns OK only when AllValid passes, after which the results are read back
''' through the public properties.
''' </summary>
Public Class XMLFile

    ''' <summary>
    ''' Holds the page number; 1, 3, 4 and 5 each have a frame, and 2 is only passed through by the
    ''' navigation buttons.
    ''' </summary>
    Private _ActivePage As Double
    Private _loaded As Boolean
    Private _valid As Boolean
    Private _separator As String = vbTab

    Private Sub XMLFile_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Shows the first frame and enables Next only if Valid is already true.
        ActivePage = 1
        With Me.OpenFileDialog1
            .Title = "Select an XML file or URL"
            .Multiselect = False
            .Filter = "XML files|*.xml|All Files|*.*"
        End With
    End Sub

    ''' <summary>
    ''' Storing a value with no matching case, such as 2, keeps the number but leaves the frames and
    ''' buttons as they were.
    ''' </summary>
    Private Property ActivePage As Double
        Get
            Return _ActivePage
        End Get
        Set(ByVal value As Double)
            _ActivePage = value
            Select Case _ActivePage

                Case 1
                    Me.frm1.Visible = True
                    Me.frm3.Visible = False
                    Me.frm4.Visible = False
                    Me.frm5.Visible = False
                    Me.ButtonPrevious.Enabled = False
                    ' On page 1, Next follows the file-and-table check held in Valid.
                    Me.ButtonNext.Enabled = Valid
                Case 3
                    ' The columns are filled before the frame appears, so the check count used for
                    ' Next reflects the current file and table.
                    PopulateDataColumns()
                    Me.frm1.Visible = False
                    Me.frm3.Visible = True
                    Me.frm4.Visible = False
                    Me.frm5.Visible = False
                    Me.ButtonPrevious.Enabled = True
                    Me.ButtonNext.Enabled = Me.ListBoxDataColumns.CheckedItems.Count > 0
                Case 4
                    ' Page 4 fills the columns too, so it still has a list when reached after the
                    ' table changed.
                    PopulateDataColumns()
                    Me.frm1.Visible = False
                    Me.frm3.Visible = False
                    Me.frm4.Visible = True
                    Me.frm5.Visible = False
                    Me.ButtonPrevious.Enabled = True
                    Me.ButtonNext.Enabled = Me.ListBoxDataColumns.CheckedItems.Count > 1 'More than 1 column is needed to sort

                Case 5
                    ' The ordered list is rebuilt from the checks only when its tag no longer
                    ' matches the columns list.
                    PopulateSortedDataColumns()
                    Me.frm1.Visible = False
                    Me.frm3.Visible = False
                    Me.frm4.Visible = False
                    Me.frm5.Visible = True
                    Me.ButtonPrevious.Enabled = True
                    Me.ButtonNext.Enabled = False

            End Select

        End Set
    End Property

#Region " Public methods & Properties "

    ''' <summary>
    ''' Setting DataColumns checks items, which fires ItemCheck and clears the ordered list's tag.
    ''' Copying the tag here afterwards makes PopulateSortedDataColumns treat the assigned order as
    ''' current, so it survives a visit to page 5 until a check or the columns key changes.
    ''' </summary>
    Public Sub Bind()
        Me.ActivePage = 1
        Me.IsValid()
        Me.ListBoxSortedDataColumns.Tag = Me.ListBoxDataColumns.Tag
    End Sub

#Region "Buttons"
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Setting DialogResult on a modal form closes it with that result.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub ButtonClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonClose.Click
        If AllValid() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            ' None keeps the dialog open so the user can correct the input.
            Me.DialogResult = Windows.Forms.DialogResult.None
            MsgBox("The information is not complete. Please verify and correct.",, My.Application.Info.ProductName)
        End If
    End Sub

    Private Sub ButtonPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPrevious.Click
        ' Example: from page 3, subtracting gives 2, which shows nothing, so a second step lands
        ' on page 1.
        Me.ActivePage = Me.ActivePage - 1
        If Me.ActivePage = 2 Then
            Me.ActivePage = Me.ActivePage - 1
        End If
        Me.IsValid()
    End Sub

    Private Sub ButtonNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonNext.Click
        ' Example: from page 1, adding gives 2, and a second step lands on page 3.
        Me.ActivePage = Me.ActivePage + 1
        If Me.ActivePage = 2 Then
            Me.ActivePage = Me.ActivePage + 1
        End If
        ' Re-runs the file-and-table check so Next on page 1 matches the current state.
        Me.IsValid()
    End Sub
#End Region
#Region "Wizard"

    ''' <summary>
    ''' Each assignment re-runs IsValid, which refreshes Next on page 1.
    ''' </summary>
    Property Loaded As Boolean
        Get
            Return _loaded
        End Get
        Set(ByVal value As Boolean)
            _loaded = value
            IsValid()
        End Set
    End Property
    ''' <summary>
    ''' Only on page 1 does Valid drive Next; the other pages set Next from the column checks
    ''' instead.
    ''' </summary>
    Property Valid As Boolean
        Get
            Return _valid
        End Get
        Set(ByVal value As Boolean)
            _valid = value
            Select Case Me.ActivePage
                Case 1

                    Me.ButtonNext.Enabled = value
                Case Else

            End Select

        End Set
    End Property

    ''' <summary>
    ''' Valid here means only that some file text is present and a table is selected; whether the
    ''' file exists is checked later by AllValid.
    ''' </summary>
    Private Sub IsValid()

        Dim v As Boolean = True

        If File.Length = 0 Then
            v = False
        End If
        If Me.ListBoxTables.SelectedIndex = -1 Then
            v = False
        End If

        Me.Valid = v
    End Sub

    ''' <summary>
    ''' The final check before closing: the file text must be non-empty, a local path must exist
    ''' while an http/https address is accepted without fetching it, a table must be selected and at
    ''' least one column checked. Refresh rate and filter are not checked.
    ''' </summary>
    Function AllValid() As Boolean

        AllValid = True
        If Me.TextBoxFile.Text.Length = 0 Then
            AllValid = False
        ElseIf Not InternetFile(Me.TextBoxFile.Text) And Not System.IO.File.Exists(Me.TextBoxFile.Text) Then
            AllValid = False
        ElseIf Me.ListBoxTables.SelectedIndex = -1 Then
            AllValid = False
        ElseIf Me.ListBoxDataColumns.CheckedItems.Count = 0 Then
            AllValid = False
        End If


    End Function
#End Region
#Region " Cell Data "

    Private Function InternetFile(ByVal s As String) As Boolean
        If s.ToLower.StartsWith("http://") Then
            Return True
        ElseIf s.ToLower.StartsWith("https://") Then
            Return True
        Else
            Return False
        End If
    End Function
    Overrides Function ToString() As String
        Return Me.File
    End Function

    Overloads Property File() As String
        Get
            Return Me.TextBoxFile.Text
        End Get
        Set(ByVal Value As String)
            ' PopulateTables skips reading when the text equals the tables list's tag, so
            ' assigning the same file again keeps the list and its selection.
            Me.TextBoxFile.Text = Value
            PopulateTables()
        End Set
    End Property
    ''' <summary>
    ''' The setter selects the first item whose text equals the value; with no match the selection
    ''' is unchanged, so File must be assigned first to fill the list.
    ''' </summary>
    Overloads Property DataTable() As String
        Get
            Return Me.ListBoxTables.SelectedItem.ToString
        End Get
        Set(ByVal Value As String)
            Dim i As Integer
            For i = 0 To Me.ListBoxTables.Items.Count - 1
                If Me.ListBoxTables.Items(i).ToString = Value Then
                    Me.ListBoxTables.SelectedIndex = i
                    Exit For
                End If
            Next i
        End Set
    End Property
    'Polling refresh rate
    Public Overloads Property RefreshRate() As Double
        Get
            Return Me.NumericUpDownRefreshRate.Value
        End Get
        Set(ByVal Value As Double)
            ' NumericUpDown.Value is a Decimal; a value outside the control's Minimum to Maximum
            ' range raises ArgumentOutOfRangeException.
            Me.NumericUpDownRefreshRate.Value = Value
        End Set
    End Property
    Overloads Property DataColumns() As List(Of String)
        Get
            Dim list As New List(Of String)
            ' With exactly one check the order does not matter, so the name comes straight from
            ' the checked list; with none or several, the order comes from page 5's list.
            If Me.ListBoxDataColumns.CheckedIndices.Count = 1 Then
                With Me.ListBoxDataColumns
                    For c As Integer = 0 To .Items.Count - 1
                        If .GetItemChecked(c) Then
                            list.Add(.Items(c).ToString)
                        End If
                    Next
                End With
            Else
                ' An order page never visited is built from the checks first.
                Me.PopulateSortedDataColumns()
                With Me.ListBoxSortedDataColumns
                    For c As Integer = 0 To .Items.Count - 1
                        list.Add(.Items(c).ToString)
                    Next
                End With
            End If

            Return list
        End Get

        Set(ByVal Value As List(Of String))
            ' Names present in the column list are checked; others are not, yet still go into the
            ' ordered list. Existing checks are never cleared, and each SetItemChecked fires
            ' ItemCheck.
            For c As Integer = 0 To Me.ListBoxDataColumns.Items.Count - 1
                If Value.Contains(Me.ListBoxDataColumns.Items(c).ToString) Then
                    Me.ListBoxDataColumns.SetItemChecked(c, True)
                End If
            Next c

            For Each s As String In Value
                ' Names are appended after any entries already in the ordered list.
                Me.ListBoxSortedDataColumns.Items.Add(s)
            Next s

        End Set
    End Property


    Overloads Property CustomFilter() As String
        Get
            ' An empty string means no filter.
            If Me.CheckBoxCustomFilter.Checked Then
                Return TextBoxCustomFilter.Text
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ' An empty value unchecks the box but leaves any earlier filter text in place.
            Me.CheckBoxCustomFilter.Checked = Value.Length > 0
            If Value.Length > 0 Then
                TextBoxCustomFilter.Text = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads the whole document into a DataSet only to learn its table names.
    ''' </summary>
    Sub PopulateTables()
        Try
            ' The tables are read again only for another file, whose list replaces the old one.
            If Me.ListBoxTables.Tag = Me.TextBoxFile.Text Then Exit Sub
            ' The list is cleared before reading, so a failed read leaves it empty while the tag
            ' still names the earlier file, and the next call tries again.
            Me.ListBoxTables.Items.Clear()
            Dim ds As New DataSet

            Dim settings As New System.Xml.XmlReaderSettings()
            ' Ignore skips a DOCTYPE instead of throwing, which the default Prohibit setting would
            ' do.
            settings.DtdProcessing = System.Xml.DtdProcessing.Ignore
            ' XmlReader.Create takes a URI string, so local paths and http/https addresses are
            ' both read here.
            Using reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(Me.TextBoxFile.Text, settings)
                ds.ReadXml(reader)
            End Using
            For Each dt As DataTable In ds.Tables
                ' Contains keeps a table name from appearing twice.
                If Not Me.ListBoxTables.Items.Contains(dt.TableName) Then
                    Me.ListBoxTables.Items.Add(dt.TableName)
                End If
            Next
            ' The tag is set only after a successful read.
            Me.ListBoxTables.Tag = Me.TextBoxFile.Text
        Catch ex As Exception
            MsgBox("Error reading datatables from url " & Me.TextBoxFile.Text & ". " & ex.Message,, My.Application.Info.ProductName)
        End Try
    End Sub


#End Region

    Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click
        ' The dialog opens at the current text; on OK the new path is loaded and checked at once
        ' rather than waiting for Leave.
        Me.OpenFileDialog1.FileName = TextBoxFile.Text
        If Me.OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.TextBoxFile.Text = Me.OpenFileDialog1.FileName
            Me.PopulateTables()
            Me.IsValid()
        End If
    End Sub
    ''' <summary>
    ''' A typed file or address is read once the user leaves the box, not on each keystroke.
    ''' </summary>
    Private Sub TextBoxFile_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFile.Leave
        PopulateTables()
    End Sub

    Private Sub TextBoxFile_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFile.Validated
        ' Validated follows Leave, so IsValid sees the table list that Leave just refreshed.
        IsValid()
    End Sub

    Private Sub NumericUpDownRefreshRate_Validated(sender As Object, e As EventArgs) Handles NumericUpDownRefreshRate.Validated
        IsValid()
    End Sub

    Private Sub ListBoxTables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxTables.SelectedIndexChanged
        IsValid()
    End Sub
#End Region

#Region " Data Columns "

    ''' <summary>
    ''' Opens the chosen table through the library's connection objects and lists its column names.
    ''' Sorted makes the list alphabetical, which is also the starting order of page 5's list.
    ''' </summary>
    Sub PopulateDataColumns()

        ' The cache key joins file and table with a space, so switching either one forces a
        ' reload.
        If Me.ListBoxDataColumns.Tag <> Me.File & " " & Me.DataTable Then
            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            Me.ListBoxDataColumns.Items.Clear()
            Me.ListBoxDataColumns.Sorted = True

            Dim c As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            Dim co As New ValneRio.TickerPoint.Library.TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, c)
            c.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.XML
            c.XML.Filename = Me.File

            With co
                .Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.XML
                .XML.Filename = Me.File
                .XML.DataTable = Me.DataTable
                ' A failed open is shown and leaves the list empty and the key unset, so the
                ' next visit tries again.
                Try
                    .XML.OpenData()
                    For Each dc As DataColumn In .DataTable.Columns
                        ListBoxDataColumns.Items.Add(dc.ColumnName)
                    Next dc
                Catch ex As Exception
                    Me.Cursor = Windows.Forms.Cursors.Default
                    MsgBox("Error reading the data columns. " & ex.Message, , My.Application.Info.ProductName)
                    Exit Sub
                End Try
                If ListBoxDataColumns.Items.Count > 0 Then
                    ' Selecting the first column gives the list a current item.
                    ListBoxDataColumns.SelectedIndex = 0
                End If
            End With


            Me.Cursor = Windows.Forms.Cursors.Default
            ' The key is stored only after a successful read.
            Me.ListBoxDataColumns.Tag = Me.File & " " & Me.DataTable
        End If
    End Sub

    ''' <summary>
    ''' Rebuilding copies the checked names in the column list's alphabetical order and replaces any
    ''' manual ordering made with the up and down buttons.
    ''' </summary>
    Private Sub PopulateSortedDataColumns()
        If Me.ListBoxSortedDataColumns.Tag <> Me.ListBoxDataColumns.Tag Then
            With Me.ListBoxSortedDataColumns
                .Items.Clear()
                For i As Integer = 0 To Me.ListBoxDataColumns.Items.Count - 1
                    If Me.ListBoxDataColumns.GetItemChecked(i) Then
                        .Items.Add(Me.ListBoxDataColumns.Items(i).ToString)
                    End If
                Next i
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With
            SetControls()
            Me.ListBoxSortedDataColumns.Tag = Me.ListBoxDataColumns.Tag
        End If
    End Sub

    Private Sub ListBoxDataColumns_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles ListBoxDataColumns.ItemCheck
        ' Clearing the tag forces page 5 to rebuild from the new checks. ItemCheck comes before
        ' the check changes, so SetControls runs after it.
        Me.ListBoxSortedDataColumns.Tag = ""
        ' BeginInvoke needs a window handle; without this check, a check set before the form is
        ' shown, as the DataColumns setter does, would throw.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf SetControls))
    End Sub

    Private Sub ListBoxDataColumns_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxDataColumns.SelectedIndexChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        MoveDown()
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        MoveUp()
    End Sub

    Private Sub MoveUp()
        With Me.ListBoxSortedDataColumns
            If .SelectedIndex > 0 Then
                Dim i As Integer = .SelectedIndex - 1
                ' Example: [A,B,C] with C selected. Inserting a copy at 1 gives [A,C,B,C], and the
                ' original moves to index 3. It is removed and the copy at 1 is selected.
                .Items.Insert(i, .SelectedItem)
                .Items.RemoveAt(i + 2)
                .SelectedIndex = i
            End If
            SetControls()
        End With
    End Sub

    Private Sub MoveDown()
        With Me.ListBoxSortedDataColumns
            If .SelectedIndex < .Items.Count - 1 Then
                ' Example: [A,B,C] with A selected gives i = 2. Inserting a copy at 2 gives
                ' [A,B,A,C], the original at 0 is removed to leave [B,A,C], and the copy, now at
                ' 1, is selected.
                Dim i As Integer = .SelectedIndex + 2
                .Items.Insert(i, .SelectedItem)
                .Items.RemoveAt(.SelectedIndex)
                .SelectedIndex = i - 1
            End If
            SetControls()
        End With
    End Sub


    ''' <summary>
    ''' Recomputes enable states from the current controls, and is called after each change that
    ''' affects them.
    ''' </summary>
    Private Sub SetControls()
        'The next button on the data columns page
        If Me._ActivePage = 3 Then
            ' On other pages Next stays as ActivePage set it.
            Me.ButtonNext.Enabled = Me.ListBoxDataColumns.CheckedItems.Count > 0
        End If

        'Customfilters
        Me.TextBoxCustomFilter.Enabled = Me.CheckBoxCustomFilter.Checked
        ' Testing needs filter text to try, so an empty filter disables the test button.
        Me.ButtonCustomFilter.Enabled = Me.CheckBoxCustomFilter.Checked And Me.TextBoxCustomFilter.Text.Length > 0

        With Me.ListBoxSortedDataColumns
            ' Example: in [A,B,C] with B selected both buttons are enabled; with A only Down, with
            ' C only Up, and with a single item neither.
            Me.btnUp.Enabled = .Items.Count > 1 And .SelectedIndex > 0
            Me.btnDown.Enabled = .Items.Count > 1 And Not .SelectedIndex = -1 And .SelectedIndex < .Items.Count - 1
        End With
    End Sub

    Private Sub ListBoxSortedDataColumns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxSortedDataColumns.SelectedIndexChanged
        SetControls()
    End Sub

    Private Sub CheckBoxCustomFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxCustomFilter.CheckedChanged
        SetControls()
    End Sub

    Private Sub TextBoxCustomFilter_TextChanged(sender As Object, e As EventArgs) Handles TextBoxCustomFilter.TextChanged
        SetControls()
    End Sub
#End Region

    Private Sub ButtonCustomFilter_Click(sender As Object, e As EventArgs) Handles ButtonCustomFilter.Click
        Try
            'To test the filter, we will connect all the way to the source and try to execute the filter in a dataset
            'If that works without an exception, the filter should be fine
            Dim c As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            c.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.XML
            c.XML.Filename = Me.File

            Dim co As New ValneRio.TickerPoint.Library.TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, c)
            With co
                .Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.XML
                .XML.Filename = Me.File
                ' The table is taken directly from the list's selection.
                .XML.DataTable = Me.ListBoxTables.SelectedItem
                .OpenData()
                ' The selected rows are discarded; only whether Select throws matters. A syntax
                ' error or a column name not in the table makes it throw, and the message is shown
                ' below.
                .DataTable.Select(Me.TextBoxCustomFilter.Text)
            End With
            MsgBox("Successfully tested.", , My.Application.Info.ProductName)
        Catch ex As Exception
            MsgBox("Test failed. " & ex.Message,, My.Application.Info.ProductName)
        End Try

    End Sub

End Class
