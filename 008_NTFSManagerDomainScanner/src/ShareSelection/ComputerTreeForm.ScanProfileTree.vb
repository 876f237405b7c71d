' Fills a Windows Forms tree view with computers from saved scan profiles, loads domain names from
' the main MDB or SQL database into a tree, and rewrites the stored host-input setting for a
' report. The scan-profile fill walks profile, then domain, then computer, and adds expandable
' computer nodes under a fixed "SCANROOT" node. The domain loader first fetches domains through a
' COM helper when HasData finds none for the domain query, then reads every domain row back into
' nodes. Both tree methods use shared mGlob state such as the Processing flag, and every method
' branches on the back-end option held in ADConnectionManager.
Imports NTFSManagerCommon

Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Screen updates are locked and the Processing flag is raised for the whole fill, and both are
    ''' undone only at the end, so every path through the body must reach the last three statements.
    ''' With AB_Forced False, existing nodes are kept and each Add is guarded by a key check, so a
    ''' repeated call adds only what is new.
    ''' </summary>
    Public Sub FillTreeWithScanProfileComputers(ByRef ATTreeView As System.Windows.Forms.TreeView,
                                           ByRef ABOnlyDomains As Boolean,
                                           Optional ByRef ABWithRoot As Boolean = True,
                                           Optional ByRef AStr_SelPict As String = "computers",
                                           Optional ByRef AB_Forced As Boolean = False)
        ' A Short index caps the profile loop at 32767 entries.
        Dim lint_Loop As Short
        Dim xNode As New System.Windows.Forms.TreeNode
        Dim newNode As System.Windows.Forms.TreeNode
        Dim ScanProfilesName As Object
        Dim strLogInfo As String
        Dim oDomainNode As New System.Windows.Forms.TreeNode
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ATTreeView.Refresh()
        ' LockWindowUpdate on the owning form's handle stops that window from redrawing while
        ' nodes are added; the matching LockWindowUpdate(0) near the end releases it.
        NTFSManagerCommon.mGlob.LockWindowUpdate((ATTreeView.FindForm.Handle.ToInt32))
        'get now the scan profiles
        ScanProfilesName = Nothing
        mGlob.Processing = True
        ' The clear comes before the root is added, so a forced call with ABWithRoot True leaves a
        ' single fresh "Enterprise" node.
        If (AB_Forced = True) Then
            ATTreeView.Nodes.Clear()
        End If
        ' The root has an empty key, so it can't be found by key later; it is kept in oDomainNode
        ' so it can be expanded and selected at the end.
        If ABWithRoot Then oDomainNode = ATTreeView.Nodes.Add("", "Enterprise", "net", "net")
        ' The error log path is passed to GetSavedProfiles together with the path from
        ' CurrentPathNew.
        strLogInfo = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
        ' If no saved profiles are returned, the tree is left as it is, which means empty (or only
        ' the root) after a forced clear.
        If ScanUtilities.GetSavedProfiles(ScanProfilesName, strLogInfo, mGlob.CurrentPathNew("", True)) Then
            For lint_Loop = 0 To UBound(ScanProfilesName)
                Dim strScanProfileName As String = String.Empty
                Dim ComputerArray As Object = Nothing
                Dim DomainArray As Object = Nothing
                Dim DomainInfoArray As Object = Nothing
                Dim ComputerInfoArray As Object = Nothing
                Dim lngDomainLoop As Integer
                Dim lngComputerLoop As Integer
                strScanProfileName = ScanProfilesName(lint_Loop)
                ' A False return or a Nothing array skips the profile without adding a node; one
                ' profile can span several domains, and each is queried separately below.
                If (GetDomainListForScanProfile(strScanProfileName, DomainArray, DomainInfoArray)) Then
                    'loop through the domain array
                    If Not (IsNothing(DomainArray)) Then
                        For lngDomainLoop = 0 To UBound(DomainArray)
                            ' The current entry of DomainArray picks which of the profile's
                            ' computers come back in ComputerArray.
                            If (GetComputerListForScanProfile(strScanProfileName, DomainArray(lngDomainLoop), ComputerArray, ComputerInfoArray)) Then
                                If Not (IsNothing(ComputerArray)) Then
                                    For lngComputerLoop = 0 To UBound(ComputerArray)
                                        ' Nodes are added only when ABWithRoot is False. With the
                                        ' default True, profiles are read but the tree gets only its
                                        ' root.
                                        If Not (ABWithRoot) Then
                                            'if it already exists
                                            If (ATTreeView.Nodes.ContainsKey("SCANROOT") = False) Then
                                                'add it
                                                ATTreeView.Nodes.Add("SCANROOT", "Scan Profile (Computers)")
                                            End If
                                            'if no profile added yet....add it now...
                                            If ATTreeView.Nodes.Item("SCANROOT").Nodes.ContainsKey(ScanProfilesName(lint_Loop)) = False Then
                                                ' The profile node uses the profile name as both its
                                                ' key and its text, with AStr_SelPict (default
                                                ' "computers") as its normal and selected image.
                                                xNode = ATTreeView.Nodes.Item("SCANROOT").Nodes.Add(ScanProfilesName(lint_Loop), ScanProfilesName(lint_Loop), AStr_SelPict, AStr_SelPict)
                                            End If

                                            ' The key check lists a computer once per profile even
                                            ' when it appears under more than one domain of that
                                            ' profile or on a repeated fill; the same computer can
                                            ' still appear under several profiles.
                                            If Not (ATTreeView.Nodes.Item("SCANROOT").Nodes.Item(ScanProfilesName(lint_Loop)).Nodes.ContainsKey(ComputerArray(lngComputerLoop))) Then
                                                newNode = New System.Windows.Forms.TreeNode
                                                newNode = ATTreeView.Nodes("SCANROOT").Nodes(ScanProfilesName(lint_Loop)).Nodes.Add(ComputerArray(lngComputerLoop), ComputerArray(lngComputerLoop))
                                                ' Tag "scanserver" marks the node as a scan-profile
                                                ' computer, and the single "#SHARE#" child gives it
                                                ' an expand glyph before any shares have been looked
                                                ' up.
                                                newNode.Tag = "scanserver"
                                                newNode.Nodes.Add("#SHARE#", "Searching for shares.....")
                                            End If
                                        End If
                                    Next lngComputerLoop
                                End If
                            End If
                        Next lngDomainLoop
                    End If
                End If
            Next lint_Loop
        End If
        ' oDomainNode starts as a New node, so the IsNot Nothing test always passes; when
        ' ABWithRoot is True it holds the "Enterprise" root, which ends up expanded and selected.
        If (ABWithRoot) Then
            If oDomainNode IsNot Nothing Then
                oDomainNode.Expand()
                ATTreeView.SelectedNode = oDomainNode
            End If
        End If
        ' Cleanup mirrors the setup at the top: Processing is cleared, redraw is unlocked and the
        ' cursor is restored.
        mGlob.Processing = False
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns True unless the SQL schema recordset can't be opened or a runtime error is trapped.
    ''' Domains are added with keys equal to their names, under Nodes(0) when aBWithRoot is True,
    ''' otherwise at the top level. With aBWithRoot True the view must already hold a node at index
    ''' 0, such as the "Enterprise" root.
    ''' </summary>
    Private Function LoadDomains(ByRef aTVWDomainsAndComputers As System.Windows.Forms.TreeView, ByRef aBOnlyDomains As Boolean, ByRef aBWithRoot As Boolean, ByRef astr_SelPict As String, ByRef aBForced As Boolean) As Boolean
        ' Any runtime error jumps to PROC_ERR, which logs it, sets the result to False and resumes
        ' at PROC_EXIT so the connections are still closed.
        On Error GoTo PROC_ERR
        Dim blnConnected As Boolean
        Dim objSQLConnection As Object
        Dim objSQLRecordset As Object
        Dim objARKInfo As Object
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim oDomainNode As New System.Windows.Forms.TreeNode
        Dim strBuffer As String = String.Empty
        ' This is set to False after a logged error and at the early exit below.
        LoadDomains = True
        objSQLConnection = Nothing
        objSQLRecordset = Nothing
        blnConnected = False
        Dim boolExistsAlready As Boolean
        boolExistsAlready = False
        ' A forced load runs Zap or ZapSQLTable with empty criteria on the domain and server
        ' tables before the HasData test below, which decides whether domains are fetched again.
        If (aBForced = True) Then
            If (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                Call mGlob.Zap("tblDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                Call mGlob.Zap("tblServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
                strBuffer = "Select * from [tblDomains]"
            ElseIf (ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL) Then
                ' SQL connection names are "NTFSSecurityManager-" plus this machine's name, so
                ' each computer uses a data source named after itself.
                Call mGlob.ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                Call mGlob.ZapSQLTable("[MainDBtblServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
                strBuffer = "Select * from [MainDBtblDomains]"
            End If
        Else
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                strBuffer = "Select * from [tblDomains]"
            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                strBuffer = "Select * from [MainDBtblDomains]"
            End If
        End If

        'Check first if we have already data first....
        If (mGlob.HasData(strBuffer, IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL, "NTFSSecurityManager-" & My.Computer.Name, mGlob.CurrentPath("NTFSManagerMain.lst", True))) = False) Then
            If (astr_SelPict = "greencomputer") Then
                ' TreeLastRefreshed is stamped only for the "greencomputer" picture and only when
                ' domains are actually fetched.
                mGlob.TreeLastRefreshed = Now()
            End If
            'create object 
            objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                objARKInfo.IsMDB = True
            Else
                objARKInfo.IsMDB = False
                ' The where 1=2 clause returns no rows, so the recordset carries only the table's
                ' structure and connection; it is handed to ARKInfo as rsSQLConnct for the SQL
                ' back end.
                If mGlob.GetSQLRecordSet(objSQLConnection, objSQLRecordset, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") = False Then
                    ' Leaving here returns False, and no domains are added.
                    LoadDomains = False
                    Exit Function
                End If
                objARKInfo.rsSQLConnct = objSQLRecordset
            End If
            'GetDomainList
            objARKInfo.GetDomainList(mGlob.CurrentPath("NTFSManagerMain.lst", True))
            If (ADConnectionManager.BackEndDatabase <> NTFSManagerCommon.mGlob.DatabaseOption.MDB) Then
                Call mGlob.CloseRecordsetEx(objSQLRecordset)
                Call mGlob.CloseDBConnectionEx(objSQLConnection)
            End If
            objARKInfo = Nothing
        End If

        objConnection = CreateObject("ADODB.Connection")
        objRecordset = CreateObject("ADODB.Recordset")

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            ' boolExistsAlready holds whether the domain recordset opened, not whether any domain
            ' exists; with no connection or no recordset the loop is skipped and True is returned.
            blnConnected = mGlob.OpenConnection(objConnection, _dataHandler.DbName("DomainList"))
            If blnConnected = True Then
                boolExistsAlready = mGlob.OpenRecordSet(objRecordset, "Select * from [tblDomains]", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
            blnConnected = mGlob.OpenDBConnectionEx(objConnection, _dataHandler.SingleSQLDbName("DomainList"))
            If blnConnected = True Then
                boolExistsAlready = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [MainDBtblDomains]")
            End If
        End If

        If blnConnected = True Then
            If boolExistsAlready = True Then
                'Loop through recordset
                Do While Not objRecordset.EOF

                    If aBWithRoot = True Then
                        If aBWithRoot = True Then
                            ' Existing domains are matched by key, so a rerun without a forced
                            ' reload adds only new names under the root.
                            If aTVWDomainsAndComputers.Nodes(0).Nodes.ContainsKey(objRecordset.Item("Domain Name").Value) = False Then
                                oDomainNode = aTVWDomainsAndComputers.Nodes(0).Nodes.Add(objRecordset.Item("Domain Name").Value, objRecordset.Item("Domain Name").Value, astr_SelPict, astr_SelPict)
                            End If
                        Else
                            If aTVWDomainsAndComputers.Nodes.ContainsKey(objRecordset.Item("Domain Name").Value) = False Then
                                oDomainNode = aTVWDomainsAndComputers.Nodes.Add("", objRecordset.Item("Domain Name").Value, astr_SelPict, astr_SelPict)
                            End If
                        End If

                    Else
                        If aTVWDomainsAndComputers.Nodes.ContainsKey(objRecordset.Item("Domain Name").Value) = False Then
                            oDomainNode = aTVWDomainsAndComputers.Nodes.Add(objRecordset.Item("Domain Name").Value, objRecordset.Item("Domain Name").Value, astr_SelPict, astr_SelPict)
                        End If
                    End If

                    ' Unless only domains are wanted, each domain gets one "Searching
                    ' computers..." child with the "torch" image as an expand placeholder. On the
                    ' frmChooseComputers form the node's key then becomes "D" plus its text, so
                    ' "CORP" becomes "DCORP". Elsewhere, and in domains-only mode, the key stays
                    ' the domain name.
                    If aBOnlyDomains = False Then
                        If oDomainNode.Nodes.ContainsKey("Searching computers...") = False Then
                            Call oDomainNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If
                        If aTVWDomainsAndComputers.FindForm.Name = "frmChooseComputers" Then
                            oDomainNode.Name = "D" & oDomainNode.Text
                        End If
                    Else
                        oDomainNode.Name = oDomainNode.Text
                    End If

                    'next record
                    Call objRecordset.MoveNext()
                Loop
            End If
        End If
PROC_EXIT:
        ' Cleanup picks the close routines by back end; on SQL it also closes the schema recordset
        ' and connection from the fetch step.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            Call mGlob.CloseRecordset(objRecordset, True)
            Call mGlob.CloseConnection(objConnection)
        Else
            Call mGlob.CloseRecordsetEx(objRecordset)
            Call mGlob.CloseDBConnectionEx(objConnection)
            Call mGlob.CloseRecordsetEx(objSQLRecordset)
            Call mGlob.CloseDBConnectionEx(objSQLConnection)
        End If
        Exit Function
PROC_ERR:
        ' Trapped errors are logged under the labels "mGlob" and "GetDomainEx".
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainEx")
        LoadDomains = False
        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' Deletes the stored host-input setting rows for a report, then writes a new one only when the
    ''' option is HostInputOptionFromScanProfile; for any other option the call ends after the
    ''' delete. Connection and table come from the "TempScheduleInfo" entry when called from a
    ''' schedule, otherwise from "Schedule".
    ''' </summary>
    Public Sub SaveReportHostInputOption(ByRef strReportName As String,
                                       ByRef strTaskName As String,
                                       ByRef blnFromSchedule As Boolean,
                                       ByRef ReportHostInputOption As mVariables.ReportHostInputOptionEnum,
                                       ByRef strProfileName As String,
                                       ByRef ScanProfileType As mVariables.ScanProfileTypeEnum)
        Dim strSqlCriteria As String
        Dim strResName As String = String.Empty
        Dim strConnString As String
        'Delete from the table which ever info for the report
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            If (blnFromSchedule = True) Then
                strConnString = _dataHandler.DbName("TempScheduleInfo")
            Else
                strConnString = _dataHandler.DbName("Schedule")
            End If
        Else
            If (blnFromSchedule = True) Then
                strResName = _dataHandler.GetTableResName("TempScheduleInfo")
                strConnString = _dataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strResName = _dataHandler.GetTableResName("Schedule")
                strConnString = _dataHandler.SingleSQLDbName("Schedule")
            End If
        End If
        Dim strReportHostInputSettingsTable As String

        strReportHostInputSettingsTable = "[" & strResName & "tblReportHostInputSettings]"

        'Criterias
        strSqlCriteria = "[Report Name] = " & (NTFSManagerCommon.mGlob.Quotes(strReportName))
        ' From a schedule with an empty task name, only the report name is matched, so rows for
        ' every task of that report are deleted; outside a schedule only rows with a NULL TaskName
        ' are touched. For example, report "Perms" outside a schedule gives "[Report Name] = "
        ' plus the quoted name, then " AND [TaskName] IS NULL".
        If (blnFromSchedule = True) Then
            If (NTFSManagerCommon.mGlob.ISEmpty(strTaskName) = False) Then
                strSqlCriteria = strSqlCriteria & " And [TaskName] = " & NTFSManagerCommon.mGlob.Quotes(strTaskName)
            End If
        Else
            strSqlCriteria = strSqlCriteria & " AND [TaskName] IS NULL"
        End If


        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            Call mGlob.Zap(strReportHostInputSettingsTable,
                           strConnString,
                           strSqlCriteria)
        Else
            Call mGlob.ZapSQLTable(strReportHostInputSettingsTable, strConnString, strSqlCriteria)
        End If

        If (ReportHostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile) Then
            ' SetReportHostInputOption receives all of the caller's arguments unchanged; the
            ' profile name and profile type are used only here.
            SetReportHostInputOption(strReportName, strTaskName, blnFromSchedule, ReportHostInputOption, strProfileName, ScanProfileType)
        End If
    End Sub

End Class
End Namespace
