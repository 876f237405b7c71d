' Compares two CSV report exports, a reference and a target, and returns the rows that were added,
' deleted or modified between them. CompareGivenInputs drives the work. It copies each input into
' a processed file with its preamble stripped. It then uses the Jet text driver to write a result
' CSV that keeps only the rows found in just one file, replaces null key values in that result
' with "-", and runs key-based filter queries on it. The filtered rows are merged into the Added,
' Deleted and Modified tables of ComparedDataset. All of this passes through module-level fields
' for paths, keys and field names, so the steps must run in that order, one comparison at a time.
' Two further helpers decorate a DataGridView that shows the results.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports NTFSManagerCommon
Namespace ReportScheduling
''' <summary>
''' Holds the state of one comparison in module-level fields. Each CompareGivenInputs call
''' overwrites them, and any caller of the public helpers reads whatever the last call left behind.
''' </summary>
Module ArchiveComparer
    
#Region "Constants"
    Public Const COMPARE_ALL As String = "Compare all"
    Public Const APP_ROOT_NODE As String = "ArchiveNamesRootNode"
    Public Const APP_SUB_NODE As String = "ArchiveNamesSubNodes"
    Public Const APP_SUB_NODE_FURTHER As String = "ArchiveNamesSubNodes1"
    Public Const ADDED_RECORDS As String = "Added records"
    Public Const DELETED_RECORDS As String = "Deleted records"
    Public Const MODIFIED_RECORDS As String = "Modified records"
    ''' <summary>
    ''' These three names are the table names used inside ComparedDataset, one table per comparison
    ''' bucket.
    ''' </summary>
    Public Const ADDED As String = "Added"
    Public Const DELETED As String = "Deleted"
    Public Const MODIFIED As String = "Modified"
    ''' <summary>
    ''' Sentinel text that WriteToCsv writes in place of data rows. HasCompareData and
    ''' CollectComparedData check the first cell against it.
    ''' </summary>
    Public Const NO_DATA_AVAILABLE As String = "No data is available"
    Public Const COMPARISON_DB As String = "Archive.src"
    ''' <summary>
    ''' BuildQueryForComparison adds this column and the next as the first two columns of the
    ''' result. WriteToCsv relies on the date column being at index 1.
    ''' </summary>
    Public Const _FILE_PATH_COLUMN_ALIAS As String = "Compared Folder Name"
    Public Const _FOLDER_DATE_COLUMN_ALIAS As String = "Report Date and Time"
    ''' <summary>
    ''' Passed to PrepareProcessedFile as the report ID, so the two processed copies get different
    ''' file names even when made in the same second.
    ''' </summary>
    Public Const REF_ID As String = "REF"
    Public Const COMP_ID As String = "TGT"
    ''' <summary>
    ''' Subfolder of AppDataPath where PrepareOutPutFilePath places result CSVs.
    ''' </summary>
    Public Const _OUTPUT_FILE_FOLDER_NAME As String = "Results"
    Private Const S_MODULE_NAME = "NTFSMANAGER-Main-modComparison"
#End Region

#Region "Enumerations"
    Public Enum ComparisonType
        Added
        Deleted
        Modified
        Summary
        AllTypes
    End Enum
#End Region

#Region "Variables"
    Private m_processedreferencefile As String = String.Empty
    Private m_processedcomparedfile As String = String.Empty
    ''' <summary>
    ''' Holds the full path of the current result CSV file, not a folder. WriteToCsv can replace it
    ''' with a numbered file name, and every later reader uses the updated value.
    ''' </summary>
    Private m_outputfilefolder As String = String.Empty
    Private m_appdatapath As String = String.Empty
    Private m_comparedDataset As New DataSet
    Private m_PrimaryKeys As New List(Of String)
    ''' <summary>
    ''' Header field names of the processed reference file, refilled by BuildQueryForComparison. Its
    ''' count sets the expected column counts in WriteComparedFile, ExecuteFilterQueryForComparison
    ''' and FilterData.
    ''' </summary>
    Private m_AllFields As New List(Of String)
    Private m_absolutereferencefile As String = String.Empty
    Private m_absolutecomparedfile As String = String.Empty
    Public Const RESOURCE As String = "Shares"
    Private S_COMPARED_RESOURCE As String = String.Empty
    ''' <summary>
    ''' Accumulates the result tables. CompareGivenInputs hands this same object to its caller, so a
    ''' later comparison also changes the data set the earlier caller holds.
    ''' </summary>
    Public ComparedDataset As New DataSet
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Result files queued for deletion. Nothing shown clears this list, but DeleteResultFiles
    ''' checks each file exists, so entries already deleted do no harm.
    ''' </summary>
    Public Property FilesToDeleteList As List(Of String) = New List(Of String)
    Public Property ComparedResource As String
        Get
            Return S_COMPARED_RESOURCE
        End Get
        Set(ByVal value As String)
            S_COMPARED_RESOURCE = value
        End Set
    End Property

    Public Property AbsoluteReferenceFile() As String
        Get
            Return m_absolutereferencefile
        End Get
        Set(ByVal value As String)
            m_absolutereferencefile = value
        End Set
    End Property

    Public Property AbsoluteTargetFile() As String
        Get
            Return m_absolutecomparedfile
        End Get
        Set(ByVal value As String)
            m_absolutecomparedfile = value
        End Set
    End Property

    Public Property PrimaryKeys() As List(Of String)
        Get
            Return m_PrimaryKeys
        End Get
        Set(ByVal value As List(Of String))
            m_PrimaryKeys = value
        End Set
    End Property

    Public Property AppDataPath() As String
        Get
            Return m_appdatapath
        End Get
        Set(ByVal value As String)
            m_appdatapath = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the result CSV path. It is set by PrepareComparedFile and can be changed again by
    ''' WriteToCsv, so read it after writing rather than caching it.
    ''' </summary>
    Public Property OutPutFilePath() As String
        Get
            Return m_outputfilefolder
        End Get
        Set(ByVal value As String)
            m_outputfilefolder = value
        End Set
    End Property

    Public Property ProcessedReferenceFile() As String
        Get
            Return m_processedreferencefile
        End Get
        Set(ByVal value As String)
            m_processedreferencefile = value
        End Set
    End Property

    Public Property ProcessedComparedFile() As String
        Get
            Return m_processedcomparedfile
        End Get
        Set(ByVal value As String)
            m_processedcomparedfile = value
        End Set
    End Property

#End Region

#Region "File paths"

    ''' <summary>
    ''' Queues a path only once, so registering the same result file twice still leads to a single
    ''' delete attempt.
    ''' </summary>
    Public Sub AddResultFiles(ByVal strfilepath As String)
        Try
            If Not FilesToDeleteList.Contains(strfilepath) Then
                FilesToDeleteList.Add(strfilepath)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "AddResultFiles")
        End Try
    End Sub

#End Region

#Region "Deletion of processed and new files"

    ''' <summary>
    ''' Any exception ends the loop, so the files after the one that failed stay on disk for that
    ''' call.
    ''' </summary>
    Public Sub DeleteResultFiles(ByVal resultfile As List(Of String))
        Try
            For Each strFileName In resultfile
                If File.Exists(strFileName) Then
                    File.Delete(strFileName)
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "DeleteResultFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the two stripped copies made by PrepareProcessedFile, once the comparison result no
    ''' longer needs them.
    ''' </summary>
    Public Sub DeleteProcessedFiles()
        Try
            If File.Exists(ProcessedReferenceFile) Then
                File.Delete(ProcessedReferenceFile)
            End If
            If File.Exists(ProcessedComparedFile) Then
                File.Delete(ProcessedComparedFile)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "DeleteProcessedFiles")
        End Try
    End Sub

