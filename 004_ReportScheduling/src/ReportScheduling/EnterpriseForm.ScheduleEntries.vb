' Saves a report's schedule host selections into tblSchedules of the TempScheduleInfo database,
' using ADODB against either an MDB file or SQL Server, and restores the enterprise tree when the
' form first activates. Both save routines take the same path: open one connection, then for each
' top-level source node delete its existing rows, call SaveReportHostInputOption, open an empty
' recordset, append one row per usable destination node and close the recordset. The connection is
' closed after the last source node. HasCheckedNode and ScanCheckedNodes share the _fillUnchecked
' and _checkedNodeCount state, which HandleActivated sets up on first activation.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Class EnterpriseForm
    Inherits System.Windows.Forms.Form

#Region "Private Variables"
#End Region

    ''' <summary>
    ''' Rewrites the tblSchedules rows for each source node, keyed by the node's Name in STab. A
    ''' node named "Domains-Trust" is only cleared and refilled when CheckDomainTrustNodes returns
    ''' True. SaveReportHostInputOption is still called for that node either way.
    ''' </summary>
    Private Sub SaveScheduleEntries(ByRef pobjSourceTreeView As Object, ByRef pobjDestTreeView As Object, ByRef pbolItemSelected As Boolean, ByRef pintHostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, Optional ByVal sReportName As String = "", Optional ByVal intlevel As NTFSManagerCommon.ScanProfileTypeEnum = NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown)
        Dim bolIsDomain As Boolean
        Dim bolIsNeedToDeleteDomainEntry As Boolean

        Dim lngSourNodes As Short
        Dim bolIsItemDomain As Boolean
        Dim lngDestSubNodes As Short
        Dim strTextTemp As String
        Dim objConn As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim bolRetVal As Boolean
        Dim strTablePrefix As String = String.Empty
        Dim bolIsDomainReport As Boolean
        Dim strDestNodeName As String
        Dim strReportName As String

        bolIsDomainReport = gobjReportInfo.IsDomainReport

        ' The check runs against tvwApplyToReports rather than the source tree passed in, and only
        ' the "Domains-Trust" node uses its result.
        bolIsItemDomain = Me.CheckDomainTrustNodes(tvwApplyToReports, bolIsDomainReport)

        ' Only the MDB and SQL backends open a connection. Any other value leaves bolRetVal False,
        ' so nothing is deleted or written. For MDB the table prefix stays empty, so table names
        ' are unqualified.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            bolRetVal = mGlob.OpenConnection(objConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bolRetVal = mGlob.OpenDBConnectionEx(objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If bolRetVal Then

            ' With zero source nodes the loop body never runs, and the connection is opened and
            ' then closed.
            For lngSourNodes = 0 To pobjSourceTreeView.Nodes.Count - 1
                strDestNodeName = pobjSourceTreeView.Nodes(lngSourNodes).Name

                bolIsDomain = True

                If strDestNodeName = "Domains-Trust" Then
                    bolIsDomain = bolIsItemDomain
                End If

                If bolIsDomain Then

                    ' Deleting before appending makes a save replace the node's earlier rows
                    ' instead of adding to them. adExecuteNoRecords tells ADODB that no recordset
                    ' is returned.
                    objConn.Execute("Delete from [" & strTablePrefix & "tblSchedules] where [STab] = " & mGlob.Quotes(strDestNodeName), , mGlob.adExecuteNoRecords)

                End If
                strReportName = vbNullString
                bolIsNeedToDeleteDomainEntry = True

                ' strReportName and the delete flag are reset before each call because they are
                ' passed by reference.
                DomainTreeHelpers.SaveReportHostInputOption(strDestNodeName, strReportName, bolIsNeedToDeleteDomainEntry, pintHostInputOption, sReportName, intlevel)

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordSet = CreateObject("ADODB.Recordset")
                    ' The "where 1=2" filter returns no rows, which gives an empty recordset that
                    ' carries the table's columns and is used only for AddNew.
                    bolRetVal = mGlob.OpenRecordSet(objRecordSet, "Select * from tblSchedules where 1=2", objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bolRetVal = mGlob.OpenRecordsetEx(objConn, objRecordSet, "Select * from [" & strTablePrefix & "tblSchedules] where 1=2")
                End If

                If bolRetVal Then
                    For lngDestSubNodes = 0 To pobjDestTreeView.Nodes.Count - 1

                        ' A name without a backslash uses the node's display Text. Otherwise the
                        ' text runs from the second character to just before the first backslash,
                        ' so "#CORP\SRV1" gives InStr = 6 and Mid(name, 2, 4) = "CORP".
                        If InStr(pobjDestTreeView.Nodes(lngDestSubNodes).Name, "\") = 0 Then
                            strTextTemp = pobjDestTreeView.Nodes(lngDestSubNodes).Text
                        Else
                            strTextTemp = Mid(pobjDestTreeView.Nodes(lngDestSubNodes).Name, 2, InStr(pobjDestTreeView.Nodes(lngDestSubNodes).Name, "\") - 2)
                        End If

                        If bolIsDomain Then
                            ' Empty text and the placeholder "No Servers/Workstations found" are
                            ' skipped, compared without regard to case.
                            If Not (mGlob.ISEmpty(strTextTemp)) And Not (strTextTemp.ToLower = "No Servers/Workstations found".ToLower) Then
                                objRecordSet.AddNew()

                                ' When an item is selected, RLevel is the source name before its
                                ' first hyphen ("Domains-Trust" gives InStr = 8, so "Domains") and
                                ' the host input option is stored. Otherwise RLevel is fixed to
                                ' "Reports", Option is set to "Selected" and no host input option
                                ' is written.
                                If pbolItemSelected Then
                                    objRecordSet("Src Name") = strTextTemp
                                    objRecordSet("RLevel") = Mid(strDestNodeName, 1, InStr(strDestNodeName, "-") - 1)
                                    objRecordSet("STab") = strDestNodeName
                                    objRecordSet("Host Input Option") = pintHostInputOption
                                Else
                                    objRecordSet("Src Name") = strTextTemp
                                    objRecordSet("RLevel") = "Reports"
                                    objRecordSet("STab") = strDestNodeName
                                    objRecordSet("Option") = "Selected"
                                End If

                                ' Each row is committed as soon as it is built, so rows saved
                                ' before an error stay in the table.
                                objRecordSet.Update()

                            End If
                        End If

                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' bolIsDomainReport is reused here, after CheckDomainTrustNodes has
                        ' already read it, as the True flag passed to CloseRecordset.
                        bolIsDomainReport = True
                        mGlob.CloseRecordset(objRecordSet, bolIsDomainReport)
                    Else
                        mGlob.CloseRecordsetEx(objRecordSet)
                    End If
                End If
            Next

            ' The connection is closed by the routine that matches the backend that opened it, and
            ' only when the open succeeded.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConn)
            Else
                mGlob.CloseDBConnectionEx(objConn)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Follows the same flow as SaveScheduleEntries, but has no "Domains-Trust" check, so every
    ''' source node's rows are deleted and rewritten. The full destination node Name is stored as
    ''' Src Name instead of the extracted text.
    ''' </summary>
    Private Sub SaveScheduleEntriesFallback(ByRef pobjSourceTreeView As Object, ByRef pobjDestTreeView As Object, ByRef pbolItemSelected As Boolean, ByRef pintHostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, Optional ByVal sReportName As String = "", Optional ByVal intlevel As NTFSManagerCommon.ScanProfileTypeEnum = NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown)
        Dim bolIsDomain As Boolean
        Dim bolIsNeedToDeleteDomainEntry As Boolean

        Dim lngSourNodes As Short
        Dim strSelectedItem As String = String.Empty
        Dim strDestNodeName As String
        Dim lngDestSubNodes As Short
        Dim strTextTemp As String
        Dim objConn As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim bolRetVal As Boolean
        Dim strReportName As String
        Dim strTablePrefix As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConn = CreateObject("ADODB.Connection")
            bolRetVal = mGlob.OpenConnection(objConn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bolRetVal = mGlob.OpenDBConnectionEx(objConn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTablePrefix = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If bolRetVal Then

            For lngSourNodes = 0 To pobjSourceTreeView.Nodes.Count - 1

                strSelectedItem = pobjSourceTreeView.Nodes(lngSourNodes).Name

                objConn.Execute("Delete from [" & strTablePrefix & "tblSchedules] where [STab] = " & mGlob.Quotes(strSelectedItem), , mGlob.adExecuteNoRecords)

                strReportName = Nothing
                bolIsNeedToDeleteDomainEntry = True

                DomainTreeHelpers.SaveReportHostInputOption(strSelectedItem, strReportName, bolIsNeedToDeleteDomainEntry, pintHostInputOption, sReportName, intlevel)

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecordSet = CreateObject("ADODB.Recordset")
                    bolRetVal = mGlob.OpenRecordSet(objRecordSet, "Select * from tblSchedules where 1=2", objConn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    bolRetVal = mGlob.OpenRecordsetEx(objConn, objRecordSet, "Select * from [" & strTablePrefix & "tblSchedules] where 1=2")
                End If

                If bolRetVal Then

                    For lngDestSubNodes = 0 To pobjDestTreeView.Nodes.Count - 1

                        strTextTemp = vbNullString

                        strDestNodeName = pobjDestTreeView.Nodes(lngDestSubNodes).Name
                        strTextTemp = Mid(strDestNodeName, InStr(strDestNodeName, "\") + 1)

                        ' The filter tests the full node name, so a blank name or the placeholder
                        ' node adds no row.
                        If Not (mGlob.ISEmpty(strDestNodeName)) And Not (strDestNodeName.ToLower = "No Servers/Workstations found".ToLower) Then
                            objRecordSet.AddNew()

                            If pbolItemSelected Then
                                objRecordSet("Src Name") = strDestNodeName
                                ' RLevel is taken from the selected source name up to its first
                                ' hyphen, the same rule the main save routine uses.
                                objRecordSet("RLevel") = Mid(strSelectedItem, 1, InStr(strSelectedItem, "-") - 1)
                                objRecordSet("STab") = strSelectedItem
                                objRecordSet("Host Input Option") = pintHostInputOption
                            Else
                                objRecordSet("Src Name") = strDestNodeName
                                objRecordSet("RLevel") = "Reports"
                                objRecordSet("STab") = strSelectedItem
                                objRecordSet("Option") = "Selected"
                            End If

                            objRecordSet.Update()

                        End If
                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' bolIsDomain is only used here, as the flag passed to CloseRecordset.
                        bolIsDomain = True
                        mGlob.CloseRecordset(objRecordSet, bolIsDomain)
                    Else
                        mGlob.CloseRecordsetEx(objRecordSet)
                    End If

                End If

            Next

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConn)
            Else
                mGlob.CloseDBConnectionEx(objConn)
            End If

        End If

    End Sub

    ''' <summary>
    ''' When _fillUnchecked is set, the whole tree is searched depth-first and the search stops at
    ''' the first checked node. Otherwise the result is True only when _checkedNodeCount is exactly
    ''' 1, so counts of 0 or of 2 or more return False.
    ''' </summary>
    Private Function HasCheckedNode() As Boolean
        Dim t As TreeNode
        If Me._fillUnchecked Then
            For Each t In Me.tvwEnterprise.Nodes()
                If t.Checked = True Then
                    HasCheckedNode = True
                    Exit For
                End If
                ' The function's own return variable is passed by reference, so the recursive scan
                ' sets the result directly.
                ScanCheckedNodes(t, HasCheckedNode)
                If HasCheckedNode = True Then
                    Exit For
                End If
            Next
        Else
            If Me._checkedNodeCount = 1 Then
                HasCheckedNode = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets bolRetVal when tn or any node below it is checked, and stops descending at the first
    ''' hit. It never resets the flag to False, so callers must start with False.
    ''' </summary>
    Private Sub ScanCheckedNodes(ByVal tn As System.Windows.Forms.TreeNode, ByRef bolRetVal As Boolean)
        Dim t As TreeNode
        If tn.Checked = True Then
            bolRetVal = True
            Exit Sub
        End If
        For Each t In tn.Nodes
            ScanCheckedNodes(t, bolRetVal)
            If (bolRetVal = True) Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Activated fires every time the form regains focus. The _isLoaded guard makes the loading
    ''' below run only once.
    ''' </summary>
    Private Sub HandleActivated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        Dim strReportName As String
        On Error GoTo ErrHnd
        If Not _isLoaded Then
            Me._isLoaded = True
            Me.Refresh()
            My.Forms.MainForm.MessageLabel.Text = "Loading available domains..."

            Me._allowDomainSelection = Me.gobjReportInfo.AllowDomainSelection
            ' A MaximumServerSelection of -1 turns on the full-tree check in HasCheckedNode.
            Me._fillUnchecked = Me.gobjReportInfo.MaximumServerSelection = -1

            ' With domain selection allowed, the tree is filled in "unchecked" mode and OK becomes
            ' the default button. Otherwise it is filled in "computers" mode and OK is not the
            ' default.
            If Me.gobjReportInfo.AllowDomainSelection Then
                DomainTreeHelpers.FillTreeWithDomainsEX(Me.tvwEnterprise, Me.gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                Microsoft.VisualBasic.Compatibility.VB6.Support.SetDefault(Me.cmdOK, True)
            Else
                DomainTreeHelpers.FillTreeWithDomainsEX(Me.tvwEnterprise, Me.gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                Microsoft.VisualBasic.Compatibility.VB6.Support.SetDefault(Me.cmdOK, False)
            End If

            ' When selection is limited, the selected node stays highlighted after the tree loses
            ' focus.
            If Me._fillUnchecked = False Then
                Me.tvwEnterprise.HideSelection = False
            Else
                Me.tvwEnterprise.HideSelection = True
            End If

            My.Forms.MainForm.MessageLabel.Text = ""
            ' For reports other than search reports, the name is the part after the first "|":
            ' "Cat|Report" gives "Report". With no "|", InStr returns 0 and Mid starts at 1, so
            ' the whole name is kept.
            If Me.gobjReportInfo.IsSearchReport = False Then
                strReportName = Mid(Me.gobjReportInfo.ReportName, (InStr(Me.gobjReportInfo.ReportName, "|") + 1))
            Else
                strReportName = Me.gobjReportInfo.TempReportName
            End If
            ' Profiles are loaded before LoadSelectedScanProfile runs, so the combo already has
            ' entries to select from.
            DomainTreeHelpers.LoadSavedProfiles(Me.cboScanProfiles)
            ' Restoring saved hosts depends on the input option. Network input restores domain
            ' reports and standard server reports through LoadScheduledHosts, and search reports
            ' through CheckHostsForTask. Permissions reports restore nothing.
            If Me._hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If Me.gobjReportInfo.IsDomainReport Then
                    My.Forms.MainForm.MessageLabel.Text = "Loading selected domains..."

                    Me.LoadScheduledHosts(Me.tvwEnterprise, strReportName, Me.gobjReportInfo.IsStandardReport)

                Else
                    If Me.gobjReportInfo.IsSearchReport = True Then
                        My.Forms.MainForm.MessageLabel.Text = "Loading selected servers..."
                        Me.CheckHostsForTask(Me.tvwEnterprise, Me.gobjReportInfo.TempReportName)
                    Else
                        My.Forms.MainForm.MessageLabel.Text = "Loading selected servers..."
                        If Not (Me.gobjReportInfo.IsPermissionsReport) Then
                            Me.LoadScheduledHosts(Me.tvwEnterprise, strReportName, False)
                        End If
                    End If
                End If
            ElseIf Me._hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                DomainTreeHelpers.LoadSelectedScanProfile(Me._hostInputValue, Me.cboScanProfiles)
            End If

            My.Forms.MainForm.MessageLabel.Text = ""

            ' The first node is scrolled into view only when the tree holds more than one node.
            If Me.tvwEnterprise.Nodes.Count > 1 Then
                Me.tvwEnterprise.Nodes.Item(0).EnsureVisible()
            End If
        End If

' Both the normal path and the error path end here, so LockWindowUpdate(0) and the cursor reset
' always run.
ExitHandler:
        mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub
ErrHnd:
        ' The error is logged with its number and description, and Resume ExitHandler clears it so
        ' the cleanup above still runs.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterprise", "Form_Activate")
        Resume ExitHandler
    End Sub


End Class
End Namespace
