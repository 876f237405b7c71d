' Reads and writes per-report host-input settings and clears related host tables in either an
' Access (MDB) file or a SQL Server database, chosen by ADConnectionManager.BackEndDatabase. Each
' data method first resolves a database name and, for SQL, a table-name prefix, then opens a
' connection, acts, and closes through backend-specific helpers. Saving clears the report's row
' first and then inserts one only for the scan-profile option, so reading afterwards yields 0 for
' every other option. The remaining helpers manage small XML selection files in the application
' directory and fill a ListView from an exported archive list.
Imports System.IO
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Looks up the include-subfolders flag and folder level for one shared folder within one
    ''' report, returned through the ByRef arguments; the function value itself is always an empty
    ''' string. Both outputs are reset to False and 0 first, so a missing row or any error leaves
    ''' those defaults.
    ''' </summary>
    Public Function GetFolderOptionsForSharedFolder_org(ByRef varSharedFolder As Object, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnIncludeSubFolderOption As Boolean, ByRef iSubFolderLevelOption As Short) As Object
        ' Any error jumps straight to cleanup without being logged, leaving whatever outputs were
        ' already set.
        On Error GoTo ExitPoint
        Dim cnnConnectionObject As Object = Nothing
        Dim rstTemp As Object = Nothing
        blnIncludeSubFolderOption = False
        iSubFolderLevelOption = 0

        cnnConnectionObject = CreateObject("ADODB.Connection")
        ' Opens the given path directly through the Jet 4.0 OLE DB provider, independent of the
        ' configured backend.
        cnnConnectionObject.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFullPath)

        ' An ADO State of 0 means closed, so a non-zero value is treated as open.
        If cnnConnectionObject.State Then
            rstTemp = CreateObject("ADODB.Recordset")
            rstTemp.Open("SELECT * FROM [tblSharedFoldersList] WHERE [Folder Path] = " & Quotes(varSharedFolder) & " AND [ReportID] = " & Quotes(strReportID), cnnConnectionObject, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)

            If rstTemp.State Then
                ' Only the first matching row is read; more rows with the same folder and report
                ' ID are ignored.
                If Not rstTemp.EOF Then
                    blnIncludeSubFolderOption = rstTemp("Include subFolders").Value
                    iSubFolderLevelOption = rstTemp("Folder Level").Value
                End If
                rstTemp.Close()
            End If
            cnnConnectionObject.Close()
        End If