#End Region

#Region "Comparison file"

    ''' <summary>
    ''' Builds a Jet SQL query over both processed files that keeps only rows present in exactly one
    ''' of them. Each row is tagged with its source folder and that file's last write time. UNION
    ''' ALL stacks both files, and grouping on every data field with HAVING Count(*)=1 drops any row
    ''' whose full set of values appears twice. For example, with fields K and V, a reference
    ''' holding (1,a),(2,b) and a target holding (1,a),(2,c),(3,d) leaves (2,b) from the reference
    ''' and (2,c),(3,d) from the target. A row that is duplicated within one file and absent from
    ''' the other also counts twice and is dropped. Returns "" on failure.
    ''' </summary>
    Private Function BuildQueryForComparison() As String
        Dim strQuery As String = String.Empty
        Dim strItem As String = String.Empty
        Dim strRefName As String = String.Empty
        Dim strTargetName As String = String.Empty
        Dim strref As String = "Reference - "
        Dim strtgt As String = "Target - "
        Dim strDesc1 As String = String.Empty
        Dim strDesc2 As String = String.Empty
        Dim strPathpart1 As String = String.Empty
        Dim strPathpart2 As String = String.Empty
        Dim strDatepart1 As String = String.Empty
        Dim strDatepart2 As String = String.Empty
        Try
            strDesc1 = strref & Path.GetFileName(AbsoluteReferenceFile)
            strDesc2 = strtgt & Path.GetFileName(AbsoluteTargetFile)
            strPathpart1 = Path.GetDirectoryName(AbsoluteReferenceFile)
            strPathpart2 = Path.GetDirectoryName(AbsoluteTargetFile)
            ' Assigning a Date to a String converts it with the current culture. WriteToCsv later
            ' parses it back with CDate.
            strDatepart1 = File.GetLastWriteTime(AbsoluteReferenceFile)
            strDatepart2 = File.GetLastWriteTime(AbsoluteTargetFile)
            If Not m_AllFields Is Nothing Then
                m_AllFields.Clear()
            End If
            ' The column list comes only from the reference file's header, so the target must use
            ' the same column names or the query fails. The function then returns "" through the
            ' exception handler.
            If Not ProcessedReferenceFile.Length = 0 Then
                GetAvailableFieldNames(ProcessedReferenceFile, m_AllFields)
            End If
            If m_AllFields.Count > 0 Then
                ' The Jet text driver treats each file in the data source folder as a table named
                ' by its file name. This is why only bare file names go into the FROM clauses, and
                ' why both processed files must share one folder.
                strRefName = Path.GetFileName(ProcessedReferenceFile)
                strTargetName = Path.GetFileName(ProcessedComparedFile)
                strQuery = "SELECT MIN([" & _FILE_PATH_COLUMN_ALIAS & "]) AS [" & _FILE_PATH_COLUMN_ALIAS & "],MIN([" & _FOLDER_DATE_COLUMN_ALIAS & "]) AS [" & _FOLDER_DATE_COLUMN_ALIAS & "]"
                For Each item In m_AllFields
                    strQuery = strQuery & ",[" & item.ToString & "]"
                Next
                ' Single quotes in the folder and date text are doubled so they stay inside the
                ' SQL string literals.
                strQuery = strQuery & " FROM ( SELECT '" & Replace(strPathpart1, "'", "''") & "' AS [" & _FILE_PATH_COLUMN_ALIAS & "],'" & Replace(strDatepart1, "'", "''") & "' AS [" & _FOLDER_DATE_COLUMN_ALIAS & "]"
                For Each item In m_AllFields
                    strQuery = strQuery & ",REF.[" & item.ToString & "]"
                Next
                strQuery = strQuery & " FROM  [" & strRefName.ToString & "] AS REF UNION ALL SELECT '" & Replace(strPathpart2, "'", "''") & "' AS [" & _FILE_PATH_COLUMN_ALIAS & "],'" & Replace(strDatepart2, "'", "''") & "' AS [" & _FOLDER_DATE_COLUMN_ALIAS & "]"
                For Each item In m_AllFields
                    strQuery = strQuery & ",TGT.[" & item.ToString & "]"
                Next
                strQuery = strQuery & " FROM [" & strTargetName.ToString & "] AS TGT) GROUP BY "
                For Each item In m_AllFields
                    strQuery = strQuery & "[" & item.ToString & "],"
                Next
                ' Drops the comma left after the last GROUP BY field.
                strQuery = Mid(strQuery, 1, Len(strQuery) - 1)
                strQuery = strQuery & " HAVING Count(*)=1"
            End If
        Catch ex As Exception
            strQuery = ""
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "BuildQueryForComparison")
        End Try
        Return strQuery
    End Function

    ''' <summary>
    ''' Reads only the first record of the file with a comma-delimited TextFieldParser and appends
    ''' its non-empty field names to the list, skipping any name that contains "NoName". The list is
    ''' appended to, not reset, so the caller clears it first. Returns True once a header record was
    ''' read, even if every field in it was skipped. A missing file returns False without logging.
    ''' </summary>
    Private Function GetAvailableFieldNames(ByVal strOutPutFile As String, ByRef lstcolumnNames As List(Of String)) As Boolean
        Dim strCurrentField As String
        Dim strNextLine() As String
        Dim bReturn As Boolean = False
        strNextLine = Nothing
        strCurrentField = Nothing
        Try
            If File.Exists(strOutPutFile) Then
                Using objReader As New FileIO.TextFieldParser(strOutPutFile)
                    objReader.TextFieldType = FileIO.FieldType.Delimited
                    objReader.SetDelimiters(New String() {","})
                    strNextLine = objReader.ReadFields()
                    If Not strNextLine Is Nothing Then
                        If strNextLine.Length > 0 Then
                            If lstcolumnNames Is Nothing Then
                                lstcolumnNames = New List(Of String)
                            End If
                            For Each Item In strNextLine
                                strCurrentField = Item
                                If strCurrentField.Length > 0 Then
                                    If Not strCurrentField.Contains("NoName") Then
                                        lstcolumnNames.Add(strCurrentField.ToString)
                                    End If
                                End If
                            Next
                            bReturn = True
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
            bReturn = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "GetAvailableFieldNames")
        Finally
            If Not strNextLine Is Nothing Then
                strNextLine = Nothing
            End If
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Writes the first table of the data set as a CSV. Every value is quoted and followed by a
    ''' comma, so each line carries one more empty field than there are columns. Readers that load
    ''' these files back trim the columns past the count they expect. If the target already exists,
    ''' the first free "name(n).CSV" is used instead. For example, when out.csv and out(1).CSV
    ''' exist, it writes out(2).CSV and stores that path as the current output file.
    ''' </summary>
    Private Function WriteToCsv(ByVal txtFilePath As String, ByVal datset As DataSet) As Boolean
        Dim dtrow As DataRow
        Dim strValue As String = ""
        Dim dtColumns As DataColumn
        Dim IntColumns As Integer = 0
        Dim bresult As Boolean = False
        Dim Rowcount As Integer = 0
        Dim TotalColumns As Integer = 0
        Dim TotalRows As Integer = 0
        Dim vart As Date
        Dim txtStreamWriter As StreamWriter = Nothing
        Try
            If File.Exists(txtFilePath) Then
                Dim lngFileNumber As Long = 0
                Dim strNewFilePath As String = String.Empty
                Dim strPath As String = String.Empty
                Do While (lngFileNumber >= 0)
                    lngFileNumber = lngFileNumber + 1
                    strPath = Path.GetDirectoryName(txtFilePath)
                    strNewFilePath = Path.Combine(strPath, Path.GetFileNameWithoutExtension(txtFilePath) & "(" & lngFileNumber & ")" & ".CSV")
                    If Not File.Exists(strNewFilePath) Then
                        txtFilePath = strNewFilePath
                        ' Updating the module field here is how callers learn the real file name.
                        ' DoSubstitution's rewrite therefore lands in a new numbered file, and
                        ' every later query reads that new file.
                        m_outputfilefolder = txtFilePath
                        Exit Do
                    End If
                Loop
            End If
            txtStreamWriter = File.CreateText(txtFilePath)
            TotalColumns = datset.Tables(0).Columns.Count
            TotalRows = datset.Tables(0).Rows.Count
            With txtStreamWriter
                ' The column counter is not reset between tables, so only the first TotalColumns
                ' header names overall are written. Any extra tables add nothing to the header.
                For Each tablename As DataTable In datset.Tables()
                    For Each dtColumns In tablename.Columns
                        IntColumns += 1
                        If IntColumns <= TotalColumns Then
                            .Write(GetQuotedText(dtColumns.ToString) & ",")
                        End If
                    Next
                Next
                IntColumns = 0
                .WriteLine("")
                For Each dtrow In datset.Tables(0).Rows
                    For Each dtColumns In datset.Tables(0).Columns
                        IntColumns += 1
                        If IsDBNull(dtrow(dtColumns.ToString)) Then
                            strValue = ""
                            .Write(GetQuotedText(strValue) & ",")
                        Else
                            strValue = dtrow.Item(dtColumns.ToString).ToString()
                            ' The date column is reformatted in place, as weekday, abbreviated
                            ' month, day, year and 12-hour time. The DataRow itself is changed as
                            ' well, and the code reads index 1 because that is where
                            ' BuildQueryForComparison puts the date.
                            If dtColumns.ToString = _FOLDER_DATE_COLUMN_ALIAS Then
                                vart = CDate(dtrow(1))
                                dtrow.Item(1) = Format(vart, "dddd, MMM d yyyy hh:mm:ss tt")
                                strValue = CType(dtrow(1), String)
                            End If
                            If IntColumns <= TotalColumns Then
                                .Write(GetQuotedText(strValue) & ",")
                            End If
                        End If
                    Next
                    Rowcount += 1
                    .WriteLine("")
                    IntColumns = 0
                Next
                ' An empty result still gets its header line, followed by the sentinel line, so
                ' the file always exists and HasCompareData can tell it apart from real data.
                If TotalRows = 0 Then
                    .WriteLine(NO_DATA_AVAILABLE)
                End If
