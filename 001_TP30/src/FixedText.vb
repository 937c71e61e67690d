''' <summary>
''' Dialog for editing one text value: the FixedText property reads and writes the text box
''' directly, and the buttons end a modal showing by setting DialogResult, so callers check for OK
''' before reading the value.
''' </summary>
Public Class FixedText
#Region "Manually maintained code"
    ''' <summary>
    ''' No separate copy is stored, so reading returns whatever the text box holds at that moment.
    ''' </summary>
    Public Property FixedText As String
        Get
            Return TextBoxFixedText.Text
        End Get
        Set(value As String)
            TextBoxFixedText.Text = value
        End Set
    End Property
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
#End Region
#Region "Upgrade Support"
    Public Sub Bind()
    End Sub
#End Region
End Class
