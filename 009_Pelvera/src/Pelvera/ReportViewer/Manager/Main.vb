' Drives report generation and output for the host application. The constructor configures the
' RdlGenerator held in _instRdlGenerator and switches the thread culture when needed. Callers then
' pass data through one of the CreateReportUsing methods, which either show a ProgressStatusDialog
' or call the matching Use method that hands the source to DataTableReader. Column, header, page
' and chart settings collect in the generator's lists until CreateReportDefinition turns them into
' a definition stream. LoadReportWithReportLdl binds that stream with the data to the viewer form
' or to a headless LocalReport, Export and the printing part render from there, and caught
' exceptions are appended to a tab-separated log by WriteToLog.
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports System.Xml
Imports Microsoft.Reporting.WinForms
Imports System.Drawing.Printing

Namespace Pelvera.ReportViewer.Manager
Partial Public Class Main

#Region "Private Variable/Constants Declarations"

    ''' <summary>
    ''' This is the first logged field of every WriteToLog call in this class, except the
    ''' render-failure lines of the ExportTo methods, which log the exception's Source instead.
    ''' </summary>
    Dim objectName_ As String = "Pelvera RVM - Main"
    ''' <summary>
    ''' It is built as a field initializer, so the viewer form exists as soon as Main is
    ''' constructed, even when IsShowGUI is false. Only the GUI branches of LoadReportWithReportLdl
    ''' and ShowReportWithoutRefresh show it, and CleanupLibraryResources disposes it.
    ''' </summary>
    Dim _frmManager As frmMain = New frmMain(Me)
    ''' <summary>
    ''' Holds the progress dialog last opened by a CreateReportUsing method; each such call replaces
    ''' it.
    ''' </summary>
    Dim _instParameters As ProgressStatusDialog
    ''' <summary>
    ''' This is the report rendered when IsShowGUI is false. LoadReportWithReportLdl or
    ''' ShowReportWithoutRefresh creates it, and the ExportTo methods and PrintReportData use it;
    ''' while it is Nothing their render step throws and is logged.
    ''' </summary>
    Dim _instLocalReport As LocalReport = Nothing
    ''' <summary>
    ''' Owns the column, header, page and chart lists that the public setters fill.
    ''' CleanupLibraryResources sets it to Nothing; after that those setters throw inside their Try
    ''' blocks and report failure.
    ''' </summary>
    Dim _instRdlGenerator As ReportDefinition.RdlGenerator = Nothing
    Dim _errLogFilePath As String = ""
    ''' <summary>
    ''' The working copy of the report data, named 'Properties' by the Use methods. Export,
    ''' SortDataTable and PrintReportData read it, and SortDataTable and ApplyEvaluationLimit may
    ''' replace it with a new table.
    ''' </summary>
    Friend dataTable_ As DataTable
    Friend dataSet_ As DataSet
    ''' <summary>
    ''' The report definition waiting for LoadReportViewer, which disposes it and sets it to Nothing
    ''' after one load attempt.
    ''' </summary>
    Friend reportStream_ As MemoryStream
    Dim _directoryName As String = ""
    Dim _fileName As String = ""
    Dim _exportFileFormat As String = ""
    Dim _exportFilePath As String = ""
    Dim _isScheduledRun As Boolean
    Dim _tableName As String = ""
    ''' <summary>
    ''' Index of the next page stream for CreateStreamToPrint. PrintReportData resets it to 0 before
    ''' each print.
    ''' </summary>
    Dim printPageNumber_ As Integer
    ''' <summary>
    ''' Holds one stream per rendered page. CreateStream fills it during PrintReportData, and it is
    ''' set to Nothing once the pages are printed and their files removed.
    ''' </summary>
    Private resultStreams_ As IList(Of Stream)
    Dim printerName_ As String = ""
    Dim isLandscapeMode_ As Boolean = False
    ''' <summary>
    ''' Page size and margins in inches. SetExportPageSetupSettings writes them and PrintReportData
    ''' writes them again, so whichever runs last decides the values.
    ''' </summary>
    Dim pageWidth_ As Decimal
    Dim pageHeight_ As Decimal
    Dim paperSource_ As String = ""
    Dim pageLeftMargin_ As Decimal
    Dim pageRightMargin_ As Decimal
    Dim pageTopMargin_ As Decimal
    Dim pageBottomMargin_ As Decimal
    ''' <summary>
    ''' Print-output location and name. Only PrintReportData sets them, and CreateStream reads them
    ''' when it opens each page file.
    ''' </summary>
    Dim _printExportDirectoryName As String = ""
    Dim _printExportFileName As String = ""
    Dim _printExportFileFormat As String = ""
    Dim _printFilePath As String = ""

    ''' <summary>
    ''' WriteToLog appends to this path. While it is empty, File.AppendText throws and WriteToLog
    ''' rethrows, so the exception escapes the Catch block that was logging.
    ''' </summary>
    Public Property ErrLogFilePath() As String
        Get
            Return _errLogFilePath
        End Get
        Set(ByVal value As String)
            _errLogFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Gives other types in the assembly read access to the generator created in the constructor.
    ''' </summary>
    Friend ReadOnly Property InstRdlGenerator() As ReportDefinition.RdlGenerator
        Get
            Return _instRdlGenerator
        End Get
    End Property

#End Region

#Region "Initialization/Disposing Methods/Functions"

    Public Sub New(ByVal applicationName As String, ByVal applicationVersion As String, _
                   ByVal applicationShortName As String, _
                   ByVal applicationDirectoryPath As String, _
                   ByVal errorLogFilePath As String, _
                   ByVal isEvalVersion As Boolean, _
                   ByVal evalMessage As String, _
                   ByVal evalRecordCounts As Integer, _
        Optional ByVal isShowGUI As Boolean = True, _
        Optional ByVal isInteractiveExport As Boolean = False, _
        Optional ByVal isShowSettingsDialog As Boolean = True, _
        Optional ByVal isChartEnabled As Boolean = False)
        ' The generator is created first because every later step stores settings on it. If
        ' RdlGenerator's constructor throws, ErrLogFilePath is still empty, so the logging in the
        ' Catch block itself throws and construction fails.
        Try
            _instRdlGenerator = New ReportDefinition.RdlGenerator(Me)
            If _instRdlGenerator IsNot Nothing Then
                ErrLogFilePath = errorLogFilePath
                ' IsFirstRun makes the first CreateReportDefinition call build the chart lookup
                ' lists when charts are enabled.
                _instRdlGenerator.IsFirstRun = True
                _instRdlGenerator.IsSingleInstanceMultipleReports = False
                _instRdlGenerator.ApplicationName = applicationName
                ' The version is stored with a 'v' prefix, so '4.2' becomes 'v4.2'.
                _instRdlGenerator.ApplicationVersion = "v" & applicationVersion
                _instRdlGenerator.ApplicationShortName = applicationShortName
                _instRdlGenerator.ApplicationDirectoryPath = applicationDirectoryPath
                _instRdlGenerator.IsEval = isEvalVersion
                _instRdlGenerator.EvalMessage = evalMessage
                _instRdlGenerator.IsExportViaExportDialog = isInteractiveExport
                _instRdlGenerator.MaxEvalRecordCounts = evalRecordCounts
                _instRdlGenerator.IsChartEnabled = isChartEnabled

                _instRdlGenerator.IsShowGUI = isShowGUI
                _instRdlGenerator.IsShowReportSettings = isShowSettingsDialog
                ' Captured once at construction, not per report.
                _instRdlGenerator.CurrentDateTime = Now()
                _instRdlGenerator.ComponentName = _instRdlGenerator.ApplicationShortName

                'Modify the culture settings for save operations.
                ModifyCultureSettings()

                ' Headers are emptied only when the list exists and is not already empty.
                ' ClearLists then empties the six column lists, so the instance starts without a
                ' carried-over layout.
                If Not _instRdlGenerator.lstReportHeaders Is Nothing Then
                    If _instRdlGenerator.lstReportHeaders.Count <> 0 Then
                        _instRdlGenerator.lstReportHeaders.Clear()
                    End If
                End If

                ClearLists()

            Else
                WriteToLog(objectName_, "New", Err.Number.ToString, "Unable to initialize the RdlGenerator module")
            End If

        Catch ex As Exception
            WriteToLog(objectName_, "New", Err.Number.ToString, ex.Message)
        End Try

    End Sub

#End Region

#Region "Public Functions/Methods"

    ''' <summary>
    ''' Sets the general properties of a chart.
    ''' </summary>
    ''' <param name="chartName">Chart name.</param>
    ''' <param name="chartTitle">Chart title.</param>
    ''' <param name="chartTypeName">Chart type name.</param>
    ''' <param name="chartSubTypeName">Chart sub type name.</param>
    ''' <param name="chartPaletteTypeName">Chart palette type name.</param>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function SetChartGeneralProperties(ByVal chartName As String, _
                                              ByVal chartTitle As String, _
                                              ByVal chartTypeName As String, _
                                              Optional ByVal chartSubTypeName As String = "", _
                                              Optional ByVal chartPaletteTypeName As String = "") As Boolean
        ' Each call appends a new entry, so calling twice for the same chart leaves two entries in
        ' lstChartGeneralProperties. An empty or Nothing name returns False with nothing added. On
        ' an exception a message box is shown as well as the log entry, whether or not the GUI is
        ' enabled.
        Try
            SetChartGeneralProperties = False
            If chartName <> "" Then
                InstRdlGenerator.lstChartGeneralProperties.Add(New ReportStructures.chartGeneralProperties(chartName, chartTitle, chartTypeName, chartSubTypeName, chartPaletteTypeName))
                SetChartGeneralProperties = True
            End If
        Catch ex As Exception
            SetChartGeneralProperties = False
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the value axis properties of a chart.
    ''' </summary>
    ''' <param name="chartName">Chart name.</param>
    ''' <param name="fieldName">Field name.</param>
    ''' <param name="labelName">Label name.</param>
    ''' <param name="explicitFunctionName">Aggregate function name to be applied on the field.</param>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function AddChartValueAxisProperties(ByVal chartName As String, _
                                                ByVal fieldName As String, _
                                                Optional ByVal labelName As String = "", _
                                                Optional ByVal explicitFunctionName As String = "") As Boolean
        Try
            AddChartValueAxisProperties = False
            ' And evaluates both tests. VB string comparison treats Nothing as empty, so a Nothing
            ' chart or field name is rejected the same way as an empty one.
            If chartName <> "" And fieldName <> "" Then
                InstRdlGenerator.lstUserSpecificChartDataValueProperties.Add(New ReportStructures.userSpecificChartDataValueProperties(chartName, fieldName, labelName, explicitFunctionName))
                AddChartValueAxisProperties = True
            End If
        Catch ex As Exception
            AddChartValueAxisProperties = False
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the category axis properties of a chart.
    ''' </summary>
    ''' <param name="chartName">Chart name.</param>
    ''' <param name="groupName">Group name.</param>
    ''' <param name="groupOnfieldName">Field name on which the category is grouped.</param>
    ''' <param name="groupLabelName">Group label name.</param>
    ''' <param name="fieldExplicitFunctionName">Function name to be applied on the group field.</param>
    ''' <param name="labelExplicitFunctionName">Function name to be applied on the group label.</param>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function AddChartCategoryAxisProperties(ByVal chartName As String, _
                                                   ByVal groupName As String, _
                                                   ByVal groupOnfieldName As String, _
                                                   Optional ByVal groupLabelName As String = "", _
                                                   Optional ByVal fieldExplicitFunctionName As String = "", _
                                                   Optional ByVal labelExplicitFunctionName As String = "") As Boolean
        Try
            AddChartCategoryAxisProperties = False
            ' Only the chart name and the grouping field are required. The group name, label and
            ' function names may be empty;
            ' ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4 resolves
            ' them later.
            If chartName <> "" And groupOnfieldName <> "" Then
                InstRdlGenerator.lstUserSpecificChartCategoryProperties.Add(New ReportStructures.userSpecificChartCategoryProperties(chartName, groupName, groupOnfieldName, groupLabelName, fieldExplicitFunctionName, labelExplicitFunctionName))
                AddChartCategoryAxisProperties = True
            End If
        Catch ex As Exception
            AddChartCategoryAxisProperties = False
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the legend properties of a chart.
    ''' </summary>
    ''' <param name="chartName">Chart name.</param>
    ''' <param name="isShowLegend">Pass true to show the legend.</param>
    ''' <param name="legendLayoutName">Legend layout name.</param>
    ''' <param name="legendPositionName">Legend position name.</param>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function SetChartLegendProperties(ByVal chartName As String, _
                                             ByVal isShowLegend As Boolean, _
                                             Optional ByVal legendLayoutName As String = "", _
                                             Optional ByVal legendPositionName As String = "") As Boolean
        Try
            SetChartLegendProperties = False
            If chartName <> "" Then
                InstRdlGenerator.lstChartLegendProperties.Add(New ReportStructures.chartLegendProperties(chartName, isShowLegend, legendLayoutName, legendPositionName))
                SetChartLegendProperties = True
            End If
        Catch ex As Exception
            SetChartLegendProperties = False
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the active chart.
    ''' </summary>
    ''' <param name="chartName">Chart name.</param>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function SetActiveChart(ByVal chartName As String) As Boolean
        Try
            SetActiveChart = False
            ' An empty name keeps the previously active chart but still returns True. Only an
            ' exception returns False.
            If chartName <> "" Then
                InstRdlGenerator.ActiveChartName = chartName
            End If
            SetActiveChart = True
        Catch ex As Exception
            SetActiveChart = False
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Changes the culture of the current thread to en-US when another culture is in use.
    ''' </summary>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function ModifyCultureSettings() As Boolean
        ' Returns True whether or not the culture could be switched; a failed switch is only
        ' logged.
        Try
            ModifyCultureSettings = False
            ' The comparison ignores case, so an en-US thread is left alone and
            ' SetCurrentThreadCulture is not called. Any other culture, e.g. de-DE, is replaced by
            ' a CustomCultureInfo built from en-US.
            If String.Compare(Thread.CurrentThread.CurrentCulture.Name.ToString, "en-Us", True) <> 0 AndAlso Not SetCurrentThreadCulture(New CustomCultureInfo(Me, "en-US", "modified")) Then
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, "", "Error Info: Unable to change the number decimal separator of the current threads culture ( " & Thread.CurrentThread.CurrentCulture.Name.ToString & " ) ")
            End If
            ModifyCultureSettings = True
        Catch ex As Exception
            ModifyCultureSettings = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Creates the report definition using the value of selected SQL table, field and field data types.
    ''' </summary>
    ''' <param name="sourceDataTable">The data table populated by SQL query.</param>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function CreateReportUsingDataTable(ByVal sourceDataTable As DataTable) As Boolean
        Try
            Dim _isSuccess As Boolean = False
            If Not _instRdlGenerator Is Nothing Then
                ' With IsShowGUI or IsExportViaExportDialog set, the table goes to a modal
                ' ProgressStatusDialog along with this instance and this method's name; otherwise
                ' UseDataTable runs directly. Both branches return True without checking the
                ' outcome, so False means only a missing generator or an exception.
                If _instRdlGenerator.IsShowGUI = True Or _instRdlGenerator.IsExportViaExportDialog = True Then
                    ' The constructor arguments are, in order: this instance, the caller's method
                    ' name, a record set, a file path and a data table. Only the slot for this
                    ' source is filled.
                    _instParameters = New ProgressStatusDialog(Me, Reflection.MethodBase.GetCurrentMethod().Name.ToString, Nothing, "", sourceDataTable)
                    _instParameters.ShowDialog()
                    _isSuccess = True
                Else
                    UseDataTable(sourceDataTable)
                    _isSuccess = True
                End If
            Else
                _isSuccess = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "_instRdlGenerator object is nothing.")
            End If
            Return _isSuccess
        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the report definition using the value of selected SQL table, field and field data types.
    ''' </summary>
    ''' <param name="sourceXmlFilePath">Source xml file path.</param>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks>Code example on how to use this function and how to load the report
    ''' <code>        
    '''     'Pass the source xml file path value to this property 
    '''     m_instRdlGenerator.CreateReportUsingXmlFile(XMLFilePath)
    ''' </code></remarks>
    Public Function CreateReportUsingXmlFile(ByVal sourceXMLFilePath As String) As Boolean
        Try
            Dim _isSuccess As Boolean = False
            If Not _instRdlGenerator Is Nothing Then
                ' Same flow as CreateReportUsingDataTable, with the XML path in the file-path slot
                ' and UseXmlFile as the direct route.
                If _instRdlGenerator.IsShowGUI = True Or _instRdlGenerator.IsExportViaExportDialog = True Then
                    'Call Parameters interface to get the report requirements
                    _instParameters = New ProgressStatusDialog(Me, Reflection.MethodBase.GetCurrentMethod().Name.ToString, Nothing, sourceXMLFilePath, Nothing)
                    _instParameters.ShowDialog()
                    _isSuccess = True
                Else
                    UseXmlFile(sourceXMLFilePath)
                    _isSuccess = True
                End If
            Else
                _isSuccess = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "_instRdlGenerator object is nothing.")
            End If
            Return _isSuccess
        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the report definition using the value of selected SQL table, field and field data types.
    ''' </summary>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function CreateReportUsingCsvFile(ByVal sourceCSVFilePath As String) As Boolean
        Try
            Dim _isSuccess As Boolean = False
            If Not _instRdlGenerator Is Nothing Then
                ' Same flow for a CSV path: the dialog gets it in the file-path slot, and the
                ' direct route is UseCsvFile.
                If _instRdlGenerator.IsShowGUI = True Or _instRdlGenerator.IsExportViaExportDialog = True Then
                    'Call Parameters interface to get the report requirements
                    _instParameters = New ProgressStatusDialog(Me, Reflection.MethodBase.GetCurrentMethod().Name.ToString, Nothing, sourceCSVFilePath, Nothing)
                    _instParameters.ShowDialog()
                    _isSuccess = True
                Else
                    UseCsvFile(sourceCSVFilePath)
                    _isSuccess = True
                End If
            Else
                _isSuccess = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "_instRdlGenerator object is nothing.")
            End If
            Return _isSuccess

        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Creates the report definition using an ADO recordset object.
    ''' </summary>
    ''' <param name="sourceRecordSet">An ADO Recordset object reference or an ADO.NET datareader object reference. Reference of an ADO.NET data reader should be passed in combination with setting the value of PropertyName setting.</param>
    ''' <returns>Returns true on success and false on failure</returns>
    ''' <remarks></remarks>
    Public Function CreateReportUsingRecordSet(ByVal sourceRecordSet As Object) As Boolean
        Try
            Dim _isSuccess As Boolean = False
            If Not _instRdlGenerator Is Nothing Then
                ' Same flow for a record set, which the dialog receives in its record-set slot and
                ' UseRecordSet fills into dataTable_ directly.
                If _instRdlGenerator.IsShowGUI = True Or _instRdlGenerator.IsExportViaExportDialog = True Then
                    'Call Parameters interface to get the report requirements
                    _instParameters = New ProgressStatusDialog(Me, Reflection.MethodBase.GetCurrentMethod().Name.ToString, sourceRecordSet, "", Nothing)
                    _instParameters.ShowDialog()
                    _isSuccess = True
                Else
                    UseRecordSet(sourceRecordSet)
                    _isSuccess = True
                End If
            Else
                _isSuccess = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "_instRdlGenerator object is nothing.")
            End If
            Return _isSuccess
        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the RDL and the source file into the Report Viewer
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadReportViewer() As Boolean
        ' Loads reportStream_ with dataTable_ once. The result of LoadReportWithReportLdl is not
        ' checked, so True means only that a definition stream was present and no exception
        ' escaped.
        Try
            Try
                If Not reportStream_ Is Nothing Then
                    LoadReportWithReportLdl(reportStream_, dataTable_)
                    LoadReportViewer = True
                Else
                    LoadReportViewer = False
                    WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "Report definition was not created successfully!")
                End If
            Catch ex As Exception
                LoadReportViewer = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            End Try
        Finally
            ' The Finally block disposes the definition whether loading worked or not. A second
            ' call without a new definition therefore returns False.
            If Not reportStream_ Is Nothing Then
                reportStream_.Dispose()
                reportStream_ = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Adds report header information.
    ''' </summary>
    ''' <param name="headerName">Report header name. Maximum 10 report headers are allowed.</param>
    ''' <param name="headerValue">Report header value. Maximum length of the report header should not cross 25.</param>
    ''' <remarks></remarks>
    Public Sub AddReportHeader(ByVal headerName As String, ByVal headerValue As String)
        ' The Use methods set IsSingleInstanceMultipleReports after loading new data. The first
        ' header added after that clears the previous report's headers and resets the flag, so
        ' later headers in the same batch accumulate.
        Try
            If _instRdlGenerator.IsSingleInstanceMultipleReports Then
                If Not _instRdlGenerator.lstReportHeaders Is Nothing Then
                    If _instRdlGenerator.lstReportHeaders.Count <> 0 Then
                        _instRdlGenerator.lstReportHeaders.Clear()
                    End If
                End If
                _instRdlGenerator.IsSingleInstanceMultipleReports = False
            End If
            ' The list is capped at 10 entries: at Count 9 one more is added, and at Count 10 the
            ' call is ignored with no log entry.
            If _instRdlGenerator.lstReportHeaders.Count <= 9 Then
                _instRdlGenerator.lstReportHeaders.Add(New ReportStructures.reportHeaders(headerName, headerValue))
            End If
        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds table column name.
    ''' </summary>
    ''' <param name="columnName">Specifies the column name of the report.</param>
    ''' <param name="columnWidth">Specifies the column width of the report in inches.</param>
    ''' <param name="isHideRepeatedValues">Specifies whether to hide repeating records or not.</param>
    ''' <param name="isMergeCells">Specifies whether to merge cells based on the value of the repeating records.</param>
    ''' <param name="isSortOnThisColumn">Specify the column index to perform the sort operation.</param>
    ''' <param name="isSortByAscendingOrder">Pass true in order to sort the report in ascednign order. Pass false in order to sort the report in descending order.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddTableColumnProperties(ByVal columnName As String, _
                                             ByVal columnWidth As Double, _
                                             Optional ByVal isHideRepeatedValues As Boolean = True, _
                                             Optional ByVal isMergeCells As Boolean = True, _
                                             Optional ByVal isSortOnThisColumn As Boolean = False, _
                                             Optional ByVal isSortByAscendingOrder As Boolean = True) As Boolean

        ' One call adds one column to six parallel lists, and index i in each list describes the
        ' same column; this is why ClearLists empties them together. If an Add throws midway, the
        ' lists keep different lengths and the failure is logged.
        Try
            AddTableColumnProperties = False
            _instRdlGenerator.lstColumnName.Add(columnName)
            _instRdlGenerator.lstColumnWidth.Add(columnWidth)
            _instRdlGenerator.lstHideRepeatedCells.Add(isHideRepeatedValues)
            _instRdlGenerator.lstMergeCells.Add(isMergeCells)
            _instRdlGenerator.lstSortOnThisColumn.Add(isSortOnThisColumn)
            _instRdlGenerator.lstSortByAscendingOrder.Add(isSortByAscendingOrder)
            AddTableColumnProperties = True
        Catch ex As Exception
            AddTableColumnProperties = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the page setup related property values.
    ''' </summary>
    ''' <param name="isLandscapeMode">Report orientation. True for landscape, false for portrait.</param>
    ''' <param name="pageWidth">Page width value in inches.</param>
    ''' <param name="pageHeight">Page height value in inches.</param>
    ''' <param name="paperSource">Paper topmargin value in inches.</param>
    ''' <param name="pageLeftMargin">Paper left margin value in inches.</param>
    ''' <param name="pageRightMargin">Paper right margin value in inches.</param>
    ''' <param name="pageTopMargin">Paper top margin value in inches.</param>
    ''' <param name="pageBottomMargin">Paper bottom margin value in inches.</param>
    ''' <remarks></remarks>
    Public Sub SetExportPageSetupSettings(ByVal isLandscapeMode As Boolean, _
                                     Optional ByVal pageWidth As Decimal = 8.5D, _
                                     Optional ByVal pageHeight As Decimal = 11D, _
                                     Optional ByVal paperSource As String = "", _
                                     Optional ByVal pageLeftMargin As Decimal = 0.25D, _
                                     Optional ByVal pageRightMargin As Decimal = 0.25D, _
                                     Optional ByVal pageTopMargin As Decimal = 0.25D, _
                                     Optional ByVal pageBottomMargin As Decimal = 0.25D)

        ' Only stores the values. Unlike PrintReportData, there is no landscape width/height swap
        ' here, so callers pass dimensions already oriented.
        isLandscapeMode_ = isLandscapeMode
        pageWidth_ = pageWidth
        pageHeight_ = pageHeight
        paperSource_ = paperSource
        pageLeftMargin_ = pageLeftMargin
        pageRightMargin_ = pageRightMargin
        pageTopMargin_ = pageTopMargin
        pageBottomMargin_ = pageBottomMargin

        ' The generator receives the same values as Double, e.g. 0.25D becomes 0.25. Without a
        ' generator, only the local fields change.
        If Not _instRdlGenerator Is Nothing Then
            _instRdlGenerator.PageMarginBottom = Convert.ToDouble(pageBottomMargin_)
            _instRdlGenerator.PageMarginTop = Convert.ToDouble(pageTopMargin_)
            _instRdlGenerator.PageMarginLeft = Convert.ToDouble(pageLeftMargin_)
            _instRdlGenerator.PageMarginRight = Convert.ToDouble(pageRightMargin_)
            _instRdlGenerator.PaperSizeHeight = Convert.ToDouble(pageHeight_)
            _instRdlGenerator.PaperSizeWidth = Convert.ToDouble(pageWidth_)
            _instRdlGenerator.PaperName = paperSource_
            _instRdlGenerator.IsLandscapeMode = isLandscapeMode_
        End If
    End Sub

    ''' <summary>
    ''' Exports the source as report
    ''' </summary>
    ''' <param name="exportDirectoryName">Directory to which the exported file has to be exported. </param>
    ''' <param name="exportFileName">File anme with which the exported file has to be exported.</param>
    ''' <param name="exportFileFormat">Only pdf/xls/tiff/csv/html/mdb formats are supported.</param>
    ''' <param name="isScheduledRun">Pass true if the report is run as scheduled event.</param>
    ''' <param name="tableName">Database table for which the data has to be exported to.</param>
    ''' <returns>True on success and also on failure. False when the template is unable to generate or export raised an exception. </returns>
    ''' <remarks></remarks>
    Public Function Export(ByVal exportDirectoryName As String, _
                                    ByVal exportFileName As String, _
                                    ByVal exportFileFormat As String, _
                                    Optional ByVal isScheduledRun As Boolean = False, _
                                    Optional ByVal tableName As String = "") As Boolean

        ' These fields are shared with ExportToPDF, ExportToExcel and ExportToTiff, which write to
        ' _exportFilePath instead of taking a path argument.
        _directoryName = exportDirectoryName
        _fileName = exportFileName
        ' Replaces path-unsafe characters in the stored name, so 'Q1/Q2: Sales' becomes 'Q1_Q2_
        ' Sales'.
        CheckOrReplaceSpecialCharacters(_fileName, True)
        ' Lowercased so that 'PDF' and 'pdf' select the same branch below.
        _exportFileFormat = LCase(exportFileFormat)
        _isScheduledRun = isScheduledRun
        _tableName = tableName
        Dim isSingleTableExport As Boolean = False
        Dim _isSuccess As Boolean

        Try
            _isSuccess = False

            GetReportName()
            Try
                ' A directory is always required here. An empty name makes CreateDirectory throw
                ' an ArgumentException, which is not an IOException, so the outer Catch handles it
                ' and also returns False.
                If Not System.IO.Directory.Exists(_directoryName) Then
                    System.IO.Directory.CreateDirectory(_directoryName)
                End If
            Catch ioEx As IO.IOException
                _isSuccess = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ioEx.Message)
                If _instRdlGenerator.IsExportViaExportDialog = True Then
                    MessageBox.Show("Failed to export the report.", _instRdlGenerator.ComponentName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End Try
            ' For example, 'C:\out', 'Sales' and 'pdf' give 'C:\out\Sales.pdf'.
            _exportFilePath = _directoryName & "\" & _fileName & "." & _exportFileFormat
            If Not dataTable_ Is Nothing Then
                If _instRdlGenerator.ProcessedRecordCount >= 1 Then
                    _instRdlGenerator.IsDataCollected = True
                End If
                'Print and export
                _instRdlGenerator.DisplayedRecordCount = _instRdlGenerator.ProcessedRecordCount
                ' The data formats csv, html and mdb go ahead only when SortDataTable succeeds.
                ' pdf, xls and tiff render the loaded report and skip sorting. Any other format,
                ' e.g. 'docx', leaves isSingleTableExport False and returns False without a
                ' message.
                Select Case _exportFileFormat
                    Case "csv", "html", "mdb"
                        If SortDataTable() Then
                            isSingleTableExport = True
                        End If
                    Case "pdf", "xls", "tiff"
                        isSingleTableExport = True
                End Select
                If isSingleTableExport = True Then
                    If Not dataTable_ Is Nothing Then

                        If _exportFileFormat <> "" Then
                            Dim exportStream As Output = Nothing
                            'Try to export the document
                            If FileIO.FileSystem.FileExists(_exportFilePath) = True Then
                                FileIO.FileSystem.DeleteFile(_exportFilePath)
                            End If
                            exportStream = New Output
                            If Not exportStream Is Nothing Then
                                _isSuccess = False
                                Select Case _exportFileFormat
                                    Case "csv"
                                        If exportStream.ExportCSV(_exportFilePath, Me) Then
                                            _isSuccess = True
                                        Else
                                            _isSuccess = False
                                        End If
                                    Case "html"
                                        If exportStream.ExportHTML(_exportFilePath, Me) Then
                                            _isSuccess = True
                                        Else
                                            _isSuccess = False
                                        End If
                                    Case "mdb"
                                        ' Only the Access export uses the tableName argument.
                                        If exportStream.ExportMSAccess(_exportFilePath, _tableName, Me) Then
                                            _isSuccess = True
                                        Else
                                            _isSuccess = False
                                        End If
                                    Case "pdf"
                                        ' The ExportTo methods render from the viewer's
                                        ' LocalReport when IsShowGUI is set and from
                                        ' _instLocalReport otherwise. LoadReportWithReportLdl must
                                        ' therefore have loaded the report first.
                                        If ExportToPDF() Then
                                            _isSuccess = True
                                        Else
                                            _isSuccess = False
                                        End If
                                    Case "xls"
                                        If ExportToExcel() Then
                                            _isSuccess = True
                                        Else
                                            _isSuccess = False
                                        End If
                                    Case "tiff"
                                        If ExportToTiff() Then
                                            _isSuccess = True
                                        Else
                                            _isSuccess = False
                                        End If
                                End Select

                                ' Message boxes appear only in export-dialog mode; scheduled or
                                ' GUI-less callers get the return value alone.
                                If _instRdlGenerator.IsExportViaExportDialog = True Then
                                    If _isSuccess Then
                                        MessageBox.Show("Report exported successfully.", _instRdlGenerator.ComponentName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Else
                                        MessageBox.Show("Failed to export the report.", _instRdlGenerator.ComponentName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End If
                                End If

                                If Not exportStream Is Nothing Then
                                    exportStream = Nothing
                                End If
                            End If
                        End If
                    Else
                        _isSuccess = False
                    End If
                Else
                    _isSuccess = False
                End If
            Else
                _isSuccess = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "The data table may not be created or unable to use the exported data table.")
            End If
        Catch ex As Exception
            _isSuccess = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            If _instRdlGenerator.IsExportViaExportDialog = True Then
                MessageBox.Show("Failed to export the report.", _instRdlGenerator.ComponentName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try

        Return _isSuccess

    End Function

    ''' <summary>
    ''' Shows the export dialog.
    ''' </summary>
    ''' <returns>True on success and false on failure.</returns>
    ''' <remarks></remarks>
    Public Function ShowExportDialog() As Boolean
        ' The ExportOptions dialog receives this instance and runs modally. True means only that
        ' it was shown and closed, and the Finally block disposes it in every case.
        Dim exporterGUI As ExportOptions = Nothing
        Try
            ShowExportDialog = False
            If Not _instRdlGenerator Is Nothing Then
                exporterGUI = New ExportOptions(Me)
                exporterGUI.ShowDialog()
                ShowExportDialog = True
            Else
                ShowExportDialog = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "_instRdlGenerator object is nothing.")
            End If
        Catch ex As Exception
            ShowExportDialog = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        Finally
            If Not exporterGUI Is Nothing Then
                exporterGUI.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the error logi.
    ''' </summary>
    ''' <param name="objectName">Object name.</param>
    ''' <param name="functionName">Function name.</param>
    ''' <param name="errorNumber">Error number.</param>
    ''' <param name="errorMessage">Error message.</param>
    ''' <returns>Returns true on success and false on failure.</returns>
    ''' <remarks></remarks>
    Public Function WriteToLog(ByVal objectName As String, ByVal functionName As String, ByVal errorNumber As String, ByVal errorMessage As String) As Boolean
        ' Each call opens the log file, creating it if missing, appends one line and closes it.
        Try
            WriteToLog = False
            'Open errLogPath for append, creating it if it doesn't exist
            Using objWriter As StreamWriter = System.IO.File.AppendText(ErrLogFilePath)
                'Write the error details
                objWriter.Write(LSet(Format(Now, "MM/dd/yyyy HH:mm:ss"), 20) & vbTab)
                ' LSet pads or truncates to exactly 40 characters, so a 50-character method name
                ' loses its last 10. The timestamp before it is 19 characters padded to 20.
                objWriter.Write(LSet(objectName, 40) & vbTab)
                objWriter.Write(LSet(functionName, 40) & vbTab)
                objWriter.WriteLine(errorNumber & vbTab & errorMessage)
                'Close the file, and make sure no errors occcur
                objWriter.Close()
                WriteToLog = True
            End Using
        Catch ex As Exception
            WriteToLog = False
            ' Failures are wrapped and rethrown, not swallowed, so with a bad log path every Catch
            ' block that logs ends up throwing.
            Dim newException As New Exception(ex.Message, ex)
            Throw newException
        End Try
    End Function

    ''' <summary>
    ''' Cleans up RvM temp files.
    ''' </summary>
    ''' <returns>Returns true on success and false on failure.</returns>
    ''' <remarks></remarks>
    Public Function CleanupReportViewerTempFiles() As Boolean
        ' Deletes every file whose name starts with 'ReportPageTempFile-' anywhere below the
        ' IsolatedStorage folder of the local application-data directory.
        Dim folderPath As String
        Dim strAppSpecialFolder As System.Environment.SpecialFolder = Environment.SpecialFolder.LocalApplicationData
        folderPath = Nothing

        Try
            folderPath = System.Environment.GetFolderPath(strAppSpecialFolder)
            ' An empty folder path skips the scan and returns the function's default, False.
            If folderPath <> "" Then
                If Not folderPath.EndsWith("\") Then
                    folderPath &= "\"
                End If
                ' A separator is added only when missing, so '...\Local' and '...\Local\' both
                ' become '...\Local\IsolatedStorage'.
                folderPath &= "IsolatedStorage"
                Dim fileName As String
                ' A missing IsolatedStorage folder, or a file that cannot be deleted, throws. The
                ' exception is logged, False is returned, and files after the failing one stay in
                ' place.
                For Each fileName In IO.Directory.GetFiles(folderPath, "ReportPageTempFile-*", System.IO.SearchOption.AllDirectories)
                    IO.File.Delete(fileName)
                Next fileName
                CleanupReportViewerTempFiles = True
            End If
        Catch ex As Exception
            CleanupReportViewerTempFiles = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try

        Return CleanupReportViewerTempFiles
    End Function

#End Region

#Region "Private or Friendly Functions/Methods"

    ''' <summary>
    ''' Disposes the data, the definition stream, the viewer control, the form and the headless
    ''' report, then drops the generator's list references and the generator itself. Afterwards,
    ''' methods that use _instRdlGenerator fail inside their Try blocks, so the instance cannot
    ''' build further reports.
    ''' </summary>
    Friend Function CleanupLibraryResources() As Boolean
        CleanupLibraryResources = False
        Try
            If Not dataTable_ Is Nothing Then
                dataTable_.Dispose()
                dataTable_ = Nothing
            End If

            If Not dataSet_ Is Nothing Then
                dataSet_.Dispose()
                dataSet_ = Nothing
            End If

            If Not reportStream_ Is Nothing Then
                reportStream_.Dispose()
                reportStream_ = Nothing
            End If

            If Not _frmManager.rvMain Is Nothing Then
                _frmManager.rvMain.Dispose()
                _frmManager.rvMain = Nothing
            End If
            ' Closing the viewer disposes its form, whose Disposed handler calls this again: a form
            ' already disposed is not disposed a second time.
            If Not _frmManager Is Nothing AndAlso Not _frmManager.IsDisposed Then
                _frmManager.Dispose()
                _frmManager = Nothing
            End If

            If Not _instLocalReport Is Nothing Then
                _instLocalReport.Dispose()
                _instLocalReport = Nothing
            End If

            ' Only the generator's references are set to Nothing; any other holder of the same
            ' list objects keeps them intact.
            If _instRdlGenerator.lstTableInitialProperties IsNot Nothing Then
                _instRdlGenerator.lstTableInitialProperties = Nothing
            End If

            If _instRdlGenerator.lstTableFinalProperties IsNot Nothing Then
                _instRdlGenerator.lstTableFinalProperties = Nothing
            End If

            If _instRdlGenerator.lstTableProperties IsNot Nothing Then
                _instRdlGenerator.lstTableProperties = Nothing
            End If

            If _instRdlGenerator.lstChartDataParameters IsNot Nothing Then
                _instRdlGenerator.lstChartDataParameters = Nothing
            End If

            If _instRdlGenerator.lstChartCategoryProperties IsNot Nothing Then
                _instRdlGenerator.lstChartCategoryProperties = Nothing
            End If

            If _instRdlGenerator.lstChartCategoryDataParameters IsNot Nothing Then
                _instRdlGenerator.lstChartCategoryDataParameters = Nothing
            End If

            If _instRdlGenerator.lstChartDataLabelProperties IsNot Nothing Then
                _instRdlGenerator.lstChartDataLabelProperties = Nothing
            End If


            If _instRdlGenerator.lstChartDataValueProperties IsNot Nothing Then
                _instRdlGenerator.lstChartDataValueProperties = Nothing
            End If

            If _instRdlGenerator.lstChartGeneralProperties IsNot Nothing Then
                _instRdlGenerator.lstChartGeneralProperties = Nothing
            End If

            If _instRdlGenerator.lstChartLegendProperties IsNot Nothing Then
                _instRdlGenerator.lstChartLegendProperties = Nothing
            End If

            If _instRdlGenerator.lstUserSpecificChartCategoryProperties IsNot Nothing Then
                _instRdlGenerator.lstUserSpecificChartCategoryProperties = Nothing
            End If

            If _instRdlGenerator.lstUserSpecificChartDataValueProperties IsNot Nothing Then
                _instRdlGenerator.lstUserSpecificChartDataValueProperties = Nothing
            End If

            If _instRdlGenerator.lstUserSpecificChartDataValueProperties IsNot Nothing Then
                _instRdlGenerator.lstUserSpecificChartDataValueProperties = Nothing
            End If

            If Not _instRdlGenerator Is Nothing Then
                _instRdlGenerator = Nothing
            End If

            CleanupLibraryResources = True
        Catch ex As Exception
            CleanupLibraryResources = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Empties the six parallel column lists filled by AddTableColumnProperties but keeps the list
    ''' objects, so later calls can append again. Each list is touched only when it exists and is
    ''' not empty.
    ''' </summary>
    Friend Function ClearLists() As Boolean
        Try
            ClearLists = False
            'Load report Headers
            If _instRdlGenerator.lstColumnName IsNot Nothing AndAlso _instRdlGenerator.lstColumnName.Count <> 0 Then
                _instRdlGenerator.lstColumnName.Clear()
            End If
            If _instRdlGenerator.lstColumnWidth IsNot Nothing AndAlso _instRdlGenerator.lstColumnWidth.Count <> 0 Then
                _instRdlGenerator.lstColumnWidth.Clear()
            End If
            If _instRdlGenerator.lstHideRepeatedCells IsNot Nothing AndAlso _instRdlGenerator.lstHideRepeatedCells.Count <> 0 Then
                _instRdlGenerator.lstHideRepeatedCells.Clear()
            End If
            If _instRdlGenerator.lstMergeCells IsNot Nothing AndAlso _instRdlGenerator.lstMergeCells.Count <> 0 Then
                _instRdlGenerator.lstMergeCells.Clear()
            End If
            If _instRdlGenerator.lstSortByAscendingOrder IsNot Nothing AndAlso _instRdlGenerator.lstSortByAscendingOrder.Count <> 0 Then
                _instRdlGenerator.lstSortByAscendingOrder.Clear()
            End If
            If _instRdlGenerator.lstSortOnThisColumn IsNot Nothing AndAlso _instRdlGenerator.lstSortOnThisColumn.Count <> 0 Then
                _instRdlGenerator.lstSortOnThisColumn.Clear()
            End If
            ClearLists = True
        Catch ex As Exception
            ClearLists = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Creates the report definition stream for the given table properties.
    ''' </summary>
    ''' <param name="tableProperties">Table properties of the report.</param>
    ''' <returns>The report definition stream.</returns>
    ''' <remarks></remarks>
    Friend Function CreateReportDefinition(ByVal tableProperties As List(Of ReportStructures.tableProperties)) As MemoryStream
        ' Stores the table properties on the generator and builds the chart lists on the first
        ' run. It then writes a fresh definition into a new MemoryStream, which the caller owns.
        Dim reportDefinitionStream As MemoryStream = Nothing
        Try
            _instRdlGenerator.lstTableProperties = tableProperties
            ' This method clears IsFirstRun only inside this branch, so with charts disabled the
            ' flag stays True and the chart lists are not built here.
            If InstRdlGenerator.IsFirstRun And InstRdlGenerator.IsChartEnabled Then
                ' Order matters: SetAndCollectChartDataColumnOrder fills lstChartDataParameters
                ' and lstChartCategoryDataParameters, and the two replacement methods then match
                ' user field names against them.
                SetAndCollectChartDataColumnOrder()
                ReplaceUserSpecificFieldNameWithInternalExpression()
                ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4()
                InstRdlGenerator.IsFirstRun = False
            End If

            reportDefinitionStream = New MemoryStream
            ' The stream is rewound only when the generator reports success. Otherwise the caller
            ' receives a stream that was not rewound, and after an exception the result is
            ' Nothing.
            If _instRdlGenerator.CreateReportDefination(reportDefinitionStream) Then
                reportDefinitionStream.Position = 0
            End If
        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
        Return reportDefinitionStream
    End Function

    ''' <summary>
    ''' Limits the records of the data table for the evaluation version.
    ''' </summary>
    ''' <param name="sourceTable">Source data table.</param>
    ''' <returns>The data table.</returns>
    ''' <remarks></remarks>
    Friend Function ApplyEvaluationLimit(ByVal sourceTable As DataTable) As DataTable
        ' With IsEval on and more rows than MaxEvalRecordCounts, rows are deleted from the end of
        ' sourceTable. When the remaining count equals the limit, a copy goes into dataTable_
        ' before that iteration's deletion. For 5 rows and a limit of 3: rows 5 and 4 go; then at
        ' 3 rows dataTable_ gets a 3-row copy and row 3 goes. That leaves dataTable_ with 3 rows
        ' and the returned table with 2.
        Dim rowIndex As Integer
        Dim rowCount As Integer
        Try
            rowCount = sourceTable.Rows.Count
            If _instRdlGenerator.IsEval Then
                If sourceTable.Rows.Count > _instRdlGenerator.MaxEvalRecordCounts Then
                    InstRdlGenerator.DisplayedRecordCount = _instRdlGenerator.MaxEvalRecordCounts
                    For rowIndex = rowCount To InstRdlGenerator.DisplayedRecordCount Step -1
                        If InstRdlGenerator.DisplayedRecordCount = rowCount Then
                            Try
                                dataTable_.Clear()
                            Catch dataEx As DataException
                            End Try
                            ' The snapshot replaces dataTable_; the Clear before it ignores a
                            ' DataException.
                            dataTable_ = sourceTable.Copy()
                            dataTable_.TableName = "Properties"
                        End If
                        sourceTable.Rows(rowIndex - 1).Delete()
                        ' AcceptChanges after each Delete physically removes the row, so
                        ' Rows.Count and the next index stay in step.
                        sourceTable.AcceptChanges()
                        rowCount -= 1
                    Next
                Else
                    InstRdlGenerator.DisplayedRecordCount = sourceTable.Rows.Count
                End If
            Else
                InstRdlGenerator.DisplayedRecordCount = sourceTable.Rows.Count
            End If
            ' ProcessedRecordCount is the returned table's row count after any deletions, and
            ' TotalCount gets its column count.
            InstRdlGenerator.ProcessedRecordCount = sourceTable.Rows.Count
            InstRdlGenerator.TotalCount = sourceTable.Columns.Count
        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
        Return sourceTable
    End Function

    ''' <summary>
    ''' Loads the report definition and the data into the report viewer or into a local report.
    ''' </summary>
    ''' <param name="reportDefinition">Report definition stream.</param>
    ''' <param name="reportData">Report data table.</param>
    ''' <returns>Returns true on success and false on failure.</returns>
    ''' <remarks></remarks>
    Friend Function LoadReportWithReportLdl(ByVal reportDefinition As MemoryStream, ByVal reportData As DataTable) As Boolean
        ' In GUI mode the viewer is cancelled and reset, which discards the earlier local report
        ' and its data sources before the new definition and source are added; the form is then
        ' shown and RefreshReport renders. Without a GUI, a new LocalReport replaces and disposes
        ' the old one, and rendering waits for the export or print methods. In both paths the data
        ' source is named by DatasetName, which must match the data set named in the generated
        ' definition.
        Try
            LoadReportWithReportLdl = False
            If reportDefinition IsNot Nothing And reportData IsNot Nothing Then
                If _instRdlGenerator.IsShowGUI Then
                    _frmManager.rvMain.CancelRendering(0)
                    _frmManager.rvMain.Reset()
                    ' LoadReportDefinition reads from the stream's current position, which
                    ' CreateReportDefinition rewinds to 0 on success.
                    _frmManager.rvMain.LocalReport.LoadReportDefinition(reportDefinition)
                    _frmManager.rvMain.LocalReport.DataSources.Add(New ReportDataSource(_instRdlGenerator.DatasetName, reportData))
                    ' The report-settings button and its separator follow IsShowReportSettings.
                    If _instRdlGenerator.IsShowReportSettings Then
                        _frmManager.tsMainbtnReportSettings.Enabled = True
                        _frmManager.tsMainbtnReportSettings.Visible = True
                        _frmManager.tsMainSepReportSettings.Visible = True
                    Else
                        _frmManager.tsMainbtnReportSettings.Enabled = False
                        _frmManager.tsMainbtnReportSettings.Visible = False
                        _frmManager.tsMainSepReportSettings.Visible = False
                    End If
                    _frmManager.Visible = _instRdlGenerator.IsShowGUI
                    _frmManager.Text = _instRdlGenerator.ApplicationShortName & " Report Viewer"
                    _frmManager.Show()
                    _frmManager.rvMain.RefreshReport()
                    LoadReportWithReportLdl = True
                Else
                    If _instLocalReport IsNot Nothing Then
                        _instLocalReport.Dispose()
                    End If
                    _instLocalReport = New LocalReport
                    _instLocalReport.LoadReportDefinition(reportDefinition)
                    _instLocalReport.DataSources.Add(New ReportDataSource(_instRdlGenerator.DatasetName, reportData))
                    LoadReportWithReportLdl = True
                End If
            Else
                LoadReportWithReportLdl = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "Report definition or data table is not available.")
            End If
        Catch ex As Exception
            LoadReportWithReportLdl = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the report definition and the data into the report viewer without refreshing it, or into a local report.
    ''' </summary>
    ''' <param name="reportDefinition">Report definition stream.</param>
    ''' <param name="reportData">Report data table.</param>
    ''' <returns>Returns true on success and false on failure.</returns>
    ''' <remarks></remarks>
    Friend Function ShowReportWithoutRefresh(ByVal reportDefinition As MemoryStream, ByVal reportData As DataTable) As Boolean
        ' Loads the same way as LoadReportWithReportLdl but without RefreshReport, so in GUI mode
        ' the new definition is shown only after a later refresh. The non-GUI path also writes a
        ' marker line to the log.
        Try
            If reportDefinition IsNot Nothing And reportData IsNot Nothing Then
                If _instRdlGenerator.IsShowGUI Then
                    _frmManager.rvMain.CancelRendering(0)
                    _frmManager.rvMain.Reset()
                    _frmManager.rvMain.LocalReport.LoadReportDefinition(reportDefinition)
                    _frmManager.rvMain.LocalReport.DataSources.Add(New ReportDataSource(_instRdlGenerator.DatasetName, reportData))
                    If _instRdlGenerator.IsShowReportSettings Then
                        _frmManager.tsMainbtnReportSettings.Enabled = True
                        _frmManager.tsMainbtnReportSettings.Visible = True
                        _frmManager.tsMainSepReportSettings.Visible = True
                    Else
                        _frmManager.tsMainbtnReportSettings.Enabled = False
                        _frmManager.tsMainbtnReportSettings.Visible = False
                        _frmManager.tsMainSepReportSettings.Visible = False
                    End If
                    _frmManager.Visible = _instRdlGenerator.IsShowGUI
                    _frmManager.Text = _instRdlGenerator.ApplicationShortName & " Report Viewer"
                    _frmManager.Show()
                    ShowReportWithoutRefresh = True
                Else
                    WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "SRWR else")
                    _instLocalReport = New LocalReport
                    _instLocalReport.LoadReportDefinition(reportDefinition)
                    _instLocalReport.DataSources.Add(New ReportDataSource(_instRdlGenerator.DatasetName, reportData))
                    ShowReportWithoutRefresh = True
                End If
            Else
                ShowReportWithoutRefresh = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "Report definition or data table is not available.")
            End If
        Catch ex As Exception
            ShowReportWithoutRefresh = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Renders the loaded report as PDF into memory and writes the bytes to _exportFilePath. A
    ''' render exception is logged with the messages of the whole inner-exception chain joined by
    ''' spaces (e.g. 'A' with inner 'B' gives 'A B'), and the object column comes from the innermost
    ''' Source. renderedBytes then stays Nothing, so no file is written and False is returned.
    ''' </summary>
    Friend Function ExportToPDF() As Boolean
        Dim isSuccess As Boolean
        Dim renderedBytes As Byte()
        Dim encoding As String
        Dim errorMessage As String
        Dim errorSource As String
        Dim fileNameExtension As String
        Dim innerException As Exception
        Dim mimeType As String
        Dim streamIds As String()
        Dim warnings As Warning() = Nothing
        streamIds = Nothing
        mimeType = Nothing
        encoding = Nothing
        fileNameExtension = Nothing
        renderedBytes = Nothing
        errorMessage = ""
        errorSource = ""
        Try
            Try
                If _instRdlGenerator.IsShowGUI Then
                    ' A Nothing device info leaves page settings to the renderer and the report
                    ' definition. The out arguments are filled but not read afterwards.
                    renderedBytes = _frmManager.rvMain.LocalReport.Render("Pdf", Nothing, mimeType, encoding, fileNameExtension, streamIds, warnings)
                Else
                    renderedBytes = _instLocalReport.Render("Pdf", Nothing, mimeType, encoding, fileNameExtension, streamIds, warnings)
                End If
            Catch ex As Exception
                isSuccess = False
                errorMessage = ""
                errorSource = ""
                errorMessage = ex.Message
                errorSource = ex.Source
                innerException = ex.InnerException
                Do While innerException IsNot Nothing
                    errorMessage = errorMessage & " " & innerException.Message
                    errorSource = innerException.Source
                    innerException = innerException.InnerException
                Loop
                WriteToLog("Pelvera RVM - " & errorSource, System.Reflection.MethodBase.GetCurrentMethod().Name & " - Render local report", Err.Number.ToString, errorMessage)
            End Try
            ' Only a successful render reaches the file steps. A failure to delete or write there
            ' is caught by the outer block and returns False.
            If renderedBytes IsNot Nothing Then
                If FileIO.FileSystem.FileExists(_exportFilePath) Then
                    FileIO.FileSystem.DeleteFile(_exportFilePath)
                End If
                Dim exportFileStream As New FileStream(_exportFilePath, FileMode.Create)
                exportFileStream.Write(renderedBytes, 0, renderedBytes.Length)
                exportFileStream.Close()
                isSuccess = True
            End If
        Catch ex As Exception
            isSuccess = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
        Return isSuccess
    End Function

    ''' <summary>
    ''' Same steps as ExportToPDF with the Excel renderer, except that isSuccess is set False up
    ''' front.
    ''' </summary>
    Friend Function ExportToExcel() As Boolean
        Dim isSuccess As Boolean
        Dim renderedBytes As Byte()
        Dim encoding As String
        Dim errorMessage As String
        Dim errorSource As String
        Dim fileNameExtension As String
        Dim innerException As Exception
        Dim mimeType As String
        Dim streamIds As String()
        Dim warnings As Warning() = Nothing
        streamIds = Nothing
        mimeType = Nothing
        encoding = Nothing
        fileNameExtension = Nothing
        renderedBytes = Nothing
        errorMessage = ""
        errorSource = ""
        Try
            isSuccess = False
            Try
                If _instRdlGenerator.IsShowGUI Then
                    renderedBytes = _frmManager.rvMain.LocalReport.Render("Excel", Nothing, mimeType, encoding, fileNameExtension, streamIds, warnings)
                Else
                    renderedBytes = _instLocalReport.Render("Excel", Nothing, mimeType, encoding, fileNameExtension, streamIds, warnings)
                End If
            Catch ex As Exception
                isSuccess = False
                errorMessage = ""
                errorSource = ""
                errorMessage = ex.Message
                errorSource = ex.Source
                errorMessage = ex.Message
                innerException = ex.InnerException
                Do While innerException IsNot Nothing
                    errorMessage = errorMessage & " " & innerException.Message
                    errorSource = innerException.Source
                    innerException = innerException.InnerException
                Loop
                WriteToLog("Pelvera RVM - " & errorSource, System.Reflection.MethodBase.GetCurrentMethod().Name & " - Render local report", Err.Number.ToString, errorMessage)
            End Try
            If renderedBytes IsNot Nothing Then
                If FileIO.FileSystem.FileExists(_exportFilePath) Then
                    FileIO.FileSystem.DeleteFile(_exportFilePath)
                End If
                Dim exportFileStream As New FileStream(_exportFilePath, FileMode.Create)
                exportFileStream.Write(renderedBytes, 0, renderedBytes.Length)
                exportFileStream.Close()
                isSuccess = True
            End If
        Catch ex As Exception
            isSuccess = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
        Return isSuccess
    End Function

    ''' <summary>
    ''' Same steps as ExportToPDF with the Image renderer and no device info. PrintReportData
    ''' differs: it asks the same renderer for EMF pages through a stream callback.
    ''' </summary>
    Friend Function ExportToTiff() As Boolean
        Dim isSuccess As Boolean
        Dim renderedBytes As Byte()
        Dim encoding As String
        Dim errorMessage As String
        Dim errorSource As String
        Dim fileNameExtension As String
        Dim innerException As Exception
        Dim mimeType As String
        Dim streamIds As String()
        Dim warnings As Warning() = Nothing
        streamIds = Nothing
        mimeType = Nothing
        encoding = Nothing
        fileNameExtension = Nothing
        renderedBytes = Nothing
        errorMessage = ""
        errorSource = ""
        Try
            Try
                If _instRdlGenerator.IsShowGUI Then
                    renderedBytes = _frmManager.rvMain.LocalReport.Render("Image", Nothing, mimeType, encoding, fileNameExtension, streamIds, warnings)
                Else
                    renderedBytes = _instLocalReport.Render("Image", Nothing, mimeType, encoding, fileNameExtension, streamIds, warnings)
                End If
            Catch ex As Exception
                isSuccess = False
                errorMessage = ""
                errorSource = ""
                errorMessage = ex.Message
                errorSource = ex.Source
                errorMessage = ex.Message
                innerException = ex.InnerException
                Do While innerException IsNot Nothing
                    errorMessage = errorMessage & " " & innerException.Message
                    errorSource = innerException.Source
                    innerException = innerException.InnerException
                Loop
                WriteToLog("Pelvera RVM - " & errorSource, System.Reflection.MethodBase.GetCurrentMethod().Name & " - Render local report", Err.Number.ToString, errorMessage)
            End Try
            If renderedBytes IsNot Nothing Then
                If FileIO.FileSystem.FileExists(_exportFilePath) Then
                    FileIO.FileSystem.DeleteFile(_exportFilePath)
                End If
                Dim exportFileStream As New FileStream(_exportFilePath, FileMode.Create)
                exportFileStream.Write(renderedBytes, 0, renderedBytes.Length)
                exportFileStream.Close()
                isSuccess = True
            End If
        Catch ex As Exception
            isSuccess = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
        Return isSuccess
    End Function

    ''' <summary>
    ''' Copies the source, so later sorting, limiting or clearing of dataTable_ leaves the caller's
    ''' table untouched; DataTableReader.PrepareDtSettings receives the original. Setting
    ''' IsSingleInstanceMultipleReports makes the next AddReportHeader start a fresh header list. A
    ''' Nothing table is logged and returns False.
    ''' </summary>
    Friend Function UseDataTable(ByVal srcDataTable As DataTable) As Boolean
        UseDataTable = False
        Try
            If (srcDataTable IsNot Nothing) Then
                'Generate the .rdlc file using the dims contained in the data table.
                dataTable_ = srcDataTable.Copy()
                ' This is the same name that UseRecordSet gives its table and ApplyEvaluationLimit
                ' gives its snapshot.
                dataTable_.TableName = "Properties"

                DataTableReader.PrepareDtSettings(srcDataTable, Me)
                _instRdlGenerator.IsSingleInstanceMultipleReports = True
                Return True
            Else
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, " - sourceDataTable nothing")
                Return False
            End If
        Catch ex As Exception
            UseDataTable = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Hands the XML path to DataTableReader.DesignRdlFromXMLFile; this method does not touch
    ''' dataTable_ itself. Any exception is logged and returns False.
    ''' </summary>
    Friend Function UseXmlFile(ByVal sourceXMLFilePath As String) As Boolean

        UseXmlFile = False
        Try

            DataTableReader.DesignRdlFromXMLFile(sourceXMLFilePath, Me)
            _instRdlGenerator.IsSingleInstanceMultipleReports = True
            Return True

        Catch ex As Exception
            UseXmlFile = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same as UseXmlFile, for a CSV path through DesignRdlFromCSVFile.
    ''' </summary>
    Friend Function UseCsvFile(ByVal sourceCSVFilePath As String) As Boolean

        UseCsvFile = False
        Try
            DataTableReader.DesignRdlFromCSVFile(sourceCSVFilePath, Me)
            _instRdlGenerator.IsSingleInstanceMultipleReports = True
            Return True
        Catch ex As Exception
            UseCsvFile = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills a new 'Properties' table through OleDbDataAdapter.Fill, whose Object overload takes an
    ''' ADO Recordset, then passes it to DataTableReader.PrepareDtSettings. The adapter is disposed
    ''' in Finally. An exception during Fill still leaves dataTable_ replaced by the new table, and
    ''' False is returned.
    ''' </summary>
    Friend Function UseRecordSet(ByVal sourceRecordSet As Object) As Boolean

        UseRecordSet = False
        Dim OleDbDataAdapter1 As Data.OleDb.OleDbDataAdapter = Nothing
        Try
            OleDbDataAdapter1 = New Data.OleDb.OleDbDataAdapter

            If Not OleDbDataAdapter1 Is Nothing Then
                dataTable_ = New DataTable("Properties")
                OleDbDataAdapter1.Fill(dataTable_, sourceRecordSet)
                If Not sourceRecordSet Is Nothing Then
                    sourceRecordSet = Nothing
                End If
                If Not dataTable_ Is Nothing Then
                    DataTableReader.PrepareDtSettings(dataTable_, Me)
                    _instRdlGenerator.IsSingleInstanceMultipleReports = True
                End If
                Return True

            Else
                UseRecordSet = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "Unable to use the dataAdapter - OleDBDataAdapter is nothing")
            End If


        Catch ex As Exception
            UseRecordSet = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        Finally
            If Not OleDbDataAdapter1 Is Nothing Then
                OleDbDataAdapter1.Dispose()
                OleDbDataAdapter1 = Nothing
            End If
            If Not sourceRecordSet Is Nothing Then
                sourceRecordSet = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Gets the report name from the report settings.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetReportName() As Boolean
        ' Looks for a header named 'Report Name' in any letter case and copies its value to
        ' ReportName. With several matches the last wins; with none, ReportName is left unchanged.
        ' Returns True unless an exception occurs, e.g. when lstReportHeaders is Nothing.
        Try
            GetReportName = True
            If _instRdlGenerator.lstReportHeaders.Count <> 0 Then
                For i As Integer = 0 To _instRdlGenerator.lstReportHeaders.Count - 1
                    If (String.Compare(_instRdlGenerator.lstReportHeaders.Item(i).HeaderName, "Report Name", True) = 0) Then
                        _instRdlGenerator.ReportName = _instRdlGenerator.lstReportHeaders.Item(i).HeaderValue.ToString
                        GetReportName = True
                    End If
                Next
            End If
        Catch ex As Exception
            GetReportName = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the chart lookup lists. Each column of each table in dataSet_ whose name matches an
    ''' entry in lstTableInitialProperties, in any letter case, adds one entry to
    ''' lstChartDataParameters and one to lstChartCategoryDataParameters. Both lists are cleared
    ''' first, so repeated calls do not pile up. A Nothing dataSet_ throws, which shows a message
    ''' box and returns False.
    ''' </summary>
    Private Function SetAndCollectChartDataColumnOrder() As Boolean
        Dim _dt As DataTable = Nothing
        Dim _dc As DataColumn = Nothing
        Dim _columnIndex As Integer = 0
        Dim _colName As String = ""
        Dim strSQLNetDataDType As String = ""
        Dim strAggregateInternalExpression As String = ""
        Dim strAggregateExternalexpression As String = ""
        Dim strCategoryExternalExpression As String = ""
        Dim strCategoryInternalExpression As String = ""
        Try
            SetAndCollectChartDataColumnOrder = False
            _instRdlGenerator.lstChartDataParameters.Clear()
            _instRdlGenerator.lstChartCategoryDataParameters.Clear()

            For Each _dt In dataSet_.Tables

                For Each _dc In _dt.Columns
                    For Each xTable As ReportStructures.tableProperties In _instRdlGenerator.lstTableInitialProperties
                        _columnIndex = 0
                        _colName = ""
                        strSQLNetDataDType = ""
                        strAggregateExternalexpression = ""
                        strAggregateInternalExpression = ""

                        If String.Compare(xTable.ColumnName.ToString, _dc.ToString, True) = 0 Then
                            _columnIndex = xTable.ColumnIndex
                            _colName = _dc.ColumnName.ToString
                            strSQLNetDataDType = LCase(_dc.DataType.ToString)

                            ' Type names are lowercased before matching, so System.Decimal becomes
                            ' 'system.decimal'. Int32, Int16, Byte, Decimal, Double and Single get
                            ' Sum; every other type, Int64 included, gets Count. For column
                            ' 'Amount' at index 2 the pair is '=Sum(Fields!Field2.Value)' and
                            ' '=Sum(Fields!Amount.Value)'.
                            Select Case strSQLNetDataDType
                                Case "system.int32", "system.int16", "system.byte", "system.decimal", "system.double", "system.single"
                                    strAggregateExternalexpression = "=Sum(Fields!Field" & _columnIndex & ".Value)"
                                    strAggregateInternalExpression = "=Sum(Fields!" & _colName & ".Value)"
                                Case "system.byte[]", "system.string", "system.datetime", "system.boolean", "system.guid", "system.uniqueidentifier"
                                    strAggregateExternalexpression = "=Count(Fields!Field" & _columnIndex & ".Value)"
                                    strAggregateInternalExpression = "=Count(Fields!" & _colName & ".Value)"
                                Case Else
                                    strAggregateExternalexpression = "=Count(Fields!Field" & _columnIndex & ".Value)"
                                    strAggregateInternalExpression = "=Count(Fields!" & _colName & ".Value)"
                            End Select

                            _instRdlGenerator.lstChartDataParameters.Add(New ReportStructures.chartDataParameters(_columnIndex, _colName, strSQLNetDataDType, strAggregateExternalexpression, strAggregateInternalExpression))

                            strCategoryExternalExpression = ""
                            strCategoryInternalExpression = ""

                            ' The category pair holds the plain field reference without an
                            ' aggregate, e.g. '=Fields!Field2.Value' and '=Fields!Amount.Value'.
                            strCategoryExternalExpression = "=Fields!Field" & _columnIndex & ".Value"
                            strCategoryInternalExpression = "=Fields!" & _colName & ".Value"

                            _instRdlGenerator.lstChartCategoryDataParameters.Add(New ReportStructures.chartDataParameters(_columnIndex, _colName, strSQLNetDataDType, strCategoryExternalExpression, strCategoryInternalExpression))

                        End If
                    Next
                Next
            Next
            SetAndCollectChartDataColumnOrder = True
        Catch ex As Exception
            SetAndCollectChartDataColumnOrder = False
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds lstChartDataValueProperties from the value-axis requests by comparing each request
    ''' with every collected column by name, in any letter case. A match with no explicit function
    ''' copies the collected aggregate pair. A match with one builds a new pair: 'Avg' on 'Amount'
    ''' at index 2 gives '=Avg(Fields!Field2.Value)' and '=Avg(Fields!Amount.Value)'. Requests with
    ''' an empty field name, or with no matching column, add nothing.
    ''' </summary>
    Private Function ReplaceUserSpecificFieldNameWithInternalExpression() As Boolean
        Dim _chartDataRow As ReportStructures.chartDataParameters = Nothing
        Dim _xChartDataValue As ReportStructures.userSpecificChartDataValueProperties = Nothing
        Dim _chartName As String = ""
        Dim _fieldName As String = ""
        Dim _labelName As String = ""
        Dim _externalExpression As String = ""
        Dim _internalExpression As String = ""

        Dim _columnName As String = ""
        Dim _columnIndex As Integer = 0
        Dim _explicitFunctionName As String = ""

        Try
            ReplaceUserSpecificFieldNameWithInternalExpression = False
            _instRdlGenerator.lstChartDataValueProperties.Clear()
            For i As Integer = 0 To _instRdlGenerator.lstUserSpecificChartDataValueProperties.Count - 1
                For j As Integer = 0 To _instRdlGenerator.lstChartDataParameters.Count - 1
                    _xChartDataValue = _instRdlGenerator.lstUserSpecificChartDataValueProperties(i)
                    _chartDataRow = _instRdlGenerator.lstChartDataParameters(j)

                    If _xChartDataValue.FieldName.ToString <> "" Then
                        _chartName = ""
                        _labelName = ""
                        _externalExpression = ""
                        _internalExpression = ""
                        _fieldName = ""

                        _chartName = _xChartDataValue.ChartName
                        _fieldName = _xChartDataValue.FieldName
                        _labelName = _xChartDataValue.LabelName

                        If _xChartDataValue.ExplicitFunctionName = "" Then
                            If String.Compare(_chartDataRow.ColumnName, _fieldName, True) = 0 Then
                                _externalExpression = _chartDataRow.ExternalExpression.ToString
                                _internalExpression = _chartDataRow.InternalExpression.ToString
                                _instRdlGenerator.lstChartDataValueProperties.Add(New ReportStructures.chartDataValueProperties(_chartName, _labelName, _externalExpression, _internalExpression))
                            End If
                        Else
                            If String.Compare(_chartDataRow.ColumnName, _fieldName, True) = 0 Then
                                _explicitFunctionName = _xChartDataValue.ExplicitFunctionName
                                _columnIndex = _chartDataRow.ColumnIndex
                                _columnName = _chartDataRow.ColumnName.ToString

                                _internalExpression = "=" & _explicitFunctionName & "(Fields!Field" & _columnIndex & ".Value)"
                                _externalExpression = "=" & _explicitFunctionName & "(Fields!" & _columnName & ".Value)"
                                _instRdlGenerator.lstChartDataValueProperties.Add(New ReportStructures.chartDataValueProperties(_chartName, _labelName, _externalExpression, _internalExpression))
                            End If
                        End If
                    End If
                Next
            Next
            ReplaceUserSpecificFieldNameWithInternalExpression = True
        Catch ex As Exception
            ReplaceUserSpecificFieldNameWithInternalExpression = False
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds lstChartCategoryProperties by comparing each category-axis request with every
    ''' collected category column. Flags and expressions carry over from column to column until an
    ''' entry is added, so a group field and its label may come from different columns. For field
    ''' 'Region' at index 1 and label 'RegionName' at index 3: the Region column fills the field
    ''' pair, the RegionName column fills the label pair, and only then is one entry added and the
    ''' state reset.
    ''' </summary>
    Private Function ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4() As Boolean
        Dim _xChartGroup As ReportStructures.userSpecificChartCategoryProperties = Nothing
        Dim _chartDataRow As ReportStructures.chartDataParameters = Nothing

        Dim _chartName As String = ""
        Dim _groupName As String = ""
        Dim _groupOnFieldName As String = ""
        Dim _groupLabelName As String = ""
        Dim _fieldExplicitFunctionName As String = ""
        Dim _labelExplicitFunctionName As String = ""

        Dim _columnName As String = ""
        Dim _columnIndex As Integer = 0
        Dim _strFieldExternalExpression As String = ""
        Dim _externalLabelExpression As String = ""
        Dim _strFieldInternalExpression As String = ""
        Dim _strLabelInternalExpression As String = ""

        Dim isGroupOnFieldNameSpecified As Boolean = False
        Dim isGroupExternalAxisPropertiesSpecified As Boolean = False

        Dim isGroupFieldExternalExpressionSpecified As Boolean = False
        Dim isGroupLabelExternalExpressionSpecified As Boolean = False
        Dim isGroupOnFieldInternalExpressionSpecified As Boolean = False
        Dim isGroupLabelInternalExpressionSpecified As Boolean = False

        Try
            ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4 = False
            For i As Integer = 0 To _instRdlGenerator.lstUserSpecificChartCategoryProperties.Count - 1
                For j As Integer = 0 To _instRdlGenerator.lstChartCategoryDataParameters.Count - 1
                    _xChartGroup = _instRdlGenerator.lstUserSpecificChartCategoryProperties(i)
                    _chartDataRow = _instRdlGenerator.lstChartCategoryDataParameters(j)

                    _chartName = ""
                    _groupName = ""
                    _groupOnFieldName = ""
                    _groupLabelName = ""
                    _fieldExplicitFunctionName = ""
                    _labelExplicitFunctionName = ""

                    _chartName = _xChartGroup.ChartName
                    _groupName = _xChartGroup.GroupName
                    _groupOnFieldName = _xChartGroup.GroupOnFieldName
                    _groupLabelName = _xChartGroup.GroupLabelName
                    _fieldExplicitFunctionName = _xChartGroup.FieldExplicitFunctionName
                    _labelExplicitFunctionName = _xChartGroup.LabelExplicitFunctionName

                    ' If both names or both function names are given, the entry needs both a field
                    ' and a label expression; otherwise a field expression alone is enough.
                    If _groupOnFieldName <> "" And _groupLabelName <> "" Then
                        isGroupOnFieldNameSpecified = True
                    Else
                        isGroupOnFieldNameSpecified = False
                    End If

                    If _fieldExplicitFunctionName <> "" And _labelExplicitFunctionName <> "" Then
                        isGroupExternalAxisPropertiesSpecified = True
                    Else
                        isGroupExternalAxisPropertiesSpecified = False
                    End If

                    ' An explicit function replaces the collected expression for its side. 'Year'
                    ' on 'OrderDate' at index 4 gives '=Year(Fields!Field4.Value)' and
                    ' '=Year(Fields!OrderDate.Value)'.
                    If _fieldExplicitFunctionName <> "" Or _labelExplicitFunctionName <> "" Then
                        If _fieldExplicitFunctionName <> "" Then
                            If String.Compare(_chartDataRow.ColumnName, _groupOnFieldName, True) = 0 Then

                                _columnIndex = _chartDataRow.ColumnIndex
                                _columnName = _chartDataRow.ColumnName.ToString

                                _strFieldInternalExpression = "=" & _fieldExplicitFunctionName & "(Fields!Field" & _columnIndex & ".Value)"
                                _strFieldExternalExpression = "=" & _fieldExplicitFunctionName & "(Fields!" & _columnName & ".Value)"
                                isGroupOnFieldInternalExpressionSpecified = True
                            End If
                        End If
                        If _labelExplicitFunctionName <> "" Then
                            If String.Compare(_chartDataRow.ColumnName, _groupLabelName, True) = 0 Then
                                _columnIndex = _chartDataRow.ColumnIndex
                                _columnName = _chartDataRow.ColumnName.ToString

                                _strLabelInternalExpression = "=" & _labelExplicitFunctionName & "(Fields!Field" & _columnIndex & ".Value)"
                                _externalLabelExpression = "=" & _labelExplicitFunctionName & "(Fields!" & _columnName & ".Value)"
                                isGroupLabelInternalExpressionSpecified = True
                            End If
                        End If

                    End If

                    ' The collected plain expressions are used only for a side that has no
                    ' function-built expression yet.
                    If _groupOnFieldName <> "" And isGroupOnFieldInternalExpressionSpecified = False Then
                        If String.Compare(_chartDataRow.ColumnName, _groupOnFieldName, True) = 0 Then
                            _strFieldExternalExpression = _chartDataRow.ExternalExpression.ToString
                            _strFieldInternalExpression = _chartDataRow.InternalExpression.ToString
                            isGroupFieldExternalExpressionSpecified = True
                        End If
                    End If

                    If _groupLabelName <> "" And isGroupLabelInternalExpressionSpecified = False Then
                        If String.Compare(_chartDataRow.ColumnName, _groupLabelName, True) = 0 Then
                            _externalLabelExpression = _chartDataRow.ExternalExpression.ToString
                            _strLabelInternalExpression = _chartDataRow.InternalExpression.ToString
                            isGroupLabelExternalExpressionSpecified = True
                        End If
                    End If

                    If isGroupOnFieldNameSpecified Or isGroupExternalAxisPropertiesSpecified Then
                        If (isGroupFieldExternalExpressionSpecified Or isGroupOnFieldInternalExpressionSpecified) Then
                            If (isGroupLabelExternalExpressionSpecified Or isGroupLabelInternalExpressionSpecified) Then
                                'Add these property values to the collection List
                                _instRdlGenerator.lstChartCategoryProperties.Add(New ReportStructures.chartCategoryProperties(_chartName, _groupName, _strFieldExternalExpression, _externalLabelExpression, _strFieldInternalExpression, _strLabelInternalExpression))
                                ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4 = True
                            End If
                        End If
                    Else
                        If (isGroupFieldExternalExpressionSpecified Or isGroupOnFieldInternalExpressionSpecified) Then
                            _instRdlGenerator.lstChartCategoryProperties.Add(New ReportStructures.chartCategoryProperties(_chartName, _groupName, _strFieldExternalExpression, _externalLabelExpression, _strFieldInternalExpression, _strLabelInternalExpression))
                            ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4 = True
                        End If
                    End If

                    ' The return variable doubles as an 'entry added' marker for this pair and is
                    ' cleared with the rest of the state. The method returns True at the end
                    ' whether or not anything was added.
                    If ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4 Then

                        isGroupFieldExternalExpressionSpecified = False
                        isGroupLabelExternalExpressionSpecified = False
                        isGroupOnFieldNameSpecified = False
                        isGroupExternalAxisPropertiesSpecified = False
                        isGroupOnFieldInternalExpressionSpecified = False
                        isGroupLabelInternalExpressionSpecified = False

                        _strFieldExternalExpression = ""
                        _externalLabelExpression = ""
                        _strFieldInternalExpression = ""
                        _strLabelInternalExpression = ""
                        ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4 = False

                    End If

                Next
            Next
            ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4 = True
        Catch ex As Exception
            ReplaceUserSpecificChartAxisPropertiesFieldNameWithInternalExpressionForV4 = False
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets both the formatting culture and the UI culture of the current thread, then logs an
    ''' informational line with an empty error number.
    ''' </summary>
    Private Function SetCurrentThreadCulture(ByVal culture As CultureInfo) As Boolean
        Try
            SetCurrentThreadCulture = False
            Thread.CurrentThread.CurrentCulture = culture
            Thread.CurrentThread.CurrentUICulture = culture
            SetCurrentThreadCulture = True
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, "", "Info: Number decimal separator of the current threads culture has been changed.")
        Catch ex As Exception
            SetCurrentThreadCulture = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sorts dataTable_ by one configured column. With no selected columns it uses the first column
    ''' flagged in lstTableInitialProperties. With a selection it visits every flagged column in
    ''' lstTableFinalProperties, and the last one wins. Without a flagged column it returns True and
    ''' leaves the table unchanged.
    ''' </summary>
    Private Function SortDataTable() As Boolean
        Dim columnIndex As Integer
        Dim isSortByAscendingOrder As Boolean
        Dim sortColumnName As String = Nothing
        Dim selectedColumnCount As Integer
        Dim sortOrder As String = Nothing
        Dim sortedView As DataView
        Dim sortExpression As String = Nothing
        Dim sortedTable As DataTable
        Try
            SortDataTable = True
            sortedView = New DataView(dataTable_)
            selectedColumnCount = InstRdlGenerator.lstSelectedColumnNames.Count
            If selectedColumnCount < 1 Then
                For Each tableProperty As ReportStructures.tableProperties In InstRdlGenerator.lstTableInitialProperties
                    ' columnIndex counts along with the For Each so the entry can be read by
                    ' index.
                    If InstRdlGenerator.lstTableInitialProperties(columnIndex).IsSortOnThisColumn Then
                        sortColumnName = InstRdlGenerator.lstTableInitialProperties(columnIndex).ColumnName.ToString
                        isSortByAscendingOrder = InstRdlGenerator.lstTableInitialProperties(columnIndex).IsSortByAscendingOrder
                        Exit For
                    End If
                    columnIndex += 1
                Next
            Else
                For Each tableProperty As ReportStructures.tableProperties In InstRdlGenerator.lstTableFinalProperties
                    If InstRdlGenerator.lstTableFinalProperties(columnIndex).IsSortOnThisColumn Then
                        sortColumnName = InstRdlGenerator.lstTableFinalProperties(columnIndex).ColumnName.ToString
                        isSortByAscendingOrder = InstRdlGenerator.lstTableFinalProperties(columnIndex).IsSortByAscendingOrder
                    End If
                    columnIndex += 1
                Next
            End If
            If sortColumnName <> "" Then
                SortDataTable = False
                If isSortByAscendingOrder Then
                    sortOrder = "ASC"
                Else
                    sortOrder = "DESC"
                End If
                ' The name is bracketed so names with spaces work, e.g. '[Unit Price] DESC'.
                sortExpression = "[" & sortColumnName & "] " & sortOrder
                sortedView.Sort = sortExpression
                sortedTable = sortedView.ToTable()
                Try
                    dataTable_.Clear()
                Catch dataEx As DataException
                End Try
                ' dataTable_ is replaced by a copy of the sorted table. The intermediate table and
                ' view are then disposed, and a DataException raised during that is ignored.
                dataTable_ = sortedTable.Copy()
                Try
                    sortedTable.Clear()
                    sortedTable.Dispose()
                    sortedView.Dispose()
                Catch dataEx As DataException
                Finally
                    If sortedTable IsNot Nothing Then
                        sortedTable = Nothing
                    End If
                End Try
                SortDataTable = True
            End If
            If sortedView IsNot Nothing Then
                sortedView = Nothing
            End If
        Catch ex As Exception
            SortDataTable = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Function

