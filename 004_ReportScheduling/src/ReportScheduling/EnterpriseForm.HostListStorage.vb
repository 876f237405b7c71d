' Stores and reloads the hosts chosen for enterprise reports and power-search tasks, and handles
' the form's tree refresh and domain-profile menu actions. Each storage method picks a Jet (MDB)
' or SQL connection from ADConnectionManager.BackEndDatabase, and a "Reports" or "Power Search"
' database from gobjReportInfo.IsSearchReport. It then clears the old rows for the report or task
' and inserts one row per host. The rows go through an empty recordset opened with "where 1=2", so
' AddNew gets the table's columns without reading any data. CheckHostsForTask reads the same
' tblHostsListForObjectEnum rows back and re-checks the matching nodes in tvwEnterprise.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.Win4ms.Common.UIUtils
Imports Pelvera.Win4ms.Common.MiscUtils
Imports Pelvera.NTFSManager.Common
Imports Pelvera.Win4ms.Common.SecurityUtils
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.Win4ms.Common.FileUtils
Imports Pelvera.DirectoryServices
Imports Pelvera.Win4ms.DirectoryServices

Namespace ReportScheduling
Partial Friend Class EnterpriseForm

    Inherits System.Windows.Forms.Form
    'object to hold report details 


#Region "Private methods"

    ''' <summary>
    ''' Replaces the saved host list of one report (or of the current search task) for object type
    ''' nType with the direct child nodes of nwNode, then records that the hosts came from the
    ''' network. Nothing is written when no connection opens, and that includes a back end that is
    ''' neither MDB nor SQL.
    ''' </summary>
    Private Sub SaveReportHostList(ByRef nwNode As Object, ByRef nType As String, ByVal strRepFilter As String)

        Dim bIsDbOpened As Boolean
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        Dim bIsRsOpened As Boolean
        Dim strBackEndDbName As String = String.Empty

        bIsDbOpened = False
        bIsRsOpened = False
        Dim strTempTblPrefix As String = String.Empty

        ' Only the SQL branch sets strTempTblPrefix, so on MDB the table names below carry no
        ' prefix.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            adoCon = CreateObject("ADODB.Connection")
            If gobjReportInfo.IsSearchReport = False Then
                bIsDbOpened = OpenConnection(adoCon, GObj_DataHandler.DbName("Reports"))
            Else
                bIsDbOpened = OpenConnection(adoCon, GObj_DataHandler.DbName("Power Search"))
            End If
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If gobjReportInfo.IsSearchReport = False Then
                bIsDbOpened = OpenDBConnectionEx(adoCon, GObj_DataHandler.SingleSQLDbName("Reports"))
                strTempTblPrefix = GObj_DataHandler.GetTableResName("Reports")
            Else
                bIsDbOpened = OpenDBConnectionEx(adoCon, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTempTblPrefix = GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If
        If bIsDbOpened = True Then
            strBackEndDbName = strRepFilter
            If gobjReportInfo.IsSearchReport = False Then
                ' Deleting first keeps one set of rows per report and object type, so saving again
                ' replaces the list instead of appending to it. Search tasks are keyed by TaskName
                ' instead of by report name.
                adoCon.Execute("Delete from [" & strTempTblPrefix & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strBackEndDbName) & " and [Enum Object Type] = " & Quotes(nType), , mGlob.adExecuteNoRecords)
            Else
                adoCon.Execute("Delete from [" & strTempTblPrefix & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & Quotes(nType), , mGlob.adExecuteNoRecords)
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                adoRs = CreateObject("ADODB.Recordset")
                ' The "where 1=2" filter returns no rows. The recordset only supplies the table
                ' layout that the AddNew calls below fill in.
                bIsRsOpened = OpenRecordSet(adoRs, "Select * from [" & strTempTblPrefix & "tblHostsListForObjectEnum] where 1=2", adoCon)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bIsRsOpened = OpenRecordsetEx(adoCon, adoRs, "Select * from [" & strTempTblPrefix & "tblHostsListForObjectEnum] where 1=2")
            End If

            If bIsRsOpened Then
                Dim strKey, strNodeName As String
                Dim nItem As Object

                ' With no child nodes the range is 0 To -1, so the loop body never runs, and the
                ' old rows stay deleted with nothing new added.
                For Counter As Short = 0 To CShort(nwNode.Nodes.Count - 1)
                    strNodeName = vbNullString
                    nItem = nwNode.Nodes(Counter)
                    ' The full node Name goes into "Host Name", backslash included.
                    ' CheckHostsForTask later looks the tree node up by this same value.
                    strKey = nItem.Name
                    strNodeName = Mid(strKey, (InStr(strKey, "\") + 1))

                    adoRs.AddNew()
                    ' TaskName is set only for search tasks, which matches the delete key used
                    ' above.
                    If gobjReportInfo.IsSearchReport = True Then
                        adoRs("TaskName") = gobjReportInfo.TempReportName
                    End If
                    adoRs("Host Name") = strKey
                    adoRs("Report Name") = strBackEndDbName
                    adoRs("Enum Object Type") = nType
                    adoRs.Update()
                Next
                ' Each back end is closed with the helper family that opened it. Mixing the MDB
                ' and SQL helpers would mismatch them.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRs, True)
                Else
                    CloseRecordsetEx(adoRs)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(adoCon)
            Else
                CloseDBConnectionEx(adoCon)
            End If

            ' Save Option used for entering hosts in host input dialog
            SavePermissionReportHostInputOption(strBackEndDbName, NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork, vbNullString, vbNullString, 0, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
        End If
    End Sub


    ''' <summary>
    ''' Does the same delete-then-insert as SaveReportHostList, but takes the host keys from a
    ''' string list instead of tree nodes. It does not save the host input option.
    ''' </summary>
    Private Sub SaveHostNames(ByRef rType As String, ByRef tvwNode As System.Collections.Generic.List(Of String), ByVal strRepFilter As String)

        Dim bOpened As Boolean
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        bOpened = False
        Dim bIsRsOpened As Boolean = False
        Dim strBackEndDbName As String

        Dim strTempTblPrefix As String = String.Empty

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            adoCon = CreateObject("ADODB.Connection")
            If gobjReportInfo.IsSearchReport = False Then
                bOpened = OpenConnection(adoCon, GObj_DataHandler.DbName("Reports"))
            Else
                bOpened = OpenConnection(adoCon, GObj_DataHandler.DbName("Power Search"))
            End If
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If gobjReportInfo.IsSearchReport = False Then
                bOpened = OpenDBConnectionEx(adoCon, GObj_DataHandler.SingleSQLDbName("Reports"))
                strTempTblPrefix = GObj_DataHandler.GetTableResName("Reports")
            Else
                bOpened = OpenDBConnectionEx(adoCon, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTempTblPrefix = GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If
        If bOpened = True Then
            strBackEndDbName = strRepFilter
            If gobjReportInfo.IsSearchReport = False Then
                ' The delete uses the same report-name or TaskName key as SaveReportHostList, so
                ' both methods overwrite each other's rows for the same object type.
                adoCon.Execute("Delete from [" & strTempTblPrefix & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strBackEndDbName) & " and [Enum Object Type] = " & Quotes(rType), , mGlob.adExecuteNoRecords)
            Else
                adoCon.Execute("Delete from [" & strTempTblPrefix & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(gobjReportInfo.TempReportName) & " and [Enum Object Type] = " & Quotes(rType), , mGlob.adExecuteNoRecords)
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                adoRs = CreateObject("ADODB.Recordset")
                ' The unprefixed table name here is the same as the prefixed form, because
                ' strTempTblPrefix stays empty on the MDB path.
                bIsRsOpened = OpenRecordSet(adoRs, "Select * from tblHostsListForObjectEnum where 1=2", adoCon)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                bIsRsOpened = OpenRecordsetEx(adoCon, adoRs, "Select * from [" & strTempTblPrefix & "tblHostsListForObjectEnum] where 1=2")
            End If

            If bIsRsOpened Then
                Dim strKey, strNodeName As String
                Dim nItem As String

                ' Each string is written as given. An empty list leaves the report with no host
                ' rows for this type.
                For Each nItem In tvwNode
                    strNodeName = vbNullString
                    strKey = nItem
                    strNodeName = Mid(strKey, (InStr(strKey, "\") + 1))

                    adoRs.AddNew()
                    If gobjReportInfo.IsSearchReport = True Then
                        adoRs("TaskName") = gobjReportInfo.TempReportName
                    End If
                    adoRs("Host Name") = strKey
                    adoRs("Report Name") = strBackEndDbName
                    adoRs("Enum Object Type") = rType
                    adoRs.Update()
                Next
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRs, True)
                Else
                    CloseRecordsetEx(adoRs)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(adoCon)
            Else
                CloseDBConnectionEx(adoCon)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works on SQL only. For each child node of nwNode it replaces the node's schedule row in
    ''' tblSchedules, keyed by STab = node Name, and stores the hosts string and host input option.
    ''' Any runtime error is logged, and control then jumps to the shared cleanup.
    ''' </summary>
    Private Sub ApplyScanProfileToReportsSql(ByRef nwNode As Object, ByRef nHostOption As NTFSManagerCommon.ReportHostInputOptionEnum, ByRef strHosts As String, ByRef nHostsListOption As NTFSManagerCommon.ScanProfileTypeEnum)

        ' Create scan schedule for each report 

        On Error GoTo ErrHandler_Error
        Dim nItem As Object
        Dim strKey As String
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        Dim strTempTblPrefix As String = String.Empty

        If OpenDBConnectionEx(adoCon, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")) Then
            strTempTblPrefix = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            For lCounter As Short = 0 To CShort(nwNode.Nodes.Count - 1)
                nItem = nwNode.Nodes(lCounter)
                strKey = nItem.Name

                ' The delete comes before the insert so that each node key keeps at most one
                ' schedule row.
                adoCon.Execute("Delete from [" & strTempTblPrefix & "tblSchedules] where [STab] = " & Quotes(strKey), , mGlob.adExecuteNoRecords)
                ' strHosts is passed ByRef here, and "Src Name" below stores whatever value it
                ' holds after this call.
                SetReportHostInputOption(strKey, Nothing, True, nHostOption, strHosts, nHostsListOption)

                If OpenRecordsetEx(adoCon, adoRs, "SELECT * FROM [" & strTempTblPrefix & "tblSchedules] WHERE 1=2") Then
                    adoRs.AddNew()
                    adoRs("Src Name") = strHosts
                    Dim rptLevel As String
                    ' RLevel is the key text before the first hyphen. For example, "ABC-12" gives
                    ' InStr = 4, so Mid(strKey, 1, 3) = "ABC". A key with no hyphen is used whole.
                    If strKey.Contains("-") Then
                        rptLevel = Mid(strKey, 1, InStr(strKey, "-") - 1)
                    Else
                        rptLevel = strKey
                    End If
                    adoRs("RLevel") = rptLevel
                    adoRs("STab") = strKey
                    adoRs("Host Input Option") = nHostOption
                    adoRs.Update()
                    ' The recordset is closed inside each pass so that the next pass can reopen
                    ' adoRs on the same connection.
                    adoRs.Close()
                End If
            Next lCounter
        End If
' The normal path falls through to this label as well, so the connection is closed whether or not
' an error occurred.
ErrHandler:
        CloseDBConnectionEx(adoRs)
        CloseDBConnectionEx(adoCon)

        Exit Sub

ErrHandler_Error:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "ApplyScanProfileToSelectedReportsSQL")

        ' Resume ErrHandler clears the error state and goes on to the cleanup. The error is not
        ' raised to the caller.
        Resume ErrHandler
    End Sub

    ''' <summary>
    ''' Reads the saved host rows for the power-search task strRepFilter and checks the matching
    ''' nodes in tvwEnterprise. While it runs, the form shows a wait cursor and its window redraws
    ''' are frozen.
    ''' </summary>
    Private Sub CheckHostsForTask(ByRef nwNode As Object, ByRef strRepFilter As String)

        ' Load computers for selected report in enterprise hosts option

        ' Purpose        : Set hosts based on created report
        ' Input          : Report name
        ' Output         : Checked Nodes
        On Error Resume Next


        Dim bIsDbOpened As Boolean
        Dim adoCon As Object = Nothing
        Dim adoRs As Object = Nothing
        Dim bIsRsOpened As Boolean
        Dim strHostName As String

        Dim msg As String
        Dim strTempTblPrefix As String = String.Empty

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim nHand As System.IntPtr = Me.Handle
        ' LockWindowUpdate stops redraws while many nodes change. It must be paired with
        ' LockWindowUpdate(0) below, or the window stays frozen.
        LockWindowUpdate(nHand.ToInt32)

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            adoCon = CreateObject("ADODB.Connection")
            ' This always reads the "Power Search" database, whatever
            ' gobjReportInfo.IsSearchReport is, because rows are looked up by TaskName.
            bIsDbOpened = OpenConnection(adoCon, GObj_DataHandler.DbName("Power Search"))
        Else
            bIsDbOpened = OpenDBConnectionEx(adoCon, GObj_DataHandler.SingleSQLDbName("Power Search"))
            strTempTblPrefix = GObj_DataHandler.GetTableResName("Power Search")
        End If

        If bIsDbOpened Then
            msg = "Select * from [" & strTempTblPrefix & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strRepFilter)
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                adoRs = CreateObject("ADODB.Recordset")
                bIsRsOpened = OpenRecordSet(adoRs, msg, adoCon, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
            Else
                bIsRsOpened = OpenRecordsetEx(adoCon, adoRs, msg)
            End If

            If bIsRsOpened Then

                _isLoadingHosts = False

                If Not adoRs.EOF Then
                    While Not adoRs.EOF
                        strHostName = String.Empty

                        strHostName = adoRs("Host Name").value.ToString()

                        ' `And` evaluates both sides. ToString on a DBNull value gives an empty
                        ' string, so a null host is skipped by either test.
                        If Not IsDBNull(adoRs("Host Name").value) And Not String.IsNullOrEmpty(strHostName) Then

                            ' When a node is passed in, only its images are reset to "unchecked".
                            ' Otherwise the domain part of the host is checked by name. For
                            ' example, "XDOM\PC1" gives InStr = 5 and Mid(value, 2, 3) = "DOM", so
                            ' the first character and everything from the backslash on are
                            ' dropped.
                            If (nwNode Is Nothing) = False Then
                                nwNode.ImageKey = "unchecked"
                                nwNode.SelectedImageKey = "unchecked"
                            Else
                                CheckNodeByName(Mid(adoRs("Host Name").value, 2, (InStr(adoRs("Host Name").value, "\") - 2)), False)
                            End If

                            ' Sets the node's Checked state, then runs the same handler a user
                            ' click would, so dependent nodes and images are updated. Find matches
                            ' the trimmed node name at any depth and uses the first match.
                            tvwEnterprise.Nodes.Find(Trim(adoRs("Host Name").value), True)(0).Checked = True
                            ' The click args are built by hand so that HandleNodeCheck runs as
                            ' though the user had clicked the node. The button, clicks, x and y
                            ' are all passed as Nothing.
                            HandleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(adoRs("Host Name").value), True)(0), Nothing, Nothing, Nothing, Nothing))
                        End If
                        ' MoveNext runs for every row, including skipped ones, so the loop always
                        ' moves forward toward EOF.
                        adoRs.MoveNext()
                    End While
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(adoRs, True)
                Else
                    CloseRecordsetEx(adoRs)
                End If
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(adoCon)
            Else
                CloseDBConnectionEx(adoCon)
            End If
        End If

        ' Passing 0 releases the lock taken at the start. This runs even when no connection
        ' opened.
        LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Has an empty body: any event routed here is accepted and nothing happens.
    ''' </summary>
    Private Sub OnEventIgnored(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Handles the form's KeyDown with an empty body, so key presses on the form itself trigger
    ''' nothing here.
    ''' </summary>
    Private Sub OnKeyIgnored(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    End Sub

    ''' <summary>
    ''' Handles the form's MouseDown with an empty body.
    ''' </summary>
    Private Sub OnMouseIgnored(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
    End Sub

    ''' <summary>
    ''' Fills the tree only when EnumerateDomainsInForest returns True. When domain selection is
    ''' allowed, nodes get the "unchecked" image and True is passed to SetDefault for cmdOK.
    ''' Otherwise they get the "computers" image and False is passed.
    ''' </summary>
    Private Sub AddForest(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Try

            If NTFSManagerCommon.ADConnectionManager.EnumerateDomainsInForest() Then

                If gobjReportInfo.AllowDomainSelection = True Then
                    FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    Call SetDefault(cmdOK, True)
                Else
                    FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                    Call SetDefault(cmdOK, False)
                End If

            End If

        Catch objException As Exception
            ' Logs through Err.Number and Err.Description rather than objException, using the
            ' error state the runtime sets when the exception is caught.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "tsbmnuAddForest_Click")
        End Try
    End Sub

    Private Sub ApplyDomainProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim strHostsInput As String = String.Empty
        ' strHostsInput starts empty and is passed as the hosts input for this menu action.
        ApplyDomainProfile(strHostsInput, False)
    End Sub

    Private Sub ClearDomainProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        ClearDomainProfile(False)
    End Sub

    ''' <summary>
    ''' Rebuilds the tree with the same image and SetDefault choice as AddForest, but does not
    ''' enumerate the forest's domains again first.
    ''' </summary>
    Private Sub RefreshDomainTree(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        ' Show the Full tree with all scanned hosts
        If gobjReportInfo.AllowDomainSelection = True Then
            FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            Call SetDefault(cmdOK, True)
        Else
            FillTreeWithDomainsEX(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            Call SetDefault(cmdOK, False)
        End If
    End Sub

#End Region

End Class
End Namespace
