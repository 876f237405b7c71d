#Region "****************** NameSpace *****************"

Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Microsoft.Reporting.WinForms
Imports System.IO

#End Region

Namespace Pelvera.ReportViewer.Manager
    ''' <summary>
    ''' Preview form around rvMain. It switches between two toolbars and holds page setup values
    ''' that are copied to and from ReportProperties.
    ''' </summary>
    Friend Class frmMain
#Region "****************** Variable *****************"
        ''' <summary>
        ''' To get/set the component name
        ''' </summary>
        ''' <remarks></remarks>
        Private m_ComponentName As String = "Pelvera RVM - frmMain"
        ''' <summary>
        ''' To get the total number of pages in report
        ''' </summary>
        ''' <remarks></remarks>
        Public TotalNumberOfPages As Integer = 0
        ''' <summary>
        ''' To get/Set the default page settings of the report
        ''' </summary>
        ''' <remarks></remarks>
        Public ReportPageSettings As ReportPageSettings
        ''' <summary>
        ''' To set page setup to report
        ''' </summary>
        ''' <remarks></remarks>
        Public PageSetupDialog As PageSetupDialog
        ''' <summary>
        ''' Built from the page setup dialog's PrinterSettings in both DisableToolBarControl and
        ''' EnableToolBarControl.
        ''' </summary>
        Public PageSettings As PageSettings
        ''' <summary>
        ''' Set Left margin to the report
        ''' </summary>
        ''' <remarks></remarks>
        Public PageLeftMargin As Double = 0.0
        ''' <summary>
        ''' Set Right margin to the report
        ''' </summary>
        ''' <remarks></remarks>
        Public PageRightMargin As Double = 0.0
        ''' <summary>
        ''' Set Top margin to the report
        ''' </summary>
        ''' <remarks></remarks>
        Public PageTopMargin As Double = 0.0
        ''' <summary>
        ''' Set Bottom margin to the report
        ''' </summary>
        ''' <remarks></remarks>
        Public PageBottomMargin As Double = 0.0
        ''' <summary>
        ''' Set Height size to the report
        ''' </summary>
        ''' <remarks></remarks>
        Public PaperHeightSize As Double = 0.0
        ''' <summary>
        ''' Set Width size to the report
        ''' </summary>
        ''' <remarks></remarks>
        Public PaperWidthSize As Double = 0.0
        ''' <summary>
        ''' Set Paper Name size to the report
        ''' </summary>
        ''' <remarks></remarks>
        Public PaperName As String = ""
        ''' <summary>
        ''' Set Landscape Mode to the report
        ''' </summary>
        ''' <remarks>Landscape 0 for Portrait, 1 for Landscape</remarks>
        Public IsLandscapeMode As Boolean = False
        ''' <summary>
        ''' Import to main class
        ''' </summary>
        ''' <remarks></remarks>
        Private m_ReportManager As Main
#End Region

#Region "****************** New *****************"
        ''' <summary>
        ''' Constructor of New Form.
        ''' </summary>
        ''' <param name="reportManager"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal reportManager As Main)
            MyBase.New()

            ' If InitializeComponent throws, m_ReportManager has not been assigned yet. The catch
            ' therefore logs through the reportManager parameter and not the field.
            Try
                'Initializing the components of the form.
                InitializeComponent()
                'Import to main class
                m_ReportManager = reportManager
            Catch ex As Exception
                'Capture the Error to Log
                reportManager.WriteToLog(m_ComponentName, "Main", Err.Number.ToString(), ex.Message)
            End Try
        End Sub
#End Region

#Region "******************* Interface Method *****************"
#Region "****************** Form - Events *****************"
        ''' <summary>
        ''' To cancel the report rendering
        ''' </summary>
        ''' <param name="sender">The parameter of the FormClosing event</param>
        ''' <param name="e">The parameter of the FormClosing event</param>
        ''' <remarks>The event is raised when the form is closing</remarks>
        Private Sub rvMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            ' Rendering is cancelled on every close, whether or not a report is still rendering.
            Try

                If Not (Me.rvMain Is Nothing) Then
                    ' A timeout of -1 makes CancelRendering wait until background rendering has
                    ' stopped, so closing blocks until the viewer is idle.
                    Me.rvMain.CancelRendering(-1)
                End If

            Catch ex As Exception
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name & " - Cancel Rendering", Err.Number.ToString(), ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' To initialize the form when it loads
        ''' </summary>
        ''' <param name="sender">The parameter of the Load event</param>
        ''' <param name="e">The parameter of the Load event</param>
        ''' <remarks>Sets the form size, visibility and toolbar controls</remarks>
        Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' The viewer is sized first, then the form's visibility follows IsShowGUI, so the form
            ' can load and stay hidden.
            Try
                'Set the Form Size
                Me.SetFormSize(sender, e)
                'To show the Form
                Me.Visible = m_ReportManager.InstRdlGenerator.IsShowGUI
                'To set the default of the report
                rvMain.ShowToolBar = True
                ' tsMain is undocked at x=500 and is added to Controls before rvMain, so it draws
                ' on top of the viewer's own toolbar row. tsExtendedMain stays hidden until
                ' EnableToolBarControl runs.
                tsMain.Visible = True

                ' Enabling the chart button does not show it; it stays invisible until its Visible
                ' property is set to True.
                If m_ReportManager.InstRdlGenerator.IsChartEnabled = True Then
                    tsMainBtnChart.Enabled = True
                Else
                    tsMainBtnChart.Enabled = False
                End If
                'Enable and disable toolbar controls
                Me.DisableToolBarControl()
            Catch ex As Exception
                'Failed log details
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' To dispose the Report object
        ''' </summary>
        ''' <param name="sender">The parameter of object Disposed event</param>
        ''' <param name="e">The parameter of object Disposed event</param>
        ''' <remarks>The event raised when the form is disposed by calling the Dispose method.</remarks>
        Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
            ' Releasing the report is tied to disposal. FormClosing only cancels rendering.
            Try
                'Release the report and close the form.
                Me.CloseForm()

            Catch ex As Exception
                'Failed log details
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Raises the KeyDown event
        ''' </summary>
        ''' <param name="sender">The parameter of KeyDown event</param>
        ''' <param name="e">The parameter of KeyDown event</param>
        ''' <remarks>The KeyDown event is raised when a key on the keyboard is pressed.</remarks>
        Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            ' KeyPreview is True on the form, so F5 reaches this handler before the focused child
            ' control sees it.
            Try
                'Capture the F5 key is pressed the Function being called.
                If e.KeyValue = Keys.F5 Then
                    'Calling the EvalFunction.
                    Me.PerformKeyEvengts(e.KeyValue)
                    ' The key is marked handled so it is not passed on to the focused control
                    ' after the refresh.
                    e.Handled = True
                End If
            Catch ex As Exception
                'Failed log details
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub
#End Region

