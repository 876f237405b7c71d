' Loads the report-scheduling wizard's lists and labels from two sources: saved schedule rows in
' the TempScheduleInfo store, and report catalogues from an NTFSManagerAnalyser.Reports object.
' The two database loaders follow the same sequence. They pick ADO on an MDB file or the SQL
' helper pair based on ADConnectionManager.BackEndDatabase, query by report, fill a control, then
' close the recordset and connection with the matching helper. The category combo and the report
' tree both split catalogue strings of the form "text;id". The two label routines map _currentStep
' to titles and hints, and the mapping shifts by one step when the user/group page is part of the
' flow.
#Region "Imports directives"
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.Win32
Imports ValreVex = Pelvera.Windows
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Imports scm = System.ComponentModel
#End Region
Namespace ReportScheduling
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Restores the saved shared-folder choices for report strIndexID into objListView and into
    ''' objCol, where objCol is keyed by folder path and holds SharedFolderOptions. Rows already
    ''' present in objCol are updated in place through UpdateFolderItemSettings. New rows get a list
    ''' item, its sub-item columns and a new collection entry, and every restored row ends up
    ''' checked.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef objListView As ListView, ByRef strIndexID As String, ByRef objCol As VB.Collection)
        ' Every failing statement is skipped from here on, and the loop relies on this. A missing
        ' collection key shows up only as a non-zero Err.Number after the lookup, not as an
        ' exception.
        On Error Resume Next

        Dim blnSubFolders As Boolean
        Dim blnIncludeSubfolder As Boolean
        Dim blnOK As Boolean

        Dim sngSubLevel As Short
        Dim objRstItems As Object = Nothing
        Dim objCon As Object = Nothing
        Dim objHostsList As SharedFolderOptions = Nothing
        Dim objItem As New System.Windows.Forms.ListViewItem
        Dim strName As String
        Dim strSql As String
        Dim strTableName2 As String = String.Empty

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        blnOK = False
        Dim blnRecOpen As Boolean = False

        ' Suspends redraw of the list while items are added. The call to LockWindowUpdate(0) at
        ' the end releases it, and no early exit bypasses that call.
        mGlob.LockWindowUpdate(objListView.Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            objCon = CreateObject("ADODB.Connection")
            blnOK = mGlob.OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            ' Only the SQL back end sets a table-name prefix. For MDB, strTableName2 stays empty,
            ' so the query names the bare table.
            blnOK = mGlob.OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableName2 = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        ' The query is built for both back ends but runs only if the connection opened. When blnOK
        ' is False, nothing is read or closed.
        strSql = "Select * from [" + strTableName2 + "tblSharedFoldersList] where [ReportID] = " & mGlob.Quotes(strIndexID)

        If blnOK Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objRstItems = CreateObject("ADODB.Recordset")
                ' The MDB path opens a forward-only, read-only cursor, which is enough because the
                ' rows are read once in order.
                blnRecOpen =
                    mGlob.OpenRecordSet(objRstItems, strSql, objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                blnRecOpen = mGlob.OpenRecordsetEx(objCon, objRstItems, strSql)
            End If

            If blnRecOpen Then

                blnIncludeSubfolder = objRstItems.EOF
                Do Until objRstItems.EOF

                    strName = objRstItems("Folder Path").Value

                    ' Clears any earlier error so the Err.Number test below reflects only this
                    ' lookup.
                    Err.Clear()

                    ' The lookup key is the lowercased path, while new entries are added under the
                    ' path as stored. This still matches because VB Collection keys compare
                    ' without regard to case.
                    objHostsList = CType(objCol.Item(VB.LCase(strName)), SharedFolderOptions)

                    If (Err.Number = 0) Then

                        objHostsList.IncludeSubFolders = CType(objRstItems("Include subFolders").Value, Boolean)
                        objHostsList.SubFolderLevel = CType(objRstItems("Folder Level").Value, Short)
                        ' Path already known: the stored settings overwrite the existing options,
                        ' and the list row keyed by the lowercased path is refreshed.
                        Call UpdateFolderItemSettings(objListView.Items(VB.LCase(strName)), strName, objRstItems("Include subfolders").Value, objRstItems("Folder Level").Value, objCol)
                    Else

                        objHostsList = New SharedFolderOptions

                        ' New row: the list item key is the lowercased path, the text is the
                        ' original path, and the Tag holds the row's DomainName.
                        objItem = objListView.Items.Add(VB.LCase(strName), strName, "")
                        objItem.Tag = objRstItems("DomainName").Value.ToString
                        blnSubFolders = CType(objRstItems("Include subFolders").Value, Boolean)
                        objHostsList.IncludeSubFolders = blnSubFolders
                        sngSubLevel = CType(objRstItems("Folder Level").Value, Short)
                        objHostsList.SharedFolderName = objRstItems("Folder Path").Value

                        ' Column 1 shows the include-subfolders flag as "True" or "False". The
                        ' column is overwritten if it exists, otherwise inserted.
                        If objItem.SubItems.Count > 1 Then

                            objItem.SubItems(1).Text = CStr(blnSubFolders)
                        Else

                            objItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(blnSubFolders)))
                        End If

                        ' Column 2 depends on both stored values. With subfolders on and level 3,
                        ' it shows "3" and SubFolderLevel is 3. With subfolders on and level 0, it
                        ' shows "All" and the level is 0. With subfolders off, it shows "Not
                        ' Applicable". With subfolders on and a negative level, neither branch
                        ' runs and column 2 is left as it was.
                        If blnSubFolders Then

                            If sngSubLevel > 0 Then

                                If objItem.SubItems.Count > 2 Then

                                    objItem.SubItems(2).Text = CStr(sngSubLevel)
                                Else

                                    objItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(sngSubLevel)))
                                End If
                                objHostsList.SubFolderLevel = sngSubLevel
                            ElseIf sngSubLevel = 0 Then

                                If objItem.SubItems.Count > 2 Then

                                    objItem.SubItems(2).Text = "All"
                                Else

                                    objItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If
                                objHostsList.SubFolderLevel = 0
                            End If
                        Else

                            If objItem.SubItems.Count > 2 Then

                                objItem.SubItems(2).Text = "Not Applicable"
                            Else

                                objItem.SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                            End If
                        End If
                        ' Adds the new options under the path exactly as stored. A duplicate key
                        ' raises an error here, which is then swallowed and cleared.
                        objCol.Add(objHostsList, objHostsList.SharedFolderName)
                    End If
                    Err.Clear()

                    ' Both existing and new rows are checked, so every restored folder appears
                    ' selected.
                    objListView.Items(VB.LCase(strName)).Checked = True

                    objRstItems.MoveNext()
                Loop

                ' Each back end must be closed with its own helper pair, mirroring how the
                ' recordset and connection were opened.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    mGlob.CloseRecordset(objRstItems)
                Else

                    mGlob.CloseRecordsetEx(objRstItems)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mGlob.CloseConnection(objCon)
            Else

                mGlob.CloseDBConnectionEx(objCon)
            End If
        End If

        mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Refills cboReportCategory with a placeholder at index 0 (item data 0), followed by one entry
    ''' per category from the Reports object. The entry at defaultIndex is then selected.
    ''' </summary>
    Private Sub LoadReportCategories(Optional ByVal defaultIndex As Short = 0)
        Dim intCatId As Short
        Dim objReportsXMLHandler As Object
        objReportsXMLHandler = New NTFSManagerAnalyser.Reports
        objReportsXMLHandler.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        cboReportCategory.Items.Clear()
        cboReportCategory.Items.Add(New VB6.ListBoxItem("-- Select a report category --", 0))

        Dim strReportCat() As String 'storing category name
        Dim strCatName As String
        Dim index As Short
        ' Each category string has the form "name;id". For example, "Audit;4" gives the text
        ' "Audit" with item data 4. Each string must contain a semicolon, otherwise Mid receives a
        ' negative length and throws.
        strReportCat = VB6.CopyArray(objReportsXMLHandler.GetDisplayNameOfReportCategories)

        For index = 0 To UBound(strReportCat)

            strCatName = Mid(strReportCat(index), 1, InStr(strReportCat(index), ";") - 1)
            intCatId = CShort(Mid(strReportCat(index), InStr(strReportCat(index), ";") + 1))
            cboReportCategory.Items.Add(New VB6.ListBoxItem(strCatName, CInt(intCatId)))
        Next index
        ' Because of the placeholder, the count is at least 1 here. defaultIndex must still be
        ' less than the number of items.
        If cboReportCategory.Items.Count > 0 Then
            cboReportCategory.SelectedIndex = defaultIndex
        End If
        objReportsXMLHandler = Nothing
        strReportCat = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds tvwReports from scratch. With check boxes, each category becomes a root node with
    ''' its report titles beneath it. Without check boxes, the titles are added at top level.
    ''' checkedStatus is used both as the image key and as the selected image key of every node.
    ''' </summary>
    Private Sub LoadReportTree(ByRef defaultCategoryID As Short, Optional ByVal useCheckBoxes As Boolean = True, Optional ByVal checkedStatus As String = "unchecked")
        Dim nodRoot As Windows.Forms.TreeNode = Nothing
        Dim objRptNode As Windows.Forms.TreeNode = Nothing
        Dim objReports() As String = Nothing
        Dim strRptID As String
        Dim rptDescription As String
        Dim arrReports() As String = Nothing
        Me.tvwReports.Nodes.Clear()
        If (useCheckBoxes) Then
            Me.tvwReports.ShowRootLines = True
            Me.tvwReports.ShowLines = True
            Me.tvwReports.ShowPlusMinus = True
            Me.tvwReports.Indent = 20
        End If

        Dim objReportsXMLHandler As Object
        objReportsXMLHandler = New NTFSManagerAnalyser.Reports
        objReportsXMLHandler.GObj_DataHandler = StartupHelpers.GObj_DataHandler

        ' The permissions category lists all of its category names. Any other category shows a
        ' single root: the last selected report if one is stored, otherwise the name from
        ' GetReportCategory.
        If defaultCategoryID = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS Then

            arrReports = objReportsXMLHandler.GetReportCategoryNamesForID(defaultCategoryID)
        Else

            If mGlob.ISEmpty(Me._lastSelectedReport) = False Then

                ReDim arrReports(0)
                arrReports(0) = Me._lastSelectedReport
            Else

                ReDim arrReports(0)
                arrReports(0) = GetReportCategory()
            End If
        End If

        Dim index As Short
        For index = 0 To UBound(arrReports)

            If useCheckBoxes Then
                nodRoot = tvwReports.Nodes.Add(arrReports(index), arrReports(index), checkedStatus, checkedStatus)
            End If

            ' GetReportTitles receives no category argument. The only per-category input set
            ' before it is GStr_Tab on the data handler that the Reports object was given, so this
            ' line must stay ahead of the call.
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-" & arrReports(index)
            ' Always records the first category name, whichever iteration is running.
            Me.SelectedBuiltinReportName = arrReports(0)

            objReports = VB6.CopyArray(objReportsXMLHandler.GetReportTitles())
            Dim reportIndex As Short
            For reportIndex = 0 To UBound(objReports)

                ' Title strings have the form "description;id". The id becomes the node key and
                ' the description becomes the node text.
                rptDescription = Mid(objReports(reportIndex), 1, InStr(objReports(reportIndex), ";") - 1)
                strRptID = Mid(objReports(reportIndex), InStr(objReports(reportIndex), ";") + 1)

                If useCheckBoxes Then

                    If Not (checkedStatus = "unchecked") Then

                        objRptNode = nodRoot.Nodes.Add(strRptID, rptDescription, checkedStatus, checkedStatus)
                    Else

                        objRptNode = nodRoot.Nodes.Add(strRptID, rptDescription, checkedStatus, checkedStatus)
                    End If
                Else

                    ' Without check boxes, nodRoot stays Nothing, so report nodes go to the tree
                    ' root and the Expand below is skipped.
                    objRptNode = tvwReports.Nodes.Add(strRptID, rptDescription, checkedStatus, checkedStatus)
                End If
                ' Each node's Tag carries the full description for its report id.
                objRptNode.Tag = objReportsXMLHandler.GetReportDescription(strRptID)
            Next reportIndex
            If Not (nodRoot Is Nothing) Then
                nodRoot.Expand()
            End If
        Next index
        If tvwReports.Nodes.Count > 0 Then
            tvwReports.Nodes(0).EnsureVisible()
            Me.tvwReports.Refresh()
            ' For the permissions category, the first node is selected and the check handler is
            ' called with a synthetic click: no button, zero clicks, position 0,0. The handler
            ' then runs as if the user had clicked that node.
            If (defaultCategoryID = ReportCategory.BuiltinReportCategory_PERMISSIONS_REPORTS) Then

                tvwReports.SelectedNode = tvwReports.Nodes(0)
                ReportTreeNodeCheck(tvwReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If
        objReportsXMLHandler = Nothing
        objReports = Nothing
        arrReports = Nothing
    End Sub
    ''' <summary>
    ''' Returns the item data of the selected combo entry as a ReportCategory, so the placeholder
    ''' yields 0. If the list is empty or nothing is selected, the result is never assigned and the
    ''' function returns the enum's zero value.
    ''' </summary>
    Private Function GetSelectedCategory() As ReportCategory
        If cboReportCategory.Items.Count > 0 Then

            If cboReportCategory.SelectedIndex >= 0 Then

                GetSelectedCategory = CType(VB6.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex), ReportCategory)
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets the step title in lblAction. When the user/group page is included, every later page
    ''' moves one step back. For example, step 3 reads "Shared Folder Selection" with it and
    ''' "Delivery Options" with only folder selection. If neither flag is set, steps 2 and above
    ''' leave the text unchanged.
    ''' </summary>
    Private Sub UpdateActionLabel()

        If _currentStep = 0 Then

            ' Step 0 clears the title and description and shows only the report-type hint.
            Me.lblAction.Text = Nothing
            Me.lblDescription.Text = Nothing
            Me.lblInfo.Text = ReportTypeHint
        ElseIf _currentStep = 1 Then

            Me.lblAction.Text = ReportSelectionTitle
        ElseIf _currentStep = 2 Then

            If _includeUserGroupColumn Then

                lblAction.Text = ": User/Group Selection"

            ElseIf _folderSelectionMade Then

                lblAction.Text = ": Shared Folder Selection"
            End If
        ElseIf _currentStep = 3 Then

            If _includeUserGroupColumn Then

                lblAction.Text = ": Shared Folder Selection"
            ElseIf _folderSelectionMade Then

                lblAction.Text = ": Delivery Options"
            End If
        ElseIf _currentStep = 4 Then

            If _includeUserGroupColumn Then

                lblAction.Text = ": Delivery Options"
            ElseIf _folderSelectionMade Then

                lblAction.Text = ": Schedule Settings"
            End If
        ElseIf _currentStep = 5 Then

            If _includeUserGroupColumn Then

                lblAction.Text = ": Schedule Settings"
            ElseIf _folderSelectionMade Then

                lblAction.Text = ": Summary"
            End If
        ElseIf _currentStep = 6 Then

            If _includeUserGroupColumn Then

                lblAction.Text = ": Summary"
            End If
        ElseIf _currentStep = 7 Then

            If _includeUserGroupColumn Then

                lblAction.Text = ": Summary"
            End If

        End If
        ' Places lblAction just right of lblInfo, 10 twips past its right edge. With Left 8 and
        ' Width 100 at 15 twips per pixel, that is 1620 + 10 = 1630 twips, about 108.7 pixels,
        ' rounded to 109.
        Me.lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.lblInfo.Left) + VB6.PixelsToTwipsX(Me.lblInfo.Width) + 10))
    End Sub

    ''' <summary>
    ''' Sets the hint text under the title for steps 1 to 7, using the same step shift as
    ''' UpdateActionLabel. Step 0 is not handled here because UpdateActionLabel clears the
    ''' description for that step.
    ''' </summary>
    Private Sub UpdateDescriptionLabel2()

        If _currentStep = 1 Then

            ' At step 1, create mode asks for a report selection and adds the single-report
            ' warning. Any other mode shows the permissions edit warning instead.
            If Me.gTaskSettings.Mode = "Create" Then

                lblDescription.Text = "Select the desired report to proceed." & Space(1) & SingleReportWarning
            Else
                lblDescription.Text = PermissionsEditWarning
            End If
        ElseIf _currentStep = 2 Then

            If _includeUserGroupColumn Then

                lblDescription.Text = ServerSelectionHint
            ElseIf _folderSelectionMade Then

                lblDescription.Text = FolderInstructions
            End If
        ElseIf _currentStep = 3 Then

            If _includeUserGroupColumn Then

                lblDescription.Text = FolderInstructions
            ElseIf _folderSelectionMade Then

                lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            End If
        ElseIf _currentStep = 4 Then

            If _includeUserGroupColumn Then

                lblDescription.Text = " Select the report delivery options. You can Export, E-mail and Print the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            ElseIf _folderSelectionMade Then

                lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
            End If
        ElseIf _currentStep = 5 Then

            If _includeUserGroupColumn Then

                lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
            ElseIf _folderSelectionMade Then

                lblDescription.Text = FinishHint
            End If
        ElseIf _currentStep = 6 Then

            If _includeUserGroupColumn Then

                lblDescription.Text = FinishHint
            End If
        ElseIf _currentStep = 7 Then

            If _includeUserGroupColumn Then

                lblDescription.Text = FinishHint
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fills the Text of a late-bound control with the host saved for this report and enum object
    ''' type. The control must expose Handle and Text.
    ''' </summary>
    Private Sub LoadHostsList(ByRef objListView As Object, ByRef strReportName As String, ByRef enumObjectType As String)
        Dim blnEOF As Boolean
        Dim strHostName As String
        Dim intIndex As Short
        Dim blnOK As Boolean

        Dim objRstItems As Object = Nothing
        Dim objCon As Object = Nothing

        Dim blnRecOpen As Boolean = False

        Dim strSql As String
        Dim strTableName2 As String = String.Empty

		System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
		mGlob.LockWindowUpdate(objListView.Handle.ToInt32)
		' Cleared first, so the text stays empty if the connection or recordset fails or no rows
		' match.
		objListView.Text = String.Empty
		blnOK = False
		
		If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
			objCon = CreateObject("ADODB.Connection")
			blnOK = mGlob.OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))
		ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            blnOK = mGlob.OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strTableName2 = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        ' Both the report name and the object type filter the rows, and each value goes through
        ' mGlob.Quotes.
        strSql = "Select * from [" + strTableName2 + "tblHostsListForObjectEnum] where [Report Name] = " & _
            mGlob.Quotes(strReportName) & " And [Enum Object Type] = " & mGlob.Quotes(enumObjectType)

        If blnOK Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objRstItems = CreateObject("ADODB.Recordset")
                blnRecOpen =
                    mGlob.OpenRecordSet(objRstItems, strSql, objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                blnRecOpen = mGlob.OpenRecordsetEx(objCon, objRstItems, strSql)
            End If

            If blnRecOpen Then

                blnEOF = objRstItems.EOF
                Do Until objRstItems.EOF

                    strHostName = objRstItems("Host Name").Value
                    ' Drops everything up to the first backslash, so "CORP\SRV01" becomes "SRV01".
                    ' A name without a backslash is kept whole.
                    intIndex = InStr(strHostName, "\")

                    If intIndex <> 0 Then

                        strHostName = Mid(strHostName, intIndex + 1)
                    End If
                    ' Assigned on every row, so after the loop the text holds the host from the
                    ' last row returned.
                    objListView.Text = strHostName

                    objRstItems.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    mGlob.CloseRecordset(objRstItems)
                Else

                    mGlob.CloseRecordsetEx(objRstItems)
                End If
            End If

            ' The connection is closed with the helper matching its back end, as in
            ' LoadSharedFolders.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                mGlob.CloseConnection(objCon)
            Else

                mGlob.CloseDBConnectionEx(objCon)
            End If
        End If

        mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub
End Class
End Namespace
