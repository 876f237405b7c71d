' Loads scheduling data for an export wizard from the TempScheduleInfo database and places it in
' controls: shared folders for a task go into a ListView and a keyed collection, and host names go
' into a text box. Report categories fill a combo box, and report titles fill a tree view. Each
' database method creates an ADO connection by late binding, opens a forward-only read-only
' recordset, walks it and closes both. The two label methods read _currentStep together with the
' _includeUserGroupColumn and _isPasswordSet flags. The user/group flag picks a seven-step
' sequence, and the password flag picks a five-step one.
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form



    'Enumeration


    'Declarations

    Private Sub LoadSharedFolders(ByRef lvwObject As ListView, ByRef taskID As String, ByRef col As Collection)

        ' Execution continues past every failing statement. The collection lookup below depends on
        ' this, because Err.Number is how it tells whether a folder is already known.
        On Error Resume Next
        'Declarations
        Dim IncludeSubFolders As Boolean
        Dim IsEOF As Boolean
        Dim SubFolderLevel As Short
        Dim ADOConnection As Object = Nothing
        Dim ADORecordset As Object = Nothing
        Dim sFolderPath As String
        Dim strQuery As String
        Dim objItem As ListViewItem
        Dim objFile As SharedFolderOptions
        Dim hWnd As IntPtr

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        hWnd = lvwObject.Handle
        ' Repainting of the list view stays frozen until LockWindowUpdate(0) at the end, so the
        ' rows appear all at once.
        LockWindowUpdate(hWnd.ToInt32)

        ADOConnection = CreateObject("ADODB.Connection")
        ' The task ID is wrapped by Quotes and joined straight into the SQL text.
        strQuery = "Select * from [tblSharedFoldersList] where [ReportID] = " & Quotes(taskID)
        If OpenConnection(ADOConnection, GObj_DataHandler.DbName("TempScheduleInfo")) Then
            ADORecordset = CreateObject("ADODB.Recordset")
            If OpenRecordSet(ADORecordset, strQuery, ADOConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                IsEOF = ADORecordset.EOF
                While Not ADORecordset.EOF

                    sFolderPath = ADORecordset.Fields("Folder Path").Value
                    ' Err is cleared here so that the test below reflects only the lookup that
                    ' follows.
                    Err.Clear()

                    ' The collection is searched by the lowercased path. When the key is absent
                    ' the lookup raises an error, and objFile keeps whatever it held before.
                    objFile = col.Item(LCase(sFolderPath))

                    ' A known folder has its existing options object and list row updated. An
                    ' unknown folder gets a new options object and a new row.
                    If Err.Number = 0 Then

                        objFile.IncludeSubFolders = CBool(ADORecordset.Fields("Include subFolders").Value)
                        objFile.SubFolderLevel = CShort(ADORecordset.Fields("Folder Level").Value)

                        UpdateFolderItem(lvwObject.Items.Item(LCase(sFolderPath)), sFolderPath, ADORecordset.Fields("Include subfolders").Value, ADORecordset.Fields("Folder Level").Value, col)
                    Else
                        'create a new object
                        objFile = New SharedFolderOptions

                        ' The row key is the lowercased path and the visible text is the path as
                        ' stored. Later code finds the row by that lowercased key.
                        objItem = lvwObject.Items.Add(LCase(sFolderPath), sFolderPath, "")
                        IncludeSubFolders = CBool(ADORecordset.Fields("Include subFolders").Value)
                        objFile.IncludeSubFolders = IncludeSubFolders

                        SubFolderLevel = CShort(ADORecordset.Fields("Folder Level").Value)
                        objFile.SharedFolderName = ADORecordset.Fields("Folder Path").Value

                        ' A freshly added item holds only its own text as subitem 0. In that case
                        ' the flag is inserted as column 1, where the Boolean shows as True or
                        ' False.
                        If objItem.SubItems.Count > 1 Then
                            objItem.SubItems(1).Text = IncludeSubFolders
                        Else
                            objItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, IncludeSubFolders))
                        End If
                        ' Column 2 depends on the flag and the level. With include true and level
                        ' 3 it shows "3"; with level 0 it shows "All"; with include false it shows
                        ' "Not Applicable". A negative level with include true sets neither the
                        ' column nor objFile.SubFolderLevel.
                        If IncludeSubFolders Then
                            If SubFolderLevel > 0 Then

                                If objItem.SubItems.Count > 2 Then
                                    objItem.SubItems(2).Text = SubFolderLevel
                                Else
                                    objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, SubFolderLevel))
                                End If
                                objFile.SubFolderLevel = SubFolderLevel
                            ElseIf SubFolderLevel = 0 Then

                                If objItem.SubItems.Count > 2 Then
                                    objItem.SubItems(2).Text = "All"
                                Else
                                    objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If
                                objFile.SubFolderLevel = 0
                            End If
                        Else

                            If objItem.SubItems.Count > 2 Then
                                objItem.SubItems(2).Text = "Not Applicable"
                            Else
                                objItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                            End If
                        End If

                        ' The new options object is stored under its folder path, so a later row
                        ' with the same path takes the update branch.
                        col.Add(objFile, objFile.SharedFolderName)
                    End If

                    Err.Clear()
                    ' Every folder read from the table ends up checked in the list, whether it was
                    ' new or already known.
                    lvwObject.Items.Item(LCase(sFolderPath)).Checked = True
                    ADORecordset.MoveNext()
                End While
                CloseRecordset(ADORecordset)
            End If
            CloseConnection(ADOConnection)
        End If
        ' Window updates are released and the cursor is restored, whether or not the connection or
        ' recordset opened.
        LockWindowUpdate(0)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Index 0 is a placeholder whose item data is 0. Each category string is split at its first
    ''' semicolon into display text and ID. For example, "Name;3" adds text "Name" with item data 3.
    ''' </summary>
    Private Sub LoadReportCategories(Optional ByVal idxCateg As Short = 0)
        Dim CategID As Short
        Dim strCateg As String
        Dim objReports As Object
        Dim arrCateg() As String

        objReports = New NTFSManagerAnalyser.Reports
        objReports.GObj_DataHandler = GObj_DataHandler

        cboReportCategory.Items.Clear()
        cboReportCategory.Items.Add(New VB6.ListBoxItem("-- Select a report category --", 0))

        arrCateg = VB6.CopyArray(objReports.GetDisplayNameOfReportCategories())

        For i As Short = 0 To UBound(arrCateg)
            strCateg = Mid(arrCateg(i), 1, InStr(arrCateg(i), ";") - 1)
            CategID = CShort(Mid(arrCateg(i), InStr(arrCateg(i), ";") + 1))

            cboReportCategory.Items.Add(New VB6.ListBoxItem(strCateg, CategID))
        Next i


        ' The placeholder means the count is at least 1 here. The default idxCateg of 0 therefore
        ' selects the placeholder.
        If cboReportCategory.Items.Count > 0 Then cboReportCategory.SelectedIndex = idxCateg

        objReports = Nothing
        arrCateg = Nothing

    End Sub

    ''' <summary>
    ''' When TVCategoryNodeIdx is 2, every category name for that ID is loaded. Any other value
    ''' loads one category, taken from _lastErrorMessage when that is non-empty and otherwise from
    ''' DetermineReportCategory. With WithNodes true, categories become root nodes with their
    ''' reports as children. With WithNodes false, reports are added at the root and the line and
    ''' indent settings are left as they were.
    ''' </summary>
    Private Sub LoadReportTree(ByRef TVCategoryNodeIdx As Short, Optional ByVal WithNodes As Boolean = True, Optional ByVal IconKey As String = "unchecked")
        Dim CategNodeIdx As Short
        Dim ReportNodeIdx As Short
        Dim objReports As Object
        Dim nodReportCategory As TreeNode = Nothing
        Dim nodReport As TreeNode = Nothing
        Dim arrCategoryName() As String = Nothing
        Dim strCategoryName As String
        Dim strCategoryID As String

        Dim arrReportTitles() As String = Nothing
        Dim strReportName As String
        Dim strReportTitle As String

        tvwReports.Nodes.Clear()
        If WithNodes Then
            tvwReports.ShowRootLines = True
            tvwReports.ShowLines = True
            tvwReports.ShowPlusMinus = True
            tvwReports.Indent = 20
        Else
            'Do nothing
        End If

        objReports = New NTFSManagerAnalyser.Reports
        objReports.GObj_DataHandler = GObj_DataHandler

        'populate the category list
        If TVCategoryNodeIdx = 2 Then
            arrCategoryName = objReports.GetReportCategoryNamesForID(TVCategoryNodeIdx)
        Else
            If Not ISEmpty(_lastErrorMessage) Then
                Dim arrTemp(0) As String
                arrTemp(0) = _lastErrorMessage
                arrCategoryName = arrTemp
            Else
                Dim arrTemp(0) As String
                arrTemp(0) = DetermineReportCategory()
                arrCategoryName = arrTemp
            End If
        End If


        For CategNodeIdx = 0 To UBound(arrCategoryName)
            If WithNodes Then
                nodReportCategory = tvwReports.Nodes.Add(arrCategoryName(CategNodeIdx), arrCategoryName(CategNodeIdx), IconKey, IconKey)
            Else
            End If

            'get the report titles
            GObj_DataHandler.GStr_Tab = "Reports-" & arrCategoryName(CategNodeIdx)
            ' GStr_Tab is set to the current category just before the titles are fetched.
            ' SelectedBuiltinReportName always takes the first category name, whichever category
            ' the loop is on.
            SelectedBuiltinReportName = arrCategoryName(0)
            arrReportTitles = VB6.CopyArray(objReports.GetReportTitles)

            For ReportNodeIdx = 0 To UBound(arrReportTitles)
                ' Each title string is split at its first semicolon. The text before it becomes
                ' the node text, and the text after it becomes the node key and the lookup value
                ' for the description. For example, "Access;A1" gives text "Access" and key "A1".
                strReportName = Mid(arrReportTitles(ReportNodeIdx), 1, InStr(arrReportTitles(ReportNodeIdx), ";") - 1)
                strReportTitle = Mid(arrReportTitles(ReportNodeIdx), InStr(arrReportTitles(ReportNodeIdx), ";") + 1)
                If WithNodes Then
                    If IconKey <> "unchecked" Then
                        nodReport = nodReportCategory.Nodes.Add(strReportTitle, strReportName, IconKey, IconKey)
                    Else

                        nodReport = nodReportCategory.Nodes.Add(strReportTitle, strReportName, IconKey, IconKey)
                    End If
                Else
                    nodReport = tvwReports.Nodes.Add(strReportTitle, strReportName, IconKey, IconKey)
                End If

                ' The node Tag carries the description, which the click handler can read.
                nodReport.Tag() = objReports.GetReportDescription(strReportTitle)
            Next ReportNodeIdx

            ' nodReportCategory stays Nothing when WithNodes is false, so expansion happens only
            ' in category-tree mode.
            If Not ReferenceEquals(nodReportCategory, Nothing) Then
                nodReportCategory.Expand()
            End If
        Next CategNodeIdx

        If tvwReports.Nodes.Count > 0 Then
            tvwReports.Nodes(0).EnsureVisible()
            tvwReports.Refresh()
            ' For ID 2 the first root node is selected, and a synthetic click is passed to
            ' OnTreeViewMouseClick. It uses no button, zero clicks and position 0,0, so the same
            ' handling as a user click runs.
            If TVCategoryNodeIdx = 2 Then

                tvwReports.SelectedNode = tvwReports.Nodes.Item(0)
                OnTreeViewMouseClick(tvwReports, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwReports.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If

        End If

        objReports = Nothing
        arrReportTitles = Nothing
        arrCategoryName = Nothing
    End Sub


    ''' <summary>
    ''' Returns the item data of the selected combo entry as a ReportCategory, which is 0 for the
    ''' placeholder. When nothing is selected, the function returns the default value 0.
    ''' </summary>
    Private Function GetSelectedCategory() As ReportCategory
        If cboReportCategory.Items.Count > 0 Then
            If cboReportCategory.SelectedIndex >= 0 Then
                GetSelectedCategory = VB6.GetItemData(cboReportCategory, cboReportCategory.SelectedIndex)
            End If
        End If
    End Function

    ''' <summary>
    ''' With _includeUserGroupColumn the steps run 2 Server, 3 User/Group, 4 Shared Folder, 5
    ''' Delivery, 6 Schedule and 7 Summary. With only _isPasswordSet they run 2 Shared Folder, 3
    ''' Delivery, 4 Schedule and 5 Summary. The user/group flag is tested first and wins if both are
    ''' set. If neither is set, the label keeps its previous text from step 2 on.
    ''' </summary>
    Private Sub UpdateActionLabel2()

        ' Step 0 also clears the description label, because UpdateDescriptionLabel2 has no step-0
        ' branch.
        If _currentStep = 0 Then
            lblAction.Text = vbNullString
            lblDescription.Text = vbNullString
            lblInfo.Text = SelectReportTypeHint
        ElseIf _currentStep = 1 Then           'Report

            lblAction.Text = ReportSelectionSuffix

        ElseIf _currentStep = 2 Then

            If _includeUserGroupColumn Then
                lblAction.Text = ": Server Selection"
            ElseIf _isPasswordSet Then
                lblAction.Text = ": Shared Folder Selection"
            End If

        ElseIf _currentStep = 3 Then          'user groups

            If _includeUserGroupColumn Then
                lblAction.Text = ": User/Group Selection"
            ElseIf _isPasswordSet Then
                lblAction.Text = ": Delivery Options"
            End If
        ElseIf _currentStep = 4 Then         'Folder

            If _includeUserGroupColumn Then
                lblAction.Text = ": Shared Folder Selection"
            ElseIf _isPasswordSet Then
                lblAction.Text = ": Schedule Settings"
            End If

        ElseIf _currentStep = 5 Then
            If _includeUserGroupColumn Then
                lblAction.Text = ": Delivery Options"
            ElseIf _isPasswordSet Then
                lblAction.Text = ": Summary"
            End If
        ElseIf _currentStep = 6 Then
            If _includeUserGroupColumn Then
                lblAction.Text = ": Schedule Settings"
            End If
        ElseIf _currentStep = 7 Then
            If _includeUserGroupColumn Then
                lblAction.Text = ": Summary"
            End If


        End If

        ' The label is placed 10 twips to the right of lblInfo's right edge. The left and width
        ' are converted to twips, summed, and converted back to pixels.
        lblAction.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10)


    End Sub

    ''' <summary>
    ''' Follows the same two step sequences as UpdateActionLabel2. Step 1 depends only on whether
    ''' the task mode is "Create", and editing shows the permissions warning instead.
    ''' </summary>
    Private Sub UpdateDescriptionLabel2()

        If _currentStep = 1 Then
            If gTaskSettings.Mode = "Create" Then
                lblDescription.Text = "Select the desired report to proceed." & Space(1) & SingleReportWarning
            Else
                lblDescription.Text = PermissionsEditWarning
            End If
        ElseIf _currentStep = 2 Then

            If _includeUserGroupColumn Then
                lblDescription.Text = SelectServerHelpText
            ElseIf _isPasswordSet Then
                lblDescription.Text = SharedFolderHelpText
            End If
        ElseIf _currentStep = 3 Then
            If _includeUserGroupColumn Then
                lblDescription.Text = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."
            ElseIf _isPasswordSet Then
                lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
            End If
        ElseIf _currentStep = 4 Then
            If _includeUserGroupColumn Then
                lblDescription.Text = SharedFolderHelpText

            ElseIf _isPasswordSet Then
                lblDescription.Text = "Enter a unique task name and specify its schedule settings. "

            End If
        ElseIf _currentStep = 5 Then 'Delivery Options
            If _includeUserGroupColumn Then
                lblDescription.Text = " Select the report delivery options. You can Export the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."

            ElseIf _isPasswordSet Then
                lblDescription.Text = FinishHint

            End If
        ElseIf _currentStep = 6 Then
            If _includeUserGroupColumn Then
                lblDescription.Text = "Enter a unique task name and specify its schedule settings. "
            End If
        ElseIf _currentStep = 7 Then
            If _includeUserGroupColumn Then
                lblDescription.Text = FinishHint
            End If
        End If

    End Sub

    ''' <summary>
    ''' Hosts are matched on both the report name and the enumeration object type. The text box is
    ''' cleared first, so an empty result or a failed connection leaves it blank.
    ''' </summary>
    Private Sub LoadHostsIntoList(ByRef objtxtbox As Object, ByRef sReportName As String, ByRef sEnumObjectType As String)
        'Declarations
        Dim IsEOF As Boolean
        Dim SeparatorPos As Short
        Dim ADOConnection As Object = Nothing
        Dim ADORecordset As Object = Nothing
        Dim sHostName As String
        Dim strQuery As String

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' objtxtbox is late bound, so any object with a Handle and a Text property works here.
        LockWindowUpdate(objtxtbox.Handle.ToInt32)

        ADOConnection = CreateObject("ADODB.Connection")
        strQuery = "Select * from tblHostsListForObjectEnum where [Report Name] = " & Quotes(sReportName) & " And [Enum Object Type] = " & Quotes(sEnumObjectType)
        objtxtbox.Text = ""

        If OpenConnection(ADOConnection, GObj_DataHandler.DbName("TempScheduleInfo")) Then
            ADORecordset = CreateObject("ADODB.Recordset")
            If OpenRecordSet(ADORecordset, strQuery, ADOConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                IsEOF = ADORecordset.EOF
                While Not ADORecordset.EOF
                    sHostName = ADORecordset.Fields("Host Name").Value
                    SeparatorPos = InStr(sHostName, "\")
                    ' Anything up to and including the first backslash is dropped, so "ABC\HOST1"
                    ' becomes "HOST1". A name without a backslash is kept whole.
                    If SeparatorPos <> 0 Then sHostName = Mid(sHostName, SeparatorPos + 1)
                    ' Each row overwrites the text, so the box ends up holding the last host
                    ' returned.
                    objtxtbox.Text = sHostName
                    ADORecordset.MoveNext()
                End While
                CloseRecordset(ADORecordset)
            End If
            CloseConnection(ADOConnection)
        End If
        LockWindowUpdate(0)

        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Starts from True and returns False only when the connection opens, the count recordset is
    ''' open and the count is 0. A connection that fails to open therefore reports that hosts exist.
    ''' </summary>
    Private Function HasHostsForReport(ByRef sReportName As String, ByRef sEnumObjectType As String) As Boolean
        'Declarations
        Dim bReturn As Boolean
        Dim ADOConnection As Object = Nothing
        Dim ADORecordset As Object = Nothing

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        bReturn = True

        ADOConnection = CreateObject("ADODB.Connection")
        If OpenConnection(ADOConnection, GObj_DataHandler.DbName("TempScheduleInfo")) Then
            ADORecordset = CreateObject("ADODB.Recordset")
            ADORecordset = ADOConnection.Execute("Select count(*) as FldCount from tblHostsListForObjectEnum where [Report Name] = " & Quotes(sReportName) & " And [Enum Object Type] = " & Quotes(sEnumObjectType))
            ' A non-zero state means the recordset returned by Execute is open and its count field
            ' can be read.
            If ADORecordset.state Then
                If ADORecordset.Fields("FldCount").Value = 0 Then
                    bReturn = False
                End If
            End If
            CloseConnection(ADOConnection)
        End If
        HasHostsForReport = bReturn
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Function

End Class
End Namespace
