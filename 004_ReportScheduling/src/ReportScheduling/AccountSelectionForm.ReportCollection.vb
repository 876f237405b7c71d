' Gathers report targets from the form's option buttons and tree views, saves them with
' SaveReportConfig, runs a collection through a late-bound NTFSManagerAnalyser.Reports object, and
' fills the grid from that object's query. GetTreeElements builds two arrays: arrPath holds
' "\\server" paths and arrPath2 holds domain names. Their used lengths are kept in the shared
' fields _columnWidth and _domainCheckedCount. RunCollect reads those two counters, not the array
' lengths, to decide which arrays to hand to Collect. When the report needs criteria, each checked
' account gets its own save and collect; otherwise a single collect covers every target.
Imports VB = Microsoft.VisualBasic
Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
    Inherits System.Windows.Forms.Form

    Sub GetTreeElements()
        ' An error on any line drops through to the next one, so the cursor reset and
        ' LockWindowUpdate(0) at the end are still reached.
        On Error Resume Next
        Dim Msg As String
        Dim intCount As Short
        Dim arrPath As Object = Nothing
        Dim rptQueryobj As Object = Nothing
        Dim rtnValue As String
        Dim hasCriteria As Boolean
        Dim retValue() As String
        Dim i As Short
        Dim j As Short
        Dim retValue3(0) As String
        Dim key As String
        Dim parentNode As TreeNode
        Dim childNode As TreeNode

        Dim arrPath2 As Object = Nothing
        Me.Refresh()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Window updates are locked with the form handle here and released with 0 at the end.
        Call mGlob.LockWindowUpdate(Me.Handle.ToInt32)

        ' There are three modes: optDomServers2 takes one typed server name, optDomServers1 takes
        ' the checked items in tvwDomServers, and the remaining case takes every top-level domain
        ' node.
        If optDomServers2.Checked = True Then

            _columnWidth = 1
            _domainCheckedCount = 0
            ' All backslashes are stripped before "\\" is prefixed, so "srv01" and "\\srv01" both
            ' become "\\srv01".
            Msg = "\\" & Replace(Trim(txtServerName.Text), "\", "")
            ' ReDim sets an upper bound, so arrPath gets two slots with the path in slot 0.
            ' arrPath2 gets one slot, and its count of 0 tells RunCollect to skip it.
            ReDim arrPath(_columnWidth)
            ReDim arrPath2(_domainCheckedCount)
            arrPath(_columnWidth - 1) = Msg
            Call mGlob.Zap("tblReportConfig", StartupHelpers.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
            ' A node named "Report250" yields 250, so the second argument to SaveReportConfig is
            ' True for numbers below 300.
            intCount = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
            Call SaveReportConfig(tvwInput.SelectedNode.Name, intCount < 300, arrPath)

        ElseIf optDomServers1.Checked = True Then

            _domainCheckedCount = 0
            _columnWidth = 0
            ReDim arrPath(_columnWidth)
            ReDim arrPath2(_domainCheckedCount)
            ' A checked parent adds its whole domain to arrPath2, while an unchecked parent adds
            ' each checked child as "\\" plus its text. For example, two checked children give
            ' _columnWidth 2 and arrPath ("\\A", "\\B", empty).
            parentNode = tvwDomServers.Nodes(0)

            i = 0
            j = 0
            Do Until parentNode Is Nothing
                childNode = parentNode.FirstNode
                If (parentNode.ImageKey = "checked") Then

                    _domainCheckedCount = _domainCheckedCount + 1
                    ReDim Preserve arrPath2(_domainCheckedCount)
                    arrPath2(_domainCheckedCount - 1) = parentNode.Text
                    j = j + 1

                Else

                    Do Until childNode Is Nothing
                        If childNode.ImageKey = "checked" Then

                            _columnWidth = _columnWidth + 1
                            ReDim Preserve arrPath(_columnWidth)
                            arrPath(_columnWidth - 1) = "\\" & childNode.Text
                            i = i + 1
                        End If
                        childNode = childNode.NextNode
                    Loop
                End If

                parentNode = parentNode.NextNode

            Loop

        Else

            _columnWidth = 0
            _domainCheckedCount = 0

            ' Every top-level domain node is added regardless of its check state.
            parentNode = tvwDomServers.Nodes(0)

            Do Until parentNode Is Nothing
                _domainCheckedCount = _domainCheckedCount + 1
                ReDim Preserve arrPath2(_domainCheckedCount)
                arrPath2(_domainCheckedCount - 1) = parentNode.Text
                parentNode = parentNode.NextNode

            Loop

            Call mGlob.Zap("tblReportConfig", StartupHelpers.GObj_DataHandler.DbName("Reports"), "TaskName is null")
            intCount = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))
            ' SaveReportConfig runs only when at least one domain node exists.
            If _domainCheckedCount > 0 Then

                Call SaveReportConfig(tvwInput.SelectedNode.Name, intCount < 300, arrPath2)
            End If
        End If

        ' rptQueryobj is declared As Object, so its members are resolved at run time.
        rptQueryobj = New NTFSManagerAnalyser.Reports
        rptQueryobj.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name

        ' With criteria, each checked account in tvwAccounts is saved and collected on its own
        ' pass.
        hasCriteria = rptQueryobj.IsCriteriaRequiredToCollect(tvwInput.SelectedNode.Name)
        If (hasCriteria = True) Then

            j = 0
            For i = 0 To tvwAccounts.Nodes.Count - 1
                rtnValue = ""
                If tvwAccounts.Nodes(i).Checked = True Then
                    ReDim retValue(1)
                    retValue(0) = ""
                    key = tvwAccounts.Nodes(i).Tag
                    If (key = "") Then
                        rtnValue = tvwAccounts.Nodes(i).Text
                    Else
                        rtnValue = Mid(tvwAccounts.Nodes(i).Text, InStr(tvwAccounts.Nodes(i).Text, "\") + 1)
                    End If
                    retValue(0) = IIf(key = "", ".." & rtnValue, key & rtnValue)

                    ' A Tag starting with "D" sends the text before the backslash to GetDCName. A
                    ' nonblank result is saved as one server path; a blank one saves the domain
                    ' name in arrPath2 instead.
                    If VB.Left(key, "1") = "D" Then
                        _domainCheckedCount = 0
                        _columnWidth = 0
                        retValue3(0) = Mid(tvwAccounts.Nodes(i).Text, 1, InStr(tvwAccounts.Nodes(i).Text, "\") - 1)
                        retValue3(0) = GetDCName(retValue3(0))

                        If Len(Trim(retValue3(0))) <> 0 Then
                            _columnWidth = 1
                            ReDim arrPath(0)
                            arrPath(0) = "\\" & retValue3(0)
                            Call SaveReportConfig(tvwInput.SelectedNode.Name, False, arrPath)
                        Else
                            _domainCheckedCount = 1
                            _columnWidth = 0
                            ReDim arrPath2(_domainCheckedCount)
                            arrPath2(0) = Mid(tvwAccounts.Nodes(i).Text, 1, InStr(tvwAccounts.Nodes(i).Text, "\") - 1)
                            Call SaveReportConfig(tvwInput.SelectedNode.Name, False, arrPath2)
                        End If

                    ElseIf VB.Left(key, "1") = "S" Then
                        ' A Tag starting with "S" treats the text before the backslash as the
                        ' server name.
                        _domainCheckedCount = 0
                        _columnWidth = 1
                        ReDim arrPath(0)
                        arrPath(0) = "\\" & Mid(tvwAccounts.Nodes(i).Text, 1, InStr(tvwAccounts.Nodes(i).Text, "\") - 1)
                        Call SaveReportConfig(tvwInput.SelectedNode.Name, False, arrPath)
                    End If
                    j = j + 1

                    ' For a Tag starting with neither letter, both arrays and counters keep
                    ' whatever the previous step left.
                    If retValue(0) <> "" Then Call RunCollect(True, arrPath2, arrPath, retValue)


                End If
            Next
        Else
            Call RunCollect(False, arrPath2, arrPath)
        End If

        ' This MergeColumn2 value also decides the sort flag passed to FillDGrid.
        StartupHelpers.gblnSortColumn2 = rptQueryobj.MergeColumn2

        DomainTreeHelpers.FillDGrid(StartupHelpers.GObj_DataHandler.GGrid, rptQueryobj.Query, StartupHelpers.GObj_DataHandler.DbName("Reports"), rptQueryobj.GetGridHeader, StartupHelpers.gblnSortColumn2, True)


        ' The query and database name are kept in form fields before the reports object is
        ' released.
        ReportViewerSQLQuery = rptQueryobj.Query
        ReportDBName = StartupHelpers.GObj_DataHandler.DbName("Reports")
        rptQueryobj = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


        ' Array.Clear empties the elements but keeps each array's length.
        Array.Clear(arrPath, 0, arrPath.Length)
        Array.Clear(arrPath2, 0, arrPath2.Length)
        Call mGlob.LockWindowUpdate(0)


    End Sub

    ''' <summary>
    ''' Picks the Collect call from the two counters. Both above zero passes both arrays; only
    ''' domains passes Missing for the paths; only servers passes Missing for the domains. With both
    ''' counters at zero, nothing is collected. retValue is passed only when HasCriteria is True.
    ''' </summary>
    Private Sub RunCollect(ByRef HasCriteria As Boolean, ByRef arrPath2 As Object, _
                           ByRef arrPath As Object, Optional ByRef retValue As Object = Nothing)
        Dim rptQueryobj As Object = New NTFSManagerAnalyser.Reports


        rptQueryobj.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        ' This is a new Reports object, so the data handler and tab name are set on it again.
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name

        If _columnWidth > 0 And _domainCheckedCount > 0 Then

            If HasCriteria = False Then

                rptQueryobj.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectFlag, arrPath2, arrPath)
            Else

                rptQueryobj.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectFlag, arrPath2, arrPath, retValue)
            End If

        ElseIf _domainCheckedCount > 0 Then

            If HasCriteria = False Then

                rptQueryobj.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectFlag, arrPath2)
            Else

                rptQueryobj.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectFlag, arrPath2, System.Reflection.Missing.Value, retValue)
            End If
        ElseIf _columnWidth > 0 Then

            If HasCriteria = False Then

                rptQueryobj.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectFlag, System.Reflection.Missing.Value, arrPath)
            Else

                rptQueryobj.Collect(tvwInput.SelectedNode.Name, Me.Handle.ToInt32, _collectFlag, System.Reflection.Missing.Value, arrPath, retValue)
            End If
        End If

        rptQueryobj = Nothing
    End Sub
End Class
End Namespace
