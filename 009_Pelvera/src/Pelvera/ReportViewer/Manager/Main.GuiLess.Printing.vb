' Prints the current report on a named printer without showing the viewer. PrintReportData stores
' the printer, the page-file location and the page setup in fields it shares with the other part
' of Main. It asks the headless LocalReport to render EMF pages, and CreateStream opens one
' file-backed stream per page in resultStreams_. PrintStreams then draws those streams in order,
' after which each stream is closed and its file deleted. The method relies on dataTable_ and
' _instLocalReport having been prepared first, as LoadReportWithReportLdl does when the GUI is
' off.
Namespace Pelvera.ReportViewer.Manager
Partial Public Class Main

#Region "Public Functions/Methods"

    ''' <summary>
    ''' Prints the source as report
    ''' </summary>
    ''' <param name="printerName">Printer name. Example "Custom PDF Converter" or "Adobe PDF".</param>
    ''' <param name="printExportDirectoryName">Directory to which the Printed file has to be exported. </param>
    ''' <param name="printExportFileName">File anme with which the Print file has to be exported.</param>
    ''' <param name="printExportFileFormat">Only tiff format is supported.</param>
    ''' <param name="isScheduledRun">Pass true if the report is run as scheduled event.</param>
    ''' <param name="isLandscapeMode">Report page orientation.</param>
    ''' <param name="pageWidth">Page width in inches.</param>
    ''' <param name="pageHeight">Page height in inches.</param>
    ''' <param name="paperSource">Paper source.</param>
    ''' <param name="pageLeftMargin">Page left margin.</param>
    ''' <param name="pageRightMargin">Page right margin.</param>
    ''' <param name="pageTopMargin">Page top margin.</param>
    ''' <param name="pageBottomMargin">Page bottom margin.</param>
    ''' <returns>True on success and also on failure. False when the template is unable to get created when the exceptions occured. </returns>
    ''' <remarks></remarks>
    Public Function PrintReportData(ByVal printerName As String, _
                                    ByVal printExportDirectoryName As String, _
                                    ByVal printExportFileName As String, _
                                    ByVal printExportFileFormat As String, _
                                    Optional ByVal isScheduledRun As Boolean = False, _
                                    Optional ByVal isLandscapeMode As Boolean = False, _
                                    Optional ByVal pageWidth As Decimal = 8.5D, _
                                    Optional ByVal pageHeight As Decimal = 11D, _
                                    Optional ByVal paperSource As String = "", _
                                    Optional ByVal pageLeftMargin As Decimal = 0.25D, _
                                    Optional ByVal pageRightMargin As Decimal = 0.25D, _
                                    Optional ByVal pageTopMargin As Decimal = 0.25D, _
                                    Optional ByVal pageBottomMargin As Decimal = 0.25D) As Boolean
        ' printerName_ and isLandscapeMode_ are read later by PrintStreams, so they must be set
        ' before it runs. The page sizes and margins are used only in the render device info
        ' below.
        printerName_ = printerName
        _printExportDirectoryName = printExportDirectoryName
        ' Page files get a 'print-' prefix and a page index. For example, 'Sales' gives
        ' 'print-Sales0.tiff' and 'print-Sales1.tiff', so they differ from the 'Sales.pdf' style
        ' names that Export writes.
        _printExportFileName = "print-" & printExportFileName

        ' The printExportFileFormat argument is not used: the extension is always tiff. The
        ' streams themselves receive the EMF pages requested in the device info.
        _printExportFileFormat = "tiff"
        ' An empty directory name puts files two levels above the working directory, e.g.
        ' '..\..\print-Sales.tiff'. CreateStream and the cleanup loop apply the same rule, so the
        ' three must change together.
        If _printExportDirectoryName = "" Then
            _printFilePath = "..\..\" & _printExportFileName & "." & _printExportFileFormat
        Else
            _printFilePath = _printExportDirectoryName & "\" & _printExportFileName & "." & _printExportFileFormat
        End If

        _isScheduledRun = isScheduledRun
        isLandscapeMode_ = isLandscapeMode
        pageWidth_ = pageWidth
        pageHeight_ = pageHeight
        paperSource_ = paperSource
        pageLeftMargin_ = pageLeftMargin
        pageRightMargin_ = pageRightMargin
        pageTopMargin_ = pageTopMargin
        pageBottomMargin_ = pageBottomMargin

        ' Landscape swaps only the default letter values: 8.5 x 11 becomes 11 x 8.5, while 8.27 x
        ' 11.69 stays as passed. Width and height are checked separately, so 8.5 x 14 becomes 11 x
        ' 14.
        If isLandscapeMode_ = True Then
            If Convert.ToDouble(pageWidth_) = 8.5 Then
                pageWidth_ = 11
            End If
            If pageHeight_ = 11 Then
                pageHeight_ = 8.5D
            End If
        End If


        Dim _isSuccess As Boolean
        Try
            ' The result starts False. Only two steps set it True: creating the missing directory,
            ' or deleting a page file after printing. The render and print calls leave it
            ' unchanged.
            _isSuccess = False

            'Export to a tiff file
            GetReportName()
            Try
                ' The directory is created only when a name is given and it is missing. An
                ' IOException is logged, and processing still goes on to render.
                If _printExportDirectoryName <> "" AndAlso Not System.IO.Directory.Exists(_printExportDirectoryName) Then
                    System.IO.Directory.CreateDirectory(_printExportDirectoryName)
                    _isSuccess = True
                End If
            Catch ioEx As IO.IOException
                _isSuccess = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ioEx.Message)
            End Try
            ' Without dataTable_, nothing is rendered or printed and the method returns False.
            If Not dataTable_ Is Nothing Then
                If _instRdlGenerator.ProcessedRecordCount >= 1 Then
                    _instRdlGenerator.IsDataCollected = True
                End If
                _instRdlGenerator.DisplayedRecordCount = _instRdlGenerator.ProcessedRecordCount

                ' Decimals are joined in the invariant culture. The defaults give
                ' "<PageWidth>8.5in</PageWidth>" and "<MarginTop>0.25in</MarginTop>".
                Dim deviceInfo As String = "<DeviceInfo>" & _
                          "  <OutputFormat>EMF</OutputFormat>" & _
                          "  <PageWidth>" & pageWidth_.ToString(System.Globalization.CultureInfo.InvariantCulture) & "in</PageWidth>" & _
                          "  <PageHeight>" & pageHeight_.ToString(System.Globalization.CultureInfo.InvariantCulture) & "in</PageHeight>" & _
                          "  <MarginTop>" & pageTopMargin_.ToString(System.Globalization.CultureInfo.InvariantCulture) & "in</MarginTop>" & _
                          "  <MarginLeft>" & pageLeftMargin_.ToString(System.Globalization.CultureInfo.InvariantCulture) & "in</MarginLeft>" & _
                          "  <MarginRight>" & pageRightMargin_.ToString(System.Globalization.CultureInfo.InvariantCulture) & "in</MarginRight>" & _
                          "  <MarginBottom>" & pageBottomMargin_.ToString(System.Globalization.CultureInfo.InvariantCulture) & "in</MarginBottom></DeviceInfo>"
                Dim warnings As Microsoft.Reporting.WinForms.Warning() = Nothing

                'The following code initializes the Stream object "resultStream" to be used for the export.
                Try
                    ' A new list per call makes CreateStream number pages from 0 again, because it
                    ' uses the list's Count as the file index.
                    resultStreams_ = New System.Collections.Generic.List(Of System.IO.Stream)()
                    'Note that for image formats, the Render interface may generate multiple stream - not the case for excel and pdf.
                    _instLocalReport.Render("Image", deviceInfo, New Microsoft.Reporting.WinForms.CreateStreamCallback(AddressOf Me.CreateStream), warnings)

                    ' Each stream is rewound so that CreateStreamToPrint reads every page from its
                    ' first byte.
                    For Each stream As System.IO.Stream In resultStreams_
                        stream.Position = 0
                    Next

                Catch exp As Exception
                    ' The exception and its inner exception messages are logged. Printing then
                    ' continues with whatever streams were created.
                    Dim inner_exp As Exception = exp
                    Do While inner_exp IsNot Nothing
                        WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name & " - Render exception handler", Err.Number.ToString, inner_exp.Message)
                        inner_exp = inner_exp.InnerException
                    Loop
                End Try

                Try
                    ' CreateStreamToPrint uses this counter as the index of the next stream to
                    ' draw.
                    printPageNumber_ = 0
                    ' PrintStreams only logs, without printing, when no stream was created or the
                    ' printer is not valid. The cleanup below runs either way.
                    PrintStreams()

                    If resultStreams_ IsNot Nothing Then
                        Dim streamIndex As Integer = 0
                        For Each stream As System.IO.Stream In resultStreams_
                            stream.Close()
                            Dim fileFullName As String = ""

                            If _printExportDirectoryName = "" Then
                                fileFullName = "..\.."
                            Else
                                fileFullName = _printExportDirectoryName
                            End If
                            ' The index matches the Count that CreateStream used when it opened
                            ' the stream. For example, the third stream in 'C:\out' is
                            ' 'C:\out\print-Sales2.tiff'.
                            fileFullName &= "\" & _printExportFileName & streamIndex & "." & _printExportFileFormat
                            Try
                                ' Deleting each file after closing its stream leaves no page files
                                ' behind. A delete failure is logged and sets the result False,
                                ' and later files are still handled.
                                If FileIO.FileSystem.FileExists(fileFullName) Then
                                    FileIO.FileSystem.DeleteFile(fileFullName)
                                    _isSuccess = True
                                End If
                            Catch ioEx As IO.IOException
                                _isSuccess = False
                                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ioEx.Message)
                            End Try
                            streamIndex += 1
                        Next
                        resultStreams_ = Nothing
                    End If
                Catch exp As Exception
                    WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name & " - Print exception handler", Err.Number.ToString, exp.Message)
                End Try
            Else
                _isSuccess = False
                WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, "The data table may not be created or unable to use the exported data table.")
            End If
        Catch ex As Exception
            _isSuccess = False
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try

        Return _isSuccess
    End Function

#End Region

#Region "Event Handlers"

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' LocalReport.Render calls this once per rendered page. The name and extension the renderer
    ''' suggests are discarded and replaced by the page-file path. On an exception it logs and
    ''' returns Nothing.
    ''' </summary>
    Private Function CreateStream(ByVal name As String, ByVal fileNameExtension As String, ByVal encoding As System.Text.Encoding, ByVal mimeType As String, ByVal willSeek As Boolean) As System.IO.Stream
        Dim stream As System.IO.Stream
        Try
            name = ""
            If _printExportDirectoryName = "" Then
                name = "..\.."
            Else
                name = _printExportDirectoryName
            End If
            ' The first page of a run with no directory becomes '..\..\print-Sales0.tiff', the
            ' next '..\..\print-Sales1.tiff'.
            name = name & "\" & _printExportFileName & resultStreams_.Count & "." & _printExportFileFormat
            ' FileMode.Create overwrites a page file left from an earlier run.
            stream = New System.IO.FileStream(name, System.IO.FileMode.Create)
            ' The stream is added before returning, so the next call sees a Count one higher and
            ' gets the next file name.
            resultStreams_.Add(stream)
            CreateStream = stream
        Catch ex As Exception
            WriteToLog(objectName_, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
            CreateStream = Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
