' Writes a report's host selection into the TempScheduleInfo store and, on first activation of the
' selection form, fills the enterprise tree and restores an earlier selection. Both save routines
' open a connection for the configured back end (an ADODB connection for MDB, the Ex helpers plus
' a table-name prefix for SQL). For every node of the report tree they then clear that tab's rows
' in tblSchedules, record the host input option through DomainTreeHelpers, and add one row per
' host node. HasCheckedServer walks tvwEnterprise with the recursive FindCheckedServer, but only
' when _checkAllShares is set; LoadEnterpriseTree sets that flag from MaximumServerSelection.
#Region "Imports"

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon

#End Region

Namespace ReportScheduling

Partial Friend Class ShareSelectionForm

    Inherits System.Windows.Forms.Form

#Region " User Defined Functions Starts Here"

    ''' <summary>
    ''' Reads host names from node Text when the Name has no backslash, otherwise from the Name
    ''' between its first character and the first backslash. Example: Name "#SRV1\D$" has "\" at
    ''' position 6, so Mid(Name, 2, 4) gives "SRV1". Rows for the "Domains-Trust" tab are written
    ''' only when CheckDomainTrustNodes approves.
    ''' </summary>
    Private Sub SaveReportHostInputs(ByRef ReportTree As Object, ByRef HostTree As Object, ByRef SaveHostInput As Boolean, ByRef HostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, Optional ByVal ScanProfileName As String = "", Optional ByVal ListType As NTFSManagerCommon.ScanProfileTypeEnum = NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown)

        Dim TrustNodesOK, TabSaveOK, LocalSaveOK As Boolean
        Dim ParentCount, ChildCount As Int16
        Dim ADOConnLocal As Object = Nothing
        Dim ADORsForData As Object = Nothing
        LocalSaveOK = False
        Dim RecordsetOK As Boolean = False
        Dim SrcName, ParentTab As String
        Dim SQLTBN As String = String.Empty

        ' When this is False, the "Domains-Trust" tab is neither cleared nor refilled.
        ' SaveReportHostInputOption is still called for it, and its empty recordset is still
        ' opened and closed.
        TrustNodesOK = CheckDomainTrustNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport)

        ' If the back end is neither MDB nor SQL, LocalSaveOK stays False and nothing is deleted
        ' or written. For MDB, SQLTBN stays empty, so the DELETE targets plain [tblSchedules].
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ADOConnLocal = CreateObject("ADODB.Connection")
            LocalSaveOK = mGlob.OpenConnection(ADOConnLocal, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            LocalSaveOK = mGlob.OpenDBConnectionEx(ADOConnLocal, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            SQLTBN = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If LocalSaveOK Then
            ' The counters are Int16, so converting Nodes.Count - 1 overflows once a tree holds
            ' more than 32768 nodes.
            For ParentCount = 0 To CType(ReportTree.Nodes.Count - 1, Int16)
                ParentTab = ReportTree.Nodes(ParentCount).Name

                TabSaveOK = True
                If ParentTab = "Domains-Trust" Then
                    TabSaveOK = TrustNodesOK
                End If

                If TabSaveOK Then
                    ' Clearing the tab first means saving the same tab twice replaces its rows
                    ' rather than duplicating them.
                    ADOConnLocal.Execute("Delete from [" & SQLTBN & "tblSchedules] where [STab] = " & mGlob.Quotes(ParentTab), , mGlob.adExecuteNoRecords)
                End If

                'UseTempTables 
                DomainTreeHelpers.SaveReportHostInputOption(ParentTab, Nothing, True, HostInputOption, ScanProfileName, ListType)
                'otherwise it will get inserted in permanent table only

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ADORsForData = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 returns no rows but carries the table's columns, so the
                    ' recordset serves only as a target for AddNew and Update.
                    RecordsetOK = mGlob.OpenRecordSet(ADORsForData, "Select * from tblSchedules where 1=2", ADOConnLocal, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    RecordsetOK = mGlob.OpenRecordsetEx(ADOConnLocal, ADORsForData, "Select * from [" & SQLTBN & "tblSchedules] where 1=2")
                End If

                If RecordsetOK Then

                    For ChildCount = 0 To CType(HostTree.Nodes.Count - 1, Int16)

                        If InStr(HostTree.Nodes(ChildCount).Name, "\") = 0 Then
                            SrcName = HostTree.Nodes(ChildCount).Text
                        Else
                            SrcName = Mid(HostTree.Nodes(ChildCount).Name, 2, InStr(HostTree.Nodes(ChildCount).Name, "\") - 2)
                        End If

                        If TabSaveOK Then
                            ' Empty names and the placeholder node "No Servers/Workstations found"
                            ' (compared case-insensitively) produce no row. Because And is not
                            ' short-circuiting, both tests are always evaluated.
                            If Not mGlob.ISEmpty(SrcName) And Not (SrcName.ToLower() = "No Servers/Workstations found".ToLower()) Then
                                ADORsForData.AddNew()
                                ' SaveHostInput picks the row shape. A host-input row stores the
                                ' option and a level taken from the tab name. A report row gets
                                ' the fixed level "Reports" and Option "Selected".
                                If SaveHostInput Then
                                    ADORsForData("Src Name") = SrcName
                                    ' RLevel is the tab name up to its first hyphen:
                                    ' "Domains-Trust" has "-" at position 8, so Mid(…, 1, 7) gives
                                    ' "Domains".
                                    ADORsForData("RLevel") = Mid(ParentTab, 1, InStr(ParentTab, "-") - 1)
                                    ADORsForData("STab") = ParentTab
                                    ADORsForData("Host Input Option") = HostInputOption
                                Else
                                    ADORsForData("Src Name") = SrcName
                                    ADORsForData("RLevel") = "Reports"
                                    ADORsForData("STab") = ParentTab
                                    ADORsForData("Option") = "Selected"
                                End If
                                ADORsForData.Update()
                            End If
                        End If

                    Next

                    ' Each recordset is closed with the helper that matches how it was opened,
                    ' once per report tab.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(ADORsForData, True)
                    Else
                        mGlob.CloseRecordsetEx(ADORsForData)
                    End If
                End If

            Next

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(ADOConnLocal)
            Else
                mGlob.CloseDBConnectionEx(ADOConnLocal)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as SaveReportHostInputs with two differences: every tab is cleared and refilled
    ''' without a trust-node check, and each host node's Name is stored exactly as it is.
    ''' </summary>
    Private Sub SaveReportHostInputsFromTree(ByRef ReportTree As Object, ByRef HostTree As Object, ByRef SaveHostInput As Boolean, ByRef HostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, Optional ByVal ScanProfileName As String = "", Optional ByVal ListType As NTFSManagerCommon.ScanProfileTypeEnum = NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown)

        Dim LocalSaveOK As Boolean
        Dim ParentCount, ChildCount As Int16
        Dim ADOConnLocal As Object = Nothing
        Dim ADORsForData As Object = Nothing
        LocalSaveOK = False
        Dim RecordsetOK As Boolean = False
        Dim SrcName, ParentTab As String
        Dim SQLTBN As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ADOConnLocal = CreateObject("ADODB.Connection")
            LocalSaveOK = mGlob.OpenConnection(ADOConnLocal, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            LocalSaveOK = mGlob.OpenDBConnectionEx(ADOConnLocal, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            SQLTBN = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If LocalSaveOK Then
            For ParentCount = 0 To CType(ReportTree.Nodes.Count - 1, Int16)
                ParentTab = ReportTree.Nodes(ParentCount).Name

                ADOConnLocal.Execute("Delete from [" & SQLTBN & "tblSchedules] where [STab] = " & mGlob.Quotes(ParentTab), , mGlob.adExecuteNoRecords)

                DomainTreeHelpers.SaveReportHostInputOption(ParentTab, Nothing, True, HostInputOption, ScanProfileName, ListType)

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ADORsForData = CreateObject("ADODB.Recordset")
                    RecordsetOK = mGlob.OpenRecordSet(ADORsForData, "Select * from tblSchedules where 1=2", ADOConnLocal, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    RecordsetOK = mGlob.OpenRecordsetEx(ADOConnLocal, ADORsForData, "Select * from [" & SQLTBN & "tblSchedules] where 1=2")
                End If

                If RecordsetOK Then

                    For ChildCount = 0 To CType(HostTree.Nodes.Count - 1, Int16)
                        ' Unlike SaveReportHostInputs, the Name is not cut at a backslash, so
                        ' share-style names are saved whole.
                        SrcName = HostTree.Nodes(ChildCount).Name

                        If Not mGlob.ISEmpty(SrcName) And Not (SrcName.ToLower() = "No Servers/Workstations found".ToLower()) Then
                            ADORsForData.AddNew()
                            If SaveHostInput Then
                                ADORsForData("Src Name") = SrcName
                                ADORsForData("RLevel") = Mid(ParentTab, 1, InStr(ParentTab, "-") - 1)
                                ADORsForData("STab") = ParentTab
                                ADORsForData("Host Input Option") = HostInputOption
                            Else
                                ADORsForData("Src Name") = SrcName
                                ADORsForData("RLevel") = "Reports"
                                ADORsForData("STab") = ParentTab
                                ADORsForData("Option") = "Selected"
                            End If
                            ADORsForData.Update()
                        End If

                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(ADORsForData, True)
                    Else
                        mGlob.CloseRecordsetEx(ADORsForData)
                    End If
                End If

            Next

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(ADOConnLocal)
            Else
                mGlob.CloseDBConnectionEx(ADOConnLocal)
            End If
        End If

    End Sub

    ''' <summary>
    ''' In all-shares mode, the result is True when any node in tvwEnterprise is checked ("checked1"
    ''' image) and tagged server, scanserver or rootscan, or has a tag starting with the marker
    ''' prefix. Otherwise the result is True only when _checkedNodeCount is exactly 1. The result is
    ''' False by default.
    ''' </summary>
    Private Function HasCheckedServer() As Boolean

        Dim ParentNode As TreeNode

        Dim tag As String

        If _checkAllShares Then
            For Each ParentNode In tvwEnterprise.Nodes

                ' ParentNode.Tag is an Object, so copying it into a String lets StartsWith run on
                ' it.
                tag = ParentNode.Tag
                If ParentNode.ImageKey = "checked1" Then
                    If (ParentNode.Tag = "server" Or ParentNode.Tag = "scanserver" Or ParentNode.Tag = "rootscan" Or tag.StartsWith("*$^&@")) Then
                        HasCheckedServer = True
                        Exit For
                    End If
                End If

                ' The recursive search tests the root node again and then its descendants. It
                ' writes straight into the function's return value, which stops the outer loop at
                ' the first match.
                FindCheckedServer(ParentNode, HasCheckedServer)
                If HasCheckedServer Then
                    Exit For
                End If

            Next
        Else
            If _checkedNodeCount = 1 Then HasCheckedServer = True
        End If

    End Function

    ''' <summary>
    ''' Depth-first search that sets AnyNodeChecked to True at the first checked server-like node
    ''' and unwinds. It never sets the flag back to False, so callers must pass in False.
    ''' </summary>
    Private Sub FindCheckedServer(ByVal ParentNode As TreeNode, ByRef AnyNodeChecked As Boolean)
        Dim ChildNode As TreeNode

        Dim tag As String

        tag = ParentNode.Tag
        If ParentNode.ImageKey = "checked1" Then
            ' These are the same tag rules as HasCheckedServer. Any change has to be made in both
            ' places, or the two checks will disagree.
            If (ParentNode.Tag = "server" Or ParentNode.Tag = "scanserver" Or ParentNode.Tag = "rootscan" Or tag.StartsWith("*$^&@")) Then
                AnyNodeChecked = True
                Exit Sub
            End If
        End If

        For Each ChildNode In ParentNode.Nodes
            FindCheckedServer(ChildNode, AnyNodeChecked)
            If AnyNodeChecked Then
                Exit For
            End If
        Next
    End Sub

#End Region

#Region "Form Activated Starts Here"

    ''' <summary>
    ''' Activated fires every time the form regains focus. _isLoaded limits tree filling and
    ''' selection restoring to the first activation, so later activations do not reload or reset the
    ''' user's checks.
    ''' </summary>
    Private Sub LoadEnterpriseTree(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        On Error GoTo ErrHandler

        Dim ScanProfileName As String

        If Not _isLoaded Then
            _isLoaded = True

            Me.Refresh()

            My.Forms.MainForm.MessageLabel.Text = "Loading available domains..."

            _allowDomainSelection = gobjReportInfo.AllowDomainSelection
            ' A MaximumServerSelection of -1 turns on all-shares mode, which HasCheckedServer uses
            ' to choose between walking the tree and using the checked-node count.
            _checkAllShares = gobjReportInfo.MaximumServerSelection = -1

            ' AllowDomainSelection decides whether nodes are loaded with "unchecked" or
            ' "computers" state, and which SetDefault mode cmdOK gets.
            If gobjReportInfo.AllowDomainSelection Then
                DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False, True)
                DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                SetDefault(cmdOK, True)
            Else
                DomainTreeHelpers.FillTreeWithScanProfileComputersWithDomains(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, True, "computers", False, True)
                DomainTreeHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                SetDefault(cmdOK, False)
            End If

            If _checkAllShares Then
                tvwEnterprise.HideSelection = False
            Else
                tvwEnterprise.HideSelection = False
            End If

            My.Forms.MainForm.MessageLabel.Text = ""

            If gobjReportInfo.IsSearchReport = False Then
                ' The profile name is the text after the first "|" in ReportName: "Audit|Profile1"
                ' gives "Profile1". With no "|", InStr returns 0, Mid starts at 1, and the whole
                ' name is used.
                ScanProfileName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
            Else
                ScanProfileName = gobjReportInfo.TempReportName
            End If

            'Load saved profiles
            DomainTreeHelpers.LoadSavedProfiles(cboScanProfiles)

            ' The restore path depends on _hostInputOption. Network input restores domain checks,
            ' search-task hosts or scheduled hosts, depending on the report kind. Scan-profile
            ' input only selects _profileName in cboScanProfiles, after LoadSavedProfiles has
            ' filled it.
            If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If gobjReportInfo.IsDomainReport Then
                    My.Forms.MainForm.MessageLabel.Text = "Loading selected domains..."
                    LoadDomainHostChecks(tvwEnterprise, ScanProfileName, gobjReportInfo.IsStandardReport)
                Else
                    If gobjReportInfo.IsSearchReport Then
                        My.Forms.MainForm.MessageLabel.Text = "Loading selected servers..."
                        LoadTaskHostSelection(tvwEnterprise, gobjReportInfo.TempReportName)
                    Else
                        My.Forms.MainForm.MessageLabel.Text = "Loading selected servers..."
                        If gobjReportInfo.IsPermissionsReport = False Then
                            RestoreScheduledHostSelection(tvwEnterprise, ScanProfileName, gobjReportInfo.IsStandardReport)
                        Else

                        End If

                    End If
                End If
            ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                DomainTreeHelpers.LoadSelectedScanProfile(_profileName, cboScanProfiles)
            End If

            My.Forms.MainForm.MessageLabel.Text = ""

            ' When the tree has more than one root node, the first one is scrolled into view.
            If tvwEnterprise.Nodes.Count > 1 Then
                tvwEnterprise.Nodes.Item(0).EnsureVisible()
            End If
        End If

        GoTo ExitProc

' Errors are logged with their number and description, and Resume then sends control to ExitProc,
' so the handler does not rethrow.
ErrHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "Form_Activate")
        Resume ExitProc
ExitProc:
        ' Both the normal path and the error path reach ExitProc. Here LockWindowUpdate(0)
        ' releases any window-update lock and the cursor is set back to default.
        mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

#End Region

End Class

End Namespace
