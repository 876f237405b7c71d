' Stores and reads per-report host input settings in the tblReportHostInputSettings table, and
' keeps check marks and check images in the form's computer tree. Each database method first tests
' ADConnectionManager.BackEndDatabase to tell an Access MDB back end from SQL. It then takes a
' database name from _dataHandler, plus a table-name prefix for SQL, opens a connection and
' recordset through the matching mGlob helpers, and closes them with the matching pair. Writers
' replace rather than update: they delete the rows for the report and then add one new row. The
' tree helpers walk TreeNode siblings through FirstNode and NextNode, and SetChildNodeschkImage
' returns how many nodes it changed.
Imports Pelvera.Windows.Application
Imports System.DirectoryServices
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser

Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the host input row for a report in the schedule store: the TempScheduleInfo
    ''' database when called from a schedule, otherwise Schedule. When strTaskName is not empty,
    ''' both the delete and the new row are narrowed to that task, so rows for other tasks of the
    ''' same report are kept.
    ''' </summary>
    Public Sub SetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByVal HostInputOption As NTFSManagerCommon.mVariables.ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum)
        On Error GoTo GTRERR
        Dim objConnection As Object
        Dim RecordSetObject As Object
        Dim blnIsRecordSetOpen As Boolean
        Dim blnIsConnectionOpen As Boolean
        Dim strSQL As String
        Dim strDBName As String
        Dim strTableName As String
        Dim strDBResName As String = String.Empty

        objConnection = Nothing
        RecordSetObject = Nothing
        blnIsConnectionOpen = False
        blnIsRecordSetOpen = False

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            If blnFromSchedule = True Then
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule = True Then
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                strDBResName = _dataHandler.GetTableResName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.SingleSQLDbName("Schedule")
                strDBResName = _dataHandler.GetTableResName("Schedule")
            End If
        End If

        ' Access leaves strDBResName empty, so the table is plain [tblReportHostInputSettings].
        ' SQL puts the GetTableResName result in front, so a prefix P gives
        ' [PtblReportHostInputSettings].
        strTableName = "[" & strDBResName & "tblReportHostInputSettings]"

        ' The delete and the insert below use the same report and task key, so after a successful
        ' run one row matches that key.
        strSQL = "Delete from " & strTableName & " WHERE [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReportName)
        If NTFSManagerCommon.mGlob.ISEmpty(strTaskName) = False Then
            strSQL = strSQL & " And [TaskName] = " & NTFSManagerCommon.mGlob.Quotes(strTaskName)
        End If

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            'Start a ADO connection in access
            objConnection = CreateObject("ADODB.Connection")
            blnIsConnectionOpen = NTFSManagerCommon.mGlob.OpenConnection(objConnection, strDBName)
            If blnIsConnectionOpen = True Then
                RecordSetObject = CreateObject("ADODB.Recordset")
                ' The WHERE 1=2 filter returns no rows. The recordset is opened only to get the
                ' table's columns for AddNew, with an optimistic lock so Update can write.
                blnIsRecordSetOpen = NTFSManagerCommon.mGlob.OpenRecordSet(RecordSetObject, "SELECT * FROM " & strTableName & " WHERE 1=2", objConnection, NTFSManagerCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSManagerCommon.mGlob.LockTypeEnum.adLockOptimistic)
            End If
        Else
            'Start a ADO connection in SQL
            blnIsConnectionOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDBName)
            If blnIsConnectionOpen = True Then
                blnIsRecordSetOpen = NTFSManagerCommon.mGlob.OpenRecordsetEx(objConnection, RecordSetObject, "SELECT * FROM " & strTableName & " WHERE 1=2")
            End If
        End If

        If blnIsConnectionOpen Then
            ' The delete depends only on the open connection. When the recordset did not open, the
            ' old rows are removed and no new one is written.
            objConnection.Execute(strSQL, , mGlob.adExecuteNoRecords)
            If blnIsRecordSetOpen Then
                RecordSetObject.AddNew()
                RecordSetObject("Report Name") = strReportName
                ' The enum is stored as its numeric value, which GetReportHostInputOption reads
                ' back as a Short.
                RecordSetObject("Host Input Option") = HostInputOption
                ' With an empty task name the column is not written, matching the delete, which
                ' then filters on report name alone.
                If NTFSManagerCommon.mGlob.ISEmpty(strTaskName) = False Then
                    RecordSetObject("TaskName") = strTaskName
                End If
                RecordSetObject("Profile Name") = strProfileName
                RecordSetObject("Profile Type") = ProfileType
                RecordSetObject.Update()
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    NTFSManagerCommon.mGlob.CloseRecordset(RecordSetObject, True)
                Else
                    NTFSManagerCommon.mGlob.CloseRecordsetEx(RecordSetObject)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                NTFSManagerCommon.mGlob.CloseConnection(objConnection)
            Else
                NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If