7:              .Close()
                bresult = True
            End With
        Catch ex As Exception
            bresult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "WriteToCsv")
        Finally
            dtColumns = Nothing
            If Not txtStreamWriter Is Nothing Then
                txtStreamWriter.Dispose()
            End If
        End Try
        Return bresult
    End Function
   
    ''' <summary>
    ''' Wraps the value in double quotes so that commas inside a value stay within one CSV field.
    ''' </summary>
    Private Function GetQuotedText(ByVal strText As Object) As String
        Return """" & strText.ToString & """"
    End Function

#End Region

#Region "Null value Substitution"

    ''' <summary>
    ''' Works on the current result CSV. For each configured key, it checks whether any row has that
    ''' key empty, then rewrites the file with "-" in those cells. The "-" matters because Jet's "="
    ''' never matches NULL and COUNT skips NULLs, so rows with empty keys would drop out of the
    ''' joins in BuildFilterQuery. Each rewrite moves the output to a new numbered file, and the
    ''' next key reads that one.
    ''' </summary>
    Public Function ProcessComparedFileForNullValueSubstitution() As Boolean
        Dim da As OleDbDataAdapter
        Dim dt As DataTable
        Dim strPrimaryKey As String
        Dim dc As DataColumnCollection
        Dim bResult As Boolean = False
        dt = Nothing
        da = Nothing
        dc = Nothing
        Dim foundkeys As List(Of String) = Nothing
        Try
            If File.Exists(m_outputfilefolder) Then
                If Not m_PrimaryKeys Is Nothing Then
                    If m_PrimaryKeys.Count > 0 Then
                        If GetPrimaryKeysForSubstitution(foundkeys) Then
                            If Not foundkeys Is Nothing Then
                                If foundkeys.Count > 0 Then
                                    For intloopxcounter As Integer = 0 To foundkeys.Count - 1
                                        strPrimaryKey = foundkeys.Item(intloopxcounter)
                                        If Not strPrimaryKey Is Nothing Then
                                            bResult = DoSubstitution(strPrimaryKey)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Set after the loop whatever DoSubstitution returned, so the result reports only
            ' whether an exception occurred.
            bResult = True
        Catch ex As Exception
            bResult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "ProcessComparedFileForNullVlaueSubstitution")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Always returns a new list holding just the keys whose null filter finds at least one row.
    ''' Keys that are Nothing, or whose query could not be built, are left out. An exception empties
    ''' the list and returns False.
    ''' </summary>
    Private Function GetPrimaryKeysForSubstitution(ByRef listPrimarykeys As List(Of String)) As Boolean
        Dim strPrimaryKey As String = Nothing
        Dim strFliterQuery As String
        Dim bResult As Boolean = False
        Try
            listPrimarykeys = New List(Of String)
            For itemcounter As Integer = 0 To m_PrimaryKeys.Count - 1
                strPrimaryKey = m_PrimaryKeys.Item(itemcounter)
                If Not strPrimaryKey Is Nothing Then
                    strFliterQuery = BuildQueryForPrimaryKeySubstitution(strPrimaryKey)
                    If strFliterQuery.Length > 0 Then
                        If ExecuteFilterQueryForSubstitution(strFliterQuery) Then
                            listPrimarykeys.Add(strPrimaryKey)
                        End If
                        strPrimaryKey = ""
                    End If
                End If
            Next
            bResult = True
        Catch ex As Exception
            bResult = False
            listPrimarykeys.Clear()
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "GetPrimaryKeysForSubstitution")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Jet reads an empty field in a text file as NULL, so this query finds rows where the key cell
    ''' was blank.
    ''' </summary>
    Private Function BuildQueryForPrimaryKeySubstitution(ByVal strPrimaryKey As String) As String
        Dim strTargetFile As String
        Dim strQuery As String
        Try
            strTargetFile = Path.GetFileName(m_outputfilefolder)
            strQuery = "SELECT * FROM [" & strTargetFile & "] WHERE [" & strPrimaryKey & "] is null"
        Catch ex As Exception
            strQuery = ""
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "BuildQueryForPrimaryKeySubstitution")
        End Try
        Return strQuery
    End Function

    ''' <summary>
    ''' Loads the whole current result file through the Jet text driver and sets "-" in the key
    ''' column wherever it is DBNull. The table is then written back through WriteComparedFile. The
    ''' rewrite also happens when the key column is missing, which leaves the data unchanged but
    ''' still produces a new numbered file. An empty file is not rewritten and returns False.
    ''' </summary>
    Private Function DoSubstitution(ByVal strprimarykey As String) As Boolean
        Dim objtable As DataTable = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Dim bresult As Boolean = False
        Dim resultset As DataSet = Nothing
        Dim dirPath As String
        Dim filename As String
        Dim strConn As String
        Dim strQuery As String
        Dim rowIndex As Long
        Try
            dirPath = Path.GetDirectoryName(m_outputfilefolder)
            filename = Path.GetFileName(m_outputfilefolder)
            ' Data Source names the folder, with a trailing backslash. HDR=Yes makes the driver
            ' take the first line as column names, which is the header WriteToCsv writes. The Jet
            ' 4.0 OLE DB provider is only available to 32-bit processes.
            strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dirPath & "\;Extended Properties='text;HDR=Yes'"
            strQuery = "SELECT * FROM [" & filename & "]"
            da = New OleDbDataAdapter(strQuery, strConn)
            objtable = New DataTable()
            da.Fill(objtable)
            If Not objtable Is Nothing Then
                If objtable.Rows.Count > 0 Then
                    If objtable.Columns.Contains(strprimarykey) Then
                        For rowIndex = 0 To objtable.Rows.Count - 1
                            If IsDBNull(objtable.Rows(rowIndex).Item(strprimarykey)) Then
                                objtable.Rows(rowIndex).Item(strprimarykey) = "-"
                            End If
                        Next
                    End If
                    bresult = WriteComparedFile(objtable)
                End If
            End If
        Catch ex As Exception
            bresult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "DoSubstitution")
        Finally
            If Not objtable Is Nothing Then
                objtable.Dispose()
            End If
            If Not da Is Nothing Then
                da.Dispose()
            End If
        End Try
        Return bresult
    End Function

    ''' <summary>
    ''' Wraps the table in a new data set for WriteToCsv and first trims it toward m_AllFields.Count
    ''' + 3 columns: path, date, the fields, and the empty trailing field. Only the one column at
    ''' that index is removed. For example, with 4 fields a 9-column table loses index 7 and keeps 8
    ''' columns, while a 10-column table keeps 9.
    ''' </summary>
    Private Function WriteComparedFile(ByVal comparedata As DataTable) As Boolean
        Dim bReturnValue As Boolean = False
        Try
            Dim objWriteData As New DataSet
            objWriteData.Tables.Add(comparedata)
            If Not objWriteData Is Nothing Then
                If objWriteData.Tables.Count > 0 Then
                    If objWriteData.Tables(0).Columns.Count > m_AllFields.Count + 3 Then
                        objWriteData.Tables(0).Columns.RemoveAt(m_AllFields.Count + 3)
                    End If
                End If
                bReturnValue = WriteToCsv(m_outputfilefolder, objWriteData)
            End If
        Catch ex As Exception
            bReturnValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "WriteComparedFile")
        End Try
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Returns True only when the query yields at least one row. An empty folder path skips the
    ''' query and returns False.
    ''' </summary>
    Private Function ExecuteFilterQueryForSubstitution(ByVal strQueryText As String) As Boolean
        Dim dirPath As String
        Dim strConn As String
        Dim da As OleDbDataAdapter = Nothing
        Dim objtable As DataTable = Nothing
        Dim bresultHasData As Boolean = False
        Try
            dirPath = Path.GetDirectoryName(m_outputfilefolder)
            strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dirPath & "\;Extended Properties='text;HDR=Yes'"
            If dirPath.Length > 0 Then
                da = New OleDbDataAdapter(strQueryText, strConn)
                objtable = New DataTable()
                da.Fill(objtable)
            End If
            If Not objtable Is Nothing Then
                If objtable.Rows.Count > 0 Then
                    bresultHasData = True
                End If
            End If
        Catch ex As Exception
            bresultHasData = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "ExecuteFilterQueryForSubstitution")
        Finally
            If Not objtable Is Nothing Then
                objtable.Dispose()
            End If
            If Not da Is Nothing Then
                da.Dispose()
            End If
        End Try
        Return bresultHasData
    End Function

#End Region

#Region "Compared result data"

    ''' <summary>
    ''' Returns True when the file has at least one data row and the first cell of that row is not
    ''' the sentinel. With HDR=Yes, row 0 is the first line after the header. A missing file is
    ''' logged and returns False.
    ''' </summary>
    Public Function HasCompareData(ByVal strFilePath As String) As Boolean
        Dim bresult As Boolean
        Dim resultcount As DataSet = Nothing
        Dim DataAdapter As OleDbDataAdapter = Nothing
        Dim strConnectionString As String
        Try
            If File.Exists(strFilePath) Then
                Dim strdirection As String = Path.GetDirectoryName(strFilePath)
                Dim strfilename As String = Path.GetFileName(strFilePath)
                If strdirection.Length > 0 And strfilename.Length > 0 Then
                    strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strdirection & "\;Extended Properties='text;HDR=Yes'"
                    DataAdapter = New OleDbDataAdapter("SELECT * FROM [" & strfilename & "]", strConnectionString)
                    If Not DataAdapter Is Nothing Then
                        resultcount = New DataSet
                        DataAdapter.Fill(resultcount)
                        If Not resultcount Is Nothing Then
                            If resultcount.Tables.Count > 0 Then
                                If resultcount.Tables(0).Rows.Count > 0 Then
                                    If resultcount.Tables(0).Rows(0).Item(0) <> NO_DATA_AVAILABLE Then
                                        bresult = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                bresult = False
                mGlob.WriteToLog(0, "Unable to find the output file.", S_MODULE_NAME, "HasData")
            End If
        Catch ex As Exception
            bresult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "HasData")
        Finally
            If Not DataAdapter Is Nothing Then
                DataAdapter.Dispose()
            End If
            If Not resultcount Is Nothing Then
                resultcount.Dispose()
            End If
        End Try
        Return bresult
    End Function

