' Exports the report data held by a Main instance to an Access database, a CSV file or an HTML
' page. Each export writes the application name, version and date, then the report headers from
' InstRdlGenerator, then the column headings taken from dataSet_ and the data rows taken from
' dataTable_. When lstSelectedColumnNames is not empty, only columns named in
' lstTableFinalProperties are written, and DisplayedRecordCount limits how many rows are written.
' The Access path creates the file if needed and opens one ADO connection. It builds the table
' names, writes the header table through InsertDescription (which checks for an existing table
' with VerifyIf) and then the data table through TableExists. Each method catches its own
' exceptions, logs them through WriteToLog and reports failure as False.
Namespace Pelvera.ReportViewer.Manager

    ''' <summary>
    ''' This class implements output file(s) related operations using in the infrastructure.
    ''' </summary>
    Friend Class Output
        Const HANDLEEOF As Integer = 0
        Const LOCK_READ_ONLY As Integer = 3
        Dim ReportErrorLog As String = ""
        ''' <summary>
        ''' These two names are the columns that InsertDescription creates in the header table, and
        ''' it writes records through them; they must stay equal to the bracketed names in its
        ''' Create Table statement.
        ''' </summary>
        Const HeaderName As String = "Header Name"
        Const HeaderValue As String = "Header Value"
        ''' <summary>
        ''' Passed as the first argument of every WriteToLog call in this class, so all export
        ''' errors are logged under one source text.
        ''' </summary>
        Dim ExportErrorMessage As String = "Pelvera RVM - Exporter"

        ''' <summary>
        ''' Creates an empty Jet database at FileName through ADOX. ExportMSAccess ignores the
        ''' result and checks File.Exists again afterwards.
        ''' </summary>
        Private Function CreateMSAccessFile(ByVal FileName As String, ByVal Applic As Pelvera.ReportViewer.Manager.Main) As Boolean
            Dim Catalog = Nothing
            Try
                CreateMSAccessFile = False
                If FileName <> "" Then
                    'Create the database.
                    Catalog = CreateObject("ADOX.Catalog")
                    ' Catalog.Create both creates the database file and opens a connection to it.
                    ' That connection is closed on the next line so the file is free when
                    ' ExportMSAccess opens its own connection.
                    Catalog.Create("provider=Microsoft.Jet.OLEDB.4.0;data source=" & FileName)
                    'Close the database
                    Catalog.ActiveConnection.Close()
                End If
                ' This is reached for an empty FileName too, so True then means only that no
                ' exception occurred, not that a file exists.
                CreateMSAccessFile = True
            Catch excep As Exception
                CreateMSAccessFile = False
                ' The current method's name is taken through reflection, so the log entry shows
                ' which step failed without a hard-coded string.
                Applic.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, excep.Message)
            Finally
                ' This only drops the reference to the COM object; the database connection was
                ' already closed inside the Try.
                If Not Catalog Is Nothing Then
                    Catalog = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Creates the data table from the columns of Appli.dataSet_ and fills it from
        ''' Appli.dataTable_, within the selected columns and the row limit. Returns False if the
        ''' connection is missing or not open, or on any error, which is logged.
        ''' </summary>
        Private Function TableExists(ByVal Filename As String, ByVal StrSql As String, ByVal connessione As Object, ByVal Appli As Pelvera.ReportViewer.Manager.Main) As Boolean
            Dim objMsg As String = ""
            Dim Counter As Integer
            Dim resultstring As String = ""
            Dim fieldType As String = ""
            Dim rsI As Object = Nothing
            Try
                TableExists = False
                If Not (connessione Is Nothing) Then
                    ' An ADO state of 1 means the connection is open; a closed connection leaves
                    ' the result False without raising an error.
                    If connessione.state = 1 Then
                        objMsg = ""
                        ' The statement is built as one "[name] TYPE, " piece per column. For
                        ' example, columns Name (String) and Qty (Int32) give "Create Table [T]
                        ' ([Name] MEMO, [Qty] INTEGER, ", which is trimmed further down.
                        objMsg = "Create Table [" & StrSql & "] ("
                        Dim currentcol As Integer = 0
                        ' The count is used only as a switch between filtered and unfiltered
                        ' output. Which columns pass the filter is decided by
                        ' lstTableFinalProperties, not by the contents of this list.
                        currentcol = Appli.InstRdlGenerator.lstSelectedColumnNames.Count
                        For Each adt As DataTable In Appli.dataSet_.Tables
                            For Each col As DataColumn In adt.Columns
                                ' When any columns are selected, only columns named in
                                ' lstTableFinalProperties are created. Otherwise every column of
                                ' every table in Appli.dataSet_ is created.
                                If currentcol >= 1 Then
                                    ' Each entry whose ColumnName matches appends the column
                                    ' again, so a name listed twice in lstTableFinalProperties
                                    ' would appear twice in the statement.
                                    For Each PS As ReportStructures.TableProperties In Appli.InstRdlGenerator.lstTableFinalProperties
                                        If PS.ColumnName.ToString = col.ToString Then
                                            ' The lowercased .NET type name selects the Jet SQL
                                            ' type for the column; any other type is made MEMO,
                                            ' which holds the text the values are written as.
                                            fieldType = LCase(col.DataType.ToString)
                                            Select Case fieldType
                                                Case "system.string"
                                                    fieldType = " MEMO, "
                                                Case "system.double"
                                                    fieldType = " DOUBLE, "
                                                Case "system.boolean"
                                                    fieldType = " YESNO, "
                                                Case "system.byte"
                                                    fieldType = " BYTE, "
                                                Case "system.int32"
                                                    fieldType = " INTEGER, "
                                                Case "system.int16"
                                                    fieldType = " SMALLINT, "
                                                Case "system.decimal"
                                                    fieldType = " DECIMAL, "
                                                Case "system.single"
                                                    fieldType = " REAL, "
                                                Case "system.datetime"
                                                    fieldType = " DATETIME, "
                                                Case "system.byte[]"
                                                    fieldType = " BINARY, "
                                                Case "system.guid"
                                                    fieldType = " UNIQUEIDENTIFIER, "
                                                Case Else
                                                    fieldType = " MEMO, "
                                            End Select
                                            objMsg &= "[" & col.ToString & "]"
                                            objMsg &= fieldType
                                        End If
                                    Next
                                Else
                                    ' This is the same type mapping as the filtered branch,
                                    ' applied to every column of every table in the dataset.
                                    fieldType = LCase(col.DataType.ToString)
                                    Select Case fieldType
                                        Case "system.string"
                                            fieldType = " MEMO, "
                                        Case "system.double"
                                            fieldType = " DOUBLE, "
                                        Case "system.boolean"
                                            fieldType = " YESNO, "
                                        Case "system.byte"
                                            fieldType = " BYTE, "
                                        Case "system.int32"
                                            fieldType = " INTEGER, "
                                        Case "system.int16"
                                            fieldType = " SMALLINT, "
                                        Case "system.decimal"
                                            fieldType = " DECIMAL, "
                                        Case "system.single"
                                            fieldType = " REAL, "
                                        Case "system.datetime"
                                            fieldType = " DATETIME, "
                                        Case "system.byte[]"
                                            fieldType = " BINARY, "
                                        Case "system.guid"
                                            fieldType = " UNIQUEIDENTIFIER, "
                                        Case Else
                                            fieldType = " MEMO, "
                                    End Select
                                    objMsg &= "[" & col.ToString & "]"
                                    objMsg &= fieldType
                                End If
                            Next
                        Next
                        If objMsg <> "" Then
                            ' The last two characters ", " are cut and the list is closed. For
                            ' example, "...[Qty] INTEGER, " becomes "...[Qty] INTEGER)" before the
                            ' statement is executed on the shared connection.
                            objMsg = Left(objMsg, Len(objMsg) - 2) & ")"
                            connessione.execute(objMsg)
                        End If

3:
                        ' Rows are written only when data was collected and ProcessedRecordCount
                        ' is nonzero. Otherwise the table is left created but empty.
                        If Appli.InstRdlGenerator.IsDataCollected Then
                            If Appli.InstRdlGenerator.ProcessedRecordCount Then
                                rsI = CreateObject("ADODB.Recordset")
                                ' Cursor type 0 is forward-only and lock type 3 is optimistic,
                                ' which lets AddNew and Update write through this recordset.
                                rsI.open("Select * from [" & StrSql & "]", connessione, 0, 3)
                                If Not (rsI Is Nothing) Then
                                    If rsI.state = 1 Then
                                        For Each row As DataRow In Appli.dataTable_.Rows
                                            ' Counter starts at 0 and the check runs before each
                                            ' row. With DisplayedRecordCount 2, rows are written
                                            ' at Counter 0, 1 and 2, and the loop exits at the
                                            ' fourth row.
                                            If Appli.InstRdlGenerator.DisplayedRecordCount < Counter Then Exit For
                                            ' In ADO, calling AddNew while a new record is still
                                            ' pending saves that record first, so each row is
                                            ' committed when the next one starts.
                                            rsI.addnew()
                                            ' Fields are addressed by name. Every column of
                                            ' ReportTable written here needs a column of the same
                                            ' name in the table created above from Appli.dataSet_.
                                            For Each Col As DataColumn In Appli.dataTable_.Columns
                                                If currentcol >= 1 Then
                                                    For Each PS As ReportStructures.TableProperties In Appli.InstRdlGenerator.lstTableFinalProperties
                                                        If PS.ColumnName.ToString = Col.ToString Then
                                                            If IsDBNull(row.Item(Col.ToString)) Then
                                                                rsI(Col.ToString) = System.DBNull.Value
                                                            Else
                                                                ' Every non-null value goes in as its ToString text,
                                                                ' so Jet converts it to the column's declared type.
                                                                ' A text that cannot be converted raises an error
                                                                ' and ends the export through the Catch.
                                                                resultstring = row.Item(Col.ToString).ToString
                                                                rsI(Col.ToString) = resultstring
                                                            End If
                                                        End If
                                                    Next
                                                Else
                                                    If IsDBNull(row.Item(Col.ToString)) Then
                                                        rsI(Col.ToString) = System.DBNull.Value
                                                    Else
                                                        resultstring = row.Item(Col.ToString).ToString
                                                        rsI(Col.ToString) = resultstring
                                                    End If
                                                End If
                                            Next
                                            ' Counter counts only the rows written, so it is the
                                            ' value the limit check above compares against.
                                            Counter = Counter + 1
                                        Next
                                        ' This single Update saves the last pending record; the
                                        ' earlier records were saved by the AddNew calls that
                                        ' followed them.
                                        rsI.Update()
                                        rsI.close()
                                    End If
                                End If
                            End If
                        End If
                        ' This is set whenever the open-connection path finishes without an
                        ' exception, including when no rows were written.
                        TableExists = True
                    End If
                End If
            Catch excep As Exception
                TableExists = False
                Appli.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, excep.Message)
            Finally
                If Not rsI Is Nothing Then
                    rsI = Nothing
                End If
            End Try
        End Function

        Private Function InsertDescription(ByVal Filename As String, ByVal StrSql As String, ByVal connessione As Object, ByVal Applic As Pelvera.ReportViewer.Manager.Main) As Boolean
            Dim objMsg As String = ""
            Dim rsI As Object = Nothing
            Try
                InsertDescription = False
                ' VerifyIf opens its own second connection to look for the table. If a table with
                ' this name already exists, nothing is written and the result stays False.
                If VerifyIf(Filename, StrSql, Applic) = False Then
                    objMsg = ""
                    objMsg = "Create Table [" & StrSql & "] ("
                    ' Both columns are MEMO, so header values of any length are stored as text.
                    objMsg &= "[Header Name] Memo, [Header Value] Memo)"
                    connessione.execute(objMsg)

                    rsI = CreateObject("ADODB.Recordset")
                    ' Returning here leaves InsertDescription False, its default from the line
                    ' above.
                    If rsI Is Nothing Then Exit Function
                    rsI.open("Select * from [" & StrSql & "]", connessione, 0, 3)
                    If rsI.state = 1 Then
                        ' The first three records are always Product Name, Product Version and
                        ' Report Date. The report headers follow in list order.
                        rsI.addnew()
                        rsI(HeaderName) = "Product Name"
                        rsI(HeaderValue) = Applic.InstRdlGenerator.ApplicationName
                        rsI.addnew()
                        rsI(HeaderName) = "Product Version"
                        rsI(HeaderValue) = Applic.InstRdlGenerator.ApplicationVersion
                        rsI.addnew()
                        rsI(HeaderName) = "Report Date"
                        rsI(HeaderValue) = Applic.InstRdlGenerator.CurrentDateTime
                        If Applic.InstRdlGenerator.lstReportHeaders.Count <> 0 Then
                            Dim Counter As Integer = 0
                            ' One record is added per report header. An empty list was already
                            ' skipped by the Count check, so only the three fixed records are
                            ' written then.
                            For Counter = 0 To Applic.InstRdlGenerator.lstReportHeaders.Count - 1
                                rsI.addnew()
                                rsI(HeaderName) = Applic.InstRdlGenerator.lstReportHeaders(Counter).HeaderName.ToString
                                rsI(HeaderValue) = Applic.InstRdlGenerator.lstReportHeaders(Counter).HeaderValue.ToString
                            Next
                        End If
                        ' This saves the last record added; the earlier ones were saved by the
                        ' AddNew that followed each.
                        rsI.Update()
                        rsI.Close()
                        ' True is set only after the recordset opened and was updated. A recordset
                        ' that failed to open leaves the result False without logging.
                        InsertDescription = True
                    End If
                End If
            Catch excep As Exception
                InsertDescription = False
                Applic.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, excep.Message)
            Finally
                If Not rsI Is Nothing Then
                    rsI = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Fills SheetHeader and SheetData with table names. It sets both to "tblHeader" and
        ''' "tblProperties", then to the cleaned value of any header named "Report Name". sSheet is
        ''' ByVal, so the caller's value is unchanged, and a non-empty sSheet leaves both outputs as
        ''' they were.
        ''' </summary>
        Private Sub GetDefaultSheetName(ByVal sSheet As String, ByVal Applictn As Pelvera.ReportViewer.Manager.Main, ByRef SheetHeader As String, ByRef SheetData As String)
            Try
                If sSheet = "" Then
                    SheetHeader = "tblHeader"
                    SheetData = "tblProperties"
                    ' With no report headers, the fixed default names are kept.
                    If Applictn.InstRdlGenerator.lstReportHeaders.Count = 0 Then Exit Sub
                    Dim H As Integer = 0
                    For H = 0 To Applictn.InstRdlGenerator.lstReportHeaders.Count - 1
                        ' The name comparison ignores case. The loop does not stop at a match, so
                        ' if several headers are named "Report Name", the last one wins.
                        If String.Compare(Applictn.InstRdlGenerator.lstReportHeaders(H).HeaderName, "Report Name", True) = 0 Then
                            sSheet = Applictn.InstRdlGenerator.lstReportHeaders(H).HeaderValue.ToString
                            ' Spaces and hyphens become underscores. For example, "Monthly
                            ' Sales-2" becomes "Monthly_Sales_2", used for both the header and the
                            ' data table.
                            sSheet = sSheet.Replace(" ", "_")
                            sSheet = sSheet.Replace("-", "_")
                            SheetHeader = sSheet
                            SheetData = sSheet
                        End If
                    Next
                End If
            Catch excep As Exception
                Applictn.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, excep.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Exports the populated dataset in to Microsoft Access formatted file.
        ''' </summary>
        ''' <param name="Filename">Fully qualified name of target Access file.</param>
        ''' <param name="Appli">Object representing current instance of the Viewer application.</param>
        ''' <returns>True for successful export and False for unsuccessful export.</returns>
        Friend Function ExportMSAccess(ByVal Filename As String, ByVal sSheetName As String, ByVal Appli As Pelvera.ReportViewer.Manager.Main) As Boolean
            Dim SqlHead As String = ""
            Dim SqlData As String = ""
            Dim objConn = Nothing
            'Used to create the Access file with sheets depending on the sheet name
            Try
                ExportMSAccess = False
                ' Only a missing file is created; an existing database is reused, and the tables
                ' are added to it.
                If Not System.IO.File.Exists(Filename) Then
                    CreateMSAccessFile(Filename, Appli)
                End If
                ' Checking existence again covers a failed or skipped creation, in which case the
                ' method returns False without opening anything.
                If System.IO.File.Exists(Filename) Then
                    ExportMSAccess = False
                    objConn = CreateObject("ADODB.Connection")
                    ' This one connection is passed to InsertDescription and TableExists, so both
                    ' tables are written through it and it is closed once at the end.
                    objConn.open("provider=Microsoft.Jet.OLEDB.4.0;data source=" & Filename)
                    If Not (objConn Is Nothing) Then
                        If objConn.state = 1 Then
                            If sSheetName = "" Then
                                ' The default names come back through the ByRef arguments. The
                                ' default header name "tblHeader" later becomes "tblHeaderHeader"
                                ' when the suffix is added.
                                GetDefaultSheetName(sSheetName, Appli, SqlHead, SqlData)
                            Else
                                SqlHead = sSheetName
                                SqlData = sSheetName
                            End If
                            ' Table names are placed inside [ ] in the SQL, so brackets in a name
                            ' are replaced with underscores. For example, "Sales [Q1]" becomes
                            ' "Sales _Q1_".
                            SqlHead = SqlHead.Replace("[", "_").Replace("]", "_")
                            SqlData = SqlData.Replace("[", "_").Replace("]", "_")
                            ' The header name is cut to 44 characters so that, with the
                            ' 6-character "Header" suffix added next, it is at most 50 characters.
                            ' The data name is cut to 50 directly.
                            If SqlHead.Length > 44 Then
                                Appli.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, "Header table name exceeded 50 characters and hence truncated.", SqlHead)
                                SqlHead = SqlHead.Substring(0, 44)
                            End If
                            ' The suffix keeps the header table apart from the data table when
                            ' both start from the same sheet name, for example "Sales_Q1Header"
                            ' and "Sales_Q1".
                            SqlHead &= "Header"
                            If SqlData.Length > 50 Then
                                Appli.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, "Data table name exceeded 50 characters and hence truncated.", SqlData)
                                SqlData = SqlData.Substring(0, 50)
                            End If
                            ' Whatever this sets is replaced by the next If, which assigns
                            ' ExportMSAccess in both branches. The returned value therefore
                            ' reflects only the data table.
                            If Not InsertDescription(Filename, SqlHead, objConn, Appli) Then
                                ExportMSAccess = False
                            End If
                            If Not TableExists(Filename, SqlData, objConn, Appli) Then
                                ExportMSAccess = False
                            Else
                                ExportMSAccess = True
                            End If
                            ' The connection is closed only on the open path; the reference itself
                            ' is dropped in the Finally.
                            objConn.close()
                        End If
                    End If
                    If Not objConn Is Nothing Then
                        objConn = Nothing
                    End If
                End If
                ' Returning from inside Try still runs the Finally, which releases the connection
                ' reference.
                Return ExportMSAccess
            Catch excep As Exception
                ExportMSAccess = False
                Appli.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, excep.Message)
            Finally
                If Not objConn Is Nothing Then
                    objConn = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Exports the populated dataset in to comma delimited (CSV) formatted file.
        ''' </summary>
        ''' <param name="Filename">Fully qualified name of target CSV file.</param>
        ''' <param name="Appli">Object representing current instance of the Viewer application.</param>
        ''' <returns>True for successful export and False for unsuccessful export.</returns>
        Friend Function ExportCSV(ByVal Filename As String, ByVal Appli As Pelvera.ReportViewer.Manager.Main) As Boolean
            Dim resultstring As String = ""
            Try
                Dim dbCount As Integer
                Dim tbl As DataTable
                Dim col As DataColumn
                Dim InnerCount As Integer
                Dim lstcount As Integer = 0
                ExportCSV = False
1:
                ' File.CreateText creates the file or overwrites an existing one, so each export
                ' replaces earlier output instead of appending.
                Dim objStreamWriter As System.IO.StreamWriter = System.IO.File.CreateText(Filename)
                With objStreamWriter
2:
                    ' The first line holds two quoted fields, for example "App 1.0","<date>",
                    ' followed by a blank line.
                    .WriteLine(DblQuotes(Appli.InstRdlGenerator.ApplicationName & " " & Appli.InstRdlGenerator.ApplicationVersion) & "," & DblQuotes(Appli.InstRdlGenerator.CurrentDateTime))
                    .WriteLine("")
3:
                    ' Each report header becomes a two-field line, with a colon added after the
                    ' name, for example "Report Name:","Sales".
                    For lstcount = 0 To Appli.InstRdlGenerator.lstReportHeaders.Count - 1
                        .WriteLine(DblQuotes(Appli.InstRdlGenerator.lstReportHeaders(lstcount).HeaderName & ":") & "," & DblQuotes(Appli.InstRdlGenerator.lstReportHeaders(lstcount).HeaderValue))
                    Next
                    .WriteLine("")
                    Dim currentcol As Integer = 0
                    ' A nonzero count switches both the heading line and the data lines to the
                    ' filtered columns in lstTableFinalProperties.
                    currentcol = Appli.InstRdlGenerator.lstSelectedColumnNames.Count
                    For Each tbl In Appli.dataSet_.Tables
                        For Each col In tbl.Columns
                            If currentcol >= 1 Then
                                For Each PS As ReportStructures.TableProperties In Appli.InstRdlGenerator.lstTableFinalProperties
                                    If PS.ColumnName = col.ToString Then
                                        InnerCount = InnerCount + 1
                                        ' InnerCount counts the columns written so far; the column
                                        ' at position currentcol is written without a trailing
                                        ' comma. With currentcol 3, the third matching column ends
                                        ' the line.
                                        If InnerCount = currentcol Then
                                            .Write(DblQuotes(col.ToString))
                                        Else
                                            .Write(DblQuotes(col.ToString) & ",")
                                        End If
                                    End If
                                Next
                            Else
                                InnerCount = InnerCount + 1
                                ' Without a selection, the line ends without a trailing comma only
                                ' if TotalCount equals the number of columns across all tables in
                                ' Appli.dataSet_.
                                If InnerCount = Appli.InstRdlGenerator.TotalCount Then
                                    .Write(DblQuotes(col.ToString))
                                Else
                                    .Write(DblQuotes(col.ToString) & ",")
                                End If
                            End If
                        Next
                    Next
                    ' The counter is reset so the first data row starts counting columns from 1
                    ' again.
                    InnerCount = 0
                    .WriteLine("")
                    If Appli.InstRdlGenerator.IsDataCollected Then
                        ' ProcessedRecordCount is used as a condition, so any nonzero count allows
                        ' rows to be written.
                        If Appli.InstRdlGenerator.ProcessedRecordCount Then
6:
                            For Each row As DataRow In Appli.dataTable_.Rows
                                ' dbCount starts at 0, so, as in the Access path, rows at dbCount
                                ' 0 up to DisplayedRecordCount are written before the loop exits.
                                If Appli.InstRdlGenerator.DisplayedRecordCount < dbCount Then Exit For
                                For Each col In Appli.dataTable_.Columns
                                    If currentcol >= 1 Then
                                        For Each PS As ReportStructures.TableProperties In Appli.InstRdlGenerator.lstTableFinalProperties
                                            If PS.ColumnName.ToString = col.ToString Then
                                                InnerCount = InnerCount + 1
                                                ' A null cell is written as an empty quoted field,
                                                ' so the line keeps the same number of fields as the
                                                ' heading.
                                                If IsDBNull(row.Item(col.ToString)) Then
                                                    resultstring = ""
                                                    If InnerCount = currentcol Then
                                                        .Write(DblQuotes(resultstring))
                                                    Else
                                                        .Write(DblQuotes(resultstring) & ",")
                                                    End If
                                                Else
                                                    resultstring = row.Item(col.ToString).ToString
                                                    If InnerCount = currentcol Then
                                                        .Write(DblQuotes(resultstring))
                                                    Else
                                                        .Write(DblQuotes(resultstring) & ",")
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Else
                                        If IsDBNull(row.Item(col.ToString)) Then
                                            resultstring = ""
                                            InnerCount = InnerCount + 1
                                            ' This is the same trailing-comma rule as in the
                                            ' heading line, using TotalCount when no columns are
                                            ' selected.
                                            If InnerCount = Appli.InstRdlGenerator.TotalCount Then
                                                .Write(DblQuotes(resultstring))
                                            Else
                                                .Write(DblQuotes(resultstring) & ",")
                                            End If
                                        Else
                                            resultstring = row.Item(col.ToString).ToString
                                            InnerCount = InnerCount + 1
                                            If InnerCount = Appli.InstRdlGenerator.TotalCount Then
                                                .Write(DblQuotes(resultstring))
                                            Else
                                                .Write(DblQuotes(resultstring) & ",")
                                            End If
                                        End If
                                    End If
                                Next
                                ' Each row is ended with a line break, and InnerCount is reset so
                                ' the next row counts its columns from 1.
                                dbCount = dbCount + 1
                                .WriteLine("")
                                InnerCount = 0
                            Next
                        End If
                    Else
4:
                        ' This is reached only when data was not collected. The message is written
                        ' only if ProcessedRecordCount is also zero.
                        If Appli.InstRdlGenerator.ProcessedRecordCount = 0 Then
                            .WriteLine("No data is available")
                        End If
                    End If
                    .WriteLine("")
7:
                    ' Closing the writer flushes the buffered text to disk. The result becomes
                    ' True only after that succeeds.
                    .Close()
                    ExportCSV = True
                End With
            Catch excep As Exception
                ExportCSV = False
                Appli.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, excep.Message)
            End Try
        End Function

        ''' <summary>
        ''' Exports the populated dataset in to hypertext markup language (HTML) formatted file.
        ''' </summary>
        ''' <param name="Filename">Fully qualified name of target HTML file.</param>
        ''' <param name="Appli">Object representing current instance of the Viewer application.</param>
        ''' <returns>True for successful export and False for unsuccessful export.</returns>
        Friend Function ExportHtml(ByVal Filename As String, ByVal Appli As Pelvera.ReportViewer.Manager.Main) As Boolean
            Dim resultstring As String = ""
            Dim col As DataColumn
            Try
                ExportHtml = False
                ' The same overwrite behaviour applies as in the CSV export; the whole page is
                ' written through this one writer.
                Dim objStreamWriter As System.IO.StreamWriter = System.IO.File.CreateText(Filename)
                With objStreamWriter
0:
                    'Build Document Header and Body definitions
                    .WriteLine("<Html>")
                    .WriteLine(" <Head>")
                    .WriteLine("  <Title>" & Appli.InstRdlGenerator.ReportName & "</Title>")
                    .WriteLine(" </Head>")
1:
                    'Build Page Style using CSS Embending
                    .WriteLine("  <Style>")
                    .WriteLine("  <!--")
                    ' The classes defined here are used below: TableNone and TdNone for the
                    ' borderless header area, TableInfo for the header list, and Tr0 and Tr1 for
                    ' alternating data row colours.
                    .WriteLine("  HR     {Height:1Px;Width:100%;}")
                    .WriteLine("  Table  {Width:100%;Border-Collapse:Collapse;Border:1px Outset}")
                    .WriteLine("  TH     {background-color:#d4d0c8;Border:1Px Outset}")
                    .WriteLine("  TR     {Text-Align:Left;Vertical-Align:Top;Font-Size:14;Font-Weight:regular}")
                    .WriteLine("  TD     {Border-Right:1Px Solid;;Vertical-Align:Top;Font-Size:16;}")
                    .WriteLine("  .TableNone {Width:100%;Border:0Px}")
                    .WriteLine("  .TableInfo {Width:0%;Border:0Px}")
                    .WriteLine("  .TdNone {Border:0Px}")
                    .WriteLine("  .Tr0    {BackGround-Color:#FFFFFF}")
                    .WriteLine("  .Tr1    {BackGround-Color:#EEEEEE}")
                    .WriteLine("  -->")
                    .WriteLine("  </Style>")
2:
                    .WriteLine(" <Body>")
3:
                    'Generate HTML Intermediate Headers
                    .WriteLine("  <Table Class='TableNone'Border='1'>")
                    .WriteLine("    <Tr>")
                    .WriteLine("    <Td Class='TdNone'><Font Size='4'><B>" & Appli.InstRdlGenerator.ApplicationName.ToString & " " & Appli.InstRdlGenerator.ApplicationVersion.ToString & "</B></Font></Td>")
                    .WriteLine("    <Td Class='TdNone' Align='Right'>" & Appli.InstRdlGenerator.CurrentDateTime.ToString & "</Td>")
                    .WriteLine("    </Tr>")
                    .WriteLine("    <Tr><Td Class='TdNone' Colspan='3'><Hr/></Td></Tr>")
                    .WriteLine("    <Tr>")
4:
                    .WriteLine("    <Td Class='TdNone' ColSpan='3'>")
5:
                    .WriteLine("    <Table Border='1' Class='TableInfo'>")
                    .WriteLine("    </Tr>")
                    Dim g As Integer = 0
                    For g = 0 To Appli.InstRdlGenerator.lstReportHeaders.Count - 1
                        ' With more than three headers, a horizontal rule and a new info table are
                        ' started before the headers at index 3 and 7. For example, eight headers
                        ' are shown in groups of 3, 4 and 1.
                        If Appli.InstRdlGenerator.lstReportHeaders.Count > 3 AndAlso (g = 3 Or g = 7) Then
                            .WriteLine("  <Table Class='TableNone'>")
                            .WriteLine("   <Tr><Td Class='TdNone' Colspan='2'><Hr/></Td></Tr>")
                            .WriteLine("  </Table>")
                            .WriteLine("    <Tr>")
                            .WriteLine("    <Td Class='TdNone' ColSpan='3'>")
                            .WriteLine("    <Table Border='1' Class='TableInfo'>")
                            .WriteLine("    </Tr>")
                        End If
                        .WriteLine("    <Tr>")
                        .WriteLine("    <Td Class='TdNone' VAlign='Top'><B>" & Appli.InstRdlGenerator.lstReportHeaders(g).HeaderName & ":&nbsp;</B></Td>")
                        ' Angle brackets in the value are escaped so header text shows literally
                        ' and does not become markup.
                        .WriteLine("    <Td Class='TdNone'>" & Appli.InstRdlGenerator.lstReportHeaders(g).HeaderValue.Replace("<", "&lt;").Replace(">", "&gt;") & "</Td>")
                        .WriteLine("    </Tr>")
                    Next
                    .WriteLine("    </Table>")
                    .WriteLine("    </Td>")
                    .WriteLine("    </Table>")
                    .WriteLine("   <Br>")
7:
                    'Generate HTML Table
                    .WriteLine("   <Table>")
                    .WriteLine("    <Tr>")
                    Dim currentcol As Integer = 0
                    ' As in the other exports, a nonzero count limits the headings and cells to
                    ' columns named in lstTableFinalProperties.
                    currentcol = Appli.InstRdlGenerator.lstSelectedColumnNames.Count
                    For Each tbl As DataTable In Appli.dataSet_.Tables
                        For Each col In tbl.Columns
                            If currentcol >= 1 Then
                                For Each PS As ReportStructures.TableProperties In Appli.InstRdlGenerator.lstTableFinalProperties
                                    If PS.ColumnName = col.ToString Then
                                        objStreamWriter.WriteLine("     <Th>" & col.ToString & "</Th>")
                                    End If
                                Next
                            Else
                                objStreamWriter.WriteLine("     <Th>" & col.ToString & "</Th>")
                            End If
                        Next
                    Next
                    .WriteLine("    </Tr>")
                    Dim dbCount As Long
                    If Appli.InstRdlGenerator.IsDataCollected Then
                        If Appli.InstRdlGenerator.ProcessedRecordCount Then
                            For Each row As DataRow In Appli.dataTable_.Rows
                                ' The row class alternates on dbCount. The first row gives (0 + 1)
                                ' Mod 2 = 1 and uses Tr1 (#EEEEEE); the second gives 0 and uses
                                ' Tr0 (#FFFFFF).
                                .WriteLine("    <Tr Class='Tr" & (dbCount + 1) Mod 2 & "'>")
                                ' The row-limit check comes after the opening row tag has been
                                ' written, and it uses the same rule as the CSV export: rows at
                                ' dbCount 0 through DisplayedRecordCount.
                                If Appli.InstRdlGenerator.DisplayedRecordCount < dbCount Then Exit For
                                For Each col In Appli.dataTable_.Columns
                                    If currentcol >= 1 Then
                                        For Each PS As ReportStructures.TableProperties In Appli.InstRdlGenerator.lstTableFinalProperties
                                            If PS.ColumnName.ToString = col.ToString Then
                                                If IsDBNull(row.Item(col.ToString)) Then
                                                    ' Replacing within an empty string yields an empty
                                                    ' string, so a null cell always ends up as &nbsp;.
                                                    resultstring = Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>")
                                                    If resultstring = "" Then resultstring = "&nbsp;"
                                                    .WriteLine("     <Td>" & resultstring & "</Td>")
                                                Else
                                                    ' Angle brackets are escaped before line breaks
                                                    ' become <Br/>, so the inserted tag is not escaped
                                                    ' itself. An empty value becomes &nbsp; below so the
                                                    ' cell still renders.
                                                    resultstring = Replace(Replace(Replace(row.Item(col.ToString).ToString, "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>")
                                                    If resultstring = "" Then resultstring = "&nbsp;"
                                                    .WriteLine("     <Td>" & resultstring & "</Td>")
                                                End If
                                            End If
                                        Next
                                    Else
                                        If IsDBNull(row.Item(col.ToString)) Then
                                            resultstring = Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>")
                                            If resultstring = "" Then resultstring = "&nbsp;"
                                            .WriteLine("     <Td>" & resultstring & "</Td>")
                                        Else
                                            ' Each unfiltered cell uses the same escaping and
                                            ' empty-cell rule as the filtered branch above.
                                            resultstring = Replace(Replace(Replace(row.Item(col.ToString).ToString, "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>")
                                            If resultstring = "" Then resultstring = "&nbsp;"
                                            .WriteLine("     <Td>" & resultstring & "</Td>")
                                        End If
                                    End If
                                Next
                                .WriteLine("    </Tr>")
                                dbCount = dbCount + 1
                            Next
                            ' The data table is closed here only when rows were processed.
                            .WriteLine("   </Table>")
                            .WriteLine("   <Br/>")
                        End If
                    Else
                        ' When no data was collected, the heading table is closed and a red notice
                        ' is shown in place of rows.
                        .WriteLine("   </Table>")
                        .WriteLine("   <Br/>")
                        .WriteLine("   <Font Color='Red'>No data is available</Font><Br><Br>")
                    End If
8:
                    ' The footer is written on every path, followed by the closing body and html
                    ' tags.
                    .WriteLine("   <Br/><Font style='width:100%;background-color:#ffeee0;text-align:center'>End of report</Font>")
                    .WriteLine(" </Body>")
                    .WriteLine("</Html>")
                    .Close()
                    ExportHtml = True
                End With
            Catch excep As Exception
                ExportHtml = False
                Appli.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, excep.Message)
            End Try
        End Function

        ''' <summary>
        ''' With no body, the function returns the Boolean default, False, on every call.
        ''' </summary>
        Friend Function ExportXML(ByVal Filename As String, ByVal Appli As Pelvera.ReportViewer.Manager.Main) As Boolean
        End Function

        ''' <summary>
        ''' Returns the string surrounded by single quotes.
        ''' </summary>
        Function Quotes(ByVal data As Object) As String
            ' Single quotes inside the text are doubled so the result can be used as a SQL string
            ' literal. For example, O'Brien becomes 'O''Brien'.
            Quotes = "'" & Replace(data.ToString, "'", "''") & "'"
        End Function

        ''' <summary>
        ''' Returns the string surrounded by double quotes.
        ''' </summary>
        Function DblQuotes(ByVal data As Object) As String
            ' The text is wrapped in double quotes without changing any quote characters it
            ' contains. A Nothing argument fails at data.ToString.
            DblQuotes = Chr(34) & data.ToString & Chr(34)
        End Function

        ''' <summary>
        ''' Reports whether a table named StrSql exists in the Jet database at Filename. It opens
        ''' and closes its own connection and returns False for an empty Filename or on any error.
        ''' </summary>
        Private Function VerifyIf(ByVal Filename As String, ByVal StrSql As String, ByVal Appli As Pelvera.ReportViewer.Manager.Main) As Boolean
            Dim Exist As Boolean = False
            Dim Catalogo, Tabella, connessione As Object
            Catalogo = Nothing
            Tabella = Nothing
            connessione = Nothing
            Try
                Catalogo = CreateObject("ADOX.Catalog")
                Tabella = CreateObject("ADOX.Table")
                connessione = CreateObject("ADODB.Connection")
                VerifyIf = False
                ' The COM objects are created before this check, so an empty name still creates
                ' them and then releases them in the Finally.
                If Len(Filename) = 0 Then Exit Function
                connessione.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Filename)
                If Not (connessione Is Nothing) Then
                    If connessione.state = 1 Then
                        If Not (Catalogo Is Nothing) Then
                            ' Binding the catalog to the open connection is what makes
                            ' Catalogo.Tables list the tables of this database.
                            Catalogo.ActiveConnection = connessione
                        End If
                        If Not (Tabella Is Nothing) Then
                            ' The Tabella object created above is replaced by each table in the
                            ' loop. Only entries of type "TABLE" are compared, so other entries,
                            ' such as system tables, never count as a match.
                            For Each Tabella In Catalogo.Tables
                                If Tabella.Type = "TABLE" Then
                                    If Tabella.Name = StrSql Then
                                        Exist = True
                                    End If
                                End If
                            Next
                        End If
                        connessione.close()
                    End If
                End If
            Catch excep As Exception
                Exist = False
                Appli.WriteToLog(ExportErrorMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, excep.Message)
            Finally
                If Not Catalogo Is Nothing Then
                    Catalogo = Nothing
                End If
                If Not connessione Is Nothing Then
                    connessione = Nothing
                End If
                If Not Tabella Is Nothing Then
                    Tabella = Nothing
                End If
            End Try
            ' Exist is returned after the Finally. It is True only if a matching table was found
            ' before any error occurred.
            Return Exist
        End Function

    End Class

End Namespace
