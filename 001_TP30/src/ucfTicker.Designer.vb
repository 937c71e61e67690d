<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucfTicker
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.ElementHost = New System.Windows.Forms.Integration.ElementHost()
        Me.usercontrolticker = New TP30.ucTicker()
        Me.SuspendLayout()
        '
        'ElementHost
        '
        Me.ElementHost.BackColor = System.Drawing.Color.Transparent
        Me.ElementHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHost.Location = New System.Drawing.Point(0, 0)
        Me.ElementHost.Margin = New System.Windows.Forms.Padding(0)
        Me.ElementHost.Name = "ElementHost"
        Me.ElementHost.Size = New System.Drawing.Size(569, 21)
        Me.ElementHost.TabIndex = 0
        Me.ElementHost.Text = "ElementHost"
        Me.ElementHost.Child = Me.usercontrolticker
        '
        'ucfTicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ElementHost)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ucfTicker"
        Me.Size = New System.Drawing.Size(569, 21)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ElementHost As Windows.Forms.Integration.ElementHost
    Friend WithEvents usercontrolticker As ucTicker
    Friend UcTicker1 As ucTicker
End Class