#Region "****************** Report Viewer - Events *****************"
        ''' <summary>
        ''' To call of the Page Navigation event
        ''' </summary>
        ''' <param name="sender">
        ''' The parameter of Page Navigation event can be accessed by this argument.
        ''' </param>
        ''' <param name="e">
        ''' The parameter of Page Navigation event can be accessed by this argument.
        ''' </param>
        ''' <remarks>The PageNavigation event is raised when a Next Page, Previous Page, First Page, or Last Page navigation event occurs in the ReportViewer control.</remarks>
        Private Sub rvMain_PageNavigation(ByVal sender As Object, ByVal e As PageNavigationEventArgs) Handles rvMain.PageNavigation
        End Sub
        ''' <summary>
        ''' To call of the Print Click event "To show evaluation message"
        ''' </summary>
        ''' <param name="sender">
        ''' The parameter of Print Click event can be accessed by this argument.
        ''' </param>
        ''' <param name="e">
        ''' The parameter of Print Click event can be accessed by this argument.
        ''' </param>
        ''' <remarks>The Print event is raised when the user clicks the button to print the report in the toolbar of the ReportViewer control.</remarks>
        Private Sub ReportViewer_Print(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles rvMain.Print
            Try
                ' Outside evaluation mode the event passes through and printing goes ahead. In
                ' evaluation mode the print is cancelled and the warning is shown after the cursor
                ' has been restored.
                If m_ReportManager.InstRdlGenerator.IsEval Then
                    'Change Cursor from Default to the WaitCursor.
                    Me.Cursor = Cursors.WaitCursor
                    'Cancel the Print Click.
                    e.Cancel = True
                    'Change Cursor from WaitCursor to the Default.
                    Me.Cursor = Cursors.Default
                    'Capture the Eval message.
                    MessageBox.Show(m_ReportManager.InstRdlGenerator.EvalMessage, m_ReportManager.InstRdlGenerator.ComponentName.ToString, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Catch ex As Exception
                'Failed log details
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' To call the Render begin event
        ''' </summary>
        ''' <param name="sender">The parameter of Render begin event can be accessed by this argument.</param>
        ''' <param name="e">The parameter of Render begin event can be accessed by this argument.</param>
        ''' <remarks>The RenderingBegin event is raised before a report begins to render the output on the ReportViewer control.</remarks>
        Private Sub ReportViewer_RenderBegin(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles rvMain.RenderingBegin
        End Sub
        ''' <summary>
        ''' To call the Render complete event
        ''' </summary>
        ''' <param name="sender">The parameter of Render complete event can be accessed by this argument.</param>
        ''' <param name="e">The parameter of Render complete event can be accessed by this argument.</param>
        ''' <remarks>The RenderingComplete event is raised after the rendering operation completes on the ReportViewer control.</remarks>
        Private Sub ReportViewer_RenderComplete(ByVal sender As Object, ByVal e As Microsoft.Reporting.WinForms.RenderingCompleteEventArgs) Handles rvMain.RenderingComplete
        End Sub
        ''' <summary>
        ''' To set rdlc report error 
        ''' </summary>
        ''' <param name="sender">The parameter of report error event can be accessed by this argument.</param>
        ''' <param name="e">The parameter of report error event can be accessed by this argument.</param>
        ''' <remarks>The ReportError event is raised when the ReportViewer control incurs a processing or rendering failure.</remarks>
        Private Sub ReportViewer_Error(ByVal sender As Object, ByVal e As ReportErrorEventArgs) Handles rvMain.ReportError
            ' ReportError handler. It joins the messages of the whole InnerException chain with
            ' spaces, so outer "A" with inner "B" is logged as "A B". e.Handled is left False, so
            ' the viewer still shows the error itself.
            Dim ExceptionMessage As String = ""
            Dim ExceptionSource As String = ""

            ' Any failure while building the message is rethrown wrapped in a new Exception, and
            ' it leaves the event handler.
            Try
                'Get the inner exception message and source while error occur.
                Dim tempInner As Exception
                ExceptionMessage = ""
                ExceptionSource = ""

                'Get the first exception message and source when error occur.
                ExceptionMessage = e.Exception.Message
                ExceptionSource = e.Exception.Source

                tempInner = e.Exception.InnerException
                Do While tempInner IsNot Nothing

                    ExceptionMessage = ExceptionMessage + " " + tempInner.Message
                    ExceptionSource = tempInner.Source

                    tempInner = tempInner.InnerException
                Loop

                ' The source collected in the loop is replaced here, so the log component is
                ' always "Pelvera RVM - Report Error".
                ExceptionSource = "Report Error"

                m_ReportManager.WriteToLog("Pelvera RVM - " + ExceptionSource, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ExceptionMessage)

            Catch inner As Exception
                'If error occur again throw the exception.
                Throw New Exception(inner.Message, inner)
            End Try
        End Sub

#End Region

#Region "****************** Report Toolbar - Events *****************"
        ''' <summary>
        ''' To call the Report Refresh
        ''' </summary>
        ''' <param name="sender">The parameter of report refresh event can be accessed by this argument.</param>
        ''' <param name="e">The parameter of report refresh event can be accessed by this argument.</param>
        ''' <remarks>The reportRefresh event is raised when the ReportViewer refresh button is toggled on the ReportViwer control.</remarks>
        Private Sub CancelableEvent_ReportRefresh(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles rvMain.ReportRefresh
            ' The handler leaves e.Cancel False, so the viewer's own refresh still runs after
            ' RefreshData has reloaded the report.
            Try

                'Refresh the report
                RefreshData()

            Catch ex As Exception
                'Failed log details
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
        ''' <summary>
        ''' To call the Report Sort
        ''' </summary>
        ''' <param name="sender">The parameter of report sort event can be accessed by this argument.</param>
        ''' <param name="e">The parameter of report sort event can be accessed by this argument.</param>
        ''' <remarks></remarks>
        Private Sub ReportSortControl(ByVal sender As Object, ByVal e As SortEventArgs) Handles rvMain.Sort
        End Sub
        ''' <summary>
        ''' To call the Report zoom change
        ''' </summary>
        ''' <param name="sender">The parameter of zoom change event can be accessed by this argument.</param>
        ''' <param name="e">The parameter of zoom change event can be accessed by this argument.</param>
        ''' <remarks></remarks>
        Private Sub ReportZoomChangeControl(ByVal sender As Object, ByVal e As ZoomChangeEventArgs) Handles rvMain.ZoomChange
        End Sub
        Private Sub btnPageSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMainBtnPageSetup.Click
            'To set the pagesetup
            Me.ChangePageSetup()
        End Sub
        Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMainBtnPrint.Click
            'To Print the report
            Me.PerformPrintEvengts()
        End Sub
        ''' <summary>
        ''' This handles CheckedChanged, not Click, so it also runs when Checked is set from code.
        ''' Since the button is CheckOnClick, every click flips the state and switches the layout.
        ''' </summary>
        Private Sub btnPrintLayout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMainBtnPrintLayout.CheckedChanged
            'Set the print layout
            Me.PrintLayout()
        End Sub
        Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMainbtnExport.Click
            Dim expSettings As ExportOptions = Nothing
            Try
                Me.Cursor = Cursors.WaitCursor
                expSettings = New ExportOptions(m_ReportManager)
                Me.Cursor = Cursors.Default
                ' The cursor is reset before ShowDialog so the modal dialog does not open with the
                ' wait cursor. For a top-level form Parent is Nothing, and ShowDialog then picks
                ' the active window as owner.
                expSettings.ShowDialog(Me.Parent)
            Catch ex As Exception
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            Finally
                If Not expSettings Is Nothing Then
                    expSettings.Dispose()
                    expSettings = Nothing
                End If
            End Try
        End Sub
        Private Sub ReportSettingsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMainbtnReportSettings.Click
            Dim reportSettings As ReportSettingsDialog = Nothing
            Try
                Me.Cursor = Cursors.WaitCursor
                reportSettings = New ReportSettingsDialog(m_ReportManager)
                Me.Cursor = Cursors.Default
                reportSettings.ShowDialog(Me.Parent)
            Catch ex As Exception
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            Finally
                If Not reportSettings Is Nothing Then
                    reportSettings.Dispose()
                    reportSettings = Nothing
                End If
            End Try
        End Sub
        ''' <summary>
        ''' The toggle is written back to ReportProperties, and the report is rebuilt in both states
        ''' so the chart setting takes effect.
        ''' </summary>
        Private Sub ReportChartsButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMainBtnChart.CheckedChanged
            If tsMainBtnChart.Checked Then
                m_ReportManager.InstRdlGenerator.IsChartEnabled = True
                RefreshData()
            Else
                m_ReportManager.InstRdlGenerator.IsChartEnabled = False
                RefreshData()
            End If

        End Sub
#End Region

#Region "****************** Extend Report Toolbar - Events *****************"
        ''' <summary>
        ''' To call the page navigation
        ''' </summary>
        ''' <param name="sender">The parameter of extended first page navigation 
        ''' can be accessed by this argument.</param>
        ''' <param name="e">The parameter of extended first page navigation 
        ''' can be accessed by this argument.</param>
        ''' <remarks>The PageNavigation event is raised when a Next Page,
        ''' Previous Page, First Page, or Last Page navigation event occurs
        ''' in the ReportViewer control.</remarks>
        Private Sub btnFirstPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFirstPage.Click
            'To move the first page
            MoveFirstPage()
            'To set the current page number 
            SetCurrentPageNumbers()
        End Sub
        ''' <summary>
        ''' To call the page navigation
        ''' </summary>
        ''' <param name="sender">The parameter of extended previous page navigation 
        ''' can be accessed by this argument.</param>
        ''' <param name="e">The parameter of extended previous page navigation 
        ''' can be accessed by this argument.</param>
        ''' <remarks>The PageNavigation event is raised when a Next Page,
        ''' Previous Page, First Page, or Last Page navigation event occurs
        ''' in the ReportViewer control.</remarks>
        Private Sub btnPreviousPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPreviousPage.Click
            'To move the previous page
            MovePreviousPage()
            'To set the current page number
            SetCurrentPageNumbers()
        End Sub
        ''' <summary>
        ''' To call the page navigation
        ''' </summary>
        ''' <param name="sender">The parameter of extended next page navigation 
        ''' can be accessed by this argument.</param>
        ''' <param name="e">The parameter of extended next page navigation 
        ''' can be accessed by this argument.</param>
        ''' <remarks>The PageNavigation event is raised when a Next Page,
        ''' Previous Page, First Page, or Last Page navigation event occurs
        ''' in the ReportViewer control.</remarks>
        Private Sub btnNextPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNextPage.Click
            'To move the next page
            MoveNextPage()
            'To set the current page number
            SetCurrentPageNumbers()
        End Sub
        ''' <summary>
        ''' To call the page navigation
        ''' </summary>
        ''' <param name="sender">The parameter of extended last page navigation 
        ''' can be accessed by this argument.</param>
        ''' <param name="e">The parameter of extended last page navigation 
        ''' can be accessed by this argument.</param>
        ''' <remarks>The PageNavigation event is raised when a Next Page,
        ''' Previous Page, First Page, or Last Page navigation event occurs
        ''' in the ReportViewer control.</remarks>
        Private Sub btnLastPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLastPage.Click
            'To move the last page
            MoveLastPage()
            'To set the Current page number
            SetCurrentPageNumbers()
        End Sub
        ''' <summary>
        ''' To cancel Report Rendering
        ''' </summary>
        ''' <param name="sender">The parameter of extended stop refresh 
        ''' can be accessed by this argument.</param>
        ''' <param name="e">The parameter of extended stop refresh 
        ''' can be accessed by this argument.</param>
        ''' <remarks>Cancels the rendering of the report in the ReportViewer control.</remarks>  
        Private Sub btnStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStop.Click
            'To cancel the report rendering
            StopReport()
        End Sub
        ''' <summary>
        ''' To call the Report refresh
        ''' </summary>
        ''' <param name="sender">The parameter of extended refresh 
        ''' can be accessed by this argument.</param>
        ''' <param name="e">The parameter of extended refresh 
        ''' can be accessed by this argument.</param>
        ''' <remarks>The reportRefresh event is raised when the ReportViewer refresh button is toggled on the ReportViwer control.</remarks>
        Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
            Try
                RefreshData()
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
        Private Sub btnPrint_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
            'To Print the Report
            PerformPrintEvengts()
        End Sub
        ''' <summary>
        ''' To call the CheckBox event for print layout
        ''' </summary>
        ''' <param name="sender">The parameter of extended print layout 
        ''' can be accessed by this argument.</param>
        ''' <param name="e">The parameter of extended print layout 
        ''' can be accessed by this argument.</param>
        Private Sub ReportCheckedControl(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintLayout.CheckedChanged
            'Set the print layout
            PrintLayout()

        End Sub

        Private Sub btnPageSetup_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPageSetup.Click
            'To set page setup
            ChangePageSetup()
        End Sub
        ''' <summary>
        ''' This also fires when SetToolStripSizeCombo sets SelectedIndex, not only on user
        ''' selection.
        ''' </summary>
        Private Sub cmbZoomControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbZoomControl.SelectedIndexChanged
            PerformZoomControls(cmbZoomControl.SelectedIndex)
        End Sub
        Private Sub txtFind_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
            Try
                ' Find is enabled once there is text. Next stays disabled until a Find succeeds,
                ' and clearing the text disables both.
                If txtFind.Text.Length > 0 Then
                    'Enable Find Button
                    lblFind.Enabled = True
                Else
                    lblFind.Enabled = False
                    lblFindNext.Enabled = False
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub

        Private Sub lblFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFind.Click
            FindTextinReport()
        End Sub

        Private Sub lblFindNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFindNext.Click
            FindTextNext()
        End Sub

        Private Sub btnExport_Click2(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click
            Dim expSettings As ExportOptions = Nothing
            Try
                Me.Cursor = Cursors.WaitCursor
                expSettings = New ExportOptions(m_ReportManager)
                Me.Cursor = Cursors.Default
                ' Same sequence as the tsMain export button: restore the cursor, then show the
                ' dialog modally.
                expSettings.ShowDialog(Me.Parent)
            Catch ex As Exception
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            Finally
                If Not expSettings Is Nothing Then
                    expSettings.Dispose()
                    expSettings = Nothing
                End If
            End Try
        End Sub


        Private Sub btnReportSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReportSettings.Click
            Dim reportSettings As ReportSettingsDialog = Nothing
            Try
                Me.Cursor = Cursors.WaitCursor
                reportSettings = New ReportSettingsDialog(m_ReportManager)
                Me.Cursor = Cursors.Default
                ' Same sequence as the tsMain settings button.
                reportSettings.ShowDialog(Me.Parent)
            Catch ex As Exception
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            Finally
                If Not reportSettings Is Nothing Then
                    reportSettings.Dispose()
                    reportSettings = Nothing
                End If
            End Try
        End Sub

#End Region

#End Region

#Region "******************* Interface Based Method *****************"
#Region "****************** Shortcut Functions *****************"
        ''' <summary>
        ''' To establish Microsoft Reporting Controls
        ''' </summary>
        ''' <param name="evengtKeyword">Key code of the corrections keypress event</param>
        Private Sub PerformKeyEvengts(ByVal evengtKeyword As Keys)
            Try
                'Call the Keyboard press event
                Select Case evengtKeyword
                    ' F5 is the only key dispatched here; the KeyDown handler filters out all
                    ' others.
                    Case Keys.F5
                        'To Refresh the Report
                        RefreshData()
                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub
#End Region

#Region "****************** General Functions *****************"
        ''' <summary>
        ''' To Disable Alcordinal Toolbar Controls
        ''' </summary>
        ''' <returns>Disable toolbar controls(return Boolean)</returns>
        ''' <remarks>Disable Toolbar controls and also application controls</remarks>
        Private Function DisableToolBarControl() As Boolean
            Try
                'Assign the value for method
                DisableToolBarControl = False

                rvMain.ShowPrintButton = False
                ' btnPrintLayout starts unchecked, so setting False here raises CheckedChanged
                ' only if it was checked.
                btnPrintLayout.Checked = False

                'Initializing the PageSetup Dialog
                Me.PageSetupDialog = New PageSetupDialog()
                ' The dialog gets its own new PageSettings, separate from the PageSettings field
                ' built from the same PrinterSettings. ChangePageSetup later fills the dialog's
                ' copy.
                Me.PageSetupDialog.PrinterSettings = New PrinterSettings()
                Me.PageSettings = New PageSettings(PageSetupDialog.PrinterSettings)
                Me.PageSetupDialog.PageSettings = New PageSettings()
                DisableToolBarControl = True
            Catch ex As Exception
                DisableToolBarControl = False
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)

            End Try
        End Function
        ''' <summary>
        ''' To Capture the Report Margin
        ''' </summary>
        ''' <returns>Report Margin Initialize</returns>
        ''' <remarks>Get Margin attributes value will set to Margin</remarks>
        Private Function ReportPageMargin() As Boolean
            ' Reads page values from ReportProperties and multiplies them by 100, because Margins
            ' and PaperSize count hundredths of an inch. A stored margin of 0.5 becomes 50 and a
            ' width of 8.5 becomes 850. A Nothing PaperName makes ToString throw, and the method
            ' then returns False with the fields only partly updated.
            Try
                'Assign the value for method
                ReportPageMargin = False

                'To Get the Bottom Margin from Main Class
                PageBottomMargin = m_ReportManager.InstRdlGenerator.PageMarginBottom
                'To Get the Top Margin from Main Class
                PageTopMargin = m_ReportManager.InstRdlGenerator.PageMarginTop
                'To Get the Left Margin from Main Class
                PageLeftMargin = m_ReportManager.InstRdlGenerator.PageMarginLeft
                'To Get the Right Margin from Main Class
                PageRightMargin = m_ReportManager.InstRdlGenerator.PageMarginRight

                'To convert to the pixel value.
                PageBottomMargin = PageBottomMargin * 100
                PageTopMargin = PageTopMargin * 100
                PageLeftMargin = PageLeftMargin * 100
                PageRightMargin = PageRightMargin * 100

                'Assign the Height Size
                PaperHeightSize = m_ReportManager.InstRdlGenerator.PaperSizeHeight
                'Assign the Width Size
                PaperWidthSize = m_ReportManager.InstRdlGenerator.PaperSizeWidth
                'Assign the Paper Name
                PaperName = m_ReportManager.InstRdlGenerator.PaperName.ToString

                'Convert to the pixel value
                PaperHeightSize = PaperHeightSize * 100
                PaperWidthSize = PaperWidthSize * 100

                'Assign the Landscape mode
                IsLandscapeMode = m_ReportManager.InstRdlGenerator.IsLandscapeMode

                ReportPageMargin = True

            Catch ex As Exception
                ReportPageMargin = False
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try

        End Function
        ''' <summary>
        ''' Capture the Report Margin
        ''' </summary>
        ''' <returns>Report Margin Set</returns>
        ''' <remarks>Get Margin attributes value will set to Margin</remarks>
        Private Function ReportPageSetupMargin(ByVal pBottomMargin As Integer, ByVal pTopMargin As Integer, ByVal pLeftMargin As Integer, ByVal pRightMargin As Integer, _
                                    ByVal pPaperHeightSize As Integer, ByVal pPaperWidthSize As Integer, ByVal pPaperName As String, ByVal pIsLandscapeMode As Boolean) As Boolean
            ' This is the inverse of ReportPageMargin. VB's "/" on Integers gives a Double, so a
            ' margin of 75 is stored as 0.75 and not truncated to 0. The parameters come in the
            ' order Bottom, Top, Left, Right, Height, Width, and the caller must pass them in that
            ' order.
            Try
                'assign the value for method
                ReportPageSetupMargin = False

                'set the Main class value as Bottom margin
                m_ReportManager.InstRdlGenerator.PageMarginBottom = pBottomMargin / 100

                'set the Main class value as Top margin
                m_ReportManager.InstRdlGenerator.PageMarginTop = pTopMargin / 100

                'set the Main class value as Left margin
                m_ReportManager.InstRdlGenerator.PageMarginLeft = pLeftMargin / 100

                'set the Main class value as Right margin
                m_ReportManager.InstRdlGenerator.PageMarginRight = pRightMargin / 100

                'set the Main class value as Paper Height
                m_ReportManager.InstRdlGenerator.PaperSizeHeight = pPaperHeightSize / 100

                'set the Main class value as Paper Width
                m_ReportManager.InstRdlGenerator.PaperSizeWidth = pPaperWidthSize / 100

                'set the Main class value as Paper name
                m_ReportManager.InstRdlGenerator.PaperName = pPaperName

                'set the Main class value as landscape mode
                m_ReportManager.InstRdlGenerator.IsLandscapeMode = pIsLandscapeMode

                ReportPageSetupMargin = True

            Catch ex As Exception
                ReportPageSetupMargin = False
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try

        End Function
        ''' <summary>
        ''' To hide the page setup button of the built-in toolbar
        ''' </summary>
        ''' <returns>Page setup button hidden</returns>
        ''' <remarks>To hide the page setup button of the built-in toolbar</remarks>
        Private Function PageSetup_PaperName() As Boolean
            Try
                'assign the value for method
                PageSetup_PaperName = False
                ' This walks three levels of the viewer's internal child controls and matches them
                ' by name: "reportToolBar", then "toolStrip1", then the item "pageSetup". If any
                ' name differs, nothing is hidden and the method still returns True.
                For Each ctrl As Control In Me.rvMain.Controls
                    For Each childCtrl As Control In ctrl.Controls
                        For Each ctl As Control In childCtrl.Controls
                            If ctl.Name = "reportToolBar" Then
                                For Each ppn As Control In ctl.Controls
                                    If ppn.Name = "toolStrip1" Then
                                        Dim m_ToolStrip As ToolStrip = CType(ppn, ToolStrip)
                                        For Each m_ToolStripItem As ToolStripItem In m_ToolStrip.Items
                                            If m_ToolStripItem.Name = "pageSetup" Then
                                                m_ToolStripItem.Visible = False
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    Next
                Next

                PageSetup_PaperName = True

            Catch ex As Exception
                PageSetup_PaperName = False
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Function
        ''' <summary>
        ''' To Enable Extended Toolbar Controls
        ''' </summary>
        ''' <returns>Enable toolbar controls and also application controls</returns>
        ''' <remarks>Enable Toolbar controls and also application controls</remarks>
        Private Function EnableToolBarControl() As Boolean
            ' This switches from the viewer's toolbar and tsMain to tsExtendedMain. It resets find
            ' state, re-reads the page count, rebuilds the page setup dialog and fills the zoom
            ' list.
            Try
                'assign the value for method
                EnableToolBarControl = False

                'if press the button, make the extended toolbar to be visible True
                tsExtendedMain.Visible = True

                'Disabling the built in ReportToolbar control
                rvMain.ShowToolBar = False
                'if press the button make the toolbar to be visible False
                tsMain.Visible = False

                btnPrintLayout.Checked = False

                ' Clearing the find text disables Find and Next, so Next cannot continue a search
                ' from an earlier report.
                txtFind.Text = ""
                lblFind.Enabled = False
                lblFindNext.Enabled = False

                'To Get the Report Page Count from Report View
                TotalNumberOfPages = CType(rvMain.LocalReport, Report).GetTotalPages
                'call the method to set the current page number
                SetCurrentPageNumbers()

                'To Create New Object of ReportPageSettings Object.
                ReportPageSettings = rvMain.LocalReport.GetDefaultPageSettings
                'Initializing the PageSetup Dialog
                PageSetupDialog = New PageSetupDialog()
                ' The dialog's margins and paper size are taken from the report's default page
                ' settings, not from ReportProperties.
                PageSetupDialog.PrinterSettings = New PrinterSettings()
                PageSettings = New PageSettings(PageSetupDialog.PrinterSettings)
                PageSetupDialog.PageSettings = New PageSettings()

                'Get the Margins from Report, and the Margins set to Page Margins
                PageSetupDialog.PageSettings.Margins = rvMain.LocalReport.GetDefaultPageSettings.Margins

                'Get the papersize from the Report, then the papersize set to the PageSettings.
                PageSetupDialog.PageSettings.PaperSize = rvMain.LocalReport.GetDefaultPageSettings.PaperSize

                'Set Toolstrip Items
                Me.SetToolStripSizeCombo()

                'Assign the value for method
                EnableToolBarControl = True
            Catch ex As Exception
                EnableToolBarControl = False
                'Failed log details
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Function
        ''' <summary>
        ''' To enable and disable events
        ''' </summary>
        ''' <param name="boolVal"></param>
        ''' <returns></returns>
        ''' <remarks> </remarks>
        Private Function EnableEvents(Optional ByVal boolVal As Boolean = True) As Boolean
            ' True is the busy state: only Stop is enabled. False is the idle state: everything
            ' else is enabled and Stop is disabled. The find box and its labels are left as they
            ' are in both cases.
            Try
                EnableEvents = False
                If boolVal = True Then
                    btnStop.Enabled = True
                    btnFirstPage.Enabled = False
                    btnPreviousPage.Enabled = False
                    txtCurrentPage.Enabled = False
                    btnNextPage.Enabled = False
                    btnLastPage.Enabled = False
                    btnRefresh.Enabled = False
                    btnPrint.Enabled = False
                    btnPrintLayout.Enabled = False
                    btnPageSetup.Enabled = False
                    cmbZoomControl.Enabled = False
                    btnExport.Enabled = False
                    btnReportSettings.Enabled = False

                ElseIf boolVal = False Then
                    btnStop.Enabled = False
                    btnFirstPage.Enabled = True
                    btnPreviousPage.Enabled = True
                    txtCurrentPage.Enabled = True
                    btnNextPage.Enabled = True
                    btnLastPage.Enabled = True
                    btnRefresh.Enabled = True
                    btnPrint.Enabled = True
                    btnPrintLayout.Enabled = True
                    btnPageSetup.Enabled = True
                    cmbZoomControl.Enabled = True
                    btnExport.Enabled = True
                    btnReportSettings.Enabled = True
                End If

                EnableEvents = True
            Catch ex As Exception
                EnableEvents = False
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Function
#End Region

#Region "****************** Window Form Size *****************"
        ''' <summary>
        ''' To set the form Size 
        ''' </summary>
        ''' <param name="sender">The parameter of window form resize event can be accessed by this argument.</param>
        ''' <param name="e">The parameter of window form resize event can be accessed by this argument.</param>
        ''' <remarks>The main idea of resize event to fit the report viewer to the window form.</remarks>
        Private Sub SetFormSize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
            ' This uses the outer form size, not ClientSize. A form of 800 x 480 gives a viewer of
            ' 795 x 452. It runs on every Resize and once from Load.
            Me.rvMain.Width = Me.Width - 5
            Me.rvMain.Height = Me.Height - 28
        End Sub

#End Region

#Region "****************** Report Toolbar *****************"
        ''' <summary>
        ''' To Move the First Page.
        ''' </summary>
        ''' <remarks>After Move to first page update the current Page</remarks>
        Private Sub MoveFirstPage()
            'Capture Errors
            Try
                'To  get and Set the CurrentPage attributes of the ReportViewer object.
                rvMain.CurrentPage = 1

            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
        ''' <summary>
        ''' To Move the Next Page.
        ''' </summary>
        ''' <remarks>After Move to next page update the current Page.</remarks>
        Private Sub MoveNextPage()
            'Capture Errors
            Try
                'To  get and Set the CurrentPage attributes of the ReportViewer object.
                rvMain.CurrentPage = rvMain.CurrentPage + 1
                ' The upper bound is TotalNumberOfPages as cached by the last GetTotalPages call
                ' in EnableToolBarControl or TotalPageNo. It is not re-read here.
                If rvMain.CurrentPage >= TotalNumberOfPages Then
                    rvMain.CurrentPage = TotalNumberOfPages
                End If

            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
        ''' <summary>
        ''' To Move the Last Page.
        ''' </summary>
        ''' <remarks>After Move to last page update the current Page</remarks>
        Private Sub MoveLastPage()
            'Capture Errors
            Try
                'To  get and Set the CurrentPage attributes of the ReportViewer object.
                rvMain.CurrentPage = TotalNumberOfPages

            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
        ''' <summary>
        ''' To Move the Previous Page.
        ''' </summary>
        ''' <remarks>After Move to previous page update the current Page</remarks>
        Private Sub MovePreviousPage()
            'Capture Errors
            Try
                'To  get and Set the CurrentPage attributes of the ReportViewer object.
                If rvMain.CurrentPage > 1 Then
                    ' Page 1 is the lower bound; on the first page this does nothing.
                    rvMain.CurrentPage = rvMain.CurrentPage - 1
                End If
            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
        ''' <summary>
        ''' To Cancel the Rendering.
        ''' </summary>
        ''' <returns>Always false.</returns>
        ''' <remarks>Cancel The ReportViewer Control Rendering.</remarks>
        Private Function StopReport() As Boolean
            'Capture Errors
            Try

                'To Cancel the Rendering
                rvMain.CancelRendering(-1)

            Catch ex As Exception

                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)

            End Try
        End Function
        ''' <summary>
        ''' To Refresh the Data.
        ''' </summary>
        ''' <remarks>To refresh report and load the current stream </remarks>
        Private Sub RefreshData()
            ' Final table properties are used when at least one exists; otherwise the report is
            ' rebuilt from the initial ones. LoadReport must finish with the stream before
            ' returning, because the Finally block disposes it.
            Dim p_LStream As MemoryStream = Nothing
            Try
                'Check final properties has value
                If m_ReportManager.InstRdlGenerator.lstTableFinalProperties.Count >= 1 Then
                    'final properties has value assign to the stream
                    p_LStream = m_ReportManager.CreateReportDefinition(m_ReportManager.InstRdlGenerator.lstTableFinalProperties)
                Else
                    'final properties doesn't has value assign to the stream
                    p_LStream = m_ReportManager.CreateReportDefinition(m_ReportManager.InstRdlGenerator.lstTableInitialProperties)
                End If
                ' Reload stream to report
                m_ReportManager.LoadReportWithReportLdl(p_LStream, m_ReportManager.dataTable_)
            Catch ex As Exception
                'Log the reported error
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            Finally
                If Not p_LStream Is Nothing Then
                    p_LStream.Dispose()
                End If
            End Try
        End Sub
#End Region

#Region "****************** Print Functions *****************"
        ''' <summary>
        ''' To printing the report content.
        ''' </summary>
        Private Sub PerformPrintEvengts()
            'Change Cursor from Default to the WaitCursor.
            Me.Cursor = Cursors.WaitCursor
            'Capture Errors
            Try
                'Change Cursor from WaitCursor to the Default.
                Me.Cursor = Cursors.Default
                'To Print the Report
                rvMain.PrintDialog()
            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)

            End Try
        End Sub
        ''' <summary>
        ''' To Layout the report content based on print Dialog settings.
        ''' </summary>
        Private Sub PrintLayout()

            'Change the report control cursor to wait cursor
            Me.Cursor = Cursors.WaitCursor
            Dim p_LMemoryStream As MemoryStream = Nothing
            Try
                ' Either toolbar's toggle decides the mode. The two Checked states are not kept in
                ' step, so one checked button is enough to keep print layout on.
                If btnPrintLayout.Checked Or tsMainBtnPrintLayout.Checked Then
                    'Call the Cancel Rendering event
                    rvMain.CancelRendering(0)
                    'Check final properties has value
                    If m_ReportManager.InstRdlGenerator.lstTableFinalProperties.Count >= 1 Then
                        'final properties has value assign to the stream
                        p_LMemoryStream = m_ReportManager.CreateReportDefinition(m_ReportManager.InstRdlGenerator.lstTableFinalProperties)
                    Else
                        'final properties doesn't has value assign to the stream
                        p_LMemoryStream = m_ReportManager.CreateReportDefinition(m_ReportManager.InstRdlGenerator.lstTableInitialProperties)
                    End If
                    ' Reload stream to report
                    m_ReportManager.ShowReportWithoutRefresh(p_LMemoryStream, m_ReportManager.dataTable_)
                    'Set the display mode to print layout.
                    rvMain.SetDisplayMode(DisplayMode.PrintLayout)
                    'Set the zoom mode to percent.
                    rvMain.ZoomMode = ZoomMode.Percent
                    'Set the zoom percent to 100.
                    rvMain.ZoomPercent = 100
                    ' DoEvents lets the viewer repaint between the mode and zoom changes. Other
                    ' queued handlers, including toolbar clicks, can also run here, before
                    ' PrintLayout finishes.
                    System.Windows.Forms.Application.DoEvents()
                    'To call the zoomcontrol event
                    PerformZoomControls(3)
                    System.Windows.Forms.Application.DoEvents()
                Else
                    'Call the Cancel Rendering event
                    rvMain.CancelRendering(0)

                    'Set the display mode to normal.
                    rvMain.SetDisplayMode(DisplayMode.Normal)
                    'Set the zoom mode to percent.
                    rvMain.ZoomMode = ZoomMode.Percent
                    'Set the zoom percent to 100.
                    rvMain.ZoomPercent = 100
                    System.Windows.Forms.Application.DoEvents()
                    'To call the zoomcontrol event
                    PerformZoomControls(3)
                    System.Windows.Forms.Application.DoEvents()
                End If
                'Change the report control cursor to Default
                Me.Cursor = Cursors.Default

            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Finally
                If Not p_LMemoryStream Is Nothing Then
                    p_LMemoryStream.Dispose()
                End If
            End Try

        End Sub
#End Region

#Region "****************** Page Setup *****************"
        ''' <summary>
        ''' To printing the report content based on PageSetup Dialog settings.
        ''' </summary>
        Private Function ChangePageSetup() As Boolean
            'Change Cursor from Default to the WaitCursor.
            Me.Cursor = Cursors.WaitCursor
            'Capture Errors
            Try
                'Convert the Report Page values.
                ReportPageMargin()

                'Convert the PageSetupDialog to the margin value.
                PageSetupDialog.PageSettings.Margins.Left = Convert.ToInt32(PageLeftMargin)
                PageSetupDialog.PageSettings.Margins.Right = Convert.ToInt32(PageRightMargin)
                PageSetupDialog.PageSettings.Margins.Top = Convert.ToInt32(PageTopMargin)
                PageSetupDialog.PageSettings.Margins.Bottom = Convert.ToInt32(PageBottomMargin)

                'To call the pagesetup dialog
                Dim p_LPaperSizeDialogResult As DialogResult
                'Assign a new PaperSize to the PageSetupDialog
                Dim p_PaperSize As PaperSize = New PaperSize(PaperName, Convert.ToInt32(PaperWidthSize), Convert.ToInt32(PaperHeightSize))
                PageSetupDialog.PageSettings.PaperSize = p_PaperSize

                'Assign the landscape mode.
                PageSetupDialog.PageSettings.Landscape = IsLandscapeMode

                p_LPaperSizeDialogResult = PageSetupDialog.ShowDialog()

                'Change Cursor from WaitCursor to the Default.
                Me.Cursor = Cursors.Default
                ' Only OK writes the dialog values back to ReportProperties and rebuilds the
                ' report. Cancel leaves the stored settings as they were, even though the dialog's
                ' PageSettings object has already been overwritten.
                If p_LPaperSizeDialogResult = DialogResult.OK Then

                    'Convert the PageSetupDialog to the margin value.
                    Me.ReportPageSetupMargin(PageSetupDialog.PageSettings.Margins.Bottom, PageSetupDialog.PageSettings.Margins.Top, PageSetupDialog.PageSettings.Margins.Left, PageSetupDialog.PageSettings.Margins.Right, PageSetupDialog.PageSettings.PaperSize.Height, PageSetupDialog.PageSettings.PaperSize.Width, PageSetupDialog.PageSettings.PaperSize.PaperName, PageSetupDialog.PageSettings.Landscape)

                    'Call the Refresh Data event
                    RefreshData()
                End If

            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Function
#End Region

#Region "****************** Find *****************"
        ''' <summary>
        ''' To find the searched value in the report 
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub FindTextinReport()
            Try
                ' The search starts at page 1. The return value is the page with a match, or 0
                ' when there is none.
                Dim m_page As Integer = rvMain.Find(txtFind.Text, 1)
                If (m_page > 0) Then
                    'Enable Next Button
                    lblFindNext.Enabled = True
                Else
                    MessageBox.Show("Searched string not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    lblFindNext.Enabled = False
                    Exit Sub
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub


        Private Sub FindTextNext()

            Try

                Dim m_page_next As Integer = rvMain.FindNext()
                ' FindNext follows the last successful Find. A result below 1 means no further
                ' match.
                If (m_page_next < 1) Then
                    MessageBox.Show("Searched string not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub

#End Region

#Region "****************** Export, Report Setting Form *****************"
        ''' <summary>
        ''' To Close form
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CloseForm()
            Try
                ' ReleaseReport runs before Close, so the report is released even if Close throws.
                m_ReportManager.CleanupLibraryResources()
                Me.Close()
            Catch ex As Exception
                'Log the reported error
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' To Disable the extend Toolstrip controls
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DisableExtendToolStripControls(Optional ByVal controlName As Control = Nothing) As Boolean
            Try
                ' A Nothing argument disables all extended toolbar items and returns. Any other
                ' control is only enabled, and nothing else is changed.
                If controlName Is Nothing Then

                    btnFirstPage.Enabled = False
                    btnPreviousPage.Enabled = False
                    btnNextPage.Enabled = False
                    btnLastPage.Enabled = False
                    btnStop.Enabled = False
                    btnRefresh.Enabled = False
                    btnPrint.Enabled = False
                    btnPrintLayout.Enabled = False
                    btnPageSetup.Enabled = False
                    cmbZoomControl.Enabled = False
                    txtFind.Enabled = False
                    lblFind.Enabled = False
                    lblFindNext.Enabled = False
                    btnExport.Enabled = False
                    btnReportSettings.Enabled = False
                    Exit Function
                End If
                controlName.Enabled = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Function
        ''' <summary>
        ''' To set current page number
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetCurrentPageNumbers()
            Try
                ' This shows the current page over the cached total, for example "3/12". The total
                ' is only as fresh as the last GetTotalPages call.
                txtCurrentPage.Text = rvMain.CurrentPage.ToString + "/" + TotalNumberOfPages.ToString()

            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
        ''' <summary>
        ''' To get total page no
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub TotalPageNo()
            ' This refreshes the cached page count that navigation and the page display rely on.
            Try
                'To Get the Report Page Count from Report View
                TotalNumberOfPages = CType(rvMain.LocalReport, Report).GetTotalPages
            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
#End Region

#Region "****************** Initialize the ZoomControl ComboBox *****************"
        ''' <summary>
        ''' To set ToolStrip Combo Box Value
        ''' </summary>
        ''' <remarks>Initialize the ZoomControl ComboBox</remarks>

        Private Sub SetToolStripSizeCombo()

            ' Setting SelectedIndex to 3 raises SelectedIndexChanged, which applies 100% to the
            ' viewer immediately. With DropDownList style, Text only matches an existing item.
            Dim zoomValues As String()

            Try
                'Add the value to Zoom ComboBox
                zoomValues = New String() {"25%", "50%", "75%", "100%", "150%", "200%", "500%", "Whole Page", "Page Width"}
                ' AddRange appends, so the combo must start empty for indexes 0–8 to line up with
                ' PerformZoomControls. A second call would duplicate all nine entries.
                cmbZoomControl.Items.AddRange(zoomValues)

                'Set text to the Zoom ComboBox.
                cmbZoomControl.Text = "100%"

                'Set Index value to the Zoom ComboBox.
                cmbZoomControl.SelectedIndex = 3


            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)

            End Try
        End Sub
#End Region

#Region "****************** Perform Zoom Controls *****************"
        ''' <summary>
        ''' To call ToolStrip ComboBox
        ''' </summary>
        ''' <param name="itemIndex">zoom value of ComboBox Selected Index Changed event </param>
        ''' <remarks>Perform Zoom Controls</remarks>

        Private Sub PerformZoomControls(ByVal itemIndex As Integer)
            Try
                ' The indexes follow the zoomValues order: 0–6 are percents, 7 is whole page and 8
                ' is page width. Any other index, including -1 for no selection, changes nothing.
                ' ZoomMode is set first because ZoomPercent only applies in Percent mode.
                Select Case itemIndex
                    Case 0
                        'Set the zoom mode to percent.
                        rvMain.ZoomMode = ZoomMode.Percent
                        'Set the zoom percent to 25.
                        rvMain.ZoomPercent = 25

                    Case 1
                        'Set the zoom mode to percent.
                        rvMain.ZoomMode = ZoomMode.Percent
                        'Set the zoom percent to 50.
                        rvMain.ZoomPercent = 50

                    Case 2
                        'Set the zoom mode to percent.
                        rvMain.ZoomMode = ZoomMode.Percent
                        'Set the zoom percent to 75.
                        rvMain.ZoomPercent = 75

                    Case 3
                        'Set the zoom mode to percent.
                        rvMain.ZoomMode = ZoomMode.Percent
                        'Set the zoom percent to 100.
                        rvMain.ZoomPercent = 100

                    Case 4
                        'Set the zoom mode to percent.
                        rvMain.ZoomMode = ZoomMode.Percent
                        'Set the zoom percent to 150.
                        rvMain.ZoomPercent = 150

                    Case 5
                        'Set the zoom mode to percent.
                        rvMain.ZoomMode = ZoomMode.Percent
                        'Set the zoom percent to 200.
                        rvMain.ZoomPercent = 200

                    Case 6
                        'Set the zoom mode to percent.
                        rvMain.ZoomMode = ZoomMode.Percent
                        'Set the zoom percent to 500.
                        rvMain.ZoomPercent = 500

                    Case 7
                        'Set the zoom mode to Whole Page.
                        rvMain.ZoomMode = ZoomMode.FullPage
                        rvMain.ZoomMode = ZoomMode.FullPage

                    Case 8
                        'Set the zoom mode to Page Width.
                        rvMain.ZoomMode = ZoomMode.PageWidth
                        rvMain.ZoomMode = ZoomMode.PageWidth

                    Case Else
                        Exit Sub
                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Sub
#End Region

#Region "****************** Set Zoom Index *****************"
        ''' <summary>
        ''' To set ToolStrip ComboBox zoom value
        ''' </summary>
        ''' <param name="numberValue">zoom value of ComboBox Selected Index Changed event </param>
        ''' <remarks>Set Zoom Index</remarks>

        Private Function SetComboBoxIndex(ByVal numberValue As Integer) As Integer
            ' This maps a zoom percent back to its combo index, for example 150 to 4. Any value
            ' not in the list, such as 120, returns 0, the 25% entry.
            SetComboBoxIndex = 0
            Try
                Select Case numberValue
                    Case 25
                        'Set the Combobox value to 0
                        SetComboBoxIndex = 0
                    Case 50
                        'Set the Combobox value to 1
                        SetComboBoxIndex = 1
                    Case 75
                        'Set the Combobox value to 2
                        SetComboBoxIndex = 2
                    Case 100
                        'Set the Combobox value to 3
                        SetComboBoxIndex = 3
                    Case 150
                        'Set the Combobox value to 4
                        SetComboBoxIndex = 4
                    Case 200
                        'Set the Combobox value to 5
                        SetComboBoxIndex = 5
                    Case 500
                        'Set the Combobox value to 6
                        SetComboBoxIndex = 6
                End Select

            Catch ex As Exception
                'Set failure message to user
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Function
#End Region

#Region "****************** Attachment File Path Taken *****************"
        ''' <summary>
        ''' To get attachment file path
        ''' </summary>
        ''' <param name="attachmentPath"></param>
        ''' <param name="attachmentFolder">attachment file directory name</param>
        ''' <param name="attachmentFileName">attachment file name</param>
        ''' <param name="attachmentFileExtension">attachment file extrension like .txt,.xml etc..</param>
        ''' <remarks>Attachment File Path Taken</remarks>
        Private Sub FilePath(ByVal attachmentPath As String, ByRef attachmentFolder As String, ByRef attachmentFileName As String, ByRef attachmentFileExtension As String)
            ' This splits the path on "\". The folder is every part but the last, joined without a
            ' trailing separator, and the last part is split on ".". For example, "C:\Out\Rep.pdf"
            ' gives folder "C:\Out", name "Rep" and extension "pdf". An empty path leaves all
            ' three ByRef outputs untouched.
            Try
                Dim count As Integer = 0
                Dim s As String

                Dim folder As String

                If attachmentPath <> "" Then
                    Dim pathParts() As String = Split(attachmentPath, "\", , CompareMethod.Text)
                    For Each s In pathParts
                        If count < (pathParts.Length - 1) Then
                            If count = (pathParts.Length - 2) Then
                                ' The folder text is appended to whatever attachmentFolder already
                                ' holds, so callers should pass it in empty.
                                attachmentFolder = attachmentFolder & s
                            Else
                                attachmentFolder = attachmentFolder + s + "\"
                            End If
                            count += 1
                        End If
                    Next
                    folder = pathParts.GetValue(pathParts.Length - 1).ToString
                    Dim FolderArray() As String
                    FolderArray = Split(folder, ".", , CompareMethod.Text)
                    ' Only the piece before the last dot becomes the name, so "a.b.pdf" yields
                    ' "b". A file name with no dot has a single piece, so index -1 throws; that is
                    ' logged, and the folder has already been set by then.
                    attachmentFileName = FolderArray.GetValue(FolderArray.Length - 2).ToString
                    attachmentFileExtension = FolderArray.GetValue(FolderArray.Length - 1).ToString
                End If
            Catch ex As Exception
                m_ReportManager.WriteToLog(m_ComponentName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub
#End Region

#End Region

    End Class
End Namespace