#End Region

#Region "File preparation"

    ''' <summary>
    ''' Copies a report export to a new file in ProcessedFiles, dropping blank lines and any
    ''' preamble before the CSV data. Commas are counted cumulatively until the first blank line
    ''' appears. Once the total reaches two, every later non-blank line past lngLinesToRemove is
    ''' copied. If the blank line comes first, only non-blank lines after a second blank line are
    ''' copied. Returns the new path, or Nothing when the source path is empty.
    ''' </summary>
    Public Function PrepareProcessedFile(ByVal strApllicationDataPath As String, ByVal strSourceFilePath As String, ByVal strReportName As String, ByVal strReportID As String, ByVal lngLinesToRemove As Long, Optional ByVal strproductName As String = Nothing) As String
        Dim readstream As StreamReader = Nothing
        Dim writestream As StreamWriter = Nothing
        Dim strLine As String
        Dim lngStartPos As Long = 1
        Dim strProcessedFile As String = Nothing
        Dim intLineCount As Integer = 0
        Dim intCommaCount As Integer = 0
        Dim intEmptyLine As Integer = 0
        Try
            If strSourceFilePath.Length > 0 Then
                strProcessedFile = PrepareProcessedFilePath(strApllicationDataPath, strSourceFilePath, strReportName, strReportID)
                readstream = New StreamReader(strSourceFilePath)
                writestream = New StreamWriter(strProcessedFile)
                intCommaCount = 0
                intEmptyLine = 0
                ' Trace for lines "Title", "", "Sub", "", "A,B,C", "1,2,3": after "Title", the
                ' count is 0. The first blank line sets intEmptyLine to 1, which stops the
                ' counting. "Sub" is skipped, the second blank line makes intEmptyLine 2, and both
                ' CSV lines are copied. Because the count is cumulative, a first line "A,B" is not
                ' copied when the next line "1,2" brings the total to two.
                Do
                    Dim bfile As Boolean = False
                    strLine = readstream.ReadLine()
                    If intEmptyLine = 0 AndAlso Not strLine Is Nothing Then
                        Dim strstring As String = DirectCast(strLine, String)
                        Dim chaarray As Char
                        Dim stringlenght As Integer = strstring.Length
                        Dim stringcnt As Integer = 0
                        Do While stringcnt < stringlenght
                            chaarray = strstring.Chars(stringcnt)
                            If (CStr(chaarray) = ",") Then
                                intCommaCount = intCommaCount + 1
                            End If
                            stringcnt = stringcnt + 1
                        Loop
                    End If
                    If (intCommaCount < 2) Then
                        If strLine = "" Then
                            intEmptyLine = intEmptyLine + 1
                        End If
                        If (intEmptyLine >= 2 And Not strLine = "") Then
                            writestream.WriteLine(strLine)
                        End If
                    ElseIf lngStartPos > lngLinesToRemove And Not strLine Is Nothing And Not strLine = "" Then
                        writestream.WriteLine(strLine)
                    End If
                    lngStartPos = lngStartPos + 1
                Loop Until strLine Is Nothing
                writestream.Flush()
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "PrepareProcessedFile")
        Finally
            If Not writestream Is Nothing Then
                writestream.Close()
                writestream.Dispose()
            End If
            If Not readstream Is Nothing Then
                readstream.Close()
                readstream.Dispose()
            End If
        End Try
        Return strProcessedFile
    End Function

    ''' <summary>
    ''' Builds ProcessedFiles\ID(D-Mon-YYYY H'M'S).csv under the application data path and creates
    ''' the folder if needed. Apostrophes replace the colons that Windows file names cannot hold,
    ''' and the parts are not zero-padded. For example, 9:05:03 becomes 9'5'3. Returns Nothing if an
    ''' exception occurs.
    ''' </summary>
    Private Function PrepareProcessedFilePath(ByVal strApllicationDataPath As String, ByVal strSourceFilePath As String, ByVal strReportName As String, ByVal strReportID As String) As String
        Dim DirectoryExist As DirectoryInfo = Nothing
        Dim strDatePart1 As String
        Dim dtdate1 As Date = Nothing
        Dim strDateHoursMinutesSeconds As String = Nothing
        Dim strProcessedFilepath As String = Nothing
        Dim strdatehourminutesforfile As String = Nothing
        Dim strmodexists As String = Nothing
        Try
            If Not Directory.Exists(strApllicationDataPath & "\" & "ProcessedFiles") Then
                DirectoryExist = Directory.CreateDirectory(strApllicationDataPath & "\" & "ProcessedFiles")
            End If
            strDatePart1 = Now.Day & "-" & MonthName(Now.Month, True) & "-" & Now.Year
            strDateHoursMinutesSeconds = Now.Hour & "'" & Now.Minute & "'" & Now.Second
            strdatehourminutesforfile = strDatePart1 + " " + strDateHoursMinutesSeconds
            strProcessedFilepath = strApllicationDataPath + "\" + "ProcessedFiles" + "\" + strReportID + "(" & strdatehourminutesforfile & ")" + ".csv"
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "PrepareProcessedFilePath")
        Finally
            If Not DirectoryExist Is Nothing Then
                DirectoryExist = Nothing
            End If
        End Try
        Return strProcessedFilepath
    End Function

    ''' <summary>
    ''' Runs the comparison query in the reference file's folder, which also holds the target copy.
    ''' The result is written to a new Results CSV, but only if every configured primary key came
    ''' back as a column. OutPutFilePath is set before WriteToCsv, which may then replace it with a
    ''' numbered name. Returns False when either processed file is missing or the query is empty.
    ''' </summary>
    Public Function PrepareComparedFile() As Boolean
        Dim ds As New DataSet()
        Dim strQuery As String = Nothing
        Dim strConn As String = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Dim bresult As Boolean = False
        Dim strDirectoryPath As String
        Try
            If File.Exists(ProcessedReferenceFile) And File.Exists(ProcessedComparedFile) Then
                strQuery = BuildQueryForComparison()
                If strQuery.Length > 0 Then
                    strDirectoryPath = Path.GetDirectoryName(ProcessedReferenceFile)
                    strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDirectoryPath & "\;Extended Properties='text;HDR=Yes'"
                    da = New OleDbDataAdapter(strQuery, strConn)
                    If Not da Is Nothing Then
                        If Not ds Is Nothing Then
                            ds.Dispose()
                            ds = New DataSet
                        Else
                            ds = New DataSet
                        End If
                        da.Fill(ds, "ComparedData")
                        If Not ds Is Nothing Then
                            If HasPrimaryKeyFields(ds) = True Then
                                OutPutFilePath = PrepareOutPutFilePath()
                                bresult = WriteToCsv(OutPutFilePath, ds)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            bresult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "PrepareComparedFile")
        Finally
            If Not da Is Nothing Then
                da.Dispose()
            End If
            ds.Dispose()
        End Try
        Return bresult
    End Function

    ''' <summary>
    ''' Builds Results\(D-Mon-YYYY H'M'S).csv under AppDataPath, creating the folder if needed. Two
    ''' comparisons within the same second produce the same name, and WriteToCsv then switches to a
    ''' numbered file.
    ''' </summary>
    Private Function PrepareOutPutFilePath() As String
        Dim DirectoryExist As DirectoryInfo = Nothing
        Dim strfileName As String = Nothing
        Dim strDatePart1 As String = Nothing
        Dim strDateHoursMinutesSeconds As String = Nothing
        Dim strdatehourminutesforfile As String = Nothing
        Dim strOupputFile As String = Nothing
        Try
            If Not Directory.Exists(m_appdatapath & "\" & _OUTPUT_FILE_FOLDER_NAME) Then
                DirectoryExist = Directory.CreateDirectory(m_appdatapath & "\" & _OUTPUT_FILE_FOLDER_NAME)
            End If
            If m_processedreferencefile.Length > 0 Then
                strfileName = Path.GetFileNameWithoutExtension(m_processedreferencefile)
            End If
            strDatePart1 = Now.Day & "-" & MonthName(Now.Month, True) & "-" & Now.Year
            strDateHoursMinutesSeconds = Now.Hour & "'" & Now.Minute & "'" & Now.Second
            strdatehourminutesforfile = strDatePart1 + " " + strDateHoursMinutesSeconds
            strfileName = Replace(strfileName, " ", "")
            strOupputFile = m_appdatapath & "\" & _OUTPUT_FILE_FOLDER_NAME & "\" & "(" + strdatehourminutesforfile + ").csv"
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "PrepareOutPutFilePath")
        Finally
            If Not DirectoryExist Is Nothing Then
                DirectoryExist = Nothing
            End If
        End Try
        Return strOupputFile
    End Function

    ''' <summary>
    ''' Returns True only when each non-Nothing key names a column of the first table. It stops at
    ''' the first missing key. An empty key list returns False, because the loop never sets the
    ''' result.
    ''' </summary>
    Private Function HasPrimaryKeyFields(ByVal CompareData As DataSet) As Boolean
        Dim bresult As Boolean = False
        Dim primaryvalue As String
        Try
            If Not CompareData Is Nothing Then
                If CompareData.Tables.Count > 0 Then
                    If CompareData.Tables(0).Columns.Count > 0 Then
                        For countervariable As Integer = 0 To m_PrimaryKeys.Count - 1
                            primaryvalue = m_PrimaryKeys.Item(countervariable)
                            If Not primaryvalue Is Nothing Then
                                bresult = CompareData.Tables(0).Columns.Contains(primaryvalue)
                                If Not bresult Then Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            bresult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "HasPrimaryKeyFields")
        End Try
        Return bresult
    End Function

#End Region

#Region "Highlight"

    ''' <summary>
    ''' Blanks out DBNull cells from column 2 onward, then compares rows in pairs and marks every
    ''' cell that differs within a pair in red, bold and underlined. Rows are then shaded
    ''' alternately, starting with grey. It returns False for an empty grid. The code assumes each
    ''' modified record sits in two adjacent rows.
    ''' </summary>
    Public Function HighlightModifiedValues(ByVal dgReportData As DataGridView) As Boolean
        Dim count, countmodified As Integer
        Dim stringvalue As String
        Dim bresult As Boolean = False
        Dim blnPreviousRowGrey As Boolean
        Dim cntrowscount As Integer
        Dim intColumn As Integer
        Dim lngShadedRow As Long
        Dim lngRow As Long
        Try
            If dgReportData.Rows.Count > 0 Then
                For lngRow = 0 To dgReportData.Rows.Count - 1
                    For count = 2 To dgReportData.ColumnCount - 1
                        If IsDBNull(dgReportData.Rows(lngRow).Cells(count).Value) Then
                            dgReportData.Rows(lngRow).Cells(count).Value = ""
                        End If
                    Next
                Next

                ' The loop counter is also advanced inside the body, so it moves by two. With 5
                ' rows the bound is 3, giving pairs (0,1) and (2,3), and row 4 is left unpaired.
                For cntrowscount = 0 To dgReportData.Rows.Count - 2

                    For intColumn = 2 To dgReportData.ColumnCount - 1
                        ' The DBNull cells were replaced with "" above so that this comparison of
                        ' cell values has strings on both sides.
                        If dgReportData.Rows(cntrowscount).Cells(intColumn).Value <> dgReportData.Rows(cntrowscount + 1).Cells(intColumn).Value Then
                            dgReportData.Rows(cntrowscount).Cells(intColumn).Style.ForeColor = Color.Red
                            dgReportData.Rows(cntrowscount + 1).Cells(intColumn).Style.ForeColor = Color.Red
                            dgReportData.Rows(cntrowscount).Cells(intColumn).Style.Font = New Font(dgReportData.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                            dgReportData.Rows(cntrowscount + 1).Cells(intColumn).Style.Font = New Font(dgReportData.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                        End If
                    Next
                    cntrowscount += 1
                Next

                countmodified = 0
                For lngShadedRow = 0 To dgReportData.Rows.Count - 1
                    If blnPreviousRowGrey Then
                        dgReportData.Rows(lngShadedRow).DefaultCellStyle.BackColor = Color.White
                        blnPreviousRowGrey = False
                    Else
                        dgReportData.Rows(lngShadedRow).DefaultCellStyle.BackColor = Color.LightGray
                        blnPreviousRowGrey = True
                    End If
                Next
                dgReportData.Refresh()
                bresult = True
            End If
        Catch ex As Exception
            bresult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "HighlightModifiedValues")
        End Try
        Return bresult
    End Function

    ''' <summary>
    ''' Appends "**" to the header of each column whose name matches a key, ignoring case. Exit For
    ''' leaves only the key loop, so each column is marked at most once per call, but calling again
    ''' adds another "**".
    ''' </summary>
    Public Sub HighlightPrimaryKeys(ByVal dgReportData As DataGridView, ByVal UniqueKeyList As List(Of String))
        Try
            Try
                For intcolumncount As Integer = 0 To dgReportData.ColumnCount - 1
                    For intkeyindex As Integer = 0 To UniqueKeyList.Count - 1
                        If dgReportData.Columns(intcolumncount).Name.ToLower = UniqueKeyList(intkeyindex).ToLower Then
                            dgReportData.Columns(intcolumncount).HeaderText = dgReportData.Columns(intcolumncount).HeaderText + "**"
                            Exit For
                        End If
                    Next
                Next
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "BuildFilterQueryForResults")
            End Try
        Finally
        End Try
    End Sub