' Reached on success and on error, so each object is closed only if it still reports an open
' state.
ExitPoint:

        If Not rstTemp Is Nothing Then
            If rstTemp.State Then rstTemp.Close()
        End If
        If Not cnnConnectionObject Is Nothing Then
            If cnnConnectionObject.State Then cnnConnectionObject.Close()
        End If
        cnnConnectionObject = Nothing
        rstTemp = Nothing
        GetFolderOptionsForSharedFolder_org = ""
    End Function

    ''' <summary>
    ''' Returns the stored host-input option for a report and passes back the profile name and type
    ''' through ByRef arguments. With no matching row, or on any error, it returns 0 with a Nothing
    ''' profile name and spTypeUnknown.
    ''' </summary>
    Public Function GetPermissionReportHostInputOption(ByVal strReportName As String, ByRef strProfileName As String, ByRef ProfileType As NTFSManagerCommon.ScanProfileTypeEnum) As Short
        On Error GoTo ErrHandler
        Dim RetVal As Boolean
        Dim HostInputOption As Short
        Dim cnnConnectionObject As Object = Nothing
        Dim rstTemp As Object = Nothing
        Dim strDBFullName As String
        Dim strFilter As String
        Dim strTableFullName As String
        RetVal = False
        Dim RetVal1 As Boolean = False
        strProfileName = Nothing
        ProfileType = NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown

        ' Stays empty for MDB, so the table there is plain [tblReportHostInputSettings]. For SQL
        ' the resource prefix goes inside the brackets, e.g. a prefix P_ gives
        ' [P_tblReportHostInputSettings].
        Dim strTableName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            ' IsSearchReport is shared state read here and not a parameter, so callers must set it
            ' before calling.
            If IsSearchReport = False Then
                strDBFullName = GObj_DataHandler.DbName("Reports")
            Else
                strDBFullName = GObj_DataHandler.DbName("Power Search")
            End If
        Else
            If IsSearchReport = False Then
                strDBFullName = GObj_DataHandler.SingleSQLDbName("Reports")
                strTableName = GObj_DataHandler.GetTableResName("Reports")
            Else
                strDBFullName = GObj_DataHandler.SingleSQLDbName("Power Search")
                strTableName = GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If

        ' Both report kinds use the same table but key on different columns: Report Name for
        ' reports, TaskName for search reports.
        If IsSearchReport = False Then
            strTableFullName = "[" & strTableName & "tblReportHostInputSettings]"
            strFilter = " WHERE [Report Name] = " & Quotes(strReportName)

        Else
            strTableFullName = "[" & strTableName & "tblReportHostInputSettings]"
            strFilter = " WHERE [TaskName] = " & Quotes(strReportName)
        End If

        ' MDB needs an ADODB.Connection created here before opening; the SQL helper receives a
        ' Nothing reference, passed ByRef, to fill in.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            cnnConnectionObject = CreateObject("ADODB.Connection")
            RetVal = OpenConnection(cnnConnectionObject, strDBFullName)
        Else
            RetVal = OpenDBConnectionEx(cnnConnectionObject, strDBFullName)
        End If

        ' Set before the query so every failure path returns 0.
        HostInputOption = 0

        If RetVal Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rstTemp = CreateObject("ADODB.Recordset")
                RetVal1 = OpenRecordSet(rstTemp, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableFullName & strFilter, cnnConnectionObject, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            Else
                RetVal1 = OpenRecordsetEx(cnnConnectionObject, rstTemp, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableFullName & strFilter)
            End If


            If RetVal1 Then
                ' With more than one matching row only the first is used.
                If Not rstTemp.EOF Then
                    HostInputOption = rstTemp("Host Input Option").Value
                    strProfileName = rstTemp("Profile Name").Value
                    ProfileType = rstTemp("Profile Type").Value
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rstTemp, True)
                Else
                    CloseRecordsetEx(rstTemp)
                End If


            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(cnnConnectionObject)
            Else
                CloseDBConnectionEx(cnnConnectionObject)
            End If
        End If
' Runs after normal completion and after Resume from the handler, so cleanup here also covers
' objects left open by an error.
ExitPoint:
        GetPermissionReportHostInputOption = HostInputOption

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rstTemp, True)
        Else
            CloseRecordsetEx(rstTemp)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(cnnConnectionObject)
        Else
            CloseDBConnectionEx(cnnConnectionObject)
        End If
        Exit Function

ErrHandler:
        ' Logs under the mGlob label and resumes at ExitPoint, so the caller gets HostInputOption
        ' as it stood when the error occurred.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetPermissionReportHostInputOption")
        Resume ExitPoint
    End Function

    ''' <summary>
    ''' Replaces the stored host-input row for a report: it deletes matching rows, then adds one new
    ''' row. Which table prefix and key column apply depends on the shared IsSearchReport value, not
    ''' on any argument.
    ''' </summary>
    Public Sub SetPermissionReportHostInputOption(ByVal strReportName As String, ByVal HostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As NTFSManagerCommon.ScanProfileTypeEnum, ByVal strSearchReportName As String)
        On Error GoTo ErrHandler
        Dim RetVal As Boolean
        Dim cnnConnectionObject As Object = Nothing
        Dim rstTemp As Object = Nothing
        Dim strDBFullName As String
        Dim strSQL As String
        Dim strTableFullName As String
        RetVal = False
        Dim RetVal1 As Boolean = False
        Dim strTableName As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If IsSearchReport = False Then
                strDBFullName = GObj_DataHandler.DbName("Reports")
            Else
                strDBFullName = GObj_DataHandler.DbName("Power Search")
            End If
        Else
            If IsSearchReport = False Then
                strDBFullName = GObj_DataHandler.SingleSQLDbName("Reports")
                strTableName = GObj_DataHandler.GetTableResName("Reports")
            Else
                strDBFullName = GObj_DataHandler.SingleSQLDbName("Power Search")
                strTableName = GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If


        ' A regular report is deleted by strReportName; a search report is deleted by
        ' strSearchReportName through TaskName.
        If IsSearchReport = False Then
            strTableFullName = "[" & strTableName & "tblReportHostInputSettings]"
            strSQL = "Delete from " & strTableFullName & " WHERE [Report Name] = " & Quotes(strReportName)
        Else
            strTableFullName = "[" & strTableName & "tblReportHostInputSettings]"
            strSQL = "Delete from " & strTableFullName & " WHERE [TaskName] = " & Quotes(strSearchReportName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            cnnConnectionObject = CreateObject("ADODB.Connection")
            RetVal = OpenConnection(cnnConnectionObject, strDBFullName)
        Else
            RetVal = OpenDBConnectionEx(cnnConnectionObject, strDBFullName)
        End If

        If RetVal Then

            ' The delete runs before the insert, which keeps at most one row per key unless a
            ' failure occurs between the two steps.
            cnnConnectionObject.Execute(strSQL, , mGlob.adExecuteNoRecords)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                rstTemp = CreateObject("ADODB.Recordset")
                ' WHERE 1=2 matches no rows. It yields an empty, updatable recordset with the
                ' table's columns, used only so AddNew can build the new row.
                RetVal1 = OpenRecordSet(rstTemp, "SELECT * FROM " & strTableFullName & " WHERE 1=2", cnnConnectionObject, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
            Else
                RetVal1 = OpenRecordsetEx(cnnConnectionObject, rstTemp, "SELECT * FROM " & strTableFullName & " WHERE 1=2")
            End If

            If RetVal1 Then

                rstTemp.AddNew()

                ' Search reports also store TaskName. Report Name is written for both kinds, so
                ' the search-report row carries both identifiers.
                If IsSearchReport = True Then

                    rstTemp("TaskName") = strSearchReportName
                End If

                rstTemp("Report Name") = strReportName
                rstTemp("Host Input Option") = HostInputOption
                rstTemp("Profile Name") = strProfileName
                rstTemp("Profile Type") = ProfileType
                ' Update commits the new row. If it fails, the handler logs the error and the
                ' earlier delete stays in effect, leaving no row.
                rstTemp.Update()
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rstTemp, True)
                Else
                    CloseRecordsetEx(rstTemp)
                End If

            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(cnnConnectionObject)
            Else
                CloseDBConnectionEx(cnnConnectionObject)
            End If
        End If
ExitPoint:

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rstTemp, True)
        Else
            CloseRecordsetEx(rstTemp)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(cnnConnectionObject)
        Else
            CloseDBConnectionEx(cnnConnectionObject)
        End If
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "SetPermissionReportHostInputOption")
        Resume ExitPoint
    End Sub

    ''' <summary>
    ''' Clears any stored host-input row for the report and writes a new one only when the option is
    ''' HostInputOptionFromScanProfile. Other options therefore leave no row, and
    ''' GetPermissionReportHostInputOption then returns 0.
    ''' </summary>
    Public Sub SavePermissionReportHostInputOption(ByRef strReportName As String, ByRef ReportHostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As NTFSManagerCommon.ScanProfileTypeEnum, ByVal Stepno As Integer, Optional ByVal IsSearchReport As Boolean = False, Optional ByVal strSearchReportName As String = Nothing)
        Dim strSQL As String
        Dim strDBFullName As String
        Dim strTableFullName As String
        Dim strTableName As String = String.Empty

        ' The optional IsSearchReport parameter shadows the shared value here.
        ' SetPermissionReportHostInputOption still reads the shared value, so the two should
        ' agree.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If IsSearchReport = False Then

                strDBFullName = GObj_DataHandler.DbName("Reports")
            Else
                strDBFullName = GObj_DataHandler.DbName("Power Search")
            End If
        Else
            If IsSearchReport = False Then
                strDBFullName = GObj_DataHandler.SingleSQLDbName("Reports")
                strTableName = GObj_DataHandler.GetTableResName("Reports")

            Else
                strDBFullName = GObj_DataHandler.SingleSQLDbName("Power Search")
                strTableName = GObj_DataHandler.GetTableResName("Power Search")

            End If
        End If
        strTableFullName = "[" & strTableName & "tblReportHostInputSettings]"
        ' Builds only the condition text, without WHERE, for Zap or ZapSQLTable to apply to the
        ' table.
        If IsSearchReport = False Then

            strSQL = "[Report Name] = " & Quotes(strReportName)
        Else

            strSQL = "[TaskName] = " & Quotes(strSearchReportName)
        End If

        strSQL = strSQL

        ' No error handler here, so exceptions from Zap, ZapSQLTable or the insert propagate to
        ' the caller.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Zap(strTableFullName, strDBFullName, strSQL)
        Else

            ZapSQLTable(strTableFullName, strDBFullName, strSQL)
        End If

        If ReportHostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
            ' The same scan-profile option is passed on, and the insert repeats the delete before
            ' adding the row.
            SetPermissionReportHostInputOption(strReportName, ReportHostInputOption, strProfileName, ScanProfileType, strSearchReportName)
        End If


    End Sub

    ''' <summary>
    ''' Deletes host-input rows whose Report Name matches. Here the search-report case is chosen by
    ''' comparing the name with REPORT_ID, not by IsSearchReport.
    ''' </summary>
    Public Sub ResetPermissionreportScanprofileSettings(ByVal strReportName As String)
        Dim strDBFullName As String = String.Empty
        Dim strTableFullName As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strTableName As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If strReportName = REPORT_ID Then
                    strDBFullName = GObj_DataHandler.DbName("Power Search")
                Else
                    strDBFullName = GObj_DataHandler.DbName("Reports")
                End If

            Else
                If strReportName = REPORT_ID Then
                    strDBFullName = GObj_DataHandler.SingleSQLDbName("Power Search")
                    strTableName = GObj_DataHandler.GetTableResName("Power Search")
                Else
                    strDBFullName = GObj_DataHandler.SingleSQLDbName("Reports")
                    strTableName = GObj_DataHandler.GetTableResName("Reports")
                End If

            End If
            strTableFullName = "[" & strTableName & "tblReportHostInputSettings]"
            ' Always keys on Report Name, even for REPORT_ID.
            strSQL = "[Report Name] = " & Quotes(strReportName)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap(strTableFullName, strDBFullName, strSQL)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If strReportName = REPORT_ID Then
                    ' For SQL the database passed is a fixed prefix plus the machine name, not
                    ' strDBFullName, and both branches pass the same name.
                    ZapSQLTable(strTableFullName, "NTFSSecurityManager-" & My.Computer.Name, strSQL)
                Else
                    ZapSQLTable(strTableFullName, "NTFSSecurityManager-" & My.Computer.Name, strSQL)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "ResetPermissionreportScanprofileSettings")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as ResetPermissionreportScanprofileSettings, but clears the host list table
    ''' [prefix tblHostsListForObjectEnum] for the report name.
    ''' </summary>
    Public Sub ResetPermissionreportServerSettings(ByVal strreportname As String)

        Dim strDBFullName As String = String.Empty
        Dim strTableFullName As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strTableName As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If strreportname = REPORT_ID Then
                    strDBFullName = GObj_DataHandler.DbName("Power Search")
                Else
                    strDBFullName = GObj_DataHandler.DbName("Reports")
                End If

            Else
                If strreportname = REPORT_ID Then
                    strDBFullName = GObj_DataHandler.SingleSQLDbName("Power Search")
                    strTableName = GObj_DataHandler.GetTableResName("Power Search")
                Else
                    strDBFullName = GObj_DataHandler.SingleSQLDbName("Reports")
                    strTableName = GObj_DataHandler.GetTableResName("Reports")
                End If

            End If

            ' For MDB the prefix is empty, so the name is just [tblHostsListForObjectEnum].
            strTableFullName = "[" & strTableName & "tblHostsListForObjectEnum]"
            strSQL = "[Report Name] = " & Quotes(strreportname)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap(strTableFullName, strDBFullName, strSQL)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' Both branches zap the same per-machine SQL database name; only the table prefix
                ' differs between the two report kinds.
                If strreportname = REPORT_ID Then
                    ZapSQLTable(strTableFullName, "NTFSSecurityManager-" & My.Computer.Name, strSQL)
                Else
                    ZapSQLTable(strTableFullName, "NTFSSecurityManager-" & My.Computer.Name, strSQL)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "ResetPermissionreportServerSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Plain backing field for SelectedCategory, with no validation or change notification.
    ''' </summary>
    Private _selectedCategory As String
    Public Property SelectedCategory() As String
        Get
            SelectedCategory = _selectedCategory
        End Get
        Set(ByVal Value As String)
            _selectedCategory = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes both selection XML files from the application directory if present. Any error is
    ''' swallowed, so a locked file simply stays.
    ''' </summary>
    Public Sub CleanupSettingsFile()
        Try
            If File.Exists(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml")) Then
                File.Delete(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            End If
            If File.Exists(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml")) Then
                File.Delete(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Fills the ListView with one entry per distinct export date and time for the named archive,
    ''' read from a fixed export-settings XML file. Any error, including a missing file, silently
    ''' stops filling and leaves whatever was added so far.
    ''' </summary>
    Public Sub LoadArchiveTimeDetails(ByVal archivename As String, ByVal Displayarea As ListView)
        Dim filterstr As String
        Dim DS As New DataSet("Test")
        filterstr = String.Empty

        Try
            Displayarea.Items.Clear()
            ' Single quotes are doubled so a name such as O'Hara stays a valid DataTable.Select
            ' string literal.
            filterstr = "[ArchiveName]=" & "'" & Replace(archivename, "'", "''") & "'"
            DS.ReadXml("C:\Documents and Settings\All Users\Application Data\ARKWE 7.x\ARKWEEXPORTSETTINGS.XML")

            ' Only the first table in the file is used, and column index 3 is expected to hold the
            ' exported file path.
            Dim FilteredRows As DataRow() = DS.Tables(0).Select(filterstr)
            For Each oRow In FilteredRows
                Dim Datestr As String = String.Empty
                Dim Timestr As String = String.Empty
                ' Only the file-name part of the path is split into date text and time text.
                GetExportDateandTime(System.IO.Path.GetFileName(oRow(3).ToString), Datestr, Timestr)
                Dim itemstr As String = String.Empty
                ' If the date text is empty or unparseable, CDate throws, and the outer Catch ends
                ' the whole loop, not just this row.
                itemstr = FormatDateTime(CDate(Datestr), DateFormat.LongDate)
                itemstr &= Space(1) & Timestr

                ' The display text serves as both item text and key, so two exports with the same
                ' date and time show once. The full path is kept in Tag.
                Dim listitem As ListViewItem = New ListViewItem(itemstr, itemstr)
                listitem.Tag = oRow(3).ToString
                If Not (Displayarea.Items.ContainsKey(itemstr)) Then
                    listitem.Name = itemstr
                    Displayarea.Items.Add(listitem)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Splits a name at fixed positions: characters 0–9 become the date text, and everything from
    ''' index 11 becomes the time, skipping index 10 as a separator. For a 10-character name,
    ''' Substring(11) throws and is swallowed after outputstring is set. Empty or shorter input
    ''' leaves both outputs unchanged.
    ''' </summary>
    Public Sub GetExportDateandTime(ByVal inputstring As String, ByRef outputstring As String, ByRef times As String)
        Try
            If inputstring <> "" Then
                outputstring = inputstring.Substring(0, 10)
                times = inputstring.Substring(11)

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True if any row in the Selecteddetails table has a mainitem equal to the argument. A
    ''' missing file, an absent table or any other error yields False.
    ''' </summary>
    Public Function IsAlreadySelected(ByVal mainitem As String) As Boolean
        Dim DS As New DataSet("ReferenceSelection")
        Dim fitlerstr As String = String.Empty
        Dim returnstatus As Boolean = False
        Try
            DS.ReadXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))

            fitlerstr = "[mainitem]=" & "'" & Replace(mainitem, "'", "''") & "'"
            ' A file written from an empty DataSet has no tables, so the result is False. If other
            ' tables exist but Selecteddetails does not, the lookup returns Nothing and the
            ' exception path also gives False.
            If DS.Tables.Count > 0 Then
                Dim FilteredRows As DataRow() = DS.Tables("Selecteddetails").Select(fitlerstr)
                ' The loop only detects whether at least one row matched.
                For Each oRow In FilteredRows
                    returnstatus = True
                Next
                If returnstatus = False Then
                    returnstatus = False
                End If
            End If
        Catch ex As Exception

        End Try
        Return returnstatus
    End Function

    ''' <summary>
    ''' Same check as IsAlreadySelected but against SelectedReportdetails. It tests for the table
    ''' first, so a file lacking that table returns False without raising.
    ''' </summary>
    Public Function IsAlreadySelectedReport(ByVal mainitem As String) As Boolean
        Dim DS As New DataSet("ReferenceSelection")
        Dim fitlerstr As String = String.Empty
        Dim returnstatus As Boolean = False
        Try
            DS.ReadXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))

            fitlerstr = "[mainitem]=" & "'" & Replace(mainitem, "'", "''") & "'"
            If DS.Tables.Count > 0 Then
                If DS.Tables.Contains("SelectedReportdetails") Then
                    Dim FilteredRows As DataRow() = DS.Tables("SelectedReportdetails").Select(fitlerstr)
                    For Each oRow In FilteredRows
                        returnstatus = True
                    Next
                    If returnstatus = False Then
                        returnstatus = False
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return returnstatus
    End Function

    ''' <summary>
    ''' Creates the reference selection file only when it is absent, so existing selections are
    ''' never overwritten. The DataSet has no tables, so the file holds just the empty
    ''' ReferenceSelection root.
    ''' </summary>
    Public Sub CheckCreateTempFileForReference()
        Dim DS As New DataSet("ReferenceSelection")

        Try
            If Not (File.Exists(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))) Then
                DS.WriteXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            End If

        Catch ex As Exception

        End Try
    End Sub


End Module

End Namespace
