Partial Class RibbonTP
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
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

    'Required by the Component Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim RibbonDropDownItemImpl1 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl2 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl3 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl4 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl5 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl6 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl7 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl8 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl9 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim RibbonDropDownItemImpl10 As Microsoft.Office.Tools.Ribbon.RibbonDropDownItem = Me.Factory.CreateRibbonDropDownItem()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RibbonTP))
        Me.Tab1 = Me.Factory.CreateRibbonTab()
        Me.GroupSource = Me.Factory.CreateRibbonGroup()
        Me.BoxConnections = Me.Factory.CreateRibbonBox()
        Me.ToggleButtonFixedText = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonMicrosoftAccess = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonMicrosoftSQLServer = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonODBC = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonOLEDB = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonExcelFiles = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonTextFiles = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonXML = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonRSS = Me.Factory.CreateRibbonToggleButton()
        Me.GroupSettings = Me.Factory.CreateRibbonGroup()
        Me.Box1 = Me.Factory.CreateRibbonBox()
        Me.ToggleButtonScrollRightToLeft = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButtonScrollLeftToRight = Me.Factory.CreateRibbonToggleButton()
        Me.ButtonRefresh = Me.Factory.CreateRibbonButton()
        Me.DropDownSpeed = Me.Factory.CreateRibbonDropDown()
        Me.CheckBoxHideTPshapes = Me.Factory.CreateRibbonCheckBox()
        Me.GroupText = Me.Factory.CreateRibbonGroup()
        Me.EditBoxErrorText = Me.Factory.CreateRibbonEditBox()
        Me.EditBoxPrefixText = Me.Factory.CreateRibbonEditBox()
        Me.EditBoxEmptyText = Me.Factory.CreateRibbonEditBox()
        Me.EditBoxColumnSeparator = Me.Factory.CreateRibbonEditBox()
        Me.EditBoxArticleSeparator = Me.Factory.CreateRibbonEditBox()
        Me.GroupMiscellaneous = Me.Factory.CreateRibbonGroup()
        Me.ButtonMiscWebsite = Me.Factory.CreateRibbonButton()
        Me.ButtonMiscHelp = Me.Factory.CreateRibbonButton()
        Me.ButtonMiscCheckForUpdates = Me.Factory.CreateRibbonButton()
        Me.Separator1 = Me.Factory.CreateRibbonSeparator()
        Me.ButtonMiscAbout = Me.Factory.CreateRibbonButton()
        Me.Tab1.SuspendLayout()
        Me.GroupSource.SuspendLayout()
        Me.BoxConnections.SuspendLayout()
        Me.GroupSettings.SuspendLayout()
        Me.Box1.SuspendLayout()
        Me.GroupText.SuspendLayout()
        Me.GroupMiscellaneous.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.Groups.Add(Me.GroupSource)
        Me.Tab1.Groups.Add(Me.GroupSettings)
        Me.Tab1.Groups.Add(Me.GroupText)
        Me.Tab1.Groups.Add(Me.GroupMiscellaneous)
        Me.Tab1.Label = "Tab1"
        Me.Tab1.Name = "Tab1"
        '
        'GroupSource
        '
        Me.GroupSource.Items.Add(Me.BoxConnections)
        Me.GroupSource.Label = "Source"
        Me.GroupSource.Name = "GroupSource"
        '
        'BoxConnections
        '
        Me.BoxConnections.BoxStyle = Microsoft.Office.Tools.Ribbon.RibbonBoxStyle.Vertical
        Me.BoxConnections.Enabled = False
        Me.BoxConnections.Items.Add(Me.ToggleButtonFixedText)
        Me.BoxConnections.Items.Add(Me.ToggleButtonMicrosoftAccess)
        Me.BoxConnections.Items.Add(Me.ToggleButtonMicrosoftSQLServer)
        Me.BoxConnections.Items.Add(Me.ToggleButtonODBC)
        Me.BoxConnections.Items.Add(Me.ToggleButtonOLEDB)
        Me.BoxConnections.Items.Add(Me.ToggleButtonExcelFiles)
        Me.BoxConnections.Items.Add(Me.ToggleButtonTextFiles)
        Me.BoxConnections.Items.Add(Me.ToggleButtonXML)
        Me.BoxConnections.Items.Add(Me.ToggleButtonRSS)
        Me.BoxConnections.Name = "BoxConnections"
        '
        'ToggleButtonFixedText
        '
        Me.ToggleButtonFixedText.Label = "Fixed text"
        Me.ToggleButtonFixedText.Name = "ToggleButtonFixedText"
        Me.ToggleButtonFixedText.ScreenTip = "Set a fixed text to run as ticker"
        '
        'ToggleButtonMicrosoftAccess
        '
        Me.ToggleButtonMicrosoftAccess.Label = "Microsoft Access"
        Me.ToggleButtonMicrosoftAccess.Name = "ToggleButtonMicrosoftAccess"
        Me.ToggleButtonMicrosoftAccess.ScreenTip = "Link the ticker to a Microsoft Access database"
        '
        'ToggleButtonMicrosoftSQLServer
        '
        Me.ToggleButtonMicrosoftSQLServer.Label = "Microsoft SQL Server"
        Me.ToggleButtonMicrosoftSQLServer.Name = "ToggleButtonMicrosoftSQLServer"
        Me.ToggleButtonMicrosoftSQLServer.ScreenTip = "Put Microsoft SQL server data in your ticker"
        '
        'ToggleButtonODBC
        '
        Me.ToggleButtonODBC.Label = "ODBC"
        Me.ToggleButtonODBC.Name = "ToggleButtonODBC"
        Me.ToggleButtonODBC.ScreenTip = "Make a connection to any ODBC database"
        '
        'ToggleButtonOLEDB
        '
        Me.ToggleButtonOLEDB.Label = "OLE DB"
        Me.ToggleButtonOLEDB.Name = "ToggleButtonOLEDB"
        Me.ToggleButtonOLEDB.ScreenTip = "Link your ticker to an OLE DB database connection"
        '
        'ToggleButtonExcelFiles
        '
        Me.ToggleButtonExcelFiles.Label = "Excel files"
        Me.ToggleButtonExcelFiles.Name = "ToggleButtonExcelFiles"
        Me.ToggleButtonExcelFiles.ScreenTip = "Ticker is linked directly to a Microsoft Excel file"
        '
        'ToggleButtonTextFiles
        '
        Me.ToggleButtonTextFiles.Label = "Text files"
        Me.ToggleButtonTextFiles.Name = "ToggleButtonTextFiles"
        Me.ToggleButtonTextFiles.ScreenTip = "Information from this text file is displayed in the ticker"
        '
        'ToggleButtonXML
        '
        Me.ToggleButtonXML.Label = "XML"
        Me.ToggleButtonXML.Name = "ToggleButtonXML"
        Me.ToggleButtonXML.ScreenTip = "Ticker information is read from an XML file."
        '
        'ToggleButtonRSS
        '
        Me.ToggleButtonRSS.Label = "RSS"
        Me.ToggleButtonRSS.Name = "ToggleButtonRSS"
        Me.ToggleButtonRSS.ScreenTip = "Ticker information is read from an XML file."
        '
        'GroupSettings
        '
        Me.GroupSettings.Items.Add(Me.Box1)
        Me.GroupSettings.Items.Add(Me.ButtonRefresh)
        Me.GroupSettings.Items.Add(Me.DropDownSpeed)
        Me.GroupSettings.Items.Add(Me.CheckBoxHideTPshapes)
        Me.GroupSettings.Label = "Ticker setup"
        Me.GroupSettings.Name = "GroupSettings"
        '
        'Box1
        '
        Me.Box1.Enabled = False
        Me.Box1.Items.Add(Me.ToggleButtonScrollRightToLeft)
        Me.Box1.Items.Add(Me.ToggleButtonScrollLeftToRight)
        Me.Box1.Name = "Box1"
        '
        'ToggleButtonScrollRightToLeft
        '
        Me.ToggleButtonScrollRightToLeft.Enabled = False
        Me.ToggleButtonScrollRightToLeft.Image = My.Resources.Resources.Navigation_Green_Left
        Me.ToggleButtonScrollRightToLeft.Label = "ToggleButton1"
        Me.ToggleButtonScrollRightToLeft.Name = "ToggleButtonScrollRightToLeft"
        Me.ToggleButtonScrollRightToLeft.ScreenTip = "Ticker text scrolls from right to left"
        Me.ToggleButtonScrollRightToLeft.ShowImage = True
        Me.ToggleButtonScrollRightToLeft.ShowLabel = False
        '
        'ToggleButtonScrollLeftToRight
        '
        Me.ToggleButtonScrollLeftToRight.Enabled = False
        Me.ToggleButtonScrollLeftToRight.Image = My.Resources.Resources.Navigation_Green_Right
        Me.ToggleButtonScrollLeftToRight.Label = "ToggleButton2"
        Me.ToggleButtonScrollLeftToRight.Name = "ToggleButtonScrollLeftToRight"
        Me.ToggleButtonScrollLeftToRight.ScreenTip = "Ticker text scrolls from left to right"
        Me.ToggleButtonScrollLeftToRight.ShowImage = True
        Me.ToggleButtonScrollLeftToRight.ShowLabel = False
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.Enabled = False
        Me.ButtonRefresh.Label = "Refresh"
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.OfficeImageId = "Refresh"
        Me.ButtonRefresh.ScreenTip = "Refresh the underlying data now"
        Me.ButtonRefresh.ShowImage = True
        '
        'DropDownSpeed
        '
        RibbonDropDownItemImpl1.Label = "1"
        RibbonDropDownItemImpl2.Label = "2"
        RibbonDropDownItemImpl3.Label = "3"
        RibbonDropDownItemImpl4.Label = "4"
        RibbonDropDownItemImpl5.Label = "5"
        RibbonDropDownItemImpl6.Label = "6"
        RibbonDropDownItemImpl7.Label = "7"
        RibbonDropDownItemImpl8.Label = "8"
        RibbonDropDownItemImpl9.Label = "9"
        RibbonDropDownItemImpl10.Label = "10"
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl1)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl2)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl3)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl4)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl5)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl6)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl7)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl8)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl9)
        Me.DropDownSpeed.Items.Add(RibbonDropDownItemImpl10)
        Me.DropDownSpeed.Label = "Speed"
        Me.DropDownSpeed.Name = "DropDownSpeed"
        Me.DropDownSpeed.ScreenTip = "Set the ticker speed from 1 to 10"
        Me.DropDownSpeed.SizeString = "12"
        '
        'CheckBoxHideTPshapes
        '
        Me.CheckBoxHideTPshapes.Label = "Hide shapes"
        Me.CheckBoxHideTPshapes.Name = "CheckBoxHideTPshapes"
        Me.CheckBoxHideTPshapes.ScreenTip = "Hide or show the TickerPoint enabled shapes"
        '
        'GroupText
        '
        Me.GroupText.Items.Add(Me.EditBoxErrorText)
        Me.GroupText.Items.Add(Me.EditBoxPrefixText)
        Me.GroupText.Items.Add(Me.EditBoxEmptyText)
        Me.GroupText.Items.Add(Me.EditBoxColumnSeparator)
        Me.GroupText.Items.Add(Me.EditBoxArticleSeparator)
        Me.GroupText.Label = "Text"
        Me.GroupText.Name = "GroupText"
        '
        'EditBoxErrorText
        '
        Me.EditBoxErrorText.Enabled = False
        Me.EditBoxErrorText.Label = "  Error"
        Me.EditBoxErrorText.Name = "EditBoxErrorText"
        Me.EditBoxErrorText.ScreenTip = "Display this text whenever the ticker or connection fails"
        Me.EditBoxErrorText.SizeString = "Error while retrieving"
        Me.EditBoxErrorText.Text = "Error while retrieving data..."
        '
        'EditBoxPrefixText
        '
        Me.EditBoxPrefixText.Enabled = False
        Me.EditBoxPrefixText.Label = "  Prefix"
        Me.EditBoxPrefixText.Name = "EditBoxPrefixText"
        Me.EditBoxPrefixText.ScreenTip = "Use this text as prefix of the ticker text"
        Me.EditBoxPrefixText.SizeString = "Error while retrieving"
        Me.EditBoxPrefixText.Text = Nothing
        '
        'EditBoxEmptyText
        '
        Me.EditBoxEmptyText.Enabled = False
        Me.EditBoxEmptyText.Label = "  Empty"
        Me.EditBoxEmptyText.Name = "EditBoxEmptyText"
        Me.EditBoxEmptyText.ScreenTip = "Display this text when no information is returned from the data connection"
        Me.EditBoxEmptyText.SizeString = "Error while retrieving"
        Me.EditBoxEmptyText.Text = "Currently no information..."
        '
        'EditBoxColumnSeparator
        '
        Me.EditBoxColumnSeparator.Enabled = False
        Me.EditBoxColumnSeparator.Label = " Column Separator"
        Me.EditBoxColumnSeparator.Name = "EditBoxColumnSeparator"
        Me.EditBoxColumnSeparator.ScreenTip = "Use this text as separator between 2 data records"
        Me.EditBoxColumnSeparator.SizeString = "Error while retrieving"
        Me.EditBoxColumnSeparator.Text = " * "
        '
        'EditBoxArticleSeparator
        '
        Me.EditBoxArticleSeparator.Enabled = False
        Me.EditBoxArticleSeparator.Label = " Article Separator"
        Me.EditBoxArticleSeparator.Name = "EditBoxArticleSeparator"
        Me.EditBoxArticleSeparator.ScreenTip = "Use this text as separator between 2 data records"
        Me.EditBoxArticleSeparator.SizeString = "Error while retrieving"
        Me.EditBoxArticleSeparator.Text = " * "
        '
        'GroupMiscellaneous
        '
        Me.GroupMiscellaneous.Items.Add(Me.ButtonMiscWebsite)
        Me.GroupMiscellaneous.Items.Add(Me.ButtonMiscHelp)
        Me.GroupMiscellaneous.Items.Add(Me.ButtonMiscCheckForUpdates)
        Me.GroupMiscellaneous.Items.Add(Me.Separator1)
        Me.GroupMiscellaneous.Items.Add(Me.ButtonMiscAbout)
        Me.GroupMiscellaneous.Label = "Miscellaneous"
        Me.GroupMiscellaneous.Name = "GroupMiscellaneous"
        '
        'ButtonMiscWebsite
        '
        Me.ButtonMiscWebsite.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonMiscWebsite.Image = My.Resources.Resources.website2
        Me.ButtonMiscWebsite.Label = "Website"
        Me.ButtonMiscWebsite.Name = "ButtonMiscWebsite"
        Me.ButtonMiscWebsite.ScreenTip = "Visit the ValneRio website"
        Me.ButtonMiscWebsite.ShowImage = True
        '
        'ButtonMiscHelp
        '
        Me.ButtonMiscHelp.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonMiscHelp.Image = My.Resources.Resources.help2
        Me.ButtonMiscHelp.Label = "Help"
        Me.ButtonMiscHelp.Name = "ButtonMiscHelp"
        Me.ButtonMiscHelp.ScreenTip = "Visit the support section"
        Me.ButtonMiscHelp.ShowImage = True
        '
        'ButtonMiscCheckForUpdates
        '
        Me.ButtonMiscCheckForUpdates.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonMiscCheckForUpdates.Image = My.Resources.Resources.checkforupdate2
        Me.ButtonMiscCheckForUpdates.Label = "Check for updates"
        Me.ButtonMiscCheckForUpdates.Name = "ButtonMiscCheckForUpdates"
        Me.ButtonMiscCheckForUpdates.ScreenTip = "Check for new product updates"
        Me.ButtonMiscCheckForUpdates.ShowImage = True
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        '
        'ButtonMiscAbout
        '
        Me.ButtonMiscAbout.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ButtonMiscAbout.Image = CType(resources.GetObject("ButtonMiscAbout.Image"), System.Drawing.Image)
        Me.ButtonMiscAbout.Label = "About"
        Me.ButtonMiscAbout.Name = "ButtonMiscAbout"
        Me.ButtonMiscAbout.ScreenTip = "About..."
        Me.ButtonMiscAbout.ShowImage = True
        '
        'RibbonTP
        '
        Me.Name = "RibbonTP"
        Me.RibbonType = "Microsoft.PowerPoint.Presentation"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.GroupSource.ResumeLayout(False)
        Me.GroupSource.PerformLayout()
        Me.BoxConnections.ResumeLayout(False)
        Me.BoxConnections.PerformLayout()
        Me.GroupSettings.ResumeLayout(False)
        Me.GroupSettings.PerformLayout()
        Me.Box1.ResumeLayout(False)
        Me.Box1.PerformLayout()
        Me.GroupText.ResumeLayout(False)
        Me.GroupText.PerformLayout()
        Me.GroupMiscellaneous.ResumeLayout(False)
        Me.GroupMiscellaneous.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents GroupSettings As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents GroupMiscellaneous As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ButtonMiscWebsite As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonMiscHelp As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonMiscCheckForUpdates As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Separator1 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents ButtonMiscAbout As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ToggleButtonScrollRightToLeft As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButtonScrollLeftToRight As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents Box1 As Microsoft.Office.Tools.Ribbon.RibbonBox
    Friend WithEvents EditBoxArticleSeparator As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents EditBoxEmptyText As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents EditBoxErrorText As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents ButtonRefresh As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents EditBoxPrefixText As Microsoft.Office.Tools.Ribbon.RibbonEditBox
    Friend WithEvents CheckBoxHideTPshapes As Microsoft.Office.Tools.Ribbon.RibbonCheckBox
    Friend WithEvents GroupSource As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents BoxConnections As Microsoft.Office.Tools.Ribbon.RibbonBox
    Friend WithEvents ToggleButtonFixedText As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButtonMicrosoftAccess As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButtonMicrosoftSQLServer As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButtonODBC As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButtonOLEDB As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButtonExcelFiles As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButtonTextFiles As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButtonXML As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents GroupText As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents DropDownSpeed As Microsoft.Office.Tools.Ribbon.RibbonDropDown
    Friend WithEvents ToggleButtonRSS As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents EditBoxColumnSeparator As Microsoft.Office.Tools.Ribbon.RibbonEditBox
End Class
