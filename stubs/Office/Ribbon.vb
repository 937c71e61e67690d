' Stand-in for the VSTO ribbon (Microsoft.Office.Tools.Ribbon): the ribbon, its controls and the
' factory that makes them. Setting a property from code raises no event; the Perform... members
' are the user's actions and raise the control's event, as Office does.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Tools.Ribbon

    Public Interface IRibbonExtension
    End Interface

    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)

    Public Class RibbonControlEventArgs
        Inherits EventArgs
        Public ReadOnly Property Control As RibbonComponent
        Public Sub New(control As RibbonComponent)
            Me.Control = control
        End Sub
    End Class

    Public Enum RibbonBoxStyle
        Horizontal = 0
        Vertical = 1
    End Enum

    Public Class RibbonFactory
        Friend ReadOnly Ribbons As New List(Of IRibbonExtension)

        ''' <summary>Keeps the ribbons the add-in hands over; the host reads them from the manager.</summary>
        Public Function CreateRibbonManager(ribbons As IRibbonExtension()) As IRibbonExtensibility
            Me.Ribbons.AddRange(ribbons)
            Return New RibbonManager(ribbons)
        End Function
        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function
        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function
        Public Function CreateRibbonBox() As RibbonBox
            Return New RibbonBox
        End Function
        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function
        Public Function CreateRibbonToggleButton() As RibbonToggleButton
            Return New RibbonToggleButton
        End Function
        Public Function CreateRibbonCheckBox() As RibbonCheckBox
            Return New RibbonCheckBox
        End Function
        Public Function CreateRibbonEditBox() As RibbonEditBox
            Return New RibbonEditBox
        End Function
        Public Function CreateRibbonDropDown() As RibbonDropDown
            Return New RibbonDropDown
        End Function
        Public Function CreateRibbonDropDownItem() As RibbonDropDownItem
            Return New RibbonDropDownItem
        End Function
        Public Function CreateRibbonSeparator() As RibbonSeparator
            Return New RibbonSeparator
        End Function
    End Class

    Public Class RibbonManager
        Implements IRibbonExtensibility
        Public ReadOnly Property Ribbons As IList(Of IRibbonExtension)
        Public Sub New(ribbons As IRibbonExtension())
            Me.Ribbons = ribbons
        End Sub
    End Class

    Public MustInherit Class RibbonCollectionBase
        Private ReadOnly _factory As RibbonFactory
        Protected Sub New(factory As RibbonFactory)
            _factory = factory
        End Sub
        Protected Function GetRibbon(Of T As IRibbonExtension)() As T
            For Each r As IRibbonExtension In _factory.Ribbons
                If TypeOf r Is T Then Return CType(r, T)
            Next
            Return Nothing
        End Function
    End Class

    Public Class RibbonBase
        Inherits System.ComponentModel.Component
        Implements IRibbonExtension
        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property Name As String
        Public Property RibbonType As String
        Public Sub New(factory As RibbonFactory)
            Me.Factory = factory
        End Sub
        ''' <summary>
        ''' Empty in this stub, so the ribbon's layout is never suspended or redone; VSTO's
        ''' RibbonBase uses these calls to suspend and resume its layout logic.
        ''' </summary>
        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub
    End Class

    Public MustInherit Class RibbonComponent
        Public Property Name As String
        Public Property Label As String
        Public Property Enabled As Boolean = True
        ''' <summary>
        ''' These layout calls do nothing here, unlike VSTO, where they suspend, resume and run the
        ''' control's layout logic.
        ''' </summary>
        Public Sub SuspendLayout()
        End Sub
        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub
        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent
        Public Property ScreenTip As String
        Public Property Image As System.Drawing.Image
        Public Property ShowImage As Boolean
        Public Property ShowLabel As Boolean = True
        Public Property OfficeImageId As String
        Public Property ControlSize As RibbonControlSize
        Public Property SizeString As String
    End Class

    Public Class RibbonBox
        Inherits RibbonControl
        Public Property BoxStyle As RibbonBoxStyle
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonSeparator
        Inherits RibbonControl
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Event Click As RibbonControlEventHandler
        Public Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonToggleButton
        Inherits RibbonControl
        Public Property Checked As Boolean
        Public Event Click As RibbonControlEventHandler
        ''' <summary>The user's click flips Checked, then raises Click.</summary>
        Public Sub PerformClick()
            Checked = Not Checked
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    ''' <summary>Clicked like a toggle button: Checked flips, then Click.</summary>
    Public Class RibbonCheckBox
        Inherits RibbonToggleButton
    End Class

    Public Class RibbonEditBox
        Inherits RibbonControl
        Public Property Text As String
        Public Event TextChanged As RibbonControlEventHandler
        ''' <summary>The user types a new text: Text changes, then TextChanged is raised.</summary>
        Public Sub PerformTextChange(text As String)
            Me.Text = text
            RaiseEvent TextChanged(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonDropDownItem
        Public Property Label As String
    End Class

    Public Class RibbonDropDown
        Inherits RibbonControl
        Public ReadOnly Property Items As New List(Of RibbonDropDownItem)
        Public Property SelectedItemIndex As Integer
        Public Event SelectionChanged As RibbonControlEventHandler
        Public ReadOnly Property SelectedItem As RibbonDropDownItem
            Get
                Return If(SelectedItemIndex >= 0 AndAlso SelectedItemIndex < Items.Count, Items(SelectedItemIndex), Nothing)
            End Get
        End Property
        ''' <summary>The user chooses the item with this label: the selection changes, then the event.</summary>
        Public Sub PerformSelect(label As String)
            ' A label that matches no item sets the index to -1 and still raises SelectionChanged,
            ' with SelectedItem then Nothing; in Office the user can only choose an item that is
            ' in the list.
            SelectedItemIndex = Items.FindIndex(Function(i) i.Label = label)
            RaiseEvent SelectionChanged(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

End Namespace
