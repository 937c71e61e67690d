' Runs a wizard dialog that picks an RSS file or URL, lists the feed's data columns to check,
' orders the checked ones and sets an optional row filter and refresh rate. Next and Previous step
' the ActivePage property through pages 1, 3, 4 and 5, and its setter shows the matching panel and
' enables the buttons. The column list is read once per file and cached through the checklist's
' Tag; the ordered list is rebuilt from the checks only when its own Tag no longer matches.
' IsValid gates leaving page 1, while AllValid is checked before the dialog may close with OK. The
' caller loads settings through the public properties, calls Bind, and reads the same properties
' back afterwards.
Imports System.Windows.Forms
Imports ValneRio.TickerPoint.Library

Public Class RSSFile

    ''' <summary>
    ''' Current wizard page number; the setter below acts on 1, 3, 4 and 5, and the navigation
    ''' handlers step over 2.
    ''' </summary>
    Private _ActivePage As Double
    Private Sub RSSFile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Going through the property rather than the field shows page 1's panel and disables
        ' Previous from the start.
        ActivePage = 1
        With OpenFileDialog1
            .Title = "Select an RSS file or URL"
            .Multiselect = False
            .Filter = "RSS files|*.rss|All Files|*.*"
        End With

    End Sub
    ''' <summary>
    ''' Each assignment redraws the wizard: it shows only that page's panel and sets Previous and
    ''' Next for it. A value with no Case, such as 2, is stored and logged but changes nothing on
    ''' screen. Pages 3 and 4 call PopulateDataColumns, which reads the feed again only when the
    ''' file has changed.
    ''' </summary>
    Private Property ActivePage() As Double
        Get
            Return _ActivePage
        End Get
        Set(ByVal Value As Double)

            PPLIB.Logging.LogMessageToFile("ActivePage " & Value)
            _ActivePage = Value
            Select Case _ActivePage
                Case 1
                    frm1.Visible = True
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = False
                    ButtonPrevious.Enabled = False
                    ButtonNext.Enabled = Me.Valid
                Case 3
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
                    ' Page 4 allows Next only with two or more columns checked, so the ordering
                    ' page is reached only when there is an order to set.
                    ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 1
                Case 5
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
    ''' Copying the checklist's Tag makes the two Tags equal, so PopulateSortedDataColumns keeps the
    ''' current ordered list until the checklist's Tag changes or a check change blanks the ordered
    ''' list's Tag.
    ''' </summary>
    Public Sub Bind()

        Me.ActivePage = 1
        IsValid()
        ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag

    End Sub
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub
    Private Sub ButtonClose_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ButtonClose.Click

        If AllValid() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' None keeps the modal dialog open so the user can correct the entries.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            MsgBox("The information is not complete. Please verify and correct.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End If

    End Sub
    Private Sub ButtonPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonPrevious.Click

        ' Each step goes through the setter, so from page 3 the value briefly becomes 2 (no panel
        ' change) and then 1.
        ActivePage -= 1
        If ActivePage = 2 Then ActivePage -= 1
        IsValid()

    End Sub
    Private Sub ButtonNext_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ButtonNext.Click

        ' From page 1 this passes through 2 and lands on 3, so page 2 is never shown.
        ActivePage += 1
        If ActivePage = 2 Then ActivePage += 1
        IsValid()

    End Sub
    Dim _loaded As Boolean
    Public Property Loaded() As Boolean
        Get
            Return _loaded
        End Get
        Set(ByVal Value As Boolean)
            _loaded = Value
            IsValid()
        End Set
    End Property
    Dim _valid As Boolean
    ''' <summary>
    ''' Only page 1 ties Next to this flag; pages 3 and 4 base Next on the checked column count.
    ''' </summary>
    Public Property Valid() As Boolean
        Get
            Return _valid
        End Get
        Set(ByVal Value As Boolean)
            _valid = Value
            Select Case ActivePage
                Case 1
                    Me.ButtonNext.Enabled = Value
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The only test here is that the file box is not empty; whether the path exists is left to
    ''' AllValid.
    ''' </summary>
    Private Sub IsValid()

        Dim onOff As Boolean = True
        If File.Length = 0 Then
            onOff = False
        End If
        Valid = onOff

    End Sub
    ''' <summary>
    ''' Stricter than IsValid: the entry must be an http or https address, or a local path that
    ''' exists, and at least one column must be checked. For example a missing local file such as
    ''' "C:\none.rss" fails the second test.
    ''' </summary>
    Public Function AllValid() As Boolean

        AllValid = True
        ' At least one column must be checked.
        If TextBoxFile.Text.Length = 0 Then
            AllValid = False
        ElseIf Not InternetFile(TextBoxFile.Text) And Not System.IO.File.Exists(TextBoxFile.Text) Then
            AllValid = False
        ElseIf ListBoxDataColumns.CheckedItems.Count = 0 Then
            AllValid = False
        End If

    End Function
    Private Function InternetFile(ByVal s As String) As Boolean

        If s.ToLower.StartsWith("http://") Then
            InternetFile = True
        ElseIf s.ToLower.StartsWith("https://") Then
            InternetFile = True
        Else
            InternetFile = False
        End If

    End Function
    Public Overrides Function ToString() As String
        Return File
    End Function
    ''' <summary>
    ''' Backed directly by the text box, so setting it raises TextChanged and revalidates page 1.
    ''' </summary>
    Public Property File() As String
        Get
            Return TextBoxFile.Text
        End Get
        Set(ByVal Value As String)
            TextBoxFile.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' The feed's table name is fixed at "items"; this value is also half of the checklist's Tag
    ''' cache key.
    ''' </summary>
    Public Property DataTable() As String
        Get
            Return "items"
        End Get
        Set(ByVal Value As String)

        End Set
    End Property
    Public Property RefreshRate() As Double
        Get
            ' The control holds a Decimal, which is widened to Double here; setting a value
            ' outside the control's Minimum and Maximum throws.
            RefreshRate = NumericUpDownRefreshRate.Value
        End Get
        Set(ByVal Value As Double)
            NumericUpDownRefreshRate.Value = Value
        End Set
    End Property
    Public Property DataColumns() As List(Of String)
        Get
            DataColumns = New List(Of String)
            ' With exactly one column checked there is nothing to order, so it is read straight
            ' from the checklist. Otherwise the order comes from the ordered list, which is built
            ' first if needed.
            If ListBoxDataColumns.CheckedIndices.Count = 1 Then
                With ListBoxDataColumns
                    For i As Integer = 0 To .Items.Count - 1
                        If .GetItemChecked(i) Then
                            DataColumns.Add(.Items(i).ToString)
                        End If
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
        End Get
        Set(ByVal Value As List(Of String))
            ' Names are matched as exact strings; each SetItemChecked raises ItemCheck, which
            ' blanks the ordered list's Tag.
            For i As Integer = 0 To ListBoxDataColumns.Items.Count - 1
                If Value.Contains(ListBoxDataColumns.Items(i).ToString) Then
                    ListBoxDataColumns.SetItemChecked(i, True)
                End If
            Next i
            ' The given order is appended to the ordered list without clearing it, including names
            ' the checklist does not contain.
            For Each column As String In Value
                ListBoxSortedDataColumns.Items.Add(column)
            Next
        End Set
    End Property
    Public Property CustomFilter() As String
        Get
            ' The filter text counts only while the checkbox is ticked, so unticking it disables
            ' the filter but keeps the typed text.
            If CheckBoxCustomFilter.Checked Then
                CustomFilter = TextBoxCustomFilter.Text
            Else
                CustomFilter = ""
            End If
        End Get
        Set(ByVal Value As String)
            ' An empty value only unticks the box and leaves any earlier text in place.
            CheckBoxCustomFilter.Checked = Value.Length > 0
            If Value.Length > 0 Then TextBoxCustomFilter.Text = Value
        End Set
    End Property
    Private Sub ButtonBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowse.Click

        OpenFileDialog1.FileName = TextBoxFile.Text
        If OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            TextBoxFile.Text = OpenFileDialog1.FileName
            IsValid()
        End If

    End Sub
    Private Sub TextBoxFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFile.TextChanged

        IsValid()

    End Sub
    Private Sub TextBoxFile_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxFile.Validated

        IsValid()

    End Sub
    Private Sub NumericUpDownRefreshRate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownRefreshRate.Validated

        IsValid()

    End Sub
    Private Sub ListBoxTables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        IsValid()

    End Sub
    Public Sub PopulateDataColumns()

        PPLIB.Logging.LogMessageToFile("PopulateDataColumns")
        PPLIB.Logging.LogMessageToFile("PopulateDataColumns " & ListBoxDataColumns.Tag)
        PPLIB.Logging.LogMessageToFile("PopulateDataColumns" & File)
        PPLIB.Logging.LogMessageToFile("PopulateDataColumns" & DataTable)

        ' The cache key is the file plus the table name, for example "feed.rss items"; while it
        ' matches, the feed is not reread and the user's checks survive paging back and forth.
        If ListBoxDataColumns.Tag <> File & " " & DataTable Then

            PPLIB.Logging.LogMessageToFile("PopulateDataColumns 1 ")

            Me.Cursor = Cursors.WaitCursor
            ListBoxDataColumns.Items.Clear()
            ' Sorted makes the columns appear alphabetically, and that is also the order the
            ' ordered list starts in.
            ListBoxDataColumns.Sorted = True

            ' Both connection objects are built from the host's active presentation path, so a
            ' presentation must be open when page 3 is reached.
            Dim tpc As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            PPLIB.Logging.LogMessageToFile("PopulateDataColumns 2 ")

            Dim tpco As New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, tpc)
            tpc.Type = TPConnection.enumConnectionTypes.RSSFeed
            PPLIB.Logging.LogMessageToFile("PopulateDataColumns 2 " & File)
            tpc.RSS.Filename = File
            With tpco
                .Type = TPConnectionObject.enumConnectionTypes.RSSFeed
                .RSS.Filename = File
                .RSS.DataTable = DataTable

                PPLIB.Logging.LogMessageToFile("PopulateDataColumns 3 ")
                ' A feed that fails to open is logged and shown. The list stays empty and the Tag
                ' unset, so the next visit reads the feed again.
                Try
                    .RSS.OpenData()
                    PPLIB.Logging.LogMessageToFile("PopulateDataColumns 4 " & .DataTable.Columns.Count & " columns")
                    For Each dc As DataColumn In .DataTable.Columns
                        PPLIB.Logging.LogMessageToFile("PopulateDataColumns 5 " & dc.ColumnName)
                        ListBoxDataColumns.Items.Add(dc.ColumnName)
                    Next
                Catch ex As Exception
                    PPLIB.Logging.LogMessageToFile("Problem while opening feed " & ex.Message)
                    Me.Cursor = Cursors.Default
                    MsgBox("Error reading the data columns. " & ex.Message, , My.Application.Info.ProductName)
                    Exit Sub
                End Try
                PPLIB.Logging.LogMessageToFile("PopulateDataColumns 6 ")
                If ListBoxDataColumns.Items.Count > 0 Then
                    PPLIB.Logging.LogMessageToFile("PopulateDataColumns 7 ")
                    ' Selecting the first column raises SelectedIndexChanged, which revalidates
                    ' and refreshes the buttons.
                    ListBoxDataColumns.SelectedIndex = 0
                End If
            End With
            Me.Cursor = Cursors.Default
            ' The Tag is stored only after the feed opened.
            ListBoxDataColumns.Tag = File & " " & DataTable
            PPLIB.Logging.LogMessageToFile("PopulateDataColumns 8 ")
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the ordered list from the checked columns in checklist order whenever its Tag
    ''' differs from the checklist's, then adopts that Tag so a reordering persists until the checks
    ''' or the file change.
    ''' </summary>
    Private Sub PopulateSortedDataColumns()

        If ListBoxSortedDataColumns.Tag <> ListBoxDataColumns.Tag Then
            With ListBoxSortedDataColumns
                .Items.Clear()
                For i As Integer = 0 To ListBoxDataColumns.Items.Count - 1
                    If ListBoxDataColumns.GetItemChecked(i) Then
                        .Items.Add(ListBoxDataColumns.Items(i).ToString)
                    End If
                Next i
                If .Items.Count > 0 Then .SelectedIndex = 0
            End With
            SetControls()
            ListBoxSortedDataColumns.Tag = ListBoxDataColumns.Tag
        End If

    End Sub
    ''' <summary>
    ''' ItemCheck is raised before the new check state is applied, so SetControls runs once the
    ''' check has changed. Blanking the Tag makes page 5 rebuild its list in checklist order,
    ''' dropping any reordering.
    ''' </summary>
    Private Sub ListBoxDataColumns_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListBoxDataColumns.ItemCheck

        ListBoxSortedDataColumns.Tag = ""
        ' BeginInvoke needs a window handle, so before the form is shown (for example while the
        ' DataColumns setter checks items) the deferred refresh is skipped.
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
    ''' Example with A, B, C, D and C selected at 2: C is inserted at 1, giving A, C, B, C, D, then
    ''' the old C now at 3 is removed, leaving A, C, B, D with the selection at 1.
    ''' </summary>
    Private Sub MoveUp()

        With ListBoxSortedDataColumns
            If .SelectedIndex > 0 Then
                Dim newIndex As Integer = .SelectedIndex - 1
                .Items.Insert(newIndex, .SelectedItem)
                .Items.RemoveAt(newIndex + 2)
                .SelectedIndex = newIndex
            End If
            SetControls()
        End With

    End Sub
    ''' <summary>
    ''' Example with A, B, C, D and B selected at 1: B is inserted at 3, giving A, B, C, B, D; the
    ''' selection still sits at 1 because the insert came after it, so that old B is removed,
    ''' leaving A, C, B, D with the selection at 2.
    ''' </summary>
    Private Sub MoveDown()

        With ListBoxSortedDataColumns
            If .SelectedIndex < .Items.Count - 1 Then
                Dim newIndex As Integer = .SelectedIndex + 2
                .Items.Insert(newIndex, .SelectedItem)
                .Items.RemoveAt(.SelectedIndex)
                .SelectedIndex = newIndex - 1
            End If
            SetControls()
        End With

    End Sub
    ''' <summary>
    ''' Central refresh of the enabled states; it is called after every change that can affect them.
    ''' The move buttons follow the ordered list: with three items and the last one selected, Up is
    ''' enabled and Down is not, and with nothing selected both are off.
    ''' </summary>
    Private Sub SetControls()
        If _ActivePage = 3 Then
            ButtonNext.Enabled = ListBoxDataColumns.CheckedItems.Count > 0
        End If
        TextBoxCustomFilter.Enabled = CheckBoxCustomFilter.Checked
        ' Testing the filter needs the box ticked and some text to test.
        ButtonCustomFilter.Enabled = CheckBoxCustomFilter.Checked And TextBoxCustomFilter.Text.Length > 0
        With ListBoxSortedDataColumns
            btnUp.Enabled = .Items.Count > 1 And .SelectedIndex > 0
            btnDown.Enabled = .Items.Count > 1 And (.SelectedIndex <> -1) And .SelectedIndex < .Items.Count - 1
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
    Private Sub ButtonCustomFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCustomFilter.Click

        Try
            ' A fresh connection to the same file and the fixed "items" table is opened, so the
            ' test does not depend on what the column pages have loaded.
            Dim tpc As New TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            tpc.Type = TPConnection.enumConnectionTypes.RSSFeed
            tpc.RSS.Filename = File
            Dim tpco As New TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, tpc)
            With tpco
                .Type = TPConnectionObject.enumConnectionTypes.RSSFeed
                .RSS.Filename = File
                .RSS.DataTable = "items"
                .OpenData()
                ' The rows found are discarded; DataTable.Select throws on a malformed filter
                ' expression, and that exception is the failure reported below.
                .DataTable.Select(TextBoxCustomFilter.Text)
            End With
            MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        Catch ex As Exception
            MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Try

    End Sub
    Private Sub NumericUpDownRefreshRate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownRefreshRate.ValueChanged

        Dim time As Double = NumericUpDownRefreshRate.Value

    End Sub
    Private _separator As String = vbTab
End Class
