' Hooks a PowerPoint add-in into the host's events. It keeps a ribbon in step with the ticker
' settings stored on slide-master and layout shapes, and runs those tickers during a slide show.
' Startup builds the shared PPLIB object and its licensing, then wires the ribbon to this class;
' the presentation-open, new-presentation and selection events read TPProperties for shapes and
' switch ribbon controls on, off or checked to match. SlideShowBegin creates a TPRuntime for the
' show window, keeps the processes it starts, and launches two System.Timers timers: a one-shot
' one that pushes windows forward for about ten seconds, and a repeating one that unpauses the
' show and refocuses it. SlideShowNextSlide passes each new position to the runtime, and
' SlideShowEnd stops the runtime and the repeating timer. The fields _wn, _TPRuntime and
' _ListOfProcesses are shared between the event handlers and the timer handlers, which run on
' thread-pool threads.
Imports Microsoft.Office.Interop

<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.AddInBase

    ''' <summary>
    ''' One-shot timer armed at each show start; its handler spends about ten seconds activating the
    ''' show window and restoring the runtime's process windows, then stops itself.
    ''' </summary>
    Private WithEvents _tmrAfterSlideShowBegin As System.Timers.Timer
    ''' <summary>
    ''' Repeating timer that resumes a paused show and brings its window forward while a show runs;
    ''' Application_SlideShowEnd stops it.
    ''' </summary>
    Private WithEvents _tmrSlideShowViewState As System.Timers.Timer
    ''' <summary>
    ''' Show window from the latest SlideShowBegin, read by the one-shot timer handler; it is not
    ''' cleared when the show ends.
    ''' </summary>
    Private _wn As PowerPoint.SlideShowWindow
    ''' <summary>
    ''' Runtime for the current show, created at SlideShowBegin and stopped at SlideShowEnd. It
    ''' stays Nothing until a show passes the license check, which is why the other handlers test it
    ''' first.
    ''' </summary>
    Private _TPRuntime As TPRuntime
    ''' <summary>
    ''' Processes returned by TPRuntime.Start; the one-shot timer restores their main windows.
    ''' </summary>
    Private _ListOfProcesses As List(Of Process)

    ' Windows' user32: elsewhere the calls fail inside the callers' own error handling.
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    ''' <summary>
    ''' SlideShowBringToFront calls this with the main window handle of the matching PowerPoint
    ''' process.
    ''' </summary>
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' The one-shot timer handler calls this with command 9 (SW_RESTORE) for each runtime process
    ''' window that has a handle.
    ''' </summary>
    Private Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' Runs once when the add-in loads. PPLIB is built first because every later handler logs
    ''' through it or checks its licensing; the ribbon is customized only after that.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup

        PPLIB = New ValneRio.Library.Application
        With PPLIB
            .Company = modConstants._ProgramCompany
            .ProgramName = modConstants._ProgramName
            ' Passes 15 to the library's log delete threshold; what the number counts is decided
            ' inside that library.
            .Logging.LogDeleteThreshold = 15
        End With
        With PPLIB.Licensing
            .password = "YOUR_LICENSE_PASSWORD"
            ' With an empty product code, no product code is set and the license check below is
            ' skipped entirely.
            If modConstants._ProductCode <> "" Then
                .ProductCode = modConstants._ProductCode
            End If
            .ProductName = PPLIB.ProgramName
            .ProductVersion = My.Application.Info.Version.ToString()
            .Language = modConstants._Language

            If modConstants._ProductCode <> "" Then
                ' Neither licensed nor in demo: the user is told, but loading carries on. The
                ' blocking check is the one repeated in Application_SlideShowBegin. The Try keeps
                ' a failing log write or message box from stopping startup.
                If Not (.IsLicensed() OrElse .IsDemo()) Then
                    Try
                        PPLIB.Logging.LogMessageToFile("License problem or period expired.")
                        MsgBox("License problem or period expired.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    Catch
                    End Try
                End If
            End If
        End With


        ' Relies on Globals.Ribbons.Ribbon1 already existing, which follows from the host having
        ' called CreateRibbonExtensibilityObject.
        CustomizeRibbon()


    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown

    End Sub


    ''' <summary>
    ''' The VSTO runtime calls this to get the add-in's ribbon. It wraps one RibbonTP in a ribbon
    ''' manager, using the factory stored in the constructor.
    ''' </summary>
    Protected Overrides Function CreateRibbonExtensibilityObject() As Microsoft.Office.Core.IRibbonExtensibility

        Return Globals.Factory.GetRibbonFactory().CreateRibbonManager(New Microsoft.Office.Tools.Ribbon.IRibbonExtension() {New RibbonTP()})

    End Function

    ''' <summary>
    ''' Makes this class the ribbon's event handler so ribbon code can reach members such as
    ''' EnableTickerOptions, then sets the tab label.
    ''' </summary>
    Private Sub CustomizeRibbon()

        With Globals.Ribbons.Ribbon1
            .EventHandler = Me

            ' The version string looks like "16.0", and its major part is parsed: "16.0" gives 16
            ' and takes the second branch. Both branches set the same label, so the version does
            ' not change the result.
            Dim appVer() As String = Globals.ThisAddIn.Application.Version.Split(".")
            If CInt(appVer(0)) < 15 Then

                .Tab1.Label = modConstants._ProgramGroupName

            Else

                .Tab1.Label = modConstants._ProgramGroupName

            End If
        End With

    End Sub

    ''' <summary>
    ''' For a new presentation, sets the hide-shapes checkbox from the ticker shapes on the active
    ''' presentation's slide master and its custom layouts. It reads ActivePresentation, not Pres.
    ''' </summary>
    Private Sub Application_NewPresentation(ByVal Pres As Microsoft.Office.Interop.PowerPoint.Presentation) Handles Application.NewPresentation

        ' Reset first, so the box ends checked only if some enabled ticker shape asks to be
        ' hidden.
        Globals.Ribbons.Ribbon1.CheckBoxHideTPshapes.Checked = False

        ' Master shapes are searched before layout shapes. The first enabled shape with HideShape
        ' set checks the box and ends the whole search.
        For Each objShape As PowerPoint.Shape In Globals.ThisAddIn.Application.ActivePresentation.SlideMaster.Shapes
            Dim objTPInfo As New TPProperties(Globals.ThisAddIn.Application.ActivePresentation, objShape)
            If objTPInfo.Enabled Then
                If objTPInfo.HideShape Then
                    Globals.Ribbons.Ribbon1.CheckBoxHideTPshapes.Checked = True
                    Exit Sub
                End If
            End If
        Next

        For Each objLayout As PowerPoint.CustomLayout In Globals.ThisAddIn.Application.ActivePresentation.SlideMaster.CustomLayouts
            For Each objShape As PowerPoint.Shape In objLayout.Shapes
                Dim objTPInfo As New TPProperties(Globals.ThisAddIn.Application.ActivePresentation, objShape)

                If objTPInfo.Enabled Then
                    If objTPInfo.HideShape Then
                        Globals.Ribbons.Ribbon1.CheckBoxHideTPshapes.Checked = True
                        Exit Sub
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Same search as Application_NewPresentation. It also records whether any shape carries
    ''' enabled ticker info, which decides whether the option controls are switched on.
    ''' </summary>
    Private Sub Application_PresentationOpen(ByVal Pres As PowerPoint.Presentation) Handles Application.PresentationOpen

        Dim bTickerInfoSet As Boolean = False
        ' haal TPInfo uit bestand
        Globals.Ribbons.Ribbon1.CheckBoxHideTPshapes.Checked = False

        For Each objShape As PowerPoint.Shape In Globals.ThisAddIn.Application.ActivePresentation.SlideMaster.Shapes
            Dim objTPInfo As New TPProperties(Globals.ThisAddIn.Application.ActivePresentation, objShape)
            If objTPInfo.Enabled Then
                ' Set for any enabled shape, whether hidden or not.
                bTickerInfoSet = True

                If objTPInfo.HideShape Then
                    Globals.Ribbons.Ribbon1.CheckBoxHideTPshapes.Checked = True
                    ' Returns before AllControlsEnabled runs, so when a hidden ticker shape is
                    ' found the ribbon's enabled state is left as it was.
                    Exit Sub
                End If
            End If
        Next

        For Each objLayout As PowerPoint.CustomLayout In Globals.ThisAddIn.Application.ActivePresentation.SlideMaster.CustomLayouts
            For Each objShape As PowerPoint.Shape In objLayout.Shapes
                Dim objTPInfo As New TPProperties(Globals.ThisAddIn.Application.ActivePresentation, objShape)

                If objTPInfo.Enabled Then
                    bTickerInfoSet = True

                    If objTPInfo.HideShape Then
                        Globals.Ribbons.Ribbon1.CheckBoxHideTPshapes.Checked = True
                        Exit Sub
                    End If
                End If
            Next
        Next

        ' Show correct Tab
        AllControlsEnabled(bTickerInfoSet)

    End Sub

    ''' <summary>
    ''' When a show begins, checks the license again, then starts the ticker runtime and both
    ''' timers. Any exception is logged and shown; a failure part-way leaves the later steps undone,
    ''' e.g. no timers if TPRuntime.Start throws.
    ''' </summary>
    Private Sub Application_SlideShowBegin(ByVal Wn As PowerPoint.SlideShowWindow) Handles Application.SlideShowBegin

        Try
            PPLIB.Logging.LogMessageToFile("Slideshow begin of " & Wn.Presentation.FullName)

            With PPLIB.Licensing
                ' Unlike the startup check, this one does not depend on a product code, and it
                ' blocks the show's ticker setup: no runtime and no timers are created.
                If Not (.IsLicensed() OrElse .IsDemo()) Then
                    MsgBox("License problem or period expired.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                    Exit Sub
                End If

            End With

            ' Kept for the one-shot timer handler, which activates this window.
            _wn = Wn
            _TPRuntime = New TPRuntime(Wn)
            ' The returned processes are stored so the one-shot timer can restore their windows.
            _ListOfProcesses = _TPRuntime.Start()
            ' Gives the runtime its starting position; SlideShowNextSlide does the same for every
            ' later slide.
            _TPRuntime.ActiveSlide = Wn.View.CurrentShowPosition

            ' Bring slideshow to front after slideshowbegin
            ' Set timer for multiple tries
            _tmrAfterSlideShowBegin = New Timers.Timer()
            With _tmrAfterSlideShowBegin
                ' With AutoReset False it fires once, one second after the show starts; its
                ' handler also stops it in a Finally.
                .AutoReset = False
                .Interval = 1000 ' 1000
                .Start()
            End With

            ' Set timer for viewstate 
            _tmrSlideShowViewState = New Timers.Timer()
            With _tmrSlideShowViewState
                ' Fires every 10 s until Application_SlideShowEnd stops it.
                .AutoReset = True
                .Interval = 10000 ' 10000 = 10 sec
                .Start()
            End With
        Catch ex As Exception
            PPLIB.Logging.LogMessageToFile("Slideshow begin error " & ex.Message)
            MsgBox("Slideshow begin error " & ex.Message, MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End Try

    End Sub

    ''' <summary>
    ''' On Error Resume Next lets each step run even if logging or stopping the runtime throws. Only
    ''' the repeating timer is stopped here; the one-shot timer ends on its own.
    ''' </summary>
    Private Sub Application_SlideShowEnd(ByVal Pres As PowerPoint.Presentation) Handles Application.SlideShowEnd

        On Error Resume Next
        PPLIB.Logging.LogMessageToFile("Slideshow end of " & Pres.FullName)

        If _TPRuntime IsNot Nothing Then
            _TPRuntime.Stop()
        End If

        If _tmrSlideShowViewState IsNot Nothing Then
            _tmrSlideShowViewState.Stop()

        End If


    End Sub

    ''' <summary>
    ''' Keeps the runtime's active slide equal to the show position on every slide change. Nothing
    ''' happens before a runtime exists, and errors are dropped so navigation is not interrupted.
    ''' </summary>
    Private Sub Application_SlideShowNextSlide(ByVal Wn As PowerPoint.SlideShowWindow) Handles Application.SlideShowNextSlide

        Try
            If _TPRuntime IsNot Nothing Then
                _TPRuntime.ActiveSlide = Wn.View.CurrentShowPosition
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Drives the ribbon's enabled state from the selection. Normal slide view disables everything.
    ''' In slide master view, a selected text box or a title, centre title or subtitle placeholder
    ''' loads that shape's ticker settings.
    ''' </summary>
    Private Sub Application_WindowSelectionChange(ByVal Sel As PowerPoint.Selection) Handles Application.WindowSelectionChange

        Select Case Globals.ThisAddIn.Application.ActiveWindow.ActivePane.ViewType

            Case PowerPoint.PpViewType.ppViewSlide
                ' Case Else is the only case, so any selection type in slide view disables the
                ' controls.
                Select Case Sel.Type
                    Case Else
                        AllControlsDisabled()

                End Select

            Case PowerPoint.PpViewType.ppViewSlideMaster
                Select Case Sel.Type
                    Case PowerPoint.PpSelectionType.ppSelectionShapes

                        ' The type is read from the whole shape range, and the first shape of the
                        ' range is the one loaded.
                        If Sel.ShapeRange.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then
                            Dim sh As PowerPoint.Shape = Sel.ShapeRange.Item(1)
                            EnableTickerOptions(sh)
                            Exit Sub

                        ElseIf Sel.ShapeRange.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder Then
                            ' Other shape types and other placeholder types fall through, leaving
                            ' the ribbon unchanged.
                            Select Case Sel.ShapeRange.PlaceholderFormat.Type
                                Case PowerPoint.PpPlaceholderType.ppPlaceholderTitle, _
                                     PowerPoint.PpPlaceholderType.ppPlaceholderCenterTitle, PowerPoint.PpPlaceholderType.ppPlaceholderSubtitle

                                    Dim sh As PowerPoint.Shape = Sel.ShapeRange.Item(1)
                                    EnableTickerOptions(sh)
                                    Exit Sub
                            End Select

                        End If

                    ' A slide, text or empty selection in master view disables the controls.
                    Case Else
                        AllControlsDisabled()
                End Select

            Case Else
                AllControlsDisabled()
                Exit Sub

        End Select


    End Sub

    ''' <summary>
    ''' Switches off every source toggle, the refresh button and all ticker options. Only Enabled is
    ''' touched; checked states and texts stay as they are.
    ''' </summary>
    Private Sub AllControlsDisabled()

        With Globals.Ribbons.Ribbon1
            .ToggleButtonFixedText.Enabled = False
            .ToggleButtonMicrosoftAccess.Enabled = False
            .ToggleButtonMicrosoftSQLServer.Enabled = False
            .ToggleButtonODBC.Enabled = False
            .ToggleButtonOLEDB.Enabled = False
            .ToggleButtonExcelFiles.Enabled = False
            .ToggleButtonTextFiles.Enabled = False
            .ToggleButtonXML.Enabled = False
            .ToggleButtonRSS.Enabled = False
            .ButtonRefresh.Enabled = False

            .ToggleButtonScrollRightToLeft.Enabled = False
            .ToggleButtonScrollLeftToRight.Enabled = False
            .EditBoxEmptyText.Enabled = False
            .EditBoxErrorText.Enabled = False
            .EditBoxColumnSeparator.Enabled = False
            .EditBoxArticleSeparator.Enabled = False
            .EditBoxPrefixText.Enabled = False
            .DropDownSpeed.Enabled = False
        End With


    End Sub

    ''' <summary>
    ''' Source toggles are always enabled. Refresh and the ticker options are enabled only when
    ''' TickerInfoSet is True; False does not disable them, so they keep whatever state they had.
    ''' </summary>
    Private Sub AllControlsEnabled(ByVal TickerInfoSet As Boolean)

        With Globals.Ribbons.Ribbon1
            .ToggleButtonFixedText.Enabled = True
            .ToggleButtonMicrosoftAccess.Enabled = True
            .ToggleButtonMicrosoftSQLServer.Enabled = True
            .ToggleButtonODBC.Enabled = True
            .ToggleButtonOLEDB.Enabled = True
            .ToggleButtonExcelFiles.Enabled = True
            .ToggleButtonTextFiles.Enabled = True
            .ToggleButtonXML.Enabled = True
            .ToggleButtonRSS.Enabled = True

            If TickerInfoSet Then
                .ButtonRefresh.Enabled = True
                .ToggleButtonScrollRightToLeft.Enabled = True
                .ToggleButtonScrollLeftToRight.Enabled = True
                .EditBoxEmptyText.Enabled = True
                .EditBoxErrorText.Enabled = True
                .EditBoxColumnSeparator.Enabled = True
                .EditBoxArticleSeparator.Enabled = True
                .EditBoxPrefixText.Enabled = True
                .DropDownSpeed.Enabled = True
            End If

        End With


    End Sub


    ''' <summary>
    ''' Loads one shape's ticker settings into the ribbon. The master-view selection handler calls
    ''' it, and it is public so code holding this class can call it too.
    ''' </summary>
    Public Sub EnableTickerOptions(ByVal sh As PowerPoint.Shape)

        ' With no shape, only the source buttons are enabled, and right-to-left is checked as the
        ' default direction.
        If sh Is Nothing Then
            AllControlsEnabled(False)

            Globals.Ribbons.Ribbon1.ToggleButtonScrollRightToLeft.Checked = True

            Exit Sub
        End If

        With Globals.Ribbons.Ribbon1
            ' tickerinfo ophalen
            Dim objTPInfo As New TPProperties(Globals.ThisAddIn.Application.ActivePresentation, sh)
            ' The option controls are enabled only when the shape's ticker info is enabled.
            AllControlsEnabled(objTPInfo.Enabled())

            With objTPInfo

                ' Checks the toggle for the stored connection type. Only that one toggle is set to
                ' True; the others are cleared only in the Case Else branch.
                Select Case .Connection.Type
                    Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.FixedText
                        Globals.Ribbons.Ribbon1.ToggleButtonFixedText.Checked = True

                    Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable
                        With Globals.Ribbons.Ribbon1
                            ' A database type not listed here leaves every database toggle as it
                            ' was.
                            Select Case objTPInfo.Connection.Database.Type
                                Case ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftAccess
                                    .ToggleButtonMicrosoftAccess.Checked = True

                                Case ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.ODBC
                                    .ToggleButtonODBC.Checked = True

                                Case ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftOLEDB
                                    .ToggleButtonOLEDB.Checked = True

                                Case ValneRio.TickerPoint.Library.TPConnection.DatabaseConnection.enumDatabaseTypes.MicrosoftSQLServer
                                    .ToggleButtonMicrosoftSQLServer.Checked = True

                            End Select
                        End With

                    Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.ExcelSpreadSheet
                        Globals.Ribbons.Ribbon1.ToggleButtonExcelFiles.Checked = True

                    Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.TextFile
                        Globals.Ribbons.Ribbon1.ToggleButtonTextFiles.Checked = True

                    Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.XML
                        Globals.Ribbons.Ribbon1.ToggleButtonXML.Checked = True

                    Case ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.RSSFeed
                        Globals.Ribbons.Ribbon1.ToggleButtonRSS.Checked = True

                    Case Else
                        With Globals.Ribbons.Ribbon1
                            .ToggleButtonFixedText.Checked = False
                            .ToggleButtonMicrosoftAccess.Checked = False
                            .ToggleButtonODBC.Checked = False
                            .ToggleButtonOLEDB.Checked = False
                            .ToggleButtonMicrosoftSQLServer.Checked = False
                            .ToggleButtonExcelFiles.Checked = False
                            .ToggleButtonTextFiles.Checked = False
                            .ToggleButtonXML.Checked = False
                            .ToggleButtonRSS.Checked = False
                        End With
                End Select

                ' A direction not listed here leaves both direction toggles untouched.
                Select Case .TickerDirection
                    Case TPProperties.enumTickerDirection.RightToLeft
                        With Globals.Ribbons.Ribbon1
                            .ToggleButtonScrollRightToLeft.Checked = True
                            .ToggleButtonScrollLeftToRight.Checked = False
                        End With

                    Case TPProperties.enumTickerDirection.LeftToRight
                        With Globals.Ribbons.Ribbon1
                            .ToggleButtonScrollRightToLeft.Checked = False
                            .ToggleButtonScrollLeftToRight.Checked = True
                        End With

                End Select

                ' This is in a different WITH-statement, because it gives error if a combobox is empty 
                With Globals.Ribbons.Ribbon1
                    ' The stored separators and texts are copied into the edit boxes as they are.
                    .EditBoxColumnSeparator.Text = objTPInfo.ColumnSeparator
                    .EditBoxArticleSeparator.Text = objTPInfo.ArticleSeparator
                    .EditBoxEmptyText.Text = objTPInfo.EmptyText
                    .EditBoxErrorText.Text = objTPInfo.ErrorText
                    .EditBoxPrefixText.Text = objTPInfo.PrefixText
                    ' Speed counts from 1 and the dropdown index from 0: Speed 1 selects item 0,
                    ' and Speed 3 selects item 2.
                    .DropDownSpeed.SelectedItemIndex = CInt(objTPInfo.Speed - 1)
                End With

                If objTPInfo.Connection.Type = ValneRio.TickerPoint.Library.TPConnection.enumConnectionTypes.DatabaseTable Then
                    ' Only database connections are bound here; the other connection types are
                    ' not.
                    objTPInfo.Bind()
                End If

                ' Mirrors the shape's HideShape setting in the checkbox, so it matches the last
                ' shape loaded.
                Globals.Ribbons.Ribbon1.CheckBoxHideTPshapes.Checked = objTPInfo.HideShape

                sh.Visible = Not objTPInfo.HideShape Or Microsoft.Office.Core.MsoTriState.msoFalse
            End With
        End With

    End Sub

    ''' <summary>
    ''' Runs once, one second after the show starts, on a thread-pool thread, so its sleeps do not
    ''' block PowerPoint's UI thread. It makes two passes of ten 500 ms steps, about 10 s in all.
    ''' Each step of the first pass activates the show window and restores the runtime's process
    ''' windows; the second pass only activates the show window.
    ''' </summary>
    Private Sub _tmrAfterSlideShowBegin_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _tmrAfterSlideShowBegin.Elapsed
        ' for 5 sec, set slideshow to front
        Try
            Try
                Dim interval As Double = 500
                ' The loop counter is Integer and steps by 500: 1, 501, ..., 4501 gives ten steps.
                For sec As Integer = 1 To 5000 Step interval
                    Try
                        ' Each call has its own Try, so a failed activation does not skip
                        ' restoring the process windows in the same step.
                        If _wn IsNot Nothing Then
                            If Globals.ThisAddIn.Application.SlideShowWindows.Count > 0 Then
                                _wn.Activate()
                            End If
                        End If

                    Catch ex As Exception
                    End Try

                    Try
                        ' A process with no main window yields handle 0 and is skipped.
                        For Each prc As Process In _ListOfProcesses
                            Dim hWnd As Long = prc.MainWindowHandle.ToInt32
                            If hWnd > 0 Then
                                hWnd = ShowWindow(hWnd, 9)
                            End If
                        Next
                    Catch ex As Exception
                    End Try


                    Threading.Thread.Sleep(interval)
                Next
            Catch ex As Exception
            End Try

            ' 2019-10-01
            ' Do again, in case slideshow is NOT at front (at internal monitor)
            ' Because of get focus to preview window
            Try
                Dim interval As Double = 500
                For sec As Integer = 1 To 5000 Step interval
                    ' The Try wraps the whole loop rather than each step, so any exception ends
                    ' this second pass at once.
                    If Globals.ThisAddIn.Application.SlideShowWindows.Count > 0 Then
                        _wn.Activate()
                    End If
                    Threading.Thread.Sleep(interval)
                Next

            Catch ex As Exception
            End Try
            ' 2019-10-01

        Catch ex As Exception
        Finally
            ' Stops the timer even after an exception; AutoReset False already keeps it from
            ' firing again.
            _tmrAfterSlideShowBegin.Stop()
        End Try

    End Sub

    ''' <summary>
    ''' Runs every 10 s while a show is on, and does nothing unless there is an active presentation
    ''' and at least one show window. The first step sets a paused show running; the second brings
    ''' the show window forward by presentation name. An error left after the retries is logged here
    ''' instead of escaping, since the timer would swallow it unseen.
    ''' </summary>
    Private Sub _tmrSlideShowViewState_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _tmrSlideShowViewState.Elapsed
        ' Check the viewstate of the slide show: sometimes it is paused, when two external apps are open (Outlook end Word).

        ' Code for in the eventhandler of a timer: when an unhandled exception occurs, the default behavior is to crash the application. 
        ' The timer swallows the exception and silently completes the task; the application never crashes but relentlessly continues. Very undesirable.

        Try
            If Globals.ThisAddIn.Application IsNot Nothing Then
                If Globals.ThisAddIn.Application.ActivePresentation IsNot Nothing Then
                    If Globals.ThisAddIn.Application.SlideShowWindows.Count > 0 Then

                        ' Up to five counted attempts, with 20 ms between failures.
                        For attempt As Integer = 1 To 5 Step 1
                            Try
                                ' overdekt error: 
                                ' Call web service: Microsoft.Office.Interop.PowerPoint.View.get_State RPC error

                                If Globals.ThisAddIn.Application.ActivePresentation.SlideShowWindow.View.State = PowerPoint.PpSlideShowState.ppSlideShowPaused Then
                                    Globals.ThisAddIn.Application.ActivePresentation.SlideShowWindow.View.State = PowerPoint.PpSlideShowState.ppSlideShowRunning
                                End If
                                ' Success leaves the retry loop without sleeping.
                                Exit For

                            Catch ex As Exception
                                If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                                    ' A busy server (RPC_E_SERVERCALL_RETRYLATER) or a call made
                                    ' during an input-synchronous call
                                    ' (RPC_E_CANTCALLOUT_ININPUTSYNCCALL) does not use up an
                                    ' attempt. Decrementing the counter repeats the same attempt,
                                    ' and this goes on for as long as those errors keep coming.
                                    attempt = attempt - 1
                                ElseIf ex.Message.Contains("(RPC_E_CANTCALLOUT_ININPUTSYNCCALL)") Then
                                    attempt = attempt - 1
                                Else
                                    ' Any other error uses up an attempt. On the fifth it is
                                    ' rethrown and reaches the log below, so the bring-to-front
                                    ' step is skipped on that tick.
                                    If attempt >= 5.0 Then
                                        Throw New Exception(ex.Message)
                                    End If
                                End If
                                Threading.Thread.Sleep(20)
                            End Try
                        Next

                        ' When there is a window of the presention that is not with the right title then put the slideshow in front 
                        For attempt As Integer = 1 To 5 Step 1
                            Try

                                ' Window titles hold the file name of the presentation, not its
                                ' path, so that name is looked for.
                                SlideShowBringToFront(Globals.ThisAddIn.Application.ActivePresentation.Name)

                                ' Once the call returns, there is nothing left to retry.
                                Exit For

                            Catch ex As Exception
                                If ex.Message.Contains("(RPC_E_SERVERCALL_RETRYLATER)") Then
                                    ' Same retry rule as the first step: busy or input-sync errors
                                    ' repeat the attempt, and other errors count toward five.
                                    attempt = attempt - 1
                                ElseIf ex.Message.Contains("(RPC_E_CANTCALLOUT_ININPUTSYNCCALL)") Then
                                    attempt = attempt - 1
                                Else
                                    If attempt >= 5.0 Then
                                        Throw New Exception(ex.Message)
                                    End If
                                End If
                                Threading.Thread.Sleep(20)
                            End Try
                        Next

                    End If
                End If
            End If

        Catch ex As Exception
            ' An error left from either step ends here as one log line; the repeating timer keeps
            ' firing.
            PPLIB.Logging.LogMessageToFile("ViewState error " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Brings the show forward in two ways. First it sets foreground on a PowerPoint or viewer
    ''' process whose window title holds the presentation name in brackets; then it activates the
    ''' first show window, advances it from position 0, sets it running and hides the pointer. On
    ''' Error Resume Next passes over any failing step and runs the next.
    ''' </summary>
    Private Sub SlideShowBringToFront(ByVal name As String)

        On Error Resume Next
        ' When there is a window of the presention that is not with the right title then put the slideshow in front 
        Dim POWERPNT As Microsoft.Office.Interop.PowerPoint.Application = Globals.ThisAddIn.Application
        Dim retVal As Long

        ' Bring slideshowwindow to the front
        Dim SlideshowFound As Boolean = False
        For Each P As Process In System.Diagnostics.Process.GetProcesses
            If P.MainWindowTitle.Length > 0 Then
                ' Process names are compared exactly, so only these four names are considered.
                If P.ProcessName = "POWERPNT" Or P.ProcessName = "POWERPNT.EXE" Or P.ProcessName = "PPTVIEW" Or P.ProcessName = "PPTVIEW.EXE" Then

                    ' Extensions are removed longest first, so ".pptx" goes before ".ppt":
                    ' "Deck.pptx" becomes "Deck", not "Deckx".
                    Dim st As String = name
                    st = st.Replace(".pptx", "")
                    st = st.Replace(".ppsx", "")
                    st = st.Replace(".pptm", "")
                    st = st.Replace(".ppsm", "")
                    st = st.Replace(".ppt", "")
                    st = st.Replace(".pps", "")

                    ' The full name is tried first, e.g. "[Deck.pptx]". Only if that fails and the
                    ' name has a known extension is the stripped form "[Deck]" tried.
                    If P.MainWindowTitle.Contains("[" & name & "]") Then
                        SlideshowFound = True
                    ElseIf name.Contains(".ppt") Or name.Contains(".pps") Or name.Contains(".pptx") Or name.Contains(".ppsx") Or name.Contains(".pptm") Or name.Contains(".ppsm") Then
                        If P.MainWindowTitle.Contains("[" & st & "]") Then
                            SlideshowFound = True
                        End If
                    End If

                    If SlideshowFound Then
                        Dim WinTitle As String = P.MainWindowTitle
                        FindWindow(Nothing, WinTitle)
                        ' A handle of 0 means no main window, and the search goes on with later
                        ' processes.
                        retVal = P.MainWindowHandle.ToInt32
                        If retVal > 0 Then
                            retVal = SetForegroundWindow(retVal)
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        If POWERPNT IsNot Nothing Then
            ' The Exit For at the end means only the first show window (index 1) is handled.
            For wInd As Integer = 1 To POWERPNT.SlideShowWindows.Count
                If POWERPNT.SlideShowWindows.Count > 0 Then
                    POWERPNT.SlideShowWindows(wInd).Activate()
                End If

                ' When the show position reads 0, the view is advanced once with Next before the
                ' show is set running.
                If (POWERPNT.SlideShowWindows(wInd).View.CurrentShowPosition = 0) Then
                    POWERPNT.SlideShowWindows(wInd).View.Next()
                End If

                POWERPNT.SlideShowWindows(wInd).View.State = PowerPoint.PpSlideShowState.ppSlideShowRunning

                ' The pointer is hidden for the whole show, not just until it next moves.
                POWERPNT.SlideShowWindows(wInd).View.PointerType = PowerPoint.PpSlideShowPointerType.ppSlideShowPointerAlwaysHidden
                Exit For
            Next
        End If

    End Sub

#Region "VSTO generated code"

    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' Host application object, set in Initialize. Because it is WithEvents, the Application
    ''' handlers above receive PowerPoint's events.
    ''' </summary>
    Friend WithEvents Application As Global.Microsoft.Office.Interop.PowerPoint.Application

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        ' The factory is stored globally here, before CreateRibbonExtensibilityObject and
        ' InitializeControls use Globals.Factory.
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    'NOTE: The following procedure is required by the VSTO Designer
    'It can be modified using the VSTO Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Application must be set before any of its events can reach this class. Globals.ThisAddIn
        ' lets the handlers and other code reach this instance.
        Me.Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.PowerPoint.Application)(GetType(Global.Microsoft.Office.Interop.PowerPoint.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises Startup, which runs ThisAddIn_Startup.
        Me.OnStartup()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub InitializeDataBindings()
        ' Binding runs between BeginInit and EndInit on this add-in and its task panes.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' Cached data is filled only when a data host exists and its cache is initialized.
        If (Not (Me.DataHost) Is Nothing) Then
            If Me.DataHost.IsCacheInitialized Then
                Me.DataHost.FillCachedData(Me)
            End If
        End If

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BindToData()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)

    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
        ' Creates the task pane collection owned by this add-in; OnShutdown disposes it.
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()

    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)

    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub OnShutdown()
        ' Task panes are disposed before the base shutdown runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()

    End Sub

#End Region

End Class
