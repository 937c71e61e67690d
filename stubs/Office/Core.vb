' Stand-in for Office core (Microsoft.Office.Core, office.dll): the enums and the ribbon
' interface the add-in names. Enum values are Office's documented numbers.
Namespace Microsoft.Office.Core

    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

    Public Enum MsoShapeType
        msoAutoShape = 1
        msoPlaceholder = 14
        msoTextBox = 17
    End Enum

    Public Enum MsoVerticalAnchor
        msoAnchorTop = 1
        msoAnchorTopBaseline = 2
        msoAnchorMiddle = 3
        msoAnchorBottom = 4
    End Enum

    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

    ''' <summary>What the host asks an add-in for its ribbon.</summary>
    Public Interface IRibbonExtensibility
    End Interface

End Namespace
