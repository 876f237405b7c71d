' Keeps database and schedule settings in small XML files by reading them into a DataSet, changing
' rows and writing the whole file back. It also copies a scan profile's computer list into a SQL
' table, opens the report viewer or export dialog for a result table, and loads saved search names
' from the Power Search database. Each CheckandCreate or CheckandUpdate wrapper first writes an
' empty DataSet when the file is missing, then hands the path to the matching XML routine. Errors
' are passed to WriteToLog and not rethrown, so callers see only a False result, an unchanged file
' or a partial dictionary.
Imports NTFSManagerCommon
Imports System.IO
Imports Pelvera.NTFSManager.Common
Imports Microsoft.Win32
Imports Pelvera.NTFSManager.Reports
Imports Pelvera.Windows.Management
Imports Pelvera.Win32API
Imports System.Drawing.Printing
Imports system.Reflection
Imports System.Data
Imports System.Xml
Imports NTFSManagerCommon.mGlob
Imports Pelvera.NTFSManager.DynamicAccessControl
Namespace ReportScheduling
Partial Module DomainTreeHelpers

#Region "XML File setting Functions"
    ''' <summary>
    ''' DataSet name for the database settings file; WriteXml uses it as the root element name.
    ''' </summary>
    Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
    ''' <summary>
    ''' DataSet name for the schedule task settings file.
    ''' </summary>
    Public Const SCHEDULE_PROFILE As String = "Schedules"
    ''' <summary>
    ''' Placeholder task name that LoadSavedSearchReports leaves out of its result, compared without
    ''' regard to case.
    ''' </summary>
    Public Const UNSAVED_SEARCH As String = "<New search(unsaved)>"


#Region "Profile"
    Function SaveComputerListForScanProfileSQL(ByVal strDatabaseName As String, ByVal strProfileName As String, ByVal strDomainName As String _
                                                   , ByVal StrResName As String) As Boolean
        ' Any runtime error jumps to L1, which logs it and resumes at L0. Cleanup then runs, and
        ' Result is returned, which is still False unless the insert loop finished.
        On Error GoTo L1
        Dim i As Integer
        Dim data As Object = Nothing
        Dim Rs As Object = Nothing
        Dim Result As Boolean
        Dim nProfileType As NTFSManagerCommon.ScanProfileTypeEnum
        Dim CN As Object = Nothing
        Rs = Nothing
        SaveComputerListForScanProfileSQL = False
        Result = False
        ' A name that ISEmpty reports as empty after trimming returns False without opening a
        ' connection.
        If ISEmpty(Trim$(strProfileName)) Then GoTo L0
        ' Runs with a filter on the quoted profile name against the resource-prefixed table,
        ' before the profile type and computer list are looked up.
        ZapSQLTable("[" & StrResName & "tblProfileComputerList]", strDatabaseName, "[Profile Name] = " & Quotes(strProfileName))
        If Not GetScanProfileType(strProfileName, nProfileType) Then GoTo L0
        If Not GetComputerListForScanProfile(strProfileName, strDomainName, data, Nothing) Then GoTo L0
        If IsNothing(data) Then GoTo L0
        If Not OpenDBConnectionEx(CN, strDatabaseName) Then GoTo L0
        ' WHERE 1=2 matches no rows, so the recordset carries only the table's columns and is used
        ' just to append new rows.
        If Not OpenRecordsetEx(CN, Rs, "SELECT * FROM [" & StrResName & "tblProfileComputerList] WHERE 1=2") Then GoTo L0

        ' Adds one row per element of data, from index 0 to UBound. Every row gets the same
        ' profile name, type and domain, and only Host Name varies.
        For i = 0 To UBound(data)
            Rs.AddNew()
            Rs("Profile Name") = strProfileName
            Rs("Profile Type") = nProfileType
            Rs("Domain Name") = strDomainName
            Rs("Host Name") = data(i)
            Rs.Update()
        Next i
        Result = True
        CloseRecordsetEx(Rs)
        CloseDBConnectionEx(CN)
' Common exit for success, early failure and errors. Objects that are still set are closed here.
L0:
        If Not Rs Is Nothing Then CloseRecordsetEx(Rs)
        If Not CN Is Nothing Then CloseDBConnectionEx(CN)
        SaveComputerListForScanProfileSQL = Result
        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveComputerListForScanProfileSQL")
        ' Resume clears the error and continues at L0, so the function returns False after
        ' cleanup.
        Resume L0

    End Function
