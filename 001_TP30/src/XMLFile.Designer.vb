Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XMLFile
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XMLFile))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.frm1 = New System.Windows.Forms.GroupBox()
        Me.NumericUpDownRefreshRate = New System.Windows.Forms.NumericUpDown()
        Me.LabelRefreshRate = New System.Windows.Forms.Label()
        Me.ListBoxTables = New System.Windows.Forms.ListBox()
        Me.LabelTables = New System.Windows.Forms.Label()
        Me.ButtonBrowse = New System.Windows.Forms.Button()
        Me.TextBoxFile = New System.Windows.Forms.TextBox()
        Me.LabelFile = New System.Windows.Forms.Label()
        Me.frm3 = New System.Windows.Forms.GroupBox()
        Me.ListBoxDataColumns = New System.Windows.Forms.CheckedListBox()
        Me.frm4 = New System.Windows.Forms.GroupBox()
        Me.ButtonCustomFilter = New System.Windows.Forms.Button()
        Me.CheckBoxCustomFilter = New System.Windows.Forms.CheckBox()
        Me.TextBoxCustomFilter = New System.Windows.Forms.TextBox()
        Me.frm5 = New System.Windows.Forms.GroupBox()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.ListBoxSortedDataColumns = New System.Windows.Forms.ListBox()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonPrevious = New System.Windows.Forms.Button()
        Me.ButtonNext = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.frm1.SuspendLayout()
        CType(Me.NumericUpDownRefreshRate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frm3.SuspendLayout()
        Me.frm4.SuspendLayout()
        Me.frm5.SuspendLayout()
        Me.SuspendLayout()
        '
        'frm1
        '
        Me.frm1.Controls.Add(Me.NumericUpDownRefreshRate)
        Me.frm1.Controls.Add(Me.LabelRefreshRate)
        Me.frm1.Controls.Add(Me.ListBoxTables)
        Me.frm1.Controls.Add(Me.LabelTables)
        Me.frm1.Controls.Add(Me.ButtonBrowse)
        Me.frm1.Controls.Add(Me.TextBoxFile)
        Me.frm1.Controls.Add(Me.LabelFile)
        Me.frm1.Location = New System.Drawing.Point(11, 11)
        Me.frm1.Margin = New System.Windows.Forms.Padding(6)
        Me.frm1.Name = "frm1"
        Me.frm1.Size = New System.Drawing.Size(551, 381)
        Me.frm1.TabIndex = 0
        Me.frm1.TabStop = False
        Me.frm1.Text = "Set the XML file information you want to use"
        '
        'NumericUpDownRefreshRate
        '
        Me.NumericUpDownRefreshRate.Location = New System.Drawing.Point(261, 171)
        Me.NumericUpDownRefreshRate.Margin = New System.Windows.Forms.Padding(3, 11, 3, 11)
        Me.NumericUpDownRefreshRate.Maximum = New Decimal(New Integer() {1410065407, 2, 0, 0})
        Me.NumericUpDownRefreshRate.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownRefreshRate.Name = "NumericUpDownRefreshRate"
        Me.NumericUpDownRefreshRate.Size = New System.Drawing.Size(60, 23)
        Me.NumericUpDownRefreshRate.TabIndex = 3
        Me.NumericUpDownRefreshRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumericUpDownRefreshRate.ThousandsSeparator = True
        Me.NumericUpDownRefreshRate.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'LabelRefreshRate
        '
        Me.LabelRefreshRate.AutoSize = True
        Me.LabelRefreshRate.Location = New System.Drawing.Point(7, 173)
        Me.LabelRefreshRate.Name = "LabelRefreshRate"
        Me.LabelRefreshRate.Size = New System.Drawing.Size(215, 15)
        Me.LabelRefreshRate.TabIndex = 43
        Me.LabelRefreshRate.Text = "Number of seconds between 2 queries: "
        '
        'ListBoxTables
        '
        Me.ListBoxTables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBoxTables.FormattingEnabled = True
        Me.ListBoxTables.ItemHeight = 15
        Me.ListBoxTables.Location = New System.Drawing.Point(117, 66)
        Me.ListBoxTables.Margin = New System.Windows.Forms.Padding(3, 11, 3, 0)
        Me.ListBoxTables.Name = "ListBoxTables"
        Me.ListBoxTables.Size = New System.Drawing.Size(412, 92)
        Me.ListBoxTables.TabIndex = 2
        '
        'LabelTables
        '
        Me.LabelTables.AutoSize = True
        Me.LabelTables.Location = New System.Drawing.Point(7, 68)
        Me.LabelTables.Name = "LabelTables"
        Me.LabelTables.Size = New System.Drawing.Size(44, 15)
        Me.LabelTables.TabIndex = 41
        Me.LabelTables.Text = "Tables:"
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Location = New System.Drawing.Point(454, 32)
        Me.ButtonBrowse.Margin = New System.Windows.Forms.Padding(10)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(75, 23)
        Me.ButtonBrowse.TabIndex = 1
        Me.ButtonBrowse.Text = "Browse"
        '
        'TextBoxFile
        '
        Me.TextBoxFile.Location = New System.Drawing.Point(117, 32)
        Me.TextBoxFile.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.TextBoxFile.Name = "TextBoxFile"
        Me.TextBoxFile.Size = New System.Drawing.Size(324, 23)
        Me.TextBoxFile.TabIndex = 0
        '
        'LabelFile
        '
        Me.LabelFile.AutoSize = True
        Me.LabelFile.Location = New System.Drawing.Point(7, 35)
        Me.LabelFile.Margin = New System.Windows.Forms.Padding(10)
        Me.LabelFile.Name = "LabelFile"
        Me.LabelFile.Size = New System.Drawing.Size(28, 15)
        Me.LabelFile.TabIndex = 35
        Me.LabelFile.Text = "File:"
        '
        'frm3
        '
        Me.frm3.BackColor = System.Drawing.SystemColors.Control
        Me.frm3.Controls.Add(Me.ListBoxDataColumns)
        Me.frm3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frm3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frm3.Location = New System.Drawing.Point(11, 11)
        Me.frm3.Margin = New System.Windows.Forms.Padding(6)
        Me.frm3.Name = "frm3"
        Me.frm3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frm3.Size = New System.Drawing.Size(551, 381)
        Me.frm3.TabIndex = 0
        Me.frm3.TabStop = False
        Me.frm3.Text = "Select the data column that you want to display in the ticker"
        '
        'ListBoxDataColumns
        '
        Me.ListBoxDataColumns.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBoxDataColumns.CheckOnClick = True
        Me.ListBoxDataColumns.FormattingEnabled = True
        Me.ListBoxDataColumns.Location = New System.Drawing.Point(10, 32)
        Me.ListBoxDataColumns.Margin = New System.Windows.Forms.Padding(10, 10, 11, 11)
        Me.ListBoxDataColumns.Name = "ListBoxDataColumns"
        Me.ListBoxDataColumns.Size = New System.Drawing.Size(527, 326)
        Me.ListBoxDataColumns.TabIndex = 0
        '
        'frm4
        '
        Me.frm4.BackColor = System.Drawing.SystemColors.Control
        Me.frm4.Controls.Add(Me.ButtonCustomFilter)
        Me.frm4.Controls.Add(Me.CheckBoxCustomFilter)
        Me.frm4.Controls.Add(Me.TextBoxCustomFilter)
        Me.frm4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frm4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frm4.Location = New System.Drawing.Point(11, 11)
        Me.frm4.Margin = New System.Windows.Forms.Padding(6)
        Me.frm4.Name = "frm4"
        Me.frm4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frm4.Size = New System.Drawing.Size(551, 381)
        Me.frm4.TabIndex = 0
        Me.frm4.TabStop = False
        Me.frm4.Text = "Enter a custom filter to limit the data to want you need to display"
        '
        'ButtonCustomFilter
        '
        Me.ButtonCustomFilter.Enabled = False
        Me.ButtonCustomFilter.Location = New System.Drawing.Point(28, 345)
        Me.ButtonCustomFilter.Margin = New System.Windows.Forms.Padding(10, 0, 10, 10)
        Me.ButtonCustomFilter.Name = "ButtonCustomFilter"
        Me.ButtonCustomFilter.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCustomFilter.TabIndex = 2
        Me.ButtonCustomFilter.Text = "Test"
        '
        'CheckBoxCustomFilter
        '
        Me.CheckBoxCustomFilter.AutoSize = True
        Me.CheckBoxCustomFilter.Location = New System.Drawing.Point(10, 32)
        Me.CheckBoxCustomFilter.Name = "CheckBoxCustomFilter"
        Me.CheckBoxCustomFilter.Size = New System.Drawing.Size(149, 19)
        Me.CheckBoxCustomFilter.TabIndex = 0
        Me.CheckBoxCustomFilter.Text = "Apply this custom filter"
        Me.CheckBoxCustomFilter.UseVisualStyleBackColor = True
        '
        'TextBoxCustomFilter
        '
        Me.TextBoxCustomFilter.Enabled = False
        Me.TextBoxCustomFilter.Location = New System.Drawing.Point(28, 61)
        Me.TextBoxCustomFilter.Margin = New System.Windows.Forms.Padding(10, 7, 11, 7)
        Me.TextBoxCustomFilter.Multiline = True
        Me.TextBoxCustomFilter.Name = "TextBoxCustomFilter"
        Me.TextBoxCustomFilter.Size = New System.Drawing.Size(509, 277)
        Me.TextBoxCustomFilter.TabIndex = 1
        Me.TextBoxCustomFilter.TabStop = False
        '
        'frm5
        '
        Me.frm5.BackColor = System.Drawing.SystemColors.Control
        Me.frm5.Controls.Add(Me.btnUp)
        Me.frm5.Controls.Add(Me.btnDown)
        Me.frm5.Controls.Add(Me.ListBoxSortedDataColumns)
        Me.frm5.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frm5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frm5.Location = New System.Drawing.Point(11, 11)
        Me.frm5.Margin = New System.Windows.Forms.Padding(6)
        Me.frm5.Name = "frm5"
        Me.frm5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frm5.Size = New System.Drawing.Size(551, 381)
        Me.frm5.TabIndex = 0
        Me.frm5.TabStop = False
        Me.frm5.Text = "Set the desired order of the columns"
        '
        'btnUp
        '
        Me.btnUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUp.BackColor = System.Drawing.Color.Transparent
        Me.btnUp.Image = CType(resources.GetObject("btnUp.Image"), System.Drawing.Image)
        Me.btnUp.Location = New System.Drawing.Point(509, 32)
        Me.btnUp.Margin = New System.Windows.Forms.Padding(3, 3, 11, 7)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(28, 28)
        Me.btnUp.TabIndex = 1
        Me.btnUp.UseVisualStyleBackColor = False
        '
        'btnDown
        '
        Me.btnDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDown.BackColor = System.Drawing.Color.Transparent
        Me.btnDown.Image = CType(resources.GetObject("btnDown.Image"), System.Drawing.Image)
        Me.btnDown.Location = New System.Drawing.Point(509, 67)
        Me.btnDown.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(28, 28)
        Me.btnDown.TabIndex = 2
        Me.btnDown.UseVisualStyleBackColor = False
        '
        'ListBoxSortedDataColumns
        '
        Me.ListBoxSortedDataColumns.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBoxSortedDataColumns.FormattingEnabled = True
        Me.ListBoxSortedDataColumns.ItemHeight = 15
        Me.ListBoxSortedDataColumns.Location = New System.Drawing.Point(10, 32)
        Me.ListBoxSortedDataColumns.Margin = New System.Windows.Forms.Padding(10, 10, 10, 11)
        Me.ListBoxSortedDataColumns.Name = "ListBoxSortedDataColumns"
        Me.ListBoxSortedDataColumns.Size = New System.Drawing.Size(482, 332)
        Me.ListBoxSortedDataColumns.TabIndex = 0
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonCancel.Location = New System.Drawing.Point(232, 404)
        Me.ButtonCancel.Margin = New System.Windows.Forms.Padding(7, 3, 3, 3)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'ButtonPrevious
        '
        Me.ButtonPrevious.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPrevious.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonPrevious.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonPrevious.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonPrevious.Location = New System.Drawing.Point(317, 404)
        Me.ButtonPrevious.Margin = New System.Windows.Forms.Padding(7, 3, 3, 3)
        Me.ButtonPrevious.Name = "ButtonPrevious"
        Me.ButtonPrevious.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonPrevious.Size = New System.Drawing.Size(75, 23)
        Me.ButtonPrevious.TabIndex = 2
        Me.ButtonPrevious.Text = "Previous"
        Me.ButtonPrevious.UseVisualStyleBackColor = False
        '
        'ButtonNext
        '
        Me.ButtonNext.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonNext.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonNext.Location = New System.Drawing.Point(402, 404)
        Me.ButtonNext.Margin = New System.Windows.Forms.Padding(7, 3, 3, 3)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonNext.Size = New System.Drawing.Size(75, 23)
        Me.ButtonNext.TabIndex = 3
        Me.ButtonNext.Text = "Next"
        Me.ButtonNext.UseVisualStyleBackColor = False
        '
        'ButtonClose
        '
        Me.ButtonClose.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonClose.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonClose.Location = New System.Drawing.Point(487, 404)
        Me.ButtonClose.Margin = New System.Windows.Forms.Padding(7, 1, 11, 3)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonClose.Size = New System.Drawing.Size(75, 23)
        Me.ButtonClose.TabIndex = 4
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = False
        '
        'XMLFile
        '
        Me.AcceptButton = Me.ButtonClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(573, 437)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonPrevious)
        Me.Controls.Add(Me.ButtonNext)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.frm5)
        Me.Controls.Add(Me.frm1)
        Me.Controls.Add(Me.frm3)
        Me.Controls.Add(Me.frm4)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "XMLFile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "XML file"
        Me.frm1.ResumeLayout(False)
        Me.frm1.PerformLayout()
        CType(Me.NumericUpDownRefreshRate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frm3.ResumeLayout(False)
        Me.frm4.ResumeLayout(False)
        Me.frm4.PerformLayout()
        Me.frm5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents OpenFileDialog2 As OpenFileDialog
    Friend WithEvents frm1 As System.Windows.Forms.GroupBox
    Friend WithEvents ListBoxTables As System.Windows.Forms.ListBox
    Friend WithEvents LabelTables As System.Windows.Forms.Label
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents TextBoxFile As System.Windows.Forms.TextBox
    Friend WithEvents LabelFile As System.Windows.Forms.Label
    Public WithEvents frm3 As System.Windows.Forms.GroupBox
    Friend WithEvents ListBoxDataColumns As CheckedListBox
    Public WithEvents frm4 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonCustomFilter As System.Windows.Forms.Button
    Friend WithEvents CheckBoxCustomFilter As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxCustomFilter As System.Windows.Forms.TextBox
    Public WithEvents frm5 As System.Windows.Forms.GroupBox
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents ListBoxSortedDataColumns As System.Windows.Forms.ListBox
    Friend WithEvents NumericUpDownRefreshRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelRefreshRate As System.Windows.Forms.Label
    Public WithEvents ButtonCancel As System.Windows.Forms.Button
    Public WithEvents ButtonPrevious As System.Windows.Forms.Button
    Public WithEvents ButtonNext As System.Windows.Forms.Button
    Public WithEvents ButtonClose As System.Windows.Forms.Button
End Class