#End Region

#Region "Filter comparison data"

    ''' <summary>
    ''' Fills one bucket of ComparedDataset. Added, Deleted and Modified map to 0, 1 and 2, and any
    ''' other value keeps 0 and so fills the Added table. With no usable key query, an empty table
    ''' with the path, date and field columns is merged in, so the bucket keeps its schema.
    ''' Otherwise the key query's rows are narrowed by CollectFilterResult before being merged. When
    ''' the key query returns no rows, nothing is merged and the bucket may not exist.
    ''' </summary>
    Public Function FilterData(ByVal comparisonType As ComparisonType, Optional ByVal filepath As String = Nothing) As Boolean
        Dim lngComparisonType As Integer
        Dim strQuery As String
        Dim bResult As Boolean = False
        Dim datasetRes As DataSet = Nothing
        Try
            If comparisonType = ArchiveComparer.ComparisonType.Added Then
                lngComparisonType = 0
            ElseIf comparisonType = ArchiveComparer.ComparisonType.Deleted Then
                lngComparisonType = 1
            ElseIf comparisonType = ArchiveComparer.ComparisonType.Modified Then
                lngComparisonType = 2
            End If

            Dim strFileName As String = Path.GetFileName(OutPutFilePath)
            strQuery = BuildFilterQuery(strFileName, comparisonType)
            If strQuery Is Nothing OrElse strQuery.Length <= 0 Then
                Dim dtEmptyResult As New DataTable()
                Dim intFieldIndex As Integer = 0
                dtEmptyResult.Columns.Add(_FILE_PATH_COLUMN_ALIAS)
                dtEmptyResult.Columns.Add(_FOLDER_DATE_COLUMN_ALIAS)
                For intFieldIndex = 0 To m_AllFields.Count - 1
                    dtEmptyResult.Columns.Add(m_AllFields(intFieldIndex))
                Next
                If lngComparisonType = 0 Then
                    If Not ComparedDataset.Tables.Contains(ADDED) Then
                        ComparedDataset.Tables.Add(ADDED)
                    End If
                    ComparedDataset.Tables(ADDED).Merge(dtEmptyResult)
                ElseIf lngComparisonType = 1 Then
                    If Not ComparedDataset.Tables.Contains(DELETED) Then
                        ComparedDataset.Tables.Add(DELETED)
                    End If
                    ComparedDataset.Tables(DELETED).Merge(dtEmptyResult)
                ElseIf lngComparisonType = 2 Then
                    If Not ComparedDataset.Tables.Contains(MODIFIED) Then
                        ComparedDataset.Tables.Add(MODIFIED)
                    End If
                    ComparedDataset.Tables(MODIFIED).Merge(dtEmptyResult)
                End If
            Else
                datasetRes = New DataSet()
                If ExecuteFilterQueryForComparison(datasetRes, strQuery) Then
                    If Not datasetRes Is Nothing Then
                        If datasetRes.Tables.Count > 0 Then
                            If datasetRes.Tables(0).Rows.Count > 0 Then
                                If CollectFilterResult(datasetRes, comparisonType) Then
                                    CollectComparedData(datasetRes.Tables("FinalResult"), lngComparisonType)
                                    bResult = True
                                Else
                                    datasetRes.Tables(0).Rows.Clear()
                                    CollectComparedData(datasetRes.Tables(0), lngComparisonType)
                                    bResult = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            bResult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "FilterData")
        Finally
            Cursor.Current = Cursors.Arrow
            If Not datasetRes Is Nothing Then
                datasetRes.Tables.Clear()
                datasetRes = Nothing
            End If
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' For Added, keeps the rows whose path column is the target's folder; for Deleted, the
    ''' reference's folder. For any other type the filter is "", and Select("") returns every row.
    ''' Copies go into a new "FinalResult" table in the same data set, and the result is True only
    ''' if at least one row was copied. When both inputs sit in one folder, a row passes both the
    ''' Added and the Deleted filters.
    ''' </summary>
    Private Function CollectFilterResult(ByRef resDataSet As DataSet, ByVal filterType As ComparisonType) As Boolean
        Dim strComparedFolder As String = String.Empty
        Dim strRowFilter As String = String.Empty
        Dim rows As DataRow() = Nothing
        Dim bResult As Boolean = False
        Dim strReportFolder As String = String.Empty
        Dim dtCol As DataColumn
        Try
            Select Case filterType
                Case ComparisonType.Added
                    strComparedFolder = Path.GetDirectoryName(AbsoluteTargetFile)
                    strRowFilter = "[" & _FILE_PATH_COLUMN_ALIAS & "]" & "=" & "'" & Replace(strComparedFolder, "'", "''") & "'"
                Case ComparisonType.Deleted
                    strReportFolder = Path.GetDirectoryName(AbsoluteReferenceFile)
                    strRowFilter = "[" & _FILE_PATH_COLUMN_ALIAS & "]" & "=" & "'" & Replace(strReportFolder, "'", "''") & "'"
            End Select

            rows = resDataSet.Tables(0).Select(strRowFilter)
            If Not rows Is Nothing Then
                If rows.Length >= 0 Then
                    resDataSet.Tables.Add("FinalResult")
                    For Each dtCol In resDataSet.Tables(0).Columns
                        resDataSet.Tables("FinalResult").Columns.Add(dtCol.ToString)
                    Next
                    For Each item As DataRow In rows
                        resDataSet.Tables("FinalResult").Rows.Add(item.ItemArray)
                        bResult = True
                    Next
                End If
            End If
        Catch ex As Exception
            bResult = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "BuildFilterQueryForResults")
        Finally
            If Not rows Is Nothing Then
                rows = Nothing
            End If
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Removes a "NoName" column if present and drops the date column. The path column is cut to
    ''' its last folder name, so C:\Exports\Run2 becomes Run2. The table is then merged into its
    ''' bucket. Added and Deleted append to what the bucket already holds, while Modified is cleared
    ''' first. The input table is emptied afterwards, which is harmless because Merge copies its
    ''' rows.
    ''' </summary>
    Private Sub CollectComparedData(ByVal resultDataTable As DataTable, ByVal intComparisonType As Integer)
        Try
            Dim ifileType As Integer
            Dim varRow As DataRow
            Dim strPath As String

            If Not resultDataTable Is Nothing AndAlso resultDataTable.Columns.Contains("NoName") Then
                resultDataTable.Columns.Remove("NoName")
            End If

            If Not resultDataTable Is Nothing AndAlso resultDataTable.Columns.Contains(_FILE_PATH_COLUMN_ALIAS) AndAlso resultDataTable.Columns.Contains(_FOLDER_DATE_COLUMN_ALIAS) Then
                resultDataTable.Columns.Remove(_FOLDER_DATE_COLUMN_ALIAS)
                For Each varRow In resultDataTable.Rows
                    If Not varRow(_FILE_PATH_COLUMN_ALIAS) Is Nothing Then
                        If Not varRow(_FILE_PATH_COLUMN_ALIAS) = NO_DATA_AVAILABLE Then
                            strPath = Path.GetFileName(CType(varRow(_FILE_PATH_COLUMN_ALIAS), String))
                            varRow(_FILE_PATH_COLUMN_ALIAS) = strPath
                        End If
                    End If
                Next
            End If

            ifileType = intComparisonType
            Select Case ifileType
                Case 0
                    If Not ComparedDataset.Tables.Contains(ADDED) Then
                        ComparedDataset.Tables.Add(ADDED)
                    End If
                    ComparedDataset.Tables(ADDED).Merge(resultDataTable)
                Case 1
                    If Not ComparedDataset.Tables.Contains(DELETED) Then
                        ComparedDataset.Tables.Add(DELETED)
                    End If
                    ComparedDataset.Tables(DELETED).Merge(resultDataTable)
                Case 2
                    If Not ComparedDataset.Tables.Contains(MODIFIED) Then
                        ComparedDataset.Tables.Add(MODIFIED)
                    End If
                    ComparedDataset.Tables(MODIFIED).Rows.Clear()
                    ComparedDataset.Tables(MODIFIED).Merge(resultDataTable)
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "CollectComparedData")
        Finally
            resultDataTable.Clear()
            resultDataTable = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a self-join on the result CSV: REF holds all rows, and TGT holds the key combinations
    ''' grouped and filtered by count. Continuing the BuildQueryForComparison example with key K,
    ''' key 2 occurs twice, so both of its rows are Modified, while key 3 occurs once and is kept
    ''' for Added or Deleted. Added and Deleted produce the same query, and CollectFilterResult
    ''' later separates them by folder. Returns "" when there are no keys.
    ''' </summary>
    Friend Function BuildFilterQuery(ByVal outPutFileName As String, ByVal queryType As ComparisonType) As String
        Dim strQuery As String = String.Empty
        Dim strPrimaryKey As String = String.Empty
        Try
            If Not m_PrimaryKeys Is Nothing Then
                If m_PrimaryKeys.Count > 0 Then
                    strQuery = "SELECT REF.* FROM [" & outPutFileName.ToString & "] AS REF,(SELECT "
                    For Each strPrimaryKey In m_PrimaryKeys
                        If Not strPrimaryKey Is Nothing Then
                            strQuery = strQuery & "[" & strPrimaryKey.ToString & "],"
                        End If
                    Next
                    ' Mid drops the trailing comma here, and drops the trailing " AND" (four
                    ' characters) further down.
                    strQuery = Mid(strQuery, 1, Len(strQuery) - 1)
                    strQuery = strQuery & " FROM [" & outPutFileName.ToString & "] GROUP BY "
                    For Each strPrimaryKey In m_PrimaryKeys
                        If Not strPrimaryKey Is Nothing Then
                            strQuery = strQuery & "[" & strPrimaryKey.ToString & "],"
                        End If
                    Next
                    strQuery = Mid(strQuery, 1, Len(strQuery) - 1)
                    strQuery = strQuery & " HAVING"

                    If queryType = ComparisonType.Added Or queryType = ComparisonType.Deleted Then
                        For Each strPrimarykey In m_PrimaryKeys
                            If Not strPrimarykey Is Nothing Then
                                strQuery = strQuery & " count([" & strPrimarykey.ToString & "])=1 AND"
                            End If
                        Next
                    ElseIf queryType = ComparisonType.Modified Then
                        For Each strPrimarykey In m_PrimaryKeys
                            If Not strPrimarykey Is Nothing Then
                                strQuery = strQuery & " count([" & strPrimarykey.ToString & "])>1 AND"
                            End If
                        Next
                    End If

                    strQuery = Mid(strQuery, 1, Len(strQuery) - 4)
                    strQuery = strQuery & ") AS TGT WHERE"

                    For Each strPrimarykey In m_PrimaryKeys
                        If Not strPrimarykey Is Nothing Then
                            strQuery = strQuery & " REF.[" & strPrimarykey.ToString & "]=TGT.[" & strPrimarykey.ToString & "]" & " AND"
                        End If
                    Next
                    strQuery = Mid(strQuery, 1, Len(strQuery) - 4)
                End If
            Else
                strQuery = ""
            End If

        Catch ex As Exception
            strQuery = ""
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "BuildFilterQueryForResults")
        End Try
        Return strQuery
    End Function

    ''' <summary>
    ''' Runs the filter query against the result CSV's folder. It returns True only when the result
    ''' has more than m_AllFields.Count + 2 columns, then removes the surplus from the end. For
    ''' example, with 3 fields a 6-column result becomes the 5 columns path, date and fields. A
    ''' result with exactly 5 columns returns False, and FilterData merges nothing.
    ''' </summary>
    Private Function ExecuteFilterQueryForComparison(ByRef resDataset As DataSet, ByVal strQueryText As String) As Boolean
        Dim bReturnVal As Boolean = False
        Dim strConn As String
        Dim strDirPath As String
        Dim DAdapter As New OleDbDataAdapter
        Dim numColumns As Long
        Dim dtTable As DataTable
        Try
            If OutPutFilePath.Length > 0 Then
                strDirPath = Path.GetDirectoryName(OutPutFilePath)
                strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDirPath & "\;Extended Properties='text;HDR=Yes'"
                If strDirPath.Length > 0 And strConn.Length > 0 Then
                    DAdapter = New OleDbDataAdapter(strQueryText, strConn)
                    If Not DAdapter Is Nothing Then
                        If Not resDataset Is Nothing Then
                            resDataset.Dispose()
                            resDataset = New DataSet
                        Else
                            resDataset = New DataSet
                        End If
                        DAdapter.Fill(resDataset)
                        If Not resDataset Is Nothing Then
                            If resDataset.Tables.Count > 0 Then
                                If resDataset.Tables(0).Columns.Count > m_AllFields.Count + 2 Then
                                    bReturnVal = True
                                    numColumns = resDataset.Tables(0).Columns.Count - (m_AllFields.Count + 2)
                                    Dim intColCount As Integer = resDataset.Tables(0).Columns.Count
                                    ' intColCount stays at the original width, so colindex 1
                                    ' removes the last column, colindex 2 the new last one, and so
                                    ' on.
                                    For colindex As Integer = 1 To CInt(numColumns)
                                        resDataset.Tables(0).Columns.RemoveAt(intColCount - colindex)
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            bReturnVal = False
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "ExecuteFilterQueryForResults")
        Finally
            If Not DAdapter Is Nothing Then
                DAdapter.Dispose()
            End If
        End Try
        Return bReturnVal
    End Function

    ''' <summary>
    ''' Reads applicationsettings.xml from AppDataPath into a DataSet and finds the rows of the
    ''' product's table whose Report column equals the report name. Every value from the third
    ''' column onward is added as a key, and values from several matching rows are concatenated. A
    ''' missing file, table or row gives an empty list.
    ''' </summary>
    Public Function GetPrimarykeys(ByVal reportName As String, ByVal Productname As String) As List(Of String)
        Dim ListPrimarykeys As New List(Of String)
        Dim dssetting As New DataSet
        Dim strpath As String = String.Empty
        Try
            Dim lstrow As DataRow()
            Dim rowitem As DataRow
            strpath = Path.Combine(AppDataPath, "applicationsettings.xml")
            If File.Exists(strpath) Then
                dssetting.ReadXml(strpath)
                lstrow = dssetting.Tables(Productname).Select("[Report]=" & "'" & Replace(reportName, "'", "''") & "'")
                If (lstrow.Length > 0) Then
                    For Each rowitem In lstrow
                        For i As Integer = 2 To rowitem.ItemArray.Length - 1
                            ListPrimarykeys.Add(rowitem(i).ToString())
                        Next
                    Next
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "GetPrimarykeysFromSettingsFile")
        Finally
            dssetting = Nothing
        End Try
        Return ListPrimarykeys
    End Function