' Reached both when the normal path falls through and from the error handler through Resume, so
' the recordset and connection are closed here at whatever point an error stopped the work.
LABEL:
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            NTFSManagerCommon.mGlob.CloseRecordset(RecordSetObject, True)
        Else
            NTFSManagerCommon.mGlob.CloseRecordsetEx(RecordSetObject)
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            NTFSManagerCommon.mGlob.CloseConnection(objConnection)
        Else
            NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
        End If
        Exit Sub
' Errors are logged with their number and description under "mGlob" and the method name, then
' cleanup runs. Nothing is rethrown, so callers get no sign that the save failed.
GTRERR:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetReportHostInputOption")
        Resume LABEL
    End Sub

    ''' <summary>
    ''' Clears the stored host input rows for a permission report and writes a new one only for the
    ''' network option. A normal report is keyed by [Report Name] in the Reports database. A search
    ''' report is keyed by [TaskName] equal to strSearchReportName in TempScheduleInfo.
    ''' </summary>
    Public Sub SavePermissionReportHostInputOption(ByRef strReportName As String, ByRef ReportHostInputOption As NTFSManagerCommon.mVariables.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum, ByVal Stepno As Integer, Optional ByVal IsSearchReport As Boolean = False, Optional ByVal strSearchReportName As String = Nothing)
        Dim strTableName As String
        Dim strCriteria As String
        Dim strDBName As String
        Dim strDBResName As String = String.Empty

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            If IsSearchReport = False Then
                strDBName = _dataHandler.DbName("Reports")
            Else
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            End If
        Else
            If IsSearchReport = False Then
                strDBName = _dataHandler.SingleSQLDbName("Reports")
                strDBResName = _dataHandler.GetTableResName("Reports")
            Else
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                strDBResName = _dataHandler.GetTableResName("TempScheduleInfo")
            End If
        End If

        strTableName = "[" & strDBResName & "tblReportHostInputSettings]"

        If IsSearchReport = False Then
            strCriteria = "[Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReportName)
        Else
            strCriteria = "[TaskName] = " & NTFSManagerCommon.mGlob.Quotes(strSearchReportName)
        End If
        strCriteria = strCriteria

        ' Zap and ZapSQLTable receive the bracketed table, the database name and the criteria. The
        ' choice between them follows the same back-end test as the name lookup above.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            NTFSManagerCommon.mGlob.Zap(strTableName, strDBName, strCriteria)
        Else
            NTFSManagerCommon.mGlob.ZapSQLTable(strTableName, strDBName, strCriteria)
        End If

        ' For any other option nothing is written back, so after the call the table holds no row
        ' for the key used above.
        If ReportHostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            SetPermissionReportHostInputOption(strReportName, ReportHostInputOption, strProfileName, ScanProfileType, strSearchReportName)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the host input row for a report in the Reports database, keyed by [Report Name]
    ''' only. Unlike SetReportHostInputOption, it writes no TaskName and opens the empty recordset
    ''' only after the delete has run.
    ''' </summary>
    Public Sub SetPermissionReportHostInputOption(ByVal strReportName As String, ByVal HostInputOption As NTFSManagerCommon.mVariables.ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum, ByVal strSearchReportName As String)
        On Error GoTo GTRERR
        Dim objConnection As Object
        Dim RecordSetObject As Object
        Dim blnIsRecordSetOpen As Boolean
        Dim blnIsConnectionOpen As Boolean
        Dim strSQL As String
        Dim strDBName As String
        Dim strTableName As String
        Dim strDBResName As String = String.Empty

        objConnection = Nothing
        RecordSetObject = Nothing
        blnIsConnectionOpen = False
        blnIsRecordSetOpen = False

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            strDBName = _dataHandler.DbName("Reports")
        Else
            strDBName = _dataHandler.SingleSQLDbName("Reports")
            strDBResName = _dataHandler.GetTableResName("Reports")
        End If

        strTableName = "[" & strDBResName & "tblReportHostInputSettings]"

        ' Every existing row for the report is removed first, so repeated saves do not leave
        ' several rows for one report.
        strSQL = "Delete from " & strTableName & " WHERE [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReportName)

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            'Start a ADO connection in access
            objConnection = CreateObject("ADODB.Connection")
            blnIsConnectionOpen = NTFSManagerCommon.mGlob.OpenConnection(objConnection, strDBName)
        Else
            'Start a ADO connection in SQL
            blnIsConnectionOpen = NTFSManagerCommon.mGlob.OpenDBConnectionEx(objConnection, strDBName)
        End If

        If blnIsConnectionOpen Then
            objConnection.Execute(strSQL, , mGlob.adExecuteNoRecords)

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                RecordSetObject = CreateObject("ADODB.Recordset")
                ' An empty result set, used only as a column template for AddNew, as in
                ' SetReportHostInputOption.
                blnIsRecordSetOpen = NTFSManagerCommon.mGlob.OpenRecordSet(RecordSetObject, "SELECT * FROM " & strTableName & " WHERE 1=2", objConnection, NTFSManagerCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSManagerCommon.mGlob.LockTypeEnum.adLockOptimistic)
            Else
                blnIsRecordSetOpen = NTFSManagerCommon.mGlob.OpenRecordsetEx(objConnection, RecordSetObject, "SELECT * FROM " & strTableName & " WHERE 1=2")
            End If

            If blnIsRecordSetOpen Then
                RecordSetObject.AddNew()
                RecordSetObject("Report Name") = strReportName
                RecordSetObject("Host Input Option") = HostInputOption
                RecordSetObject("Profile Name") = strProfileName
                RecordSetObject("Profile Type") = ProfileType
                RecordSetObject.Update()

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    NTFSManagerCommon.mGlob.CloseRecordset(RecordSetObject, True)
                Else
                    NTFSManagerCommon.mGlob.CloseRecordsetEx(RecordSetObject)
                End If
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                NTFSManagerCommon.mGlob.CloseConnection(objConnection)
            Else
                NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If
