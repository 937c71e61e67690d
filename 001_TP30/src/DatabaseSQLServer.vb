' Drives a five-page wizard that collects SQL Server connection settings, a table or custom query,
' the columns to use, their order and an optional row filter. Every page change goes through the
' ActivePage setter, which shows one panel, loads that page's list and sets the navigation
' buttons. IsValid then judges the current page and passes its verdict through the Valid setter to
' the Next and Test buttons. Each server call builds a fresh library connection from the form
' fields and uses its connection string. The object, column and order lists keep the key they were
' loaded for in their Tag, so a list reloads only when its inputs change.
Imports System.Data.SqlClient
Imports ValneRio

Public Class DatabaseSQLServer
    ''' <summary>
    ''' Current wizard page, 1 to 5. Valid, IsValid and SetControls read this field directly, so
    ''' they can act on the page without running the panel switch in the ActivePage setter again.
    ''' </summary>
    Private _ActivePage As Double

    Private Sub DatabaseSQLServer_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Shows the page-1 layout when the form first loads. Next takes the stored _valid, which
        ' stays False until IsValid runs.
        ActivePage = 1
    End Sub

    ''' <summary>
    ''' Setting the page is the only place the panels are switched, and it also loads data: page 2
    ''' fills the object list, pages 3 and 4 the column list and page 5 the order list. A value
    ''' outside 1 to 5 is stored but changes nothing on screen. Previous is off on page 1 and Next
    ''' is off on page 5, which keeps the click handlers inside that range.
    ''' </summary>
    Private Property ActivePage() As Double
        Get
            Return _ActivePage
        End Get
        Set(ByVal value As Double)
            _ActivePage = value
            Select Case Me._ActivePage
                Case 1
                    frm1.Visible = True
                    frm2.Visible = False
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = False

                    ButtonPrevious.Enabled = False
                    ' Page 1 uses the last stored result; the IsValid call that follows each
                    ' navigation click refreshes it.
                    ButtonNext.Enabled = Me._valid

                Case 2
                    frm1.Visible = False
                    frm2.Visible = True
                    frm3.Visible = False
                    frm4.Visible = False
                    frm5.Visible = False

                    ' Page 2 turns Next off here. The IsValid call after the click turns it back
                    ' on through the Valid setter once an object or a query is chosen.
                    PopulateDataObjects()

                    ButtonPrevious.Enabled = True
                    ButtonNext.Enabled = False

                Case 3
                    ' The column list loads before its panel is shown, so the Next test below
                    ' counts checks on the current list. A cached list keeps the checks it already
                    ' had.
                    PopulateDataColumns()

                    frm1.Visible = False
                    frm2.Visible = False
                    frm3.Visible = True
                    frm4.Visible = False
                    frm5.Visible = False

                    ButtonPrevious.Enabled = True
                    ' After this, SetControls keeps Next on page 3 in step with the checks as they
                    ' change.
                    ButtonNext.Enabled = Me.ListBoxDataColumns.CheckedItems.Count > 0

                Case 4
                    PopulateDataColumns()

                    frm1.Visible = False
                    frm2.Visible = False
                    frm3.Visible = False
                    frm4.Visible = True
                    frm5.Visible = False

                    ButtonPrevious.Enabled = True
                    ' Page 4 needs at least two checked columns before Next is enabled.
                    ButtonNext.Enabled = Me.ListBoxDataColumns.CheckedItems.Count > 1

                Case 5
                    ' Builds the order list from the checked columns, unless its Tag shows it
                    ' already matches the current column list.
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

    Public Sub Bind()

        ActivePage = 1
        IsValid()
        ' Copying the column list's Tag marks the order list as current, so a list filled through
        ' the DataColumns setter keeps its order. That setter checks items, which raises ItemCheck
        ' and clears this Tag, so Bind has to run after it for the loaded order to survive.
        Me.ListBoxSortedDataColumns.Tag = Me.ListBoxDataColumns.Tag
        SetControls()

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        ' Setting DialogResult on a modal form closes it with Cancel.
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub ButtonPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonPrevious.Click
        ' ActivePage changes first, so IsValid judges the page that is now shown.
        ActivePage -= 1
        IsValid()
    End Sub

    Private Sub ButtonNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonNext.Click
        ' From page 2 this moves to page 3, where the setter loads the column list before
        ' validation runs.
        ActivePage += 1
        IsValid()
    End Sub

    Private Sub ButtonClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonClose.Click

        ' Checks the whole form, not only the current page, before the dialog is accepted.
        If AllValid() Then
            DialogResult = DialogResult.OK

        Else
            ' None keeps a modal dialog open, so the user can correct the input after reading the
            ' message.
            DialogResult = DialogResult.None
            MsgBox("The information is not complete. Please verify and correct.", vbOKOnly, My.Application.Info.ProductName)
        End If

    End Sub


    ''' <summary>
    ''' Backing field for Loaded. Its setter runs the current page's check again as a side effect.
    ''' </summary>
    Private _loaded As Boolean
    Property Loaded() As Boolean
        Get
            Return _loaded
        End Get
        Set(ByVal Value As Boolean)
            _loaded = Value

            IsValid()

        End Set
    End Property

    ''' <summary>
    ''' Last result of IsValid for the current page. Page 1 reads it again when the user returns to
    ''' that page.
    ''' </summary>
    Private _valid As Boolean
    Property Valid() As Boolean
        Get
            Return Me._valid
        End Get
        Set(ByVal Value As Boolean)
            _valid = Value

            ' Only pages 1 and 2 tie buttons to validity; each maps the result onto Next and that
            ' page's Test button. On pages 3 to 5 the value is stored, and the buttons stay as the
            ' page setter and SetControls left them.
            Select Case Me._ActivePage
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
    ''' Computes validity for the current page only and publishes it through Valid. Page 1 needs a
    ''' server name. With a database chosen it also needs integrated security or a non-empty
    ''' username and password. With no database it needs the same credentials plus a successful
    ''' server round trip. Pages 3 to 5 always produce False, which the Valid setter ignores.
    ''' </summary>
    Private Sub IsValid()

        Dim valid As Boolean = False

        Select Case Me._ActivePage
            Case 1
                ' Check if we have a server
                If Me.TextBoxServer.Text.Length > 0 Then

                    ' If database has been specified then check username and password
                    If Me.ComboBoxDatabase.SelectedItem IsNot Nothing Then


                        ' For Windows NT integrated security
                        If Me.RadioButtonNTIngetratedSecurity.Checked = True Then
                            valid = True
                        Else

                            ' Both fields must be non-empty. For example, a username with an empty
                            ' password leaves valid False.
                            If Me.RadioButtonUsernameAndPassword.Checked AndAlso (TextBoxUsername.Text.Length > 0 And TextBoxPassword.Text.Length > 0) Then
                                valid = True
                            End If

                        End If


                    Else

                        ' For Windows NT integrated security
                        If Me.RadioButtonNTIngetratedSecurity.Checked Then

                            'See if we can connect
                            If Me.DataConnectionWithoutDatabaseInfo Then
                                ' With no database selected, each run of this check contacts the
                                ' server. Any control event that calls IsValid on page 1 can
                                ' therefore wait on the network.
                                valid = True
                            End If

                        Else

                            If Me.RadioButtonUsernameAndPassword.Checked AndAlso (TextBoxUsername.Text.Length > 0 And TextBoxPassword.Text.Length > 0) Then

                                'See if we can connect
                                If Me.DataConnectionWithoutDatabaseInfo Then
                                    valid = True
                                End If

                            End If

                        End If

                    End If
                End If

            Case 2
                ' Page 2 is valid when the object option has a selected item, or when the custom
                ' SQL option has non-empty text. With neither option checked it stays invalid.
                If Me.RadioButtonDataObjects.Checked And Me.ListBoxDataObjects.SelectedItem IsNot Nothing Then
                    valid = True

                ElseIf Me.RadioButtonCustomSQL.Checked And Me.TextBoxCustomSQL.Text.Length > 0 Then
                    valid = True

                End If

        End Select

        Me.Valid = valid
    End Sub

    ''' <summary>
    ''' Checks every input for the final OK. The result starts as True and is cleared only inside
    ''' the server-name test. With integrated security a source must be chosen; with username and
    ''' password, both fields must also be filled. An empty server name, or neither security option
    ''' checked, leaves the result True.
    ''' </summary>
    Public Function AllValid() As Boolean
        Dim valid As Boolean = True

        ' Check if we have a server
        If Me.TextBoxServer.Text.Length > 0 Then
            ' With integrated security only a table or query must be chosen.
            If Me.RadioButtonNTIngetratedSecurity.Checked Then
                ' Example: the object option checked with nothing selected makes the inner Or
                ' True, so valid becomes False. Custom SQL checked with some text makes the inner
                ' expression False, so valid stays True.
                valid = Not ((Me.RadioButtonDataObjects.Checked And ListBoxDataObjects.SelectedIndex = -1) Or (Me.RadioButtonCustomSQL.Checked And TextBoxCustomSQL.Text.Length = 0))

            ElseIf Me.RadioButtonUsernameAndPassword.Checked Then
                If Me.TextBoxUsername.Text.Length = 0 Or Me.TextBoxPassword.Text.Length = 0 Then
                    valid = False
                Else
                    If Me.RadioButtonDataObjects.Checked Then
                        If ListBoxDataObjects.SelectedIndex = -1 Then
                            valid = False
                        End If
                    ElseIf Me.RadioButtonCustomSQL.Checked Then
                        If TextBoxCustomSQL.Text.Length = 0 Then
                            valid = False
                        End If
                    End If
                End If
            End If
        End If

        Return valid
    End Function

    Public Overrides Function ToString() As String
        ' Returns the selected database name, or Nothing when no database is selected.
        Return Me.Database
    End Function

    ''' <summary>
    ''' These properties read and write the controls directly, so a caller can prefill the wizard
    ''' before showing it and read the choices back afterwards.
    ''' </summary>
    Public Property Server() As String
        Get
            Return Me.TextBoxServer.Text
        End Get

        Set(ByVal value As String)
            Me.TextBoxServer.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Changing this radio button raises its CheckedChanged handler, which validates again and
    ''' refreshes the control states.
    ''' </summary>
    Public Property UseNTSecurity() As Boolean
        Get
            Return Me.RadioButtonNTIngetratedSecurity.Checked
        End Get

        Set(ByVal value As Boolean)
            Me.RadioButtonNTIngetratedSecurity.Checked = value
        End Set
    End Property
    Public Property UseUsernameAndPassword() As Boolean
        Get
            Return Me.RadioButtonUsernameAndPassword.Checked
        End Get

        Set(ByVal value As Boolean)
            Me.RadioButtonUsernameAndPassword.Checked = value
        End Set
    End Property
    Public Property Username() As String
        Get
            Return Me.TextBoxUsername.Text
        End Get

        Set(ByVal value As String)
            Me.TextBoxUsername.Text = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return Me.TextBoxPassword.Text
        End Get

        Set(ByVal value As String)
            Me.TextBoxPassword.Text = value
        End Set
    End Property
    Public Property Database() As String
        Get

            If Me.ComboBoxDatabase.SelectedItem IsNot Nothing Then
                Return Me.ComboBoxDatabase.SelectedItem.ToString
            Else
                Return Nothing
            End If

        End Get

        Set(ByVal value As String)
            Me.ComboBoxDatabase.SelectedItem = value
        End Set
    End Property
    Public Property DataObject() As String
        Get
            Return Me.ListBoxDataObjects.SelectedItem.ToString
        End Get

        Set(ByVal value As String)
            ' Selects the first item whose text equals the value; with no match the current
            ' selection is kept. The list must already be filled, for example by
            ' PopulateDataObjects.
            For i As Integer = 0 To ListBoxDataObjects.Items.Count - 1
                If ListBoxDataObjects.Items(i).ToString = value Then
                    ListBoxDataObjects.SelectedIndex = i
                    Exit For
                End If
            Next
        End Set
    End Property
    Public Property CustomSQL() As String
        Get
            Return Me.TextBoxCustomSQL.Text
        End Get

        Set(ByVal value As String)
            Me.TextBoxCustomSQL.Text = value
        End Set
    End Property
    ''' <summary>
    ''' True means the source is an object picked from the list; False means the custom SQL text.
    ''' </summary>
    Public Property TableDirect() As Boolean
        Get
            If Me.RadioButtonDataObjects.Checked Then
                Return True
            Else
                Return False
            End If
        End Get

        Set(ByVal Value As Boolean)
            If Value Then
                ' Value is True in this branch, so this checks the object option.
                Me.RadioButtonDataObjects.Checked = Value
            Else
                Me.RadioButtonCustomSQL.Checked = True
            End If
        End Set
    End Property

    Public Property RefreshRate() As Double
        Get
            ' NumericUpDown holds a Decimal, which widens to Double on read.
            Return Me.NumericUpDownRefreshRate.Value
        End Get
        Set(ByVal value As Double)
            ' NumericUpDown throws ArgumentOutOfRangeException for values outside its Minimum and
            ' Maximum.
            Me.NumericUpDownRefreshRate.Value = Convert.ToDecimal(value)
        End Set
    End Property
    ''' <summary>
    ''' Returns the column names in the order they will be used.
    ''' </summary>
    Public Property DataColumns() As List(Of String)
        Get
            Dim Columns As New List(Of String)

            ' A single checked column needs no ordering, so it comes straight from the checked
            ' list. Any other count goes through the order list. Example: A, C and D checked and
            ' moved on page 5 into the order D, A, C returns D, A, C.
            If Me.ListBoxDataColumns.CheckedIndices.Count = 1 Then
                With Me.ListBoxDataColumns
                    For i As Integer = 0 To .Items.Count - 1
                        If .GetItemChecked(i) Then
                            Columns.Add(.Items.Item(i).ToString)
                        End If
                    Next
                End With

            Else
                ' An order page never visited is built from the checks first.
                Me.PopulateSortedDataColumns()
                With Me.ListBoxSortedDataColumns
                    For i As Integer = 0 To .Items.Count - 1
                        Columns.Add(.Items.Item(i).ToString)
                    Next
                End With

            End If

            Return Columns

        End Get
        Set(ByVal value As List(Of String))

            ' Checks every listed column whose name appears in value. Unlisted names are ignored
            ' here, and columns not in value keep their current state.
            With Me.ListBoxDataColumns
                For i As Integer = 0 To .Items.Count - 1
                    If value.Contains(Me.ListBoxDataColumns.Items.Item(i).ToString) Then
                        .SetItemChecked(i, True)
                    End If
                Next
            End With

            ' The order list is appended to, not cleared. It takes the names in value's order,
            ' including any that are absent from the column list.
            For Each Item As String In value
                Me.ListBoxSortedDataColumns.Items.Add(Item)
            Next

        End Set
    End Property
    Public Property CustomFilter() As String
        Get
            ' The filter counts only while its check box is on; otherwise this returns an empty
            ' string even if the box still holds text.
            If Me.CheckBoxCustomFilter.Checked Then
                Return Me.TextBoxCustomFilter.Text
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            ' An empty value unchecks the box but leaves the earlier text in place.
            Me.CheckBoxCustomFilter.Checked = value.Length > 0

            If value.Length > 0 Then
                Me.TextBoxCustomFilter.Text = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tests page 1 by opening and closing a plain SqlConnection with the connection string the
    ''' library builds from the form fields. Any exception, whether from building the string or
    ''' opening the connection, is shown with its message.
    ''' </summary>
    Private Sub ButtonTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTest.Click

        Try
            Me.Cursor = Cursors.WaitCursor

            Dim conn As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            With conn
                .Type = TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                .Database.SQLServer.Server = Me.Server
                .Database.SQLServer.UseNTSecurity = Me.UseNTSecurity
                .Database.SQLServer.UseUsernameAndPassword = Me.UseUsernameAndPassword
                .Database.SQLServer.Username = Me.Username
                .Database.SQLServer.Password = Me.Password
                .Database.SQLServer.Database = Me.Database
            End With

            Dim SQLConnection As New SqlConnection(conn.Database.SQLServer.ConnectionString)
            SQLConnection.Open()
            Me.Cursor = Cursors.Default

            SQLConnection.Close()

            MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)

        End Try

    End Sub

    ''' <summary>
    ''' Tests page 2 by having the library open the chosen table or query through a connection
    ''' object. Success means OpenData returned without throwing.
    ''' </summary>
    Private Sub ButtonTest2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTest2.Click
        Try
            Dim conn As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            With conn
                .Type = TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                With conn.Database
                    .Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                    .SQLServer.Server = Me.Server
                    .SQLServer.UseNTSecurity = Me.UseNTSecurity
                    .SQLServer.UseUsernameAndPassword = Me.UseUsernameAndPassword
                    .SQLServer.Username = Me.Username
                    .SQLServer.Password = Me.Password
                    .SQLServer.Database = Me.Database
                End With
            End With

            Dim connObject As New ValneRio.TickerPoint.Library.TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, conn)
            With connObject
                .Type = TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                With .Database
                    .Type = TickerPoint.Library.TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftSQLServer
                    ' With neither option checked, SQL and TableDirect are not set before
                    ' OpenData.
                    If RadioButtonDataObjects.Checked Then
                        .SQL = CStr(ListBoxDataObjects.SelectedItem)
                        .TableDirect = True
                    ElseIf RadioButtonCustomSQL.Checked Then
                        .SQL = TextBoxCustomSQL.Text
                        .TableDirect = False
                    End If
                    .ConnectionString = conn.Database.SQLServer.ConnectionString
                End With
                .OpenData()
            End With

            MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        Catch ex As Exception
            MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the object list from the library's DataObjects for the current settings. The Tag holds
    ''' the server name the list was loaded for, so returning to page 2 with the same server text
    ''' skips the reload. The key holds the server name only.
    ''' </summary>
    Public Sub PopulateDataObjects()

        If Me.ListBoxDataObjects.Tag <> Me.Server Then

            Me.Cursor = Cursors.WaitCursor

            Me.ListBoxDataObjects.Items.Clear()
            ' Sorted is set before items are added, so they appear alphabetically. Selecting the
            ' first item afterwards raises SelectedIndexChanged, which validates page 2 again.
            Me.ListBoxDataObjects.Sorted = True

            Dim DataObjects As List(Of String)

            Dim conn As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            With conn
                .Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                .Database.SQLServer.Server = Me.Server
                .Database.SQLServer.UseNTSecurity = Me.UseNTSecurity
                .Database.SQLServer.UseUsernameAndPassword = Me.UseUsernameAndPassword
                .Database.SQLServer.Username = Me.Username
                .Database.SQLServer.Password = Me.Password
                .Database.SQLServer.Database = Me.Database

                DataObjects = .DataObjects()
            End With

            For i As Integer = 0 To DataObjects.Count - 1
                Me.ListBoxDataObjects.Items.Add(DataObjects(i))
            Next

            If Me.ListBoxDataObjects.Items.Count > 0 Then
                Me.ListBoxDataObjects.SelectedIndex = 0

            End If

            Me.Cursor = Cursors.Default

            ' The Tag is written last, once the list is filled.
            Me.ListBoxDataObjects.Tag = Me.Server

        End If

    End Sub

    ''' <summary>
    ''' Refills the database list from the server on each drop-down. It calls the sp_databases
    ''' system procedure and takes the first column of each row as a database name.
    ''' </summary>
    Private Sub ComboBoxDatabase_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxDatabase.DropDown
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.ComboBoxDatabase.Items.Clear()
            Dim ServerConnection As SqlConnection

            Dim conn As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            With conn
                .Type = TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                .Database.SQLServer.Server = Me.Server
                .Database.SQLServer.UseNTSecurity = Me.UseNTSecurity
                .Database.SQLServer.UseUsernameAndPassword = Me.UseUsernameAndPassword
                .Database.SQLServer.Username = Me.Username
                .Database.SQLServer.Password = Me.Password
                ' Database is read after the list was cleared, so it passes Nothing here.
                .Database.SQLServer.Database = Me.Database
            End With

            ServerConnection = New SqlConnection(conn.Database.SQLServer.ConnectionString)
            ServerConnection.Open()
            Dim cmd As New SqlCommand()
            cmd.Connection = ServerConnection
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_databases"
            Dim reader As SqlDataReader = cmd.ExecuteReader()

            Me.ComboBoxDatabase.Sorted = True

            While reader.Read()
                Me.ComboBoxDatabase.Items.Add(reader.GetString(0))
            End While

            ' Close the connection
            ServerConnection.Close()

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' A failure such as an unreachable server or a rejected login leaves the list empty,
            ' and the message is shown.
            MsgBox("Failed to retrieve list of databases. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)

        End Try
    End Sub

    ''' <summary>
    ''' Connects with the current settings and runs sp_databases. It returns True only when the
    ''' connection opens and the procedure yields no first row; any exception gives False. It also
    ''' clears the database list. The Finally block restores the cursor and closes the connection on
    ''' every exit, including both returns.
    ''' </summary>
    Private Function DataConnectionWithoutDatabaseInfo() As Boolean
        Dim ServerConnection As SqlConnection = Nothing
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.ComboBoxDatabase.Items.Clear()

            Dim conn As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            With conn
                .Type = TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                .Database.SQLServer.Server = Me.Server
                .Database.SQLServer.UseNTSecurity = Me.UseNTSecurity
                .Database.SQLServer.UseUsernameAndPassword = Me.UseUsernameAndPassword
                .Database.SQLServer.Username = Me.Username
                .Database.SQLServer.Password = Me.Password
                .Database.SQLServer.Database = Me.Database
            End With

            ServerConnection = New SqlConnection(conn.Database.SQLServer.ConnectionString)
            ServerConnection.Open()
            Dim cmd As New SqlCommand()
            cmd.Connection = ServerConnection
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_databases"
            Dim reader As SqlDataReader = cmd.ExecuteReader()

            Me.ComboBoxDatabase.Sorted = True

            Return Not reader.Read()

        Catch ex As Exception
            Return False

        Finally
            Me.Cursor = Cursors.Default
            If ServerConnection IsNot Nothing Then ServerConnection.Close()

        End Try
    End Function

    ''' <summary>
    ''' Choosing a database switches page 1's rule from a server round trip to a credentials check,
    ''' so validity is computed again.
    ''' </summary>
    Private Sub ComboBoxDatabase_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxDatabase.SelectedIndexChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub ComboBoxDatabase_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxDatabase.Validated
        IsValid()
        SetControls()
    End Sub

    ''' <summary>
    ''' Validated fires when focus leaves the field after validation, so the check runs once per
    ''' edit rather than on every keystroke.
    ''' </summary>
    Private Sub TextBoxServer_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxServer.Validated
        IsValid()
        SetControls()
    End Sub

    Private Sub TextBoxUsername_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxUsername.Validated
        IsValid()
        SetControls()
    End Sub

    Private Sub TextBoxPassword_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxPassword.Validated
        IsValid()
        SetControls()
    End Sub

    ''' <summary>
    ''' Loads the column names of the chosen table or query by opening it through a library
    ''' connection object and reading the columns of its DataTable. The list is sorted, its first
    ''' item is selected and its Tag is set to the cache key.
    ''' </summary>
    Public Sub PopulateDataColumns()

        Dim SQL As String

        If Me.RadioButtonDataObjects.Checked Then
            ' With neither option checked SQL stays Nothing, and concatenation treats it as an
            ' empty string in the key.
            SQL = CStr(Me.ListBoxDataObjects.SelectedItem)

        ElseIf Me.RadioButtonCustomSQL.Checked Then
            SQL = Me.TextBoxCustomSQL.Text

        End If

        ' The column list is cached per server, database and table name or query text. It reloads
        ' when one of them changes.
        If Me.ListBoxDataColumns.Tag <> Me.Server & " " & Me.Database & " " & SQL Then

            Me.Cursor = Cursors.WaitCursor

            Me.ListBoxDataColumns.Items.Clear()
            ' The list is alphabetical, so PopulateSortedDataColumns copies checked columns in
            ' alphabetical order until the user reorders them.
            Me.ListBoxDataColumns.Sorted = True

            Dim conn As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            Dim ConnObject As New ValneRio.TickerPoint.Library.TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, conn)
            With conn
                .Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                .Database.Type = ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                .Database.SQLServer.Server = Me.Server
                .Database.SQLServer.UseNTSecurity = Me.UseNTSecurity
                .Database.SQLServer.UseUsernameAndPassword = Me.UseUsernameAndPassword
                .Database.SQLServer.Username = Me.Username
                .Database.SQLServer.Password = Me.Password
                .Database.SQLServer.Database = Me.Database
            End With
            With ConnObject
                .Type = ValneRio.TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                .Database.Type = ValneRio.TickerPoint.Library.TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftSQLServer
                .Database.ConnectionString = conn.Database.SQLServer.ConnectionString
                If Me.RadioButtonDataObjects.Checked Then
                    .Database.SQL = CStr(Me.ListBoxDataObjects.SelectedItem)
                    .Database.TableDirect = True

                ElseIf Me.RadioButtonCustomSQL.Checked Then
                    .Database.SQL = Me.TextBoxCustomSQL.Text
                    .Database.TableDirect = False

                End If

                Try
                    .Database.OpenData()

                    For Each column As DataColumn In .DataTable.Columns
                        Me.ListBoxDataColumns.Items.Add(column.ColumnName)
                    Next
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    MsgBox("Error reading the data columns. " & ex.Message, , My.Application.Info.ProductName)
                    ' The list keeps whatever was added before the error, and the Tag is not
                    ' written.
                    Exit Sub
                End Try

            End With
            If Me.ListBoxDataColumns.Items.Count > 0 Then
                Me.ListBoxDataColumns.SelectedIndex = 0

            End If

            Me.Cursor = Cursors.Default

            ' The key is stored only after the columns loaded; a failure was shown above.
            Me.ListBoxDataColumns.Tag = Me.Server & " " & Me.Database & " " & SQL

        End If

    End Sub

    ''' <summary>
    ''' Copies the checked columns, in column-list order, into the order list when its Tag differs
    ''' from the column list's Tag. Matching Tags mean the list was built from the same key, so an
    ''' order the user chose is kept.
    ''' </summary>
    Private Sub PopulateSortedDataColumns()

        If Me.ListBoxSortedDataColumns.Tag <> Me.ListBoxDataColumns.Tag Then
            With Me.ListBoxSortedDataColumns
                .Items.Clear()
                For i As Integer = 0 To Me.ListBoxDataColumns.Items.Count - 1
                    If Me.ListBoxDataColumns.GetItemChecked(i) Then
                        .Items.Add(Me.ListBoxDataColumns.Items.Item(i).ToString)
                    End If
                Next

                If .Items.Count > 0 Then
                    .SelectedIndex = 0

                End If

            End With

            ' SetControls runs after the rebuild, so the Up and Down buttons reflect the new list.
            SetControls()
            Me.ListBoxSortedDataColumns.Tag = Me.ListBoxDataColumns.Tag

        End If

    End Sub

    Private Sub ListBoxDataColumns_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListBoxDataColumns.ItemCheck
        ' Clearing the tag forces page 5 to rebuild its list from the new checked set, which drops
        ' any order already chosen there. Next follows the check once it is made.
        Me.ListBoxSortedDataColumns.Tag = ""
        ' ItemCheck is raised before the check state changes, so SetControls is queued to run
        ' after the new state is in place. BeginInvoke throws when the window has no handle yet,
        ' hence the guard.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf SetControls))
    End Sub

    Private Sub ListBoxDataColumns_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBoxDataColumns.SelectedIndexChanged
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
    ''' Moves the selected column up one place by inserting a copy above it and removing the
    ''' original. Example: A, B, C with C selected; inserting at 1 gives A, C, B, C, removing at 3
    ''' gives A, C, B, and index 1 keeps C selected.
    ''' </summary>
    Private Sub MoveUp()
        With Me.ListBoxSortedDataColumns

            If .SelectedIndex > 0 Then
                Dim newIndex As Integer = .SelectedIndex - 1
                .Items.Insert(newIndex, .SelectedItem)
                ' The original item now sits one place lower than before the insert, at
                ' newIndex + 2.
                .Items.RemoveAt(newIndex + 2)
                .SelectedIndex = newIndex
            End If

            SetControls()

        End With

    End Sub

    ''' <summary>
    ''' Moves the selected column down by inserting a copy two places lower and then removing the
    ''' original. Example: A, B, C, D with B at 1; inserting at 3 gives A, B, C, B, D; removing the
    ''' still-selected index 1 gives A, C, B, D; selecting 2 keeps B highlighted.
    ''' </summary>
    Private Sub MoveDown()
        With Me.ListBoxSortedDataColumns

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
    ''' Recomputes which controls are enabled from the current inputs; it changes no data.
    ''' </summary>
    Private Sub SetControls()

        ' Only page 3 recalculates Next here. Other pages keep what the page setter or Valid set.
        If Me._ActivePage = 3 Then
            ButtonNext.Enabled = Me.ListBoxDataColumns.CheckedItems.Count > 0
        End If
        Me.ComboBoxDatabase.Enabled = Me.TextBoxServer.Text.Length > 0
        Me.TextBoxUsername.Enabled = Me.RadioButtonUsernameAndPassword.Checked
        Me.TextBoxPassword.Enabled = Me.RadioButtonUsernameAndPassword.Checked
        Me.TextBoxCustomFilter.Enabled = Me.CheckBoxCustomFilter.Checked
        Me.ButtonCustomFilter.Enabled = Me.CheckBoxCustomFilter.Checked And Me.TextBoxCustomFilter.Text.Length > 0

        With Me.ListBoxSortedDataColumns
            ' Up needs an item above the selection and Down needs one below. Example: with three
            ' items and index 2 selected, Up is on and Down is off; a single item disables both.
            Me.btnUp.Enabled = .Items.Count > 1 And .SelectedIndex > 0
            Me.btnDown.Enabled = .Items.Count > 1 And .SelectedIndex <> -1 And .SelectedIndex < .Items.Count - 1

        End With

    End Sub

    Private Sub ListBoxSortedDataColumns_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBoxSortedDataColumns.SelectedIndexChanged
        SetControls()
    End Sub

    Private Sub CheckBoxCustomFilter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxCustomFilter.CheckedChanged
        SetControls()
    End Sub

    Private Sub TextBoxCustomFilter_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxCustomFilter.TextChanged
        SetControls()
    End Sub

    ''' <summary>
    ''' Tests the filter by loading the data and running DataTable.Select with the filter text.
    ''' Select throws on bad expression syntax or an unknown column name, which is shown as a failed
    ''' test. The returned rows are not used.
    ''' </summary>
    Private Sub ButtonCustomFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCustomFilter.Click
        Try
            Dim conn As New ValneRio.TickerPoint.Library.TPConnection(Globals.ThisAddIn.Application.ActivePresentation.FullName)
            With conn
                .Type = TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                With conn.Database
                    .Type = TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                    .SQLServer.Server = Me.Server
                    .SQLServer.UseNTSecurity = Me.UseNTSecurity
                    .SQLServer.UseUsernameAndPassword = Me.UseUsernameAndPassword
                    .SQLServer.Username = Me.Username
                    .SQLServer.Password = Me.Password
                    .SQLServer.Database = Me.Database
                End With
            End With

            Dim connObject As New ValneRio.TickerPoint.Library.TPConnectionObject(Globals.ThisAddIn.Application.ActivePresentation.FullName, conn)
            With connObject
                .Type = TickerPoint.Library.TPConnectionObject.enumConnectionTypes.Database
                With .Database
                    .Type = TickerPoint.Library.TPConnectionObject.DatabaseConnection.enumDatabaseType.MicrosoftSQLServer
                    If RadioButtonDataObjects.Checked Then
                        .SQL = CStr(ListBoxDataObjects.SelectedItem)
                        .TableDirect = True
                    ElseIf RadioButtonCustomSQL.Checked Then
                        .SQL = TextBoxCustomSQL.Text
                        .TableDirect = False
                    End If
                    .ConnectionString = conn.Database.SQLServer.ConnectionString
                End With
                .OpenData()
                .DataTable.Select(TextBoxCustomFilter.Text)

            End With

            MsgBox("Successfully tested.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        Catch ex As Exception
            MsgBox("Test failed. " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Try
    End Sub

    ''' <summary>
    ''' Typing custom SQL validates page 2 again on every keystroke.
    ''' </summary>
    Private Sub TextBoxCustomSQL_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxCustomSQL.TextChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub RadioButtonDataObjects_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonDataObjects.CheckedChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub RadioButtonCustomSQL_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonCustomSQL.CheckedChanged
        IsValid()
        SetControls()
    End Sub

    ''' <summary>
    ''' Switching the security mode changes page 1's rule and which credential boxes are enabled.
    ''' </summary>
    Private Sub RadioButtonNTIngetratedSecurity_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonNTIngetratedSecurity.CheckedChanged
        IsValid()
        SetControls()
    End Sub

    Private Sub RadioButtonUsernameAndPassword_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonUsernameAndPassword.CheckedChanged
        IsValid()
        SetControls()
    End Sub

    ''' <summary>
    ''' A change of selection validates page 2 again, which turns Next and the test button on or
    ''' off.
    ''' </summary>
    Private Sub ListBoxDataObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBoxDataObjects.SelectedIndexChanged
        IsValid()
        SetControls()
    End Sub

End Class