#End Region

    Public Function CompareGivenInputs(ByVal strReportName As String, _
                                       ByVal strReferencefile As String, _
                                       ByVal strTargetFile As String, _
                                       ByVal lstPrimaryKeys As List(Of String), _
                                       ByVal strAppDataPath As String, _
                                       ByRef dsResults As DataSet, _
                                       Optional ByVal strComparedResource As String = RESOURCE) As Boolean

        Dim bResult As Boolean
        Try
            ComparedDataset.Clear()
            ' This clears the copy kept from the previous call. The caller's list is copied, so
            ' the same list can be passed again.
            PrimaryKeys.Clear()

            ' A Nothing list is allowed through. BuildFilterQuery then returns "", and FilterData
            ' adds empty buckets.
            PrimaryKeys = If(lstPrimaryKeys Is Nothing, Nothing, New List(Of String)(lstPrimaryKeys))
            AppDataPath = strAppDataPath
            AbsoluteReferenceFile = strReferencefile
            AbsoluteTargetFile = strTargetFile
            ComparedResource = strComparedResource

            ' Both inputs are stripped into separate timestamped copies, named with REF and TGT,
            ' before the comparison query reads them.
            ProcessedReferenceFile = PrepareProcessedFile(AppDataPath, _
                                                          AbsoluteReferenceFile, _
                                                          strReportName, REF_ID, 0)

            ProcessedComparedFile = PrepareProcessedFile(AppDataPath, _
                                                         AbsoluteTargetFile, _
                                                         strReportName, COMP_ID, 0)

            If PrepareComparedFile() Then
                ' The null-key substitution runs only when the result has real rows. The method's
                ' return value comes from this step alone, so a comparison with no differences
                ' returns False even though dsResults is still filled.
                If HasCompareData(OutPutFilePath) Then
                    AddResultFiles(OutPutFilePath)
                    bResult = ProcessComparedFileForNullValueSubstitution()
                End If
                AddResultFiles(OutPutFilePath)
                DeleteProcessedFiles()
            End If

            ' Modified runs first, and its bucket is cleared before the merge. All three filters
            ' must finish reading the result CSV before DeleteResultFiles removes it.
            FilterData(ComparisonType.Modified, OutPutFilePath)
            FilterData(ComparisonType.Added, OutPutFilePath)
            FilterData(ComparisonType.Deleted, OutPutFilePath)

            DeleteResultFiles(FilesToDeleteList)
            dsResults = ComparedDataset
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, S_MODULE_NAME, "CompareGivenInputs")
        End Try
        Return bResult
    End Function

End Module
End Namespace
