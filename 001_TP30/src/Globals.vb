' Keeps the add-in's shared objects in one place: the add-in instance and the Office tools factory
' may each be assigned only once, and the ribbon collection is built from that factory the first
' time it is read, so Factory must be assigned before Ribbons is used.
<System.Diagnostics.DebuggerNonUserCode(), _
 System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")> _
Partial Friend NotInheritable Class Globals

    Private Shared _factory As Global.Microsoft.Office.Tools.Factory
    Private Shared _ThisAddIn As ThisAddIn
    Private Shared _ThisRibbonCollection As ThisRibbonCollection

    Private Sub New()
        MyBase.New()
    End Sub

    Friend Shared Property ThisAddIn() As ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set(ByVal value As ThisAddIn)
            ' A second assignment throws NotSupportedException; assigning Nothing while the slot
            ' is still unset leaves it open for a later assignment.
            If _ThisAddIn Is Nothing Then
                _ThisAddIn = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared Property Factory() As Global.Microsoft.Office.Tools.Factory
        Get
            Return _factory
        End Get
        Set(ByVal value As Global.Microsoft.Office.Tools.Factory)
            If _factory Is Nothing Then
                _factory = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            ' Built on first read and cached, so later reads return the same collection.
            If _ThisRibbonCollection Is Nothing Then
                _ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property

End Class
