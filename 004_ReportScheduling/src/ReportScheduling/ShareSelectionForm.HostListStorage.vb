' Saves host and scan-profile choices made on this form into the tblHostsListForObjectEnum and
' tblSchedules tables, against an Access (MDB) or SQL Server back end chosen by
' ADConnectionManager.BackEndDatabase. Each writer follows the same order: open a connection to
' the named database, delete the rows for the key being saved, open an empty recordset, add one
' row per host or tab, then close the recordset and the connection with the helper that matches
' the back end. The report-side writers read the shared gobjReportInfo. Its IsSearchReport flag
' picks the "Reports" or "Power Search" database, and search reports key their rows by
' TempReportName in the TaskName column. Two functions wrap ScanProfile to fetch a profile's
' computer or domain list; on any error they log it and return False.
Imports NTFSManagerCommon
Imports NTFSManagerDomainScanner

Namespace ReportScheduling
Partial Friend Class ShareSelectionForm
    Inherits Form

    ''' <summary>
    ''' For each child node of pobjnode, replaces that node's host rows in the TempScheduleInfo
    ''' database with one row per name in pobjSelectedReportNameList, keyed by node name and
    ''' pstrReportListName. For example, 3 child nodes and 2 selected names give 3 deletes and 6
    ''' inserts. One connection serves the whole loop, while a recordset is opened and closed for
    ''' each node.
    ''' </summary>
    Private Sub SaveTempScheduleHosts(ByRef pobjnode As Object, _
                                            ByRef pstrReportListName As String, _
                                            ByRef pobjSelectedReportNameList As List(Of String))
        Dim iNodeCount As Short
        Dim strNodeName As String
        Dim rsReport As Object = Nothing
        Dim adRecordSet As Object = Nothing
        Dim blnConnection As Boolean = False
        Dim blnOpenRecordset As Boolean = False
        Dim strTableResName As String = String.Empty
        Dim strReportName As String
        Dim blnCloseRecordset As Boolean
        ' strTableResName stays empty for MDB, so "[" & "" & "tblHostsListForObjectEnum]" becomes
        ' the plain table name; for SQL the prefix comes from GetTableResName.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            rsReport = CreateObject("ADODB.Connection")
            blnConnection = mGlob.OpenConnection(rsReport, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            blnConnection = mGlob.OpenDBConnectionEx(rsReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        ' If neither back-end option matches or the open fails, blnConnection stays False and
        ' nothing is deleted, written or closed.
        If (blnConnection = True) Then
            For iNodeCount = 0 To pobjnode.Nodes.Count - 1
                strNodeName = pobjnode.Nodes(iNodeCount).name

                'Remove the Report List
                rsReport.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(strNodeName) & " and [Enum Object Type] = " & mGlob.Quotes(pstrReportListName), , mGlob.adExecuteNoRecords)
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    adRecordSet = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 returns no rows; the recordset exists only to give AddNew
                    ' the table's columns.
                    blnOpenRecordset = _
                        mGlob.OpenRecordSet(adRecordSet, "Select * from tblHostsListForObjectEnum where 1=2", _
                                       rsReport, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    blnOpenRecordset = mGlob.OpenRecordsetEx(rsReport, adRecordSet, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")
                End If
                If (blnOpenRecordset = True) Then
                    For Each strSelectedName As String In pobjSelectedReportNameList
                        Dim strHostNameOnly As String = Nothing
                        strReportName = strSelectedName
                        ' InStr gives 0 when there is no backslash, so Mid starts at 1 and keeps
                        ' the whole string; for "CORP\HOST1" InStr gives 5 and Mid from 6 yields
                        ' "HOST1". The full string, prefix included, is what goes into Host Name.
                        strHostNameOnly = Mid(strReportName, InStr(strReportName, "\") + 1)
                        'Save the selected host names to the differnt Report List.
                        adRecordSet.AddNew()
                        adRecordSet("Host Name") = strReportName
                        adRecordSet("Report Name") = strNodeName
                        adRecordSet("Enum Object Type") = pstrReportListName
                        adRecordSet.Update()
                    Next
                    ' The close helper must match the helper that opened the recordset:
                    ' CloseRecordset with the flag set for MDB, CloseRecordsetEx for SQL.
                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        blnCloseRecordset = True
                        mGlob.CloseRecordset(adRecordSet, blnCloseRecordset)
                    Else
                        mGlob.CloseRecordsetEx(adRecordSet)
                    End If
                End If
            Next iNodeCount
            ' The connection is closed once, after all nodes are processed, with the helper that
            ' matches how it was opened.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(rsReport)
            Else
                mGlob.CloseDBConnectionEx(rsReport)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a ScanProfile, initialises it with the current path and the error log file, then
    ''' lets GetProfileComputerList fill varComputerList and varEntriesRead. The result is False if
    ''' Initialize fails, if the lookup returns False, or if any error is raised; errors are logged
    ''' by WriteToLog before returning.
    ''' </summary>
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, _
                                   ByVal strDomainName As String, _
                                   ByRef varComputerList As Object, _
                                   ByRef varEntriesRead As Object) As Boolean
        On Error GoTo ErrHandler
        Dim isSuccess As Boolean = False
        Dim objScanProfile As New ScanProfile
        With objScanProfile
            If .Initialize(CurrentPath, CurrentPath("NTFSSecurityManagerErrorLog.Log"), "") Then
                isSuccess = objScanProfile.GetProfileComputerList _
                                            (strProfileName, strDomainName, varComputerList, varEntriesRead)
            End If
        End With
' Both the normal path and Resume from ErrHandler arrive here, so the ScanProfile reference is
' released on every path.
ReturnResult:
        objScanProfile = Nothing
        Return isSuccess
' Reached only through On Error, since Return ends the normal path before this label.
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "GetComputerListForScanProfile")
        Resume ReturnResult
    End Function

    ''' <summary>
    ''' Works the same way as GetComputerListForScanProfile, but calls GetProfileDomainList to fill
    ''' varDomainList and varEntriesRead for the profile.
    ''' </summary>
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, _
                                   ByRef varDomainList As Object, _
                                   ByRef varEntriesRead As Object) As Boolean
        On Error GoTo ErrHandler
        Dim isSuccess As Boolean = False
        Dim objScanProfile As New ScanProfile
        With objScanProfile
            If .Initialize(CurrentPath, CurrentPath("NTFSSecurityManagerErrorLog.Log"), "") Then
                isSuccess = objScanProfile.GetProfileDomainList _
                                            (strProfileName, varDomainList, varEntriesRead)
            End If
        End With
ReturnResult:
        objScanProfile = Nothing
        Return isSuccess
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "GetDomainListForScanProfile")
        Resume ReturnResult
    End Function

    ''' <summary>
    ''' Writes the Name of each child node of pobjnode as a host row for report strNewReportName,
    ''' then records the report's host input option as coming from the network. The target database
    ''' and the key used for the rows both depend on gobjReportInfo.IsSearchReport.
    ''' </summary>
    Private Sub PersistReportHosts(ByRef pobjnode As Object, _
                                            ByRef pstrReportListName As String, _
                                            ByVal strNewReportName As String)
        Dim iNodeCount As Short
        Dim strNodeName As String
        Dim rsReport As Object = Nothing
        Dim adRecordSet As Object = Nothing
        Dim blnConnection As Boolean = False
        Dim blnOpenRecordset As Boolean = False
        Dim strTableResName As String = String.Empty
        Dim strReportName As String = String.Empty
        Dim strHostNameOnly As String
        Dim blnCloseRecordset As Boolean
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            rsReport = CreateObject("ADODB.Connection")
            If gobjReportInfo.IsSearchReport = False Then
                blnConnection = mGlob.OpenConnection(rsReport, StartupHelpers.GObj_DataHandler.DbName("Reports"))
            Else
                blnConnection = mGlob.OpenConnection(rsReport, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If gobjReportInfo.IsSearchReport = False Then
                blnConnection = mGlob.OpenDBConnectionEx(rsReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports"))
                strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
            Else
                blnConnection = mGlob.OpenDBConnectionEx(rsReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If

        If blnConnection = True Then
            strReportName = strNewReportName
            ' Normal reports are cleared by Report Name plus Enum Object Type. Search reports are
            ' cleared by TaskName = TempReportName plus Enum Object Type, so strNewReportName
            ' plays no part in the search-report delete.
            If gobjReportInfo.IsSearchReport = False Then
                'Remove the Report List
                rsReport.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & mGlob.Quotes(pstrReportListName), , mGlob.adExecuteNoRecords)
            Else
                rsReport.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & mGlob.Quotes(pstrReportListName), , mGlob.adExecuteNoRecords)
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                adRecordSet = CreateObject("ADODB.Recordset")
                ' For MDB the prefix is empty, so the bracketed name here reads the same table as
                ' the unbracketed query in the other writers.
                blnOpenRecordset = mGlob.OpenRecordSet(adRecordSet, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2", _
                                   rsReport, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                blnOpenRecordset = mGlob.OpenRecordsetEx(rsReport, adRecordSet, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")
            End If
            If (blnOpenRecordset = True) Then
                ' Rows come from the tree nodes. A node list with no children still clears the
                ' existing rows and inserts none.
                For iNodeCount = 0 To pobjnode.Nodes.Count - 1
                    strHostNameOnly = Nothing
                    strNodeName = pobjnode.Nodes(iNodeCount).Name
                    strHostNameOnly = Mid(strNodeName, InStr(strNodeName, "\") + 1)
                    'Save the selected host names to the Report List.
                    adRecordSet.AddNew()
                    ' TaskName is set only for search reports, so the TaskName-keyed delete above
                    ' can find these rows on the next save.
                    If gobjReportInfo.IsSearchReport = True Then
                        adRecordSet("TaskName") = gobjReportInfo.TempReportName
                    End If
                    ' The node's Name property is stored, including any domain part before a
                    ' backslash.
                    adRecordSet("Host Name") = strNodeName
                    adRecordSet("Report Name") = strReportName
                    adRecordSet("Enum Object Type") = pstrReportListName
                    adRecordSet.Update()
                Next iNodeCount
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    blnCloseRecordset = True
                    mGlob.CloseRecordset(adRecordSet, blnCloseRecordset)
                Else
                    mGlob.CloseRecordsetEx(adRecordSet)
                End If
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(rsReport)
            Else
                mGlob.CloseDBConnectionEx(rsReport)
            End If
            ' Runs only when the connection opened, after it has been closed, and even if the
            ' recordset failed to open. It stores HostInputOptionFromNetwork with Nothing and 0
            ' for the remaining arguments, passing the search flag and TempReportName through.
            Call DomainTreeHelpers.SavePermissionReportHostInputOption(strReportName, NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, Nothing, _
                                                     0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
        End If
    End Sub

    ''' <summary>
    ''' Same delete-then-insert as PersistReportHosts, but the hosts come from
    ''' pobjSelectedReportNameList instead of tree nodes. It does not record the host input option
    ''' afterwards.
    ''' </summary>
    Private Sub PersistEnumObjectHosts(ByRef pstrReportListName As String, _
                                            ByRef pobjSelectedReportNameList As List(Of String), _
                                            ByVal strNewReportName As String)
        Dim blnConnection As Boolean = False
        Dim rsReport As Object = Nothing
        Dim adRecordSet As Object = Nothing
        Dim blnOpenRecordset As Boolean = False
        Dim strHostName As String
        Dim strReportName As String
        Dim strTableResName As String = String.Empty
        Dim strHostNameOnly As String
        Dim blnCloseRecordset As Boolean
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            rsReport = CreateObject("ADODB.Connection")
            If gobjReportInfo.IsSearchReport = False Then
                blnConnection = mGlob.OpenConnection(rsReport, StartupHelpers.GObj_DataHandler.DbName("Reports"))
            Else
                blnConnection = mGlob.OpenConnection(rsReport, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            End If
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
            If gobjReportInfo.IsSearchReport = False Then
                blnConnection = mGlob.OpenDBConnectionEx(rsReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Reports"))
                strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Reports")
            Else
                blnConnection = mGlob.OpenDBConnectionEx(rsReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If

        If blnConnection = True Then
            strReportName = strNewReportName
            ' The same keys apply as in PersistReportHosts: Report Name for normal reports,
            ' TaskName = TempReportName for search reports, each combined with Enum Object Type.
            If gobjReportInfo.IsSearchReport = False Then
                'Remove the Report List
                rsReport.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [Report Name] = " & mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & mGlob.Quotes(pstrReportListName), , mGlob.adExecuteNoRecords)
            Else
                rsReport.Execute("Delete from [" & strTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & mGlob.Quotes(pstrReportListName), , mGlob.adExecuteNoRecords)
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                adRecordSet = CreateObject("ADODB.Recordset")
                blnOpenRecordset = mGlob.OpenRecordSet(adRecordSet, "Select * from tblHostsListForObjectEnum where 1=2", _
                                   rsReport, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                blnOpenRecordset = mGlob.OpenRecordsetEx(rsReport, adRecordSet, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where 1=2")
            End If
            If (blnOpenRecordset = True) Then
                ' An empty list leaves the key with no rows, since the delete has already run.
                For Each strSelectedName As String In pobjSelectedReportNameList
                    strHostNameOnly = Nothing
                    strHostName = strSelectedName
                    strHostNameOnly = Mid(strHostName, InStr(strHostName, "\") + 1)
                    'Save the selected host names to the Report List.
                    adRecordSet.AddNew()
                    If gobjReportInfo.IsSearchReport = True Then
                        adRecordSet("TaskName") = gobjReportInfo.TempReportName
                    End If
                    adRecordSet("Host Name") = strHostName
                    adRecordSet("Report Name") = strReportName
                    adRecordSet("Enum Object Type") = pstrReportListName
                    adRecordSet.Update()
                Next
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    blnCloseRecordset = True
                    mGlob.CloseRecordset(adRecordSet, blnCloseRecordset)
                Else
                    mGlob.CloseRecordsetEx(adRecordSet)
                End If
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(rsReport)
            Else
                mGlob.CloseDBConnectionEx(rsReport)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works only on the SQL back end, since it always opens TempScheduleInfo through
    ''' OpenDBConnectionEx. For each child node, treated as a tab name, it removes that tab's
    ''' tblSchedules rows, sets the tab's host input option, and inserts one schedule row carrying
    ''' the source name, level, tab and option.
    ''' </summary>
    Private Sub ApplyScanProfileToSelectedReportsSql(ByRef pobjnode As Object, _
                                            ByRef penmHostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, _
                                            ByRef pstrSrcName As String, _
                                            ByRef penmComputerListType As NTFSManagerCommon.ScanProfileTypeEnum)
        On Error GoTo ErrHandler
        Dim iNodeCount As Short
        Dim rsReport As Object = Nothing
        Dim adRecordSet As Object = Nothing
        Dim strTabName As String
        Dim strTableResName As String = String.Empty
        Dim strLevel As String
        If mGlob.OpenDBConnectionEx(rsReport, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) Then
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            For iNodeCount = 0 To pobjnode.Nodes.Count - 1
                strTabName = pobjnode.Nodes(iNodeCount).Name
                'Remove the existing schedule of the tab
                rsReport.Execute("Delete from [" & strTableResName & "tblSchedules] where [STab] = " & mGlob.Quotes(strTabName), , mGlob.adExecuteNoRecords)
                ' The host input option is set before the schedule row is added, and it is set
                ' even when the recordset below fails to open.
                DomainTreeHelpers.SetReportHostInputOption(strTabName, Nothing, True, penmHostInputOption, pstrSrcName, penmComputerListType)
                If mGlob.OpenRecordsetEx(rsReport, adRecordSet, "SELECT * FROM [" & strTableResName & "tblSchedules] WHERE 1=2") Then
                    adRecordSet.AddNew()
                    adRecordSet("Src Name") = pstrSrcName
                    ' RLevel is the text before the first hyphen: for "Share-Weekly" InStr gives 6
                    ' and Mid(…, 1, 5) gives "Share". A name without a hyphen is used whole, and a
                    ' leading hyphen gives length 0 and an empty level.
                    If strTabName.Contains("-") Then
                        strLevel = Mid(strTabName, 1, InStr(strTabName, "-") - 1)
                    Else
                        strLevel = strTabName
                    End If
                    adRecordSet("RLevel") = strLevel
                    adRecordSet("STab") = strTabName
                    adRecordSet("Host Input Option") = penmHostInputOption
                    adRecordSet.Update()
                    ' The recordset is closed inside the loop so the same variable can be reopened
                    ' for the next tab.
                    adRecordSet.Close()
                End If
            Next iNodeCount
        End If
' Both the end of the loop and Resume from ErrHandler arrive here, so the connection is released
' on either path.
ReturnResult:
        mGlob.CloseDBConnectionEx(adRecordSet)
        mGlob.CloseDBConnectionEx(rsReport)
        Exit Sub
' The error is logged and execution resumes at cleanup, so the caller is never told the save
' stopped partway.
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReportsSQL")
        Resume ReturnResult
    End Sub

End Class
End Namespace