#End Region

#Region "DataBase Profiles"

    ''' <summary>
    ''' Makes sure the settings file exists, then upgrades it through UpdateDatabaseXMLFile. Because
    ''' UpdateDatabaseXMLFile never adds columns that are already stored, these arguments only fill
    ''' settings the file does not yet hold.
    ''' </summary>
    Public Sub CheckandUpdateDatabaseSettings(ByVal SettingsFileName As String, ByVal Database As String, _
                                     Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = "", _
                                     Optional ByVal SQLServerUserName As String = "", Optional ByVal EnumSettings As Int32 = 0, Optional ByVal LastlogonDateFilter As Int32 = 30, Optional ByVal IncludeLastlogonFilterDate As Boolean = True)

        Dim settings As New DataSet(DATABASE_PROFILE)
        Try
            If IO.File.Exists(SettingsFileName) = False Then
                settings.WriteXml(SettingsFileName)
            End If
            UpdateDatabaseXMLFile(SettingsFileName, Database, IsWindows, SQLServerName, SQLServerUserName, EnumSettings, LastlogonDateFilter, IncludeLastlogonFilterDate)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CheckandUpdateDatabaseSettings")
        Finally
            settings = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Upgrades an existing settings file in place. Each expected column that is missing from the
    ''' first table is added, and the passed value is written into row 0. Columns already present
    ''' keep their stored values. Example: a file holding only DATABASE and Iswindows, called with
    ''' EnumSettings=2, gains SQLServerName, SQLServerUserName, EnumMode=2, LastlogonFilterDate=30
    ''' and IncludeLastlogonFilterDate=True, and its DATABASE stays as stored. A file with no table
    ''' or no row raises here, and the error is only logged.
    ''' </summary>
    Public Sub UpdateDatabaseXMLFile(ByVal FilePath As String, ByVal Database As String, _
                    Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = Nothing, _
                    Optional ByVal SQLServerUserName As String = Nothing, Optional ByVal EnumSettings As Int32 = 0, Optional ByVal LastlogonDateFilter As Int32 = 30, Optional ByVal IncludeLastlogonFilterDate As Boolean = True)
        Dim xmlds As New DataSet(DATABASE_PROFILE)
        Try
            xmlds.ReadXml(FilePath)
            If Not xmlds.Tables(0).Columns.Contains("DATABASE") Then
                xmlds.Tables(0).Columns.Add("DATABASE")
                ' Only row 0 gets the value. Any other rows hold DBNull in the new column.
                xmlds.Tables(0).Rows(0)(xmlds.Tables(0).Columns.IndexOf("DATABASE")) = Database
            End If
            If Not xmlds.Tables(0).Columns.Contains("Iswindows") Then
                xmlds.Tables(0).Columns.Add("Iswindows")
                xmlds.Tables(0).Rows(0)(xmlds.Tables(0).Columns.IndexOf("Iswindows")) = IsWindows
            End If
            If Not xmlds.Tables(0).Columns.Contains("SQLServerName") Then
                xmlds.Tables(0).Columns.Add("SQLServerName")
                xmlds.Tables(0).Rows(0)(xmlds.Tables(0).Columns.IndexOf("SQLServerName")) = SQLServerName
            End If
            If Not xmlds.Tables(0).Columns.Contains("SQLServerUserName") Then
                xmlds.Tables(0).Columns.Add("SQLServerUserName")
                xmlds.Tables(0).Rows(0)(xmlds.Tables(0).Columns.IndexOf("SQLServerUserName")) = SQLServerUserName
            End If
            If Not xmlds.Tables(0).Columns.Contains("EnumMode") Then
                xmlds.Tables(0).Columns.Add("EnumMode")
                xmlds.Tables(0).Rows(0)(xmlds.Tables(0).Columns.IndexOf("EnumMode")) = EnumSettings
            End If
            If Not xmlds.Tables(0).Columns.Contains("LastlogonFilterDate") Then
                xmlds.Tables(0).Columns.Add("LastlogonFilterDate")
                xmlds.Tables(0).Rows(0)(xmlds.Tables(0).Columns.IndexOf("LastlogonFilterDate")) = LastlogonDateFilter
            End If
            If Not xmlds.Tables(0).Columns.Contains("IncludeLastlogonFilterDate") Then
                xmlds.Tables(0).Columns.Add("IncludeLastlogonFilterDate")
                xmlds.Tables(0).Rows(0)(xmlds.Tables(0).Columns.IndexOf("IncludeLastlogonFilterDate")) = IncludeLastlogonFilterDate
            End If
            xmlds.AcceptChanges()
            ' Overwrites the same file with the whole DataSet.
            xmlds.WriteXml(FilePath)
        Catch ex As Exception
            ' Logged under the name UpdateProfileXMLFile, so log searches must use that name.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "UpdateProfileXMLFile")
        Finally
            xmlds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same existence check as CheckandUpdateDatabaseSettings, but delegates to
    ''' CreateDatabaseXMLFile, which replaces the stored settings with these arguments.
    ''' </summary>
    Public Sub CheckandCreateDatabaseSettings(ByVal SettingsFileName As String, ByVal Database As String, _
                                      Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = "", _
                                      Optional ByVal SQLServerUserName As String = "", Optional ByVal EnumSettings As Int32 = 0, Optional ByVal LastlogonDateFilter As Int32 = 30, Optional ByVal IncludeLastlogonFilterDate As Boolean = True)

        Dim settings As New DataSet(DATABASE_PROFILE)
        Try
            If IO.File.Exists(SettingsFileName) = False Then
                settings.WriteXml(SettingsFileName)
            End If
            CreateDatabaseXMLFile(SettingsFileName, Database, IsWindows, SQLServerName, SQLServerUserName, EnumSettings, LastlogonDateFilter, IncludeLastlogonFilterDate)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CheckandCreateDatabaseSettings")
        Finally
            settings = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the stored database settings with one row built from the arguments. With no table
    ''' in the file, it builds "Database Details" with seven columns in a fixed order. Otherwise it
    ''' reuses the first table and writes the values by position.
    ''' </summary>
    Public Sub CreateDatabaseXMLFile(ByVal FilePath As String, ByVal Database As String, _
                Optional ByVal IsWindows As Boolean = False, Optional ByVal SQLServerName As String = Nothing, _
                 Optional ByVal SQLServerUserName As String = Nothing, Optional ByVal EnumSettings As Int32 = 0, Optional ByVal LastlogonDateFilter As Int32 = 30, _
                Optional ByVal IncludeLastlogonFilterDate As Boolean = True)
        Dim xmlds As New DataSet(DATABASE_PROFILE)
        Try
            xmlds.ReadXml(FilePath)
            If xmlds.Tables.Count <= 0 Then
                Dim detailtbl As New DataTable("Database Details")
                detailtbl.Columns.Add("DATABASE")
                detailtbl.Columns.Add("Iswindows")
                detailtbl.Columns.Add("SQLServerName")
                detailtbl.Columns.Add("SQLServerUserName")
                detailtbl.Columns.Add("EnumMode")
                detailtbl.Columns.Add("LastlogonFilterDate")
                detailtbl.Columns.Add("IncludeLastlogonFilterDate")
                Dim newrow As DataRow = detailtbl.NewRow()
                newrow(0) = Database
                newrow(1) = IsWindows
                newrow(2) = SQLServerName
                newrow(3) = SQLServerUserName
                newrow(4) = EnumSettings
                newrow(5) = LastlogonDateFilter
                newrow(6) = IncludeLastlogonFilterDate
                detailtbl.Rows.Add(newrow)
                newrow = Nothing
                If Not xmlds.Tables.Contains(detailtbl.TableName) Then
                    xmlds.Tables.Add(detailtbl)
                End If
                detailtbl = Nothing
            Else
                ' All existing rows are dropped, so the file ends with exactly one settings row.
                xmlds.Tables(0).Rows.Clear()
                Dim newrow As DataRow
                newrow = xmlds.Tables(0).NewRow()
                ' Writes by index 0 to 6 and assumes the stored table has at least seven columns
                ' in the same order as the new table above. A shorter table raises, and the error
                ' is only logged.
                newrow(0) = Database
                newrow(1) = IsWindows
                newrow(2) = SQLServerName
                newrow(3) = SQLServerUserName
                newrow(4) = EnumSettings
                newrow(5) = LastlogonDateFilter
                newrow(6) = IncludeLastlogonFilterDate
                xmlds.Tables(0).Rows.Add(newrow)
                newrow = Nothing
            End If
            xmlds.AcceptChanges()
            xmlds.WriteXml(FilePath)

        Catch ex As Exception
            ' Logged under the name CreateProfileXMLFile.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CreateProfileXMLFile")
        Finally
            xmlds = Nothing
        End Try
    End Sub
