' Lets the user choose the criteria for one scheduled report and writes the choice back into
' gReportSettings. On load, CreateCriteriaTree fills the first-criteria tree from a late-bound
' Reports object. The number in the report title then decides whether a second-criteria tree or an
' accounts tree is filled, with the accounts tree also loaded from tbltCustomList rows.
' ReadSavedCriteriaSettings then ticks the entries saved earlier. OK runs IsItemChecked, then
' SaveCriteriaSettings, and marks the settings dirty. Nodes are keyed by their lower-cased text,
' and the later lookups rely on that.
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Namespace ReportScheduling
Friend Class CriteriaSettingsForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Must be assigned before the form loads, because Load reads ReportName from it. OK and Cancel
    ''' write the criteria and IsDirty back into it.
    ''' </summary>
    Public gReportSettings As ExportSettings2

    Private Sub CreateCriteriaTree(ByRef pstrTitle As String)

        Dim blnMultiSelect As Boolean
        Dim shtReportVal As Short
        Dim objReports As Object
        Dim strCriteria1() As String
        Dim x As Short
        Dim tvwCriteria As System.Windows.Forms.TreeView = Nothing
        Dim strKey As String
        Dim strFileName As String
        Dim nd As System.Windows.Forms.TreeNode = Nothing
        Dim blnAdded As Boolean
        Dim strCriteria1ResName As String
        Dim obj As Object = Nothing
        Dim rs As Object = Nothing
        Dim booRet As Boolean = False
        Dim booOpen As Boolean = False


        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        tvwCriteria1.Nodes.Clear()

        objReports = New NTFSManagerAnalyser.Reports
        objReports.GObj_DataHandler = GObj_DataHandler
        ' Sets the shared data handler's tab string to "Reports-" plus the title before any report
        ' data is requested.
        GObj_DataHandler.GStr_Tab = "Reports" & "-" & pstrTitle

        txtReportName.Text = objReports.GetReportName(gReportSettings.ReportName)

        strCriteria1 = VB6.CopyArray(objReports.GetCriteria1())

        ' Each node key is the lower-cased text, so ReadSavedCriteriaSettings can later find a
        ' node with LCase(Trim(saved value)).
        For x = 0 To UBound(strCriteria1)
            tvwCriteria1.Nodes.Add(LCase(strCriteria1(x)), strCriteria1(x))
        Next

        ' The array is cleared here so the same variable can be reused for the second-criteria
        ' list.
        Erase strCriteria1

        lblCriteria1.Text = objReports.GetCriteria1Caption()

        blnMultiSelect = objReports.IsCriteria2Required(pstrTitle)
        ' The report number comes from the title with "Report" removed, for example "Report150"
        ' gives 150. CShort raises an error if what remains is not numeric.
        shtReportVal = CShort(Replace(pstrTitle, "Report", ""))


        ' Below 100 shows the input tree, 101 to 299 shows the groups list, and 100 or anything
        ' from 300 hides both. lblCriteria2 is shared by both Show methods, so the second call
        ' decides whether it is visible.
        If shtReportVal < 100 Then
            ShowGroupsList(False)
            ShowInputSettings(blnMultiSelect)
        ElseIf shtReportVal > 100 And shtReportVal < 300 Then
            ShowInputSettings(False)
            ShowGroupsList(True)
        Else
            ShowInputSettings(False)
            ShowGroupsList(False)
        End If

        ' This picks the same target tree as the branch above. blnAdded marks the accounts case,
        ' which also needs rows from tbltCustomList.
        blnAdded = False
        If shtReportVal < 100 Then
            tvwCriteria = tvwCriteria2
        ElseIf shtReportVal > 100 And shtReportVal < 300 Then
            tvwCriteria = tvwAccounts
            blnAdded = True
        End If

        If Not tvwCriteria Is Nothing Then tvwCriteria.Nodes.Clear()

        ' The second list, and the stored custom rows inside this block, are only loaded when the
        ' report requires a second criterion.
        If blnMultiSelect AndAlso Not tvwCriteria Is Nothing Then

            strCriteria1 = VB6.CopyArray(objReports.GetCriteria2())
            For x = 0 To UBound(strCriteria1)
                strKey = LCase(strCriteria1(x))
                tvwCriteria.Nodes.Add(strKey, strCriteria1(x))
            Next

            fraCriteria2.Text = objReports.GetCriteria2Caption()
            lblCriteria2.Text = objReports.GetCriteria2Caption()

        End If

        ' The MDB path opens a plain ADO connection. The SQL path prefixes the table name with the
        ' handler's resource name. If the backend is neither, booOpen stays False and nothing is
        ' read.
        If blnAdded = True Then
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                obj = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")
                booOpen = mGlob.OpenConnection(obj, GObj_DataHandler.DbName("TempScheduleInfo"))
                If booOpen = True Then
                    booRet = mGlob.OpenRecordSet(rs, "Select * from tbltCustomList where ReportID = " & mGlob.Quotes(pstrTitle), obj, _
                            DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)
                End If
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                booOpen = mGlob.OpenDBConnectionEx(obj, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                strCriteria1ResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                If booOpen = True Then
                    booRet = mGlob.OpenRecordsetEx(obj, rs, "Select * from [" & strCriteria1ResName & "tbltCustomList] " & _
                        "where ReportID = " & mGlob.Quotes(pstrTitle))
                End If
            End If
            If booOpen = True Then
                If booRet = True Then
                    ' Rows with empty NodeText are skipped. Each added node keeps its NodeTag in
                    ' Tag, and cmdRemove and SaveCriteriaSettings rely on that tag.
                    Do While Not rs.EOF
                        strFileName = LCase(rs("NodeText").Value)
                        If mGlob.ISEmpty(CStr(rs("NodeText").Value)) = False Then
                            nd = tvwCriteria.Nodes.Add(strFileName, CStr(rs("NodeText").Value))
                            nd.Tag = rs("NodeTag").Value
                        End If
                        rs.MoveNext()
                    Loop
                    ' The recordset is closed only when it opened, but the connection is closed
                    ' whenever it opened.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        mGlob.CloseRecordset(rs, True)
                    ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        mGlob.CloseRecordsetEx(rs)
                    End If
                End If
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(obj)
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.CloseDBConnectionEx(obj)
                End If
            End If


        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Shares lblCriteria2 with ShowInputSettings, so call order matters wherever both are used.
    ''' </summary>
    Private Sub ShowGroupsList(ByVal pblnValue As Boolean)
        fraGroupsList.Visible = pblnValue
        tvwAccounts.Visible = pblnValue
        lblCriteria2.Visible = pblnValue
    End Sub

    Private Sub ShowInputSettings(ByVal pblnValue As Boolean)
        fraCriteria2.Visible = pblnValue
        tvwCriteria2.Visible = pblnValue
        lblCriteria2.Visible = pblnValue
    End Sub

    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        ' The dialog receives a reference to the live accounts tree. Setting the default instance
        ' to Nothing means the next use creates a new form.
        My.Forms.AddGroupForm.gAcctNamesTree = tvwAccounts
        My.Forms.AddGroupForm.ShowDialog()
        My.Forms.AddGroupForm = Nothing
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' IsDirty False tells the caller to ignore this session.
        gReportSettings.IsDirty = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds pipe-joined strings from checked nodes. For example, if "Read" and "Write" are
    ''' checked in the first tree, Criteria1 becomes "Read|Write".
    ''' </summary>
    Private Sub SaveCriteriaSettings(ByRef pstrTitle As String)
        Dim strCriteria1 As String
        Dim strCriteria2 As String
        Dim shtReportVal As Short
        Dim tvw As System.Windows.Forms.TreeView = Nothing
        Dim x As Short
        Dim strFileFullName As String
        Dim blnSelected As Boolean
        Dim strNodeTag As String

        strCriteria1 = ""
        strCriteria2 = ""
        strFileFullName = ""

        shtReportVal = CShort(Replace(pstrTitle, "Report", ""))

        If shtReportVal < 100 Then
            tvw = tvwCriteria2
        ElseIf shtReportVal > 100 And shtReportVal < 300 Then
            tvw = tvwAccounts
            blnSelected = True
        End If

        For x = 0 To tvwCriteria1.Nodes.Count - 1

            If tvwCriteria1.Nodes(x).Checked = True Then
                strCriteria1 = strCriteria1 & tvwCriteria1.Nodes(x).Text & "|"
            End If

        Next

        ' This removes the trailing "|". It relies on cmdOK having confirmed through IsItemChecked
        ' that at least one first-criteria node is checked, so the string is not empty.
        strCriteria1 = Microsoft.VisualBasic.Left(strCriteria1, Len(strCriteria1) - 1)
        gReportSettings.Criteria1 = strCriteria1

        ' If no second tree applies, the upper bound is -1 and the loop body never runs.
        For x = 0 To If(tvw Is Nothing, -1, tvw.Nodes.Count - 1)
            strNodeTag = CStr(tvw.Nodes(x).Tag)
            ' In the accounts case every tagged node is recorded, checked or not, as "text|tag,"
            ' in the custom groups list.
            If blnSelected = True And strNodeTag <> "" Then
                strFileFullName = strFileFullName & tvw.Nodes(x).Text & "|" & strNodeTag & ","
            End If
            If tvw.Nodes(x).Checked = True Then
                If blnSelected = True Then
                    ' A checked account is written as its tag followed by its text, or as ".."
                    ' plus the text when untagged. For example, untagged "Admins" gives
                    ' "..Admins".
                    strCriteria2 = strCriteria2 & IIf(strNodeTag = "", ".." & tvw.Nodes(x).Text, strNodeTag & tvw.Nodes(x).Text) & "|"
                Else
                    strCriteria2 = strCriteria2 & tvw.Nodes(x).Text & "|"
                End If
            End If
        Next

        ' Both values are overwritten only when something was collected; otherwise the earlier
        ' values in gReportSettings stay.
        If mGlob.ISEmpty(strFileFullName) = False Then
            strFileFullName = Microsoft.VisualBasic.Left(strFileFullName, Len(strFileFullName) - 1)
            gReportSettings.CustomGroupsList = strFileFullName
        End If

        If mGlob.ISEmpty(strCriteria2) = False Then
            strCriteria2 = Microsoft.VisualBasic.Left(strCriteria2, Len(strCriteria2) - 1)
            gReportSettings.Criteria2 = strCriteria2
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' The extra parentheses pass a temporary copy, so the ByRef parameters cannot change
        ' ReportName.
        If Me.IsItemChecked((gReportSettings.ReportName)) = False Then Exit Sub
        Me.SaveCriteriaSettings((gReportSettings.ReportName))
        gReportSettings.IsDirty = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each count stops at the first checked node, so it is effectively 0 or 1.
    ''' </summary>
    Private Function IsItemChecked(ByRef pstrTitle As String) As Boolean
        Dim intCheckedCritetia1 As Short
        Dim shtReportVal As Short
        Dim tvw As System.Windows.Forms.TreeView = Nothing
        Dim x As Short
        Dim intCheckedCritetia2 As Short
        Dim blnAns As Boolean
        intCheckedCritetia1 = 0
        For x = 0 To tvwCriteria1.Nodes.Count - 1
            If tvwCriteria1.Nodes(x).Checked = True Then
                intCheckedCritetia1 = intCheckedCritetia1 + 1
                Exit For
            End If
        Next
        shtReportVal = CShort(Replace(pstrTitle, "Report", ""))

        If shtReportVal < 100 Then
            tvw = tvwCriteria2
        ElseIf shtReportVal > 100 And shtReportVal < 300 Then
            tvw = tvwAccounts
        End If
        For x = 0 To If(tvw Is Nothing, -1, tvw.Nodes.Count - 1)
            If tvw.Nodes(x).Checked = True Then
                intCheckedCritetia2 = intCheckedCritetia2 + 1
                Exit For
            End If
        Next
        blnAns = intCheckedCritetia1 > 0

        If blnAns = False Then
            ' The message uses the label caption with its last character dropped.
            MsgBox("The selected criteria is invalid for " & Microsoft.VisualBasic.Left(lblCriteria1.Text, Len(lblCriteria1.Text) - 1),
                MsgBoxStyle.Exclamation, "NTFS Security Manager")
        ElseIf blnAns = True Then
            ' A second criterion is required only when its tree exists and is currently visible.
            If tvw Is Nothing = False Then
                If tvw.Visible = True Then
                    blnAns = intCheckedCritetia1 > 0 And intCheckedCritetia2 > 0
                    If blnAns = False Then
                        MsgBox("The selected criteria is invalid for " & Microsoft.VisualBasic.Left(lblCriteria2.Text, Len(lblCriteria2.Text) - 1),
                              MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    End If
                End If
            End If
        End If

        IsItemChecked = blnAns
    End Function

    Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click

        Dim strKey As String
        Dim nextKey As String = ""
        Dim reportid As String

        ' Only tagged nodes, meaning those loaded from or added to the custom list, can be
        ' removed. A Nothing tag also compares equal to "".
        If tvwAccounts.SelectedNode Is Nothing = True Then Exit Sub
        If tvwAccounts.SelectedNode.Tag = "" Then Exit Sub

        strKey = tvwAccounts.SelectedNode.Name

        ' A neighbour is chosen before removal: the next node, else the previous one. If it was
        ' the only node, nextKey stays "" and the lookup clears the selection.
        If tvwAccounts.Nodes(strKey).NextNode Is Nothing = True Then
            If Not tvwAccounts.Nodes(strKey).PrevNode Is Nothing Then nextKey = tvwAccounts.Nodes(strKey).PrevNode.Name
        Else
            nextKey = tvwAccounts.Nodes(strKey).NextNode.Name
        End If

        tvwAccounts.Nodes.RemoveByKey(strKey)
        reportid = gReportSettings.ReportName
        ' The key is the lower-cased text, so rows are matched against lcase of the stored column
        ' in both tables.
        mGlob.Zap("tbltCustomList", GObj_DataHandler.DbName("TempScheduleInfo"),
               "ReportID = " & mGlob.Quotes(reportid) & " and lcase(NodeText) = " & mGlob.Quotes(strKey))
        mGlob.Zap("tblCriteria2", GObj_DataHandler.DbName("TempScheduleInfo"),
               "ReportID = " & mGlob.Quotes(reportid) & " and lcase(Criteria2) = " & mGlob.Quotes(strKey))
        tvwAccounts.SelectedNode = tvwAccounts.Nodes(nextKey)

    End Sub

    Private Sub frmCriteria_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The trees must be built first, because reading saved settings ticks existing nodes by
        ' key.
        Me.CreateCriteriaTree((gReportSettings.ReportName))
        Me.ReadSavedCriteriaSettings((gReportSettings.ReportName))
    End Sub

    Private Sub ReadSavedCriteriaSettings(ByRef pstrTitle As String)
        ' Resume Next lets a saved value with no matching node, or a missing array, be skipped
        ' without stopping the rest.
        On Error Resume Next

        Dim blnIsCriteria2 As Boolean
        Dim objReports As Object
        Dim strCriteria1 As Object = Nothing
        Dim y As Short
        Dim obj As Object = Nothing
        Dim strCriteria2 As Object = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        objReports = Nothing

        objReports = New NTFSManagerAnalyser.Reports
        objReports.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports" & "-" & pstrTitle

        blnIsCriteria2 = objReports.IsCriteria2Required(pstrTitle)
        If blnIsCriteria2 = True Then
            ' When no second criterion is required, the second output goes into a throwaway
            ' variable and only the first list is used.
            DomainTreeHelpers.GetCriteriaSettings(pstrTitle, strCriteria1, strCriteria2, "")
        Else
            DomainTreeHelpers.GetCriteriaSettings(pstrTitle, strCriteria1, obj, "2")
        End If

        objReports = Nothing

        For y = 0 To UBound(strCriteria1)
            ' Saved first-criteria values are trimmed and lower-cased to match the node keys.
            tvwCriteria1.Nodes(LCase(Trim(strCriteria1(y)))).Checked = True
        Next

        If blnIsCriteria2 = True Then
            Dim blnIsGrpList As Boolean
            Dim shtReportVal As Short
            Dim tvwCriteria As System.Windows.Forms.TreeView = Nothing
            Dim strKey As String

            blnIsGrpList = False
            shtReportVal = CShort(Replace(pstrTitle, "Report", ""))

            If shtReportVal < 100 Then
                tvwCriteria = tvwCriteria2
            ElseIf shtReportVal > 100 And shtReportVal < 300 Then
                tvwCriteria = tvwAccounts
                blnIsGrpList = True
            End If

            ' Second-criteria values are lower-cased but not trimmed.
            For y = 0 To UBound(strCriteria2)
                If blnIsGrpList = False Then
                    strKey = LCase(strCriteria2(y))
                Else
                    ' For the groups list, the first two characters are dropped. For the ".." form
                    ' written by SaveCriteriaSettings, this gives back the node text, so
                    ' "..Admins" becomes "admins".
                    strKey = LCase(Mid(strCriteria2(y), 3))
                End If
                tvwCriteria.Nodes(strKey).Checked = True
            Next
        End If

        ' The cursor is reset even if earlier steps failed, because errors are resumed.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
End Class
End Namespace