#End Region

#Region "Event Handlers"


#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' PrintPage handler: draws the stream at printPageNumber_ as a metafile scaled to the whole
    ''' paper (PageBounds, not the margin area), then moves to the next one. With 3 streams, indexes
    ''' 0, 1 and 2 print; after the third, 3 &lt; 3 is false and printing stops. If drawing throws,
    ''' HasMorePages keeps its default False and the job ends at that page.
    ''' </summary>
    Private Sub CreateStreamToPrint(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Dim thisMetaFile As Imaging.Metafile = Nothing
        Try
            thisMetaFile = New Imaging.Metafile(resultStreams_.Item(printPageNumber_))
            e.Graphics.DrawImage(thisMetaFile, e.PageBounds)
            printPageNumber_ += 1
            e.HasMorePages = printPageNumber_ < resultStreams_.Count
        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        Finally
            ' Only the Metafile is disposed; the page stream under it stays open until
            ' PrintReportData closes it.
            If thisMetaFile IsNot Nothing Then
                thisMetaFile.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Prints all page streams on printerName_ through a new PrintDocument, in landscape when
    ''' isLandscapeMode_ is set. With no streams, or a printer name that matches no installed
    ''' printer, it only logs.
    ''' </summary>
    Private Sub PrintStreams()
        Dim printDocument As PrintDocument
        Try
            If (resultStreams_ Is Nothing OrElse resultStreams_.Count = 0) Then
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "Empty stream during print")
            Else

                printDocument = New PrintDocument
                printDocument.PrinterSettings.PrinterName = printerName_
                printDocument.DefaultPageSettings.Landscape = isLandscapeMode_
                If (printDocument.PrinterSettings.IsValid) Then
                    ' The handler is attached to a fresh document on each call, so it fires once
                    ' per page. Print raises PrintPage page after page until HasMorePages is
                    ' False.
                    AddHandler printDocument.PrintPage, AddressOf Me.CreateStreamToPrint
                    printDocument.Print()
                Else
                    WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "Can't find printer: " & printerName_)

                End If
            End If

        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Works on the caller's string through ByRef. With IsReplaceSpecialChars True, each of the ten
    ''' listed characters is replaced by '_', so 'a*b?c' becomes 'a_b_c'. A Nothing name makes
    ''' Contains throw, and the log line gets the name appended.
    ''' </summary>
    Private Function CheckOrReplaceSpecialCharacters(ByRef strFileName As String, ByVal IsReplaceSpecialChars As Boolean) As Boolean


        ' The comma is replaced too, so 'Sales, Q1' becomes 'Sales_ Q1'.
        Dim SpecialChars As String() = {"/", "\", ":", "*", "?", """", ",", "<", ">", "|"}
        Dim i As Integer = Nothing
        Dim SpecialCharsFound As Boolean
        Try
            ''Compare the filenames against the special characters array

            For i = 0 To UBound(SpecialChars)
                If strFileName.Contains(SpecialChars(i)) Then
                    SpecialCharsFound = True
                    Exit For
                Else
                    SpecialCharsFound = False
                End If
            Next i

            ''Replace the special characters

            If IsReplaceSpecialChars = True Then
                For i = 0 To UBound(SpecialChars)
                    If strFileName.Contains(SpecialChars(i)) Then
                        strFileName = strFileName.Replace(SpecialChars(i), "_")
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(objectName_, "CheckOrReplaceSpecialCharacters()", Err.Number.ToString, ex.Message & "-" & strFileName)

        End Try

    End Function
#End Region

End Class
End Namespace