#End Region

#Region "ScheduleTask"
    ''' <summary>
    ''' Ensures the schedule file exists, then adds or updates the row for TaskName through
    ''' CreateTaskXMLFile.
    ''' </summary>
    Public Sub CheckandCreateTaskSettings(ByVal SettingsFileName As String, ByVal TaskName As String, ByVal BackEnd As String)
        Dim settings As New DataSet(SCHEDULE_PROFILE)
        Try
            If IO.File.Exists(SettingsFileName) = False Then
                settings.WriteXml(SettingsFileName)
            End If
            CreateTaskXMLFile(SettingsFileName, TaskName, BackEnd)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CheckandCreateTaskSettings")
        Finally
            settings = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Adds TaskName with its BackEnd, or updates BackEnd when the name is already stored, so each
    ''' task name appears once. A new file gets a table named "Database Details" with TaskName as
    ''' its key column.
    ''' </summary>
    Public Sub CreateTaskXMLFile(ByVal FilePath As String, ByVal TaskName As String, ByVal BackEnd As String)
        Dim xmlds As New DataSet(SCHEDULE_PROFILE)
        Try
            xmlds.ReadXml(FilePath)
            If xmlds.Tables.Count <= 0 Then
                Dim detailtbl As New DataTable("Database Details")
                detailtbl.Columns.Add("TaskName")
                detailtbl.Columns.Add("BackEnd")
                detailtbl.PrimaryKey = New DataColumn() {detailtbl.Columns("TaskName")}
                Dim newrow As DataRow = detailtbl.NewRow()
                newrow(0) = TaskName
                newrow(1) = BackEnd
                detailtbl.Rows.Add(newrow)
                newrow = Nothing
                If Not xmlds.Tables.Contains(detailtbl.TableName) Then
                    xmlds.Tables.Add(detailtbl)
                End If
                detailtbl = Nothing
            Else
                ' WriteXml without a schema does not store the key, so it is set again after every
                ' read. Rows.Find needs it. A file that already holds duplicate task names makes
                ' this assignment raise, and nothing is written.
                xmlds.Tables(0).PrimaryKey = New DataColumn() {xmlds.Tables(0).Columns("TaskName")}
                Dim newrow As DataRow
                newrow = xmlds.Tables(0).Rows.Find(TaskName)
                If Not newrow Is Nothing Then
                    ' Find follows the table's case sensitivity, which is off by default, so
                    ' "Daily" matches a stored "daily". Reassigning TaskName then stores the
                    ' caller's casing.
                    newrow(0) = TaskName
                    newrow(1) = BackEnd
                Else
                    newrow = xmlds.Tables(0).NewRow()
                    newrow(0) = TaskName
                    newrow(1) = BackEnd
                    xmlds.Tables(0).Rows.Add(newrow)
                End If
                newrow = Nothing
            End If
            xmlds.AcceptChanges()
            xmlds.WriteXml(FilePath)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CreateTaskXMLFile")
        Finally
            xmlds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Removes the row whose TaskName matches and rewrites the file. A file with no tables is left
    ''' untouched.
    ''' </summary>
    Public Sub RemoveFromTaskXML(ByVal FilePath As String, ByVal TaskName As String)
        Dim xmlds As New DataSet(SCHEDULE_PROFILE)
        Dim RowIndex As Integer
        Try
            xmlds.ReadXml(FilePath)
            If xmlds.Tables.Count > 0 Then
                xmlds.Tables(0).PrimaryKey = New DataColumn() {xmlds.Tables(0).Columns("TaskName")}
                RowIndex = 0
                ' Find returns Nothing for an unknown name, and IndexOf then gives -1, so no row
                ' is removed but the file is still written back.
                RowIndex = xmlds.Tables(0).Rows.IndexOf(xmlds.Tables(0).Rows.Find(TaskName))
                If RowIndex > -1 Then
                    xmlds.Tables(0).Rows.RemoveAt(RowIndex)
                End If
                xmlds.Tables(0).AcceptChanges()
                xmlds.WriteXml(FilePath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "RemoveFromTaskXML")
        End Try
    End Sub



#End Region

#End Region

#Region "Report Viewer"
    ''' <summary>
    ''' Shows a result table either in the report viewer window or through its export dialog. It
    ''' returns True only when the viewer was created, loaded and, on the export path, the dialog
    ''' also succeeded. An empty ResultTable returns False without creating a viewer. ObjFrm is
    ''' late-bound and must expose ReportHeaderName and Handle.
    ''' </summary>
    Function ShowReportViewerForPermissionReports(ByVal ObjFrm As Object, ByVal ResultTable As DataTable, ByVal iReportViewerShowType As NTFSManagerCommon.ReportViewerShowTypeEnum,
                                                     Optional ByVal FieldDisplayName As String = "",
                                                     Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim blnReportCreated As Boolean
        Dim blnIsTrialVersion As Boolean
        Dim ReportInPreviewMode As Boolean
        Dim intResult As Short
        Dim strResult As String = String.Empty
        Dim objReportViewer As Object = Nothing
        Dim paramTable As New Object
        Dim DS As DataSet = Nothing
        Dim ReportviewerControl As Pelvera.ReportViewer.Manager.Main = Nothing
        Dim list_Config_files() As String
        Dim ReportName As String = ""
        list_Config_files = Nothing
        Dim dt_Result As New DataTable("ResultTable")
        ReportInPreviewMode = False
        intResult = 0
        Try
            ' The evaluation state is passed to the viewer constructor as its trial flag.
            If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                blnIsTrialVersion = True
            Else
                blnIsTrialVersion = False
            End If
            ' Read before the window lock. If ObjFrm lacks the member, the error goes to Catch,
            ' and Finally still runs LockWindowUpdate(0).
            ReportName = ObjFrm.ReportHeaderName
            Cursor.Current = Cursors.WaitCursor
            ' Stops redrawing of the form while the viewer is built, until the Finally block
            ' releases it.
            LockWindowUpdate(ObjFrm.Handle.ToInt32)
            ReportInPreviewMode = IIf(ResultTable.Rows.Count > 0, True, False)
            If ReportInPreviewMode Then
                Err.Clear()
                ' The two constructors differ only in two Boolean arguments, which are swapped
                ' between the viewer window and the export path.
                If iReportViewerShowType = NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                    ReportviewerControl = New Pelvera.ReportViewer.Manager.Main("NTFS Security Manager", "2.2", "NTFS Security Manager", _
                                                                                CurrentPath("", False), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), _
                                                                                 blnIsTrialVersion, gstrLicenseDisplayName, 10, True, False, True, False)
                Else
                    ReportviewerControl = New Pelvera.ReportViewer.Manager.Main("NTFS Security Manager", "2.2", "NTFS Security Manager", _
                                                                                CurrentPath("", False), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), _
                                                                                 blnIsTrialVersion, gstrLicenseDisplayName, 10, False, True, True, False)
                End If
                ' Colons, slashes and equals signs in the header become hyphens, e.g. "Share:
                ' C:/Data" becomes "Share- C--Data".
                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")
                ReportviewerControl.AddReportHeader("Report Name", ReportName)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    ReportviewerControl.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                ' The literal "Nothing" is the default for both names, and no location header is
                ' added when both are left at it. A non-empty domain wins, e.g. "CORP" with host
                ' "srv1" gives "Domain CORP", and domain "" with host "srv1" gives "Server srv1".
                If Not (strDomainName = "Nothing" And strHostName = "Nothing") Then
                    If strDomainName <> "" Then
                        ReportviewerControl.AddReportHeader("Domain ", strDomainName)
                    Else
                        ReportviewerControl.AddReportHeader("Server ", strHostName)
                    End If
                End If
                blnReportCreated = ReportviewerControl.CreateReportUsingDataTable(ResultTable)
                If blnReportCreated Then
                    If iReportViewerShowType = NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                        If (ReportviewerControl.LoadReportViewer()) Then
                            ' True stored in a Short is -1, and converting it back to the Boolean
                            ' result gives True.
                            intResult = True
                        End If
                    Else
                        If (ReportviewerControl.LoadReportViewer()) Then
                            ' On the export path the viewer is loaded first and then the export
                            ' dialog is shown, and both must return True.
                            If (ReportviewerControl.ShowExportDialog()) Then
                                intResult = True
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowReportViewerForPermissionReports")
            intResult = 0
        Finally
            ' Runs on every path, so window updates are released even after an error.
            LockWindowUpdate(0)
            ReportviewerControl = Nothing
            ShowReportViewerForPermissionReports = intResult
        End Try
    End Function


#End Region

    'Builds the comma separated list of columns
    Function PrepareCommaSeparatedColumnsListFromGrid(ByRef GrdData As DataGridView, Optional ByVal blnIncludeSetBrace As Boolean = False) As String
        Dim iCounter As Short
        Dim strselectedList As String = Nothing

        ' With no columns the result is Nothing, not an empty string. By default each header is
        ' bracketed, e.g. "Name","Path" gives "[Name],[Path]". Passing True leaves the brackets
        ' off and gives "Name,Path".
        If GrdData.ColumnCount > 0 Then
            If blnIncludeSetBrace = False Then
                strselectedList &= "[" & GrdData.Columns(0).HeaderText & "]"
                For iCounter = 1 To GrdData.ColumnCount - 1
                    strselectedList &= ",[" & GrdData.Columns(iCounter).HeaderText & "]"
                Next
            Else
                strselectedList &= GrdData.Columns(0).HeaderText
                For iCounter = 1 To GrdData.ColumnCount - 1
                    strselectedList &= "," & GrdData.Columns(iCounter).HeaderText
                Next
            End If
        End If
        PrepareCommaSeparatedColumnsListFromGrid = strselectedList
    End Function

    ''' <summary>
    ''' Maps each saved search's TaskName to its Description from tblSearchReports. Rows with a null
    ''' name and the UNSAVED_SEARCH placeholder are skipped. The MDB backend opens ADODB objects
    ''' directly, and other backends use the SQL helpers with the resource-prefixed table name. The
    ''' dictionary is always returned, empty when the connection or query fails.
    ''' </summary>
    Public Function LoadSavedSearchReports() As Dictionary(Of String, String)
        Dim Conn As Object = Nothing
        Dim rsSearchReportCollection As Object = Nothing
        LoadSavedSearchReports = Nothing
        Dim Result As Boolean = False
        Dim blnFound As Boolean = False
        Dim Col As New Dictionary(Of String, String)
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Conn = CreateObject("ADODB.Connection")
                Result = OpenConnection(Conn, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                Result = OpenDBConnectionEx(Conn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If Result Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rsSearchReportCollection = CreateObject("ADODB.Recordset")
                    blnFound = OpenRecordSet(rsSearchReportCollection, "Select * from [tblSearchReports]", Conn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnFound = OpenRecordsetEx(Conn, rsSearchReportCollection, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") & "tblSearchReports]")
                End If
                If blnFound Then
                    Err.Clear()
                    ' Forward-only walk over every row until EOF.
                    Do While Not rsSearchReportCollection.EOF
                        If Not IsDBNull(rsSearchReportCollection("TaskName").value) Then
                            If Not String.Equals(rsSearchReportCollection("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                ' A DBNull Description becomes "" through ToString. A repeated
                                ' TaskName makes Add raise, so Catch logs it and the names
                                ' gathered so far are returned.
                                Col.Add(rsSearchReportCollection("TaskName").value, rsSearchReportCollection("Description").value.ToString)
                            End If
                        End If
                        rsSearchReportCollection.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rsSearchReportCollection, True)
                    Else
                        CloseRecordsetEx(rsSearchReportCollection)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Conn)
                Else
                    CloseDBConnectionEx(Conn)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedSearchReports")
            ' On error the connection and recordset are closed here instead of by the
            ' backend-specific calls above.
            CloseReportDbObjects(Conn, rsSearchReportCollection)
        End Try
        Return Col
    End Function
End Module
End Namespace
