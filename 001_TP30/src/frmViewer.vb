''' <summary>The form TPRuntime keeps for the slide show and hides when the show stops.</summary>
Public Class frmViewer
    Inherits System.Windows.Forms.Form
End Class