' Runs after both the normal path and the error handler, so the recordset and connection are
' closed whichever way the method ends.
LABEL:
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            NTFSManagerCommon.mGlob.CloseRecordset(RecordSetObject, True)
        Else
            NTFSManagerCommon.mGlob.CloseRecordsetEx(RecordSetObject)
        End If

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            NTFSManagerCommon.mGlob.CloseConnection(objConnection)
        Else
            NTFSManagerCommon.mGlob.CloseDBConnectionEx(objConnection)
        End If
        Exit Sub
' Logs the error and resumes at LABEL for cleanup. The caller sees no error.
GTRERR:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetPermissionReportHostInputOption")
        Resume LABEL
    End Sub

    ''' <summary>
    ''' Walks from the node's parent up to the tree root, comparing each ancestor's direct child
    ''' count with GetChildchkImgCount for that ancestor, and tests the server and scanserver tags
    ''' at each level. Every ancestor has at least one child, the node it was reached from, so
    ''' GetChildchkImgCount always gets a node it can walk.
    ''' </summary>
    Public Sub SetParentNodeChkImage(ByRef ANode As TreeNode)
        Dim PrevNode As Object
        Dim intChkCount As Int16
        Dim ParentNode As TreeNode

        ' A root node has no ancestors to walk, so the method returns at once.
        If ANode.Parent Is Nothing Then
            Exit Sub
        End If

        If ANode.ImageKey = "checked1" And Not ANode.ImageKey = "checked1" Then
        Else
            ParentNode = ANode.Parent
            Do Until ParentNode Is Nothing
                If ParentNode.GetNodeCount(False) <> GetChildchkImgCount(ParentNode) Then
                    If (ParentNode.Tag = "server") Or (ParentNode.Tag = "scanserver") Then
                    End If
                Else
                    If (ParentNode.Tag = "server") Or (ParentNode.Tag = "scanserver") Then
                    End If
                End If
                ' Moving to Parent ends the loop at the root, whose Parent is Nothing.
                ParentNode = ParentNode.Parent
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Counts the direct children of ANode whose ImageKey is "checked1", without visiting
    ''' grandchildren. For example, children showing checked1, unchecked1 and checked1 give 2. ANode
    ''' must have at least one child, because the loop reads the first node's ImageKey before any
    ''' test for Nothing, and a leaf would raise NullReferenceException.
    ''' </summary>
    Public Function GetChildchkImgCount(ByRef ANode As TreeNode) As Int16
        Dim PrevNode As TreeNode
        Dim count As Short

        PrevNode = ANode.FirstNode

        Do
            If PrevNode.ImageKey = "checked1" Then
                count = count + 1
            End If
            PrevNode = PrevNode.NextNode
        Loop Until PrevNode Is Nothing
        GetChildchkImgCount = count
    End Function

    ''' <summary>
    ''' Sets the nodes below ANode to blnCheck and returns how many of them changed. Leaf children,
    ''' grandchildren and great-grandchildren get their Checked property set. A child that has
    ''' children of its own gets its ImageKey set instead. Example: with blnCheck True and two leaf
    ''' children, one unchecked and one checked, the result is 1.
    ''' </summary>
    Public Function SetChildNodeschkImage(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Int16
        Dim PrevNode As TreeNode
        Dim CurNode As TreeNode
        Dim subCurNode As TreeNode
        Dim count As Short
        PrevNode = ANode.FirstNode
        Do Until PrevNode Is Nothing
            If PrevNode.GetNodeCount(False) > 0 Then
                ' A branch child gets its image changed only when it already shows checked1 or its
                ' own Checked box is off. Its Checked property is never set here.
                If PrevNode.ImageKey = "checked1" Or Not PrevNode.Checked Then
                    ' Only a real change is counted. Unchecking a node that shows checked1 adds
                    ' one; unchecking a node that already shows unchecked1 adds nothing.
                    If (PrevNode.ImageKey <> IIf(blnCheck = True, "checked1", "unchecked1")) Then
                        count = count + 1
                    End If
                    PrevNode.ImageKey = IIf(blnCheck = True, "checked1", "unchecked1")
                End If
                ' Grandchildren and their children are walked by two nested sibling loops. Nodes
                ' deeper than that are left as they are.
                CurNode = PrevNode.FirstNode
                Do Until CurNode Is Nothing
                    If CurNode.Checked = True Or CurNode.Checked = False Then
                        If (CurNode.Checked <> IIf(blnCheck = True, True, False)) Then
                            count = count + 1
                        End If
                        CurNode.Checked = (IIf(blnCheck = True, True, False))
                    End If
                    If CurNode.GetNodeCount(False) > 0 Then
                        subCurNode = CurNode.FirstNode
                        ' Children of a grandchild are set the same way as the grandchild and add
                        ' to the same count.
                        Do Until subCurNode Is Nothing
                            If subCurNode.Checked = True Or subCurNode.Checked = False Then
                                If (subCurNode.Checked <> IIf(blnCheck = True, True, False)) Then
                                    count = count + 1
                                End If
                                subCurNode.Checked = (IIf(blnCheck = True, True, False))
                            End If
                            subCurNode = subCurNode.NextNode
                        Loop
                    Else
                        If CurNode.Checked = True Or CurNode.Checked = False Then
                            If (CurNode.Checked <> IIf(blnCheck = True, True, False)) Then
                                count = count + 1
                            End If
                            CurNode.Checked = (IIf(blnCheck = True, True, False))
                        End If
                    End If
                    CurNode = CurNode.NextNode
                Loop
            Else
                ' A leaf child is set directly, and it is counted only when its Checked value
                ' actually flips.
                If PrevNode.Checked = True Or PrevNode.Checked = False Then
                    If (PrevNode.Checked <> IIf(blnCheck = True, True, False)) Then
                        count = count + 1
                    End If
                    PrevNode.Checked = (IIf(blnCheck = True, True, False))
                End If
            End If
            PrevNode = PrevNode.NextNode
        Loop
        SetChildNodeschkImage = count
    End Function

    ''' <summary>
    ''' Selects a profile name in the combo box by setting its Text. Blank or whitespace-only names
    ''' are ignored. A name missing from the list produces a warning box and leaves the current
    ''' selection as it is.
    ''' </summary>
    Public Sub LoadSelectedScanProfile(ByVal strProfileName As String, ByRef ScanProfilesComboBox As ComboBox)
        Dim shtItemIndex As Short
        On Error GoTo GTRERR
        Dim blnIsItemPresentInList As Boolean

        Dim j As Integer
        Dim blnisparentselected As Boolean
        If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(strProfileName)) Then
            blnIsItemPresentInList = (ScanUtilities.IsItemPresentInList(ScanProfilesComboBox, strProfileName, shtItemIndex))
            If (blnIsItemPresentInList = True) Then
                ' IsItemPresentInList reports the index through shtItemIndex, and the text is set
                ' only for an index of 0 or more.
                If shtItemIndex >= 0 Then
                    ScanProfilesComboBox.Text = strProfileName
                End If
            Else
                Call MsgBox("The Profile " & NTFSManagerCommon.mGlob.Quotes(strProfileName) & " was not found.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            End If
        End If
LABEL:
        Exit Sub
' Errors are logged under the form's name and the method simply returns. The combo box keeps
' whatever text it had.
GTRERR:
        Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "LoadSelectedScanProfile")
        Resume LABEL
    End Sub

    ''' <summary>
    ''' Returns True when any top-level node of the tree is checked. Child nodes are not examined,
    ''' and an empty tree or one with nothing checked returns the Boolean default False. intStart is
    ''' never assigned, so the scan starts at index 0.
    ''' </summary>
    Public Function IsAnySharedFolderSelectedInTreeview(ByVal objListView As TreeView) As Boolean
        Dim intStart As Integer
        Dim i As Short
        For i = intStart To objListView.Nodes.Count - 1
            If objListView.Nodes.Item(i).Checked Then
                IsAnySharedFolderSelectedInTreeview = True
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Reads the host input option, profile name and profile type stored for a report from the
    ''' database SetReportHostInputOption writes to. When strTaskName is not empty, the lookup is
    ''' also narrowed to that task. When no row matches or the connection or recordset cannot be
    ''' opened, it returns 0, with strProfileName Nothing and ProfileType spTypeUnknown.
    ''' </summary>
    Public Function GetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum) As Short
        On Error GoTo GTRERR
        Dim blnResult As Boolean
        Dim objConnection As Object
        Dim RecordSetObject As Object
        Dim blnIsRecordSetOpen As Boolean
        Dim blnIsConnectionOpen As Boolean
        Dim strSQL As String
        Dim strCriteria As String
        Dim strDBName As String
        Dim strTableName As String
        Dim HostInputOption As Short
        Dim strDBResName As String = String.Empty

        objConnection = Nothing
        RecordSetObject = Nothing
        blnIsConnectionOpen = False
        blnIsRecordSetOpen = False

        'Force the Default profile name to Nothing
        strProfileName = Nothing

        'Force the Default Profile Type to 0
        ProfileType = NTFSManagerCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown

        ' The database choice mirrors SetReportHostInputOption: TempScheduleInfo when
        ' blnFromSchedule is True, otherwise Schedule, so a value written by one call is found by
        ' the other with the same flag.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            If blnFromSchedule = True Then
                strDBName = _dataHandler.DbName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule = True Then
                strDBName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                strDBResName = _dataHandler.GetTableResName("TempScheduleInfo")
            Else
                strDBName = _dataHandler.SingleSQLDbName("Schedule")
                strDBResName = _dataHandler.GetTableResName("Schedule")
            End If
        End If

        strTableName = "[" & strDBResName & "tblReportHostInputSettings]"

        ' The leading space lets the criteria be appended directly after the table name in the
        ' SELECT statements below.
        strCriteria = " WHERE [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReportName)

        If NTFSManagerCommon.mGlob.ISEmpty(strTaskName) = False Then
            strCriteria = strCriteria & " And [TaskName] = " & NTFSManagerCommon.mGlob.Quotes(strTaskName)
        End If

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            'Start a ADO connection in access
            objConnection = CreateObject("ADODB.Connection")
            blnIsConnectionOpen = mGlob.OpenConnection(objConnection, strDBName)
            If (blnIsConnectionOpen = True) Then
                'Get all the result fields
                RecordSetObject = CreateObject("ADODB.Recordset")
                ' Read-only and forward-only access is enough, since only the first row is read
                ' once.
                blnIsRecordSetOpen = mGlob.OpenRecordSet(RecordSetObject, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & strCriteria, objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
            End If
        Else
            'Start a ADO connection in SQL
            blnIsConnectionOpen = mGlob.OpenDBConnectionEx(objConnection, strDBName)
            If (blnIsConnectionOpen = True) Then
                blnIsRecordSetOpen = mGlob.OpenRecordsetEx(objConnection, RecordSetObject, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & strCriteria)
            End If
        End If

        'Set the Default to 0
        HostInputOption = 0

        If (blnIsConnectionOpen = True) Then
            If (blnIsRecordSetOpen = True) Then
                ' Only the first matching row is read. When there are duplicate rows, the rest are
                ' ignored.
                If Not RecordSetObject.EOF Then
                    'Set the profile type, name and input option
                    HostInputOption = RecordSetObject("Host Input Option").Value
                    strProfileName = RecordSetObject("Profile Name").Value
                    ProfileType = RecordSetObject("Profile Type").Value
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(RecordSetObject, True)
                Else
                    mGlob.CloseRecordsetEx(RecordSetObject)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If
LABEL:
        ' The result is set at LABEL, so both the normal path and the error handler (through
        ' Resume LABEL) return what had been read so far. An error after the option was read still
        ' returns that option.
        GetReportHostInputOption = HostInputOption
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordset(RecordSetObject, True)
        Else
            mGlob.CloseRecordsetEx(RecordSetObject)
        End If
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(objConnection)
        Else
            mGlob.CloseDBConnectionEx(objConnection)
        End If
        Exit Function
GTRERR:
        ' Logs the failure, then resumes at LABEL, which returns the default 0 unless a value had
        ' already been read.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportHostInputOption")
        Resume LABEL
    End Function

End Class
End Namespace
