<System.Diagnostics.DebuggerNonUserCodeAttribute()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend ReadOnly Property Ribbon1() As RibbonTP
        Get
            Return Me.GetRibbon(Of RibbonTP)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
