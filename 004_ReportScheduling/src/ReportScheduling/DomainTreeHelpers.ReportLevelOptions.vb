' These helpers read and save settings kept in database tables and also do small jobs for tree
' views, list views, grids and toolbars. Each database routine branches on
' ADConnectionManager.BackEndDatabase: the MDB path builds ADODB objects and uses OpenConnection,
' OpenRecordSet and CloseRecordset, while the other path uses the Ex helpers and puts strResName
' in front of each table name. The order is always the same: open the connection, open the
' recordset, read or add one row, close the recordset, then close the connection, and run the
' close calls once more in a final block. The remaining routines work only on the controls or
' values passed in.
Imports NTFSManagerCommon
Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Finds the task's rows in tblScheduledReports, takes the first one by Report Name, and sets
    ''' the optional ByRef outputs from that report's category. An output is written only when the
    ''' caller passes a value that is not Nothing, such as a variable holding False. An omitted
    ''' argument stays Nothing and gets no result.
    ''' </summary>
    Public Sub GetScheduledReportUserAndShareListSelectionProperties(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, _
                                                                        Optional ByRef vScheduledReportCategory As Object = Nothing, _
                                                                        Optional ByRef vReportRequiresUsersListSelection As Object = Nothing, _
                                                                        Optional ByRef vReportRequiresSharesListSelection As Object = Nothing)

        Dim myConn As Object = Nothing : Dim rsReports As Object = Nothing
        Dim myConnection As Boolean : Dim ReportExists As Boolean
        Dim objReports As Object : Dim ReportCategory As PowerExportForm.ReportCategory
        Dim blnTmp As Boolean
        Dim strSQL As String

        myConnection = False : ReportExists = False
        ' The MDB branch creates the ADODB connection here. The other branch lets
        ' OpenDBConnectionEx fill myConn through its ByRef argument.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            'open the database
            myConn = CreateObject("ADODB.Connection")
            myConnection = OpenConnection(myConn, strDBName)
        Else
            myConnection = OpenDBConnectionEx(myConn, strDBName)
        End If
        If myConnection Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Open the recordset
                rsReports = CreateObject("ADODB.Recordset")
                ' The MDB query names the table with no strResName prefix. A forward-only,
                ' read-only cursor is enough because only the first row is read.
                ReportExists = OpenRecordSet(rsReports, _
                                                "Select [TaskName], " & _
                                                "[Report Name], " & _
                                                "[Export], " & _
                                                "[Export Path], " & _
                                                "[Export Format], " & _
                                                "[Print], " & _
                                                "[Printer] " & _
                                                "from [tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]", myConn, _
                                                CursorType.adOpenForwardOnly, _
                                                LockType.adLockReadOnly)
            Else
                ' On the other backend the table name is strResName followed by
                ' tblScheduledReports, for example a prefix "X_" gives [X_tblScheduledReports].
                strSQL = "Select [TaskName], " & _
                                    "[Report Name], " & _
                                    "[Export], " & _
                                    "[Export Path], " & _
                                    "[Export Format], " & _
                                    "[Print], " & _
                                    "[Printer] " & _
                                    "from [" & strResName & "tblScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]"
                ReportExists = OpenRecordsetEx(myConn, rsReports, strSQL)
            End If
            If ReportExists Then
                'Does the recordset contain any items?
                If Not rsReports.EOF Then

                    ' objReports is late-bound, so GetReportCategoryIDForReport and the
                    ' IsXxxSelectionRequired calls are resolved at run time.
                    objReports = New NTFSManagerAnalyser.Reports
                    ReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown
                    ' Only the first row's Report Name is used. A task with reports "A" and "B" is
                    ' judged by "A" alone.
                    ReportCategory = objReports.GetReportCategoryIDForReport(rsReports("Report Name").Value)
                    If Not IsNothing(vScheduledReportCategory) Then
                        vScheduledReportCategory = ReportCategory
                    End If

                    ' Unknown and domain user resource reports always report that no user or share
                    ' list is needed. Every other category asks the Reports object about the same
                    ' report name.
                    If ReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_Unknown Or ReportCategory = PowerExportForm.ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                        If Not IsNothing(vReportRequiresUsersListSelection) Then
                            vReportRequiresUsersListSelection = False
                        End If

                        If Not IsNothing(vReportRequiresSharesListSelection) Then
                            vReportRequiresSharesListSelection = False
                        End If
                    Else
                        If Not IsNothing(vReportRequiresUsersListSelection) Then
                            vReportRequiresUsersListSelection = False
                            vReportRequiresUsersListSelection = objReports.IsUsersListSelectionRequired(rsReports("Report Name").Value)

                        End If
                        If Not IsNothing(vReportRequiresSharesListSelection) Then
                            vReportRequiresSharesListSelection = False
                            vReportRequiresSharesListSelection = objReports.IsSharesListSelectionRequired(rsReports("Report Name").Value)
                        End If
                    End If

                    objReports = Nothing
                End If

                'Close the recordset
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(rsReports, True)
                Else
                    CloseRecordsetEx(rsReports)
                End If
            End If

            ''Close the database
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(myConn)
            Else
                CloseDBConnectionEx(myConn)
            End If
        End If
        ' This final cleanup runs after the branches above, whether or not the connection and
        ' recordset were opened or already closed.
        objReports = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsReports, True)
        Else
            CloseRecordsetEx(rsReports)
        End If


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(myConn)
        Else
            CloseDBConnectionEx(myConn)
        End If


    End Sub

    ''' <summary>
    ''' Removes every child of RootNode and leaves RootNode itself in place. A Nothing root is
    ''' ignored.
    ''' </summary>
    Public Sub ClearChildNodes(ByRef objTreeview As Windows.Forms.TreeView, ByRef RootNode As Windows.Forms.TreeNode)
        If IsNothing(RootNode) Then Exit Sub

        ' The count check keeps Nodes(0) from being read on a root that has no children. Each pass
        ' removes the current first child, and the loop stops once FirstNode is Nothing.
        If RootNode.GetNodeCount(False) > 0 Then
            Do
                objTreeview.Nodes.Remove(RootNode.Nodes(0))
            Loop Until RootNode.FirstNode Is Nothing
        End If
    End Sub


    ''' <summary>
    ''' Returns True as soon as the list view has at least one checked item, or, in a list view
    ''' without check boxes, at least one item. An empty list returns False by default.
    ''' </summary>
    Public Function IsAnySharedFolderSelectedInListview(ByVal objListView As ListView) As Boolean

        For intCount As Int16 = 0 To objListView.Items.Count - 1
            ' When CheckBoxes is off, the first item returns True whatever its Checked value, so
            ' any non-empty list counts as selected.
            If objListView.Items(intCount).Checked OrElse Not objListView.CheckBoxes Then
                Return True
            End If
        Next

    End Function

    ''' <summary>
    ''' Only top-level nodes are checked. A checked child under an unchecked parent is not found,
    ''' and the function returns False when no top-level node is checked.
    ''' </summary>
    Public Function IsAnySharedFolderSelectedInTreeview(ByVal objListView As TreeView) As Boolean
        For intCount As Int16 = 0 To objListView.Nodes.Count - 1
            If objListView.Nodes(intCount).Checked = True Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the index of the first grid column whose header text, wrapped in square brackets,
    ''' equals strFieldName, or -1 if none does. A header "Owner" matches "[Owner]" but not "Owner".
    ''' objGrid is late-bound, so it must expose ColumnCount and Columns(i).HeaderText.
    ''' </summary>
    Public Function IsFieldPresentInGrid(ByRef objGrid As Object, ByVal strFieldName As String) As Int16
        Dim intTmp As Int16 : Dim intIndex As Int16

        intIndex = -1
        For intTmp = 0 To objGrid.ColumnCount - 1
            If "[" & objGrid.Columns(intTmp).HeaderText & "]" = strFieldName Then
                intIndex = intTmp
                Exit For
            End If
        Next

        IsFieldPresentInGrid = intIndex
    End Function

    ''' <summary>
    ''' Reads the folder-permission report options row chosen by report ID, task name, or both, and
    ''' returns its Y/N flags through the ByRef arguments. Errors are logged and not raised.
    ''' </summary>
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByRef blnIncludeMembership As Boolean, ByRef blnIncludeSid As Boolean, Optional ByVal strTaskName As String = "")
        On Error GoTo SubError
        Dim myConn As Object : Dim rsOptions As Object
        Dim blnSuccess As Boolean
        Dim strCriteria As String : Dim strSQL As String
        Dim blnTmp As Boolean

        myConn = Nothing : rsOptions = Nothing
        blnSuccess = False
        ' Only blnHideIdenticalPermissions is reset here. If no row is found, blnIncludeMembership
        ' and blnIncludeSid keep whatever values the caller passed in.
        blnHideIdenticalPermissions = False
        ' With both the report ID and the task name empty, no query runs at all.
        If Not ISEmpty(strReportID) Or Not ISEmpty(strTaskName) Then
            'Open the database
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                myConn = CreateObject("ADODB.Connection")
                blnSuccess = OpenConnection(myConn, strDBFullPath)
                ' The MDB table has no prefix, so strResName is cleared here before it goes into
                ' the SQL below.
                strResName = ""
            Else
                blnSuccess = OpenDBConnectionEx(myConn, strDBFullPath)
            End If
            If blnSuccess Then
                strCriteria = Nothing
                strSQL = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "
                ' Builds the criteria. Both values give "WHERE [ReportID] = … AND [TaskName] = …".
                ' The ReportID clause relies on the trailing space in the SELECT, while the
                ' TaskName-only clause carries its own leading space.
                If Not ISEmpty(strReportID) Then
                    strCriteria = "WHERE [ReportID] = " & Quotes(strReportID)
                End If
                If Not ISEmpty(strTaskName) Then
                    If Not ISEmpty(strCriteria) Then
                        strCriteria = strCriteria & " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        strCriteria = " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If
                strSQL = strSQL & strCriteria
                'Open the recordset
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rsOptions = CreateObject("ADODB.Recordset")
                    blnSuccess = OpenRecordSet(rsOptions, strSQL, myConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    blnSuccess = OpenRecordsetEx(myConn, rsOptions, strSQL)
                End If
                If blnSuccess Then
                    If Not rsOptions.EOF Then
                        ' Only the exact value "Y" maps to True. "N" and any other value map to
                        ' False.
                        blnHideIdenticalPermissions = IIf(rsOptions("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeMembership = IIf(rsOptions("Include Membership").Value = "Y", True, False)
                        blnIncludeSid = IIf(rsOptions("Include SID").Value = "Y", True, False)
                    End If
                    'Close the recordset
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rsOptions, True)
                    Else
                        CloseRecordsetEx(rsOptions)
                    End If
                End If
                'close the database
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(myConn)
                Else
                    CloseDBConnectionEx(myConn)
                End If
            End If
        End If
' Reached both after normal completion and from the error handler through Resume, so cleanup runs
' on every path.
SubExit:
        If Not rsOptions Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(rsOptions, True)
            Else
                CloseRecordsetEx(rsOptions)
            End If
        End If
        If Not myConn Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(myConn)
            Else
                CloseDBConnectionEx(myConn)
            End If
        End If
        Exit Sub
' The error is logged and cleanup runs. The caller sees no exception, and any output already set
' keeps its value.
SubError:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Resume SubExit
    End Sub

    ''' <summary>
    ''' Saves the three options for a report ID as one new row. The Zap call runs first with a
    ''' ReportID criterion. No TaskName is written. blnHideIdenticalPermissions is ByRef but is only
    ''' read.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByVal blnIncludeMemberShip As Boolean, ByVal blnIncludeSID As Boolean)
        On Error GoTo SubError
        Dim myConn As Object : Dim rsOptions As Object
        Dim blnSuccess As Boolean
        Dim strHideDup As String : Dim strIncludeMember As String : Dim strIncludeSID As String

        myConn = Nothing : rsOptions = Nothing
        blnSuccess = False
        strHideDup = String.Empty
        strIncludeMember = String.Empty
        strIncludeSID = String.Empty
        ' Both the database path and the report ID must be non-empty, or nothing is written.
        If Not ISEmpty(strDBFullPath) And Not ISEmpty(strReportID) Then
            'open the database
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' On the MDB path Zap gets the plain table name. The other backend passes the
                ' prefixed name to ZapSQLTable. Both run before the connection for the insert is
                ' opened.
                Zap("[tblFolderPermReportLevelOptions]", strDBFullPath, "[ReportID] = " & Quotes(strReportID))
                myConn = CreateObject("ADODB.Connection")
                blnSuccess = OpenConnection(myConn, strDBFullPath)
            Else
                ZapSQLTable("[" & strResName & "tblFolderPermReportLevelOptions]", strDBFullPath, "[ReportID] = " & Quotes(strReportID))
                blnSuccess = OpenDBConnectionEx(myConn, strDBFullPath)
            End If
            If blnSuccess Then
                'Open the recordset
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rsOptions = CreateObject("ADODB.Recordset")
                    ' "WHERE 1=2" returns an empty recordset that still has the table's columns,
                    ' so AddNew can add a row without loading existing ones. The optimistic lock
                    ' is what makes the MDB recordset writable.
                    blnSuccess = OpenRecordSet(rsOptions, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", myConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnSuccess = OpenRecordsetEx(myConn, rsOptions, "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] WHERE 1=2")
                End If
                If blnSuccess Then
                    ' Booleans are stored as "Y" or "N", the same form
                    ' GetFolderPermBuiltinReportLevelOptions reads back.
                    strHideDup = IIf(blnHideIdenticalPermissions, "Y", "N")
                    strIncludeMember = IIf(blnIncludeMemberShip, "Y", "N")
                    strIncludeSID = IIf(blnIncludeSID, "Y", "N")
                    rsOptions.AddNew()
                    rsOptions("ReportID").Value = strReportID
                    rsOptions("Hide Identical Permissions").Value = strHideDup
                    rsOptions("Include Membership").Value = strIncludeMember
                    rsOptions("Include SID").Value = strIncludeSID
                    ' Update saves the new row. Without it the values set after AddNew would not
                    ' be stored.
                    rsOptions.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rsOptions, True)
                    Else
                        CloseRecordsetEx(rsOptions)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(myConn)
                Else
                    CloseDBConnectionEx(myConn)
                End If
            End If
        End If
SubExit:
        If Not rsOptions Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(rsOptions, True)
            Else
                CloseRecordsetEx(rsOptions)
            End If
        End If
        If Not myConn Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(myConn)
            Else
                CloseDBConnectionEx(myConn)
            End If
        End If
        Exit Sub
SubError:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SaveFolderPermBuiltinReportLevelOptions")
        Resume SubExit
    End Sub

    ''' <summary>
    ''' Maps a report ID to the object type its permission report covers. For example, "Report212"
    ''' gives Files, "Report211" or the REPORT_ID constant gives Folders, and any other ID gives
    ''' Unknown.
    ''' </summary>
    Public Function GetPermReportObjectTypeForID(ByVal strReportID As Object) As NTFSManagerCommon.ObjectTypeEnum
        GetPermReportObjectTypeForID = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeUnknown
        ' An empty or blank ID returns Unknown before the Select Case.
        If ISEmpty(Trim(strReportID)) Then Exit Function
        Select Case strReportID
            Case "Report212", "Report223", "Report215", "Report225"
                GetPermReportObjectTypeForID = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles
            Case "Report211", "Report222", "Report213", "Report214", "Report224", REPORT_ID
                GetPermReportObjectTypeForID = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFolders
            Case Else
                GetPermReportObjectTypeForID = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeUnknown
        End Select
    End Function

    ''' <summary>
    ''' Attaches the image list to the toolbar and sets each item's ImageKey from its Tag. Items
    ''' with an empty or missing Tag keep their current image.
    ''' </summary>
    Public Sub SetToolBarButtonsImage(ByRef objToolBar As System.Windows.Forms.ToolStrip, ByRef objImageList As Object)
        ' With Resume Next, a failing assignment, such as an objImageList that is not an
        ' ImageList, is skipped and the loop goes on to the next item.
        On Error Resume Next
        Dim intTmp As Int16
        objToolBar.ImageList = objImageList
        With objToolBar.Items
            For intTmp = 0 To .Count - 1
                If .Item(intTmp).Tag <> "" Then .Item(intTmp).ImageKey = .Item(intTmp).Tag
            Next
        End With
    End Sub

End Module
End Namespace
