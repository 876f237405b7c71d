' Fills the criteria and account tree views for the report selected in tvwInput, checks the
' account entry fields, and enables the cancel button from checked counts. LoadCriteria and
' LoadAccounts each create a Reports object, give it the shared data handler, and set the
' handler's GStr_Tab from the selected node name before asking for lists, so tvwInput must have a
' selected node first. LoadAccounts keys every node by its lowercased text, and
' ValidateAccountInput looks up those keys to find duplicates. UpdateCancelButton reads the
' _checkedCriteria1Count and _checkedAccountCount fields.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class AccountSelectionForm
	Inherits System.Windows.Forms.Form

    Private Sub LoadCriteria()
        Dim LObj_Reports As Object
        Dim lshtCnt As Short
        Dim lstrArray() As String
        Dim lshtMaxAccountCount As Short
        Dim lblnIsCriteria2Required As Boolean

        tvwCriteria1.Nodes.Clear()
        tvwCriteria2.Nodes.Clear()
        LObj_Reports = New NTFSManagerAnalyser.Reports
        LObj_Reports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        ' The tab string comes from the selected node name, so a node named Report12 gives
        ' Reports-Report12.
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name
        lstrArray = VB6.CopyArray(LObj_Reports.GetCriteria1())
        For lshtCnt = 0 To UBound(lstrArray)
            tvwCriteria1.Nodes.Add(lstrArray(lshtCnt))
        Next lshtCnt
        lstrArray = Nothing

        frCriteria1.Text = LObj_Reports.GetCriteria1Caption
        ' The first entry is checked by default, so GetCriteria1 must return at least one item or
        ' this index fails.
        tvwCriteria1.Nodes(0).Checked = True

        ' The numeric remainder of the name decides the path: Report105 gives 105, which hides
        ' criteria 2 and stops, while Report12 gives 12 and goes on to IsCriteria2Required. A
        ' non-numeric remainder makes CShort raise an error.
        lshtMaxAccountCount = CShort(Replace(tvwInput.SelectedNode.Name, "Report", ""))

        If lshtMaxAccountCount > 100 Then
            SetCriteria2Visible(False)
            LObj_Reports = Nothing
            Exit Sub
        End If

        lblnIsCriteria2Required = LObj_Reports.IsCriteria2Required(tvwInput.SelectedNode.Name)
        SetCriteria2Visible(lblnIsCriteria2Required)

        If lblnIsCriteria2Required Then
            lstrArray = VB6.CopyArray(LObj_Reports.GetCriteria2())
            For lshtCnt = 0 To UBound(lstrArray)
                tvwCriteria2.Nodes.Add(lstrArray(lshtCnt))
            Next lshtCnt

            frCriteria2.Text = LObj_Reports.GetCriteria2Caption
            tvwCriteria2.Nodes(0).Checked = True
        End If
        LObj_Reports = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only when every check passes, and shows messages only when pblnShowMsg is set.
    ''' With pblnEnable True it also needs a checked account node. With it False it instead rejects
    ''' names already in the list.
    ''' </summary>
    Private Function ValidateAccountInput(Optional ByVal pblnEnable As Boolean = True, Optional ByVal pblnShowMsg As Boolean = False) As Boolean
        Dim shtCnt As Short

        ValidateAccountInput = False
        If pblnEnable Then cmdCancel.Enabled = False

        ' Yields 0 for domain, 1 for server and 2 when neither option is checked, so only 2 fails
        ' the test below.
        If optDom0.Checked Then
            shtCnt = 0
        Else
            shtCnt = 1
            If optDom1.Checked Then
            Else
                shtCnt = 2
            End If
        End If
        If shtCnt > 1 Then
            If pblnShowMsg Then MsgBox("Please select either Domain or Server option", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Function
        End If

        If Len(Trim(txtDomName.Text)) = 0 Then
            If pblnShowMsg Then
                MsgBox(IIf(optDom0.Checked, "Domain", "Server") & " name cannot be empty", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                txtDomName.Focus()
            End If
            Exit Function
        End If

        If InStr(Trim(txtDomName.Text), "\") <> 0 Then
            If pblnShowMsg Then
                MsgBox("Invalid '\' character in " & IIf(optDom0.Checked, "Domain", "Server") & " name", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                txtDomName.Focus()
            End If
            Exit Function
        End If

        If Len(Trim(txtAcctName.Text)) = 0 Then
            If pblnShowMsg Then
                MsgBox("Account name cannot be empty", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                txtAcctName.Focus()
            End If
            Exit Function
        End If

        If InStr(Trim(txtAcctName.Text), "\") <> 0 Then
            If pblnShowMsg Then
                MsgBox("Invalid '\' character in account name", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                txtAcctName.Focus()
            End If
            Exit Function
        End If

        ' Yields 0 to 2 for the three account types and 3 when none is checked.
        If optAcctType0.Checked Then
            shtCnt = 0
        Else
            shtCnt = 1
            If optAcctType1.Checked Then
            Else
                shtCnt = 2
                If optAcctType2.Checked Then
                Else
                    shtCnt = 3
                End If
            End If
        End If
        If shtCnt > 2 Then
            If pblnShowMsg Then MsgBox("Please select an account type", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Function
        End If

        If Not pblnEnable Then

            ' A lookup of a missing key raises an error, so Err.Number being 0 afterwards means
            ' the account is already listed.
            On Error Resume Next

            Err.Clear()

            Dim sTempItem As String
            sTempItem = tvwAccounts.Nodes(Trim(LCase(txtAcctName.Text))).Text

            If Err.Number = 0 Then
                If pblnShowMsg Then MsgBox("The specified account name already exists in the list", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Function
            End If


            Err.Clear()

            ' Also checks the qualified form, so domain CORP and account jsmith look up the key
            ' corp\jsmith. Keys are lowercase because LoadAccounts adds them that way.
            sTempItem = Trim(txtDomName.Text) & "\" & Trim(txtAcctName.Text)

            sTempItem = tvwAccounts.Nodes(LCase(sTempItem)).Text

            If Err.Number = 0 Then
                If pblnShowMsg Then MsgBox("The specified account name already exists in the list", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Function
            End If

        End If

        ' Restores normal error handling on both paths before the checked-node scan.
        On Error GoTo 0

        If pblnEnable Then

            For shtCnt = 0 To tvwAccounts.Nodes.Count - 1
                If tvwAccounts.Nodes(shtCnt).Checked Then Exit For
            Next
            ' If no node is checked, the loop ends with shtCnt equal to Count, which is past the
            ' last index and fails validation.
            If shtCnt > tvwAccounts.Nodes.Count - 1 Then Exit Function

        End If

        ValidateAccountInput = True

    End Function


    Private Sub LoadAccounts()

        Dim shtCnt As Short
        Dim lObj_Connection As Object
        Dim lObj_Reports As Object
        Dim lObj_Recordset As Object
        Dim lstrArray() As String
        Dim trvNode As TreeNode

        lObj_Connection = Nothing : lObj_Recordset = Nothing
        tvwAccounts.Nodes.Clear()
        lObj_Reports = New NTFSManagerAnalyser.Reports
        lObj_Reports.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & tvwInput.SelectedNode.Name
        lstrArray = VB6.CopyArray(lObj_Reports.GetCriteria2())

        For shtCnt = 0 To UBound(lstrArray)
            ' The key is lowercased while the text keeps its case. An empty Tag marks criteria-2
            ' entries apart from stored rows, which carry NodeTag.
            trvNode = tvwAccounts.Nodes.Add(LCase(lstrArray(shtCnt)), lstrArray(shtCnt))
            trvNode.Tag = ""
        Next shtCnt
        lstrArray = Nothing

        lObj_Connection = CreateObject("ADODB.Connection")

        lObj_Recordset = CreateObject("ADODB.Recordset")

        'Opens the Database
        mGlob.OpenConnection(lObj_Connection, StartupHelpers.GObj_DataHandler.DbName("Schedule"))

        lObj_Recordset.CursorLocation = 3 'adUseClient

        ' Only custom-list rows for this report that have no TaskName are loaded.
        mGlob.OpenRecordSet(lObj_Recordset, "Select * from tbltCustomList where [ReportID] = " & mGlob.Quotes(tvwInput.SelectedNode.Name) & " and  [TaskName] is null", lObj_Connection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)

        'Loads all the Accounts
        While Not lObj_Recordset.EOF
            trvNode = tvwAccounts.Nodes.Add(LCase(lObj_Recordset("NodeText").value), lObj_Recordset("NodeText").Value)
            trvNode.Tag = lObj_Recordset("NodeTag").Value
            lObj_Recordset.MoveNext()
        End While

        mGlob.CloseRecordset(lObj_Recordset, True)
        mGlob.CloseConnection(lObj_Connection)

        ' Checks the first node by default, which needs at least one criteria-2 entry or stored
        ' row.
        tvwAccounts.Nodes(0).Checked = True

        lObj_Reports = Nothing

    End Sub

    Private Sub UpdateCancelButton()
        ' Cancel needs at least one checked criteria-1 node, and when criteria 2 is shown it also
        ' needs a checked account.
        cmdCancel.Enabled = (_checkedCriteria1Count > 0)
        If tvwCriteria2.Visible Then
            cmdCancel.Enabled = (_checkedCriteria1Count > 0 And _checkedAccountCount > 0)
        End If
    End Sub

End Class
End Namespace
