' Manages the account-profile and server-selection parts of an export wizard form. Event handlers
' link the search box, the profile buttons and the profile combo box to the profile routines and
' to the Next button. Accounts reach the selected-accounts list view from a profile dictionary or
' by copying another list view, and keys already listed are skipped. A recursive walk of
' DetailTreeView fills SelectedDC and SelectedWk with the checked servers, and the status
' updater's "AddAllDCAccounts" process then loads accounts for whatever those dictionaries hold.
' Most methods catch exceptions and write Err details to the log instead of rethrowing.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sets up the form's shared ToolTip1 as an AliceBlue balloon with the given title and icon,
    ''' then shows Message over ctrl. Setting objToolTip to Nothing only clears the local reference.
    ''' ToolTip1 keeps the title, icon and balloon settings for later tips.
    ''' </summary>
    Private Sub ShowBalloonTip(ByVal Message As String, ByRef ctrl As System.Windows.Forms.IWin32Window, Optional ByVal Title As String = "", Optional ByRef Icon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.None)
        Dim objToolTip As System.Windows.Forms.ToolTip = ToolTip1
        objToolTip.ToolTipTitle = Title 'set the title
        objToolTip.ToolTipIcon = Icon
        objToolTip.ShowAlways = False
        objToolTip.IsBalloon = True
        objToolTip.BackColor = System.Drawing.Color.AliceBlue
        ' The duration is in milliseconds, so the balloon stays for ten seconds unless a
        ' mouse-down handler below clears it first.
        objToolTip.Show(Message, ctrl, 10000)
        objToolTip = Nothing

    End Sub
    ''' <summary>
    ''' A mouse-down on the form surface dismisses any balloon. The base call runs first so the
    ''' normal MouseDown event is still raised for other listeners.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As mouseeventargs)

        MyBase.OnMouseDown(e)
        ToolTip1.RemoveAll()


    End Sub

    ''' <summary>
    ''' KeyValue 13 is the Enter key. Pressing it in the search box runs OnAddAccountClick as if
    ''' SaveButton raised it, passing an empty EventArgs.
    ''' </summary>
    Private Sub OnKeyDownEnter(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles SearchTextBox.KeyDown
        If eventArgs.KeyValue = 13 Then
            OnAddAccountClick(SaveButton, New System.EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' In WinForms a click inside a child control does not reach the form's OnMouseDown, so the
    ''' search box needs its own handler to clear the balloon.
    ''' </summary>
    Private Sub OnToolTipMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles SearchTextBox.MouseDown
        ToolTip1.RemoveAll()
    End Sub
    ''' <summary>
    ''' Saves the rows of lvwSelectedAccounts under the given path, source type, filter tag and
    ''' profile name through the shared routine. It then stores IncludeDisabledCheckBox's state in
    ''' the ReuseEnumeration user setting, and Save() writes that setting to disk.
    ''' </summary>
    Private Sub SaveSelectedAccounts2(ByVal Filepath As String, ByVal SourceType As String, ByVal FilterTag As String, ByVal ProfileName As String)

        Call SaveAccountsListForScanProfilePowerExport(lvwSelectedAccounts, Filepath, SourceType, FilterTag, ProfileName)


        My.Settings.ReuseEnumeration = IncludeDisabledCheckBox.Checked
        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' Acts only when the combo box has a selected item whose item data is not -1. Entries marked
    ''' with -1 are skipped, and any other entry's display text is passed to EditAccountProfile as
    ''' the profile name.
    ''' </summary>
    Private Sub OnEditProfileClick3(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditAccountProf.Click
        Dim ProfileName As String = String.Empty
        Dim Out_strErr As String = String.Empty
        Try
            If ExportFormatComboBox.Items.Count > 0 Then
                If ExportFormatComboBox.SelectedIndex >= 0 Then
                    If Not VB6.GetItemData(ExportFormatComboBox, ExportFormatComboBox.SelectedIndex) = -1 Then
                        ProfileName = VB6.GetItemString(ExportFormatComboBox, ExportFormatComboBox.SelectedIndex)
                        Call EditAccountProfile(ProfileName)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Inside a Catch block VB fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe ex.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdEditAccountProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The PrintButton click passes the whole profile combo box to CreateAccountProfile rather than
    ''' a selected value.
    ''' </summary>
    Private Sub OnCreateProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PrintButton.Click
        Call CreateAccountProfile(ExportFormatComboBox)


    End Sub
    ''' <summary>
    ''' The selection only affects cmdNext while OptFilterFailed is checked. In that case the
    ''' "--Select a Profile--" placeholder disables Next and any other item enables it. When the
    ''' option is unchecked or the combo box is empty, cmdNext keeps its current state.
    ''' </summary>
    Private Sub UpdateNextButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExportFormatComboBox.SelectedIndexChanged

        If OptFilterFailed.Checked Then
            If ExportFormatComboBox.Items.Count > 0 Then
                If Not ExportFormatComboBox.SelectedItem.ToString = "--Select a Profile--" Then
                    cmdNext.Enabled = True
                Else
                    cmdNext.Enabled = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds one list item per dictionary key, using the key as both item name and text, and skips
    ''' keys that ListItemPresent already finds. In each value list, element 0 supplies the sub-item
    ''' text and element 1, if present, supplies its Tag. Example: key "K1" with {"Name","T1"}
    ''' produces a new item "K1" whose one sub-item is followed by an inserted sub-item with text
    ''' "Name" and Tag "T1". An empty list inserts a blank sub-item.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As System.Windows.Forms.ListView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim objListItem As System.Windows.Forms.ListViewItem
        Try
            If dctUserAccounts.Keys.Count > 0 Then
                For Each strKeyVal As String In dctUserAccounts.Keys
                    Dim lstVal As List(Of String) = New List(Of String)
                    ' TryGetValue replaces lstVal with the stored list, and the key always exists
                    ' because it comes from the same dictionary. A stored Nothing makes
                    ' lstVal.Count throw, which ends the loop through the logged catch.
                    dctUserAccounts.TryGetValue(strKeyVal, lstVal)

                    If Not ListItemPresent(objListView, strKeyVal) Then
                        objListItem = objListView.Items.Add(strKeyVal, strKeyVal, "")
                        ' SubItems(0) is the item's own text, so this branch overwrites the key
                        ' text that Items.Add just set.
                        If objListItem.SubItems.Count > 1 Then
                            If lstVal.Count > 0 Then
                                objListItem.SubItems(0).Text = lstVal.Item(0).ToString()
                                If lstVal.Count >= 2 Then
                                    objListItem.SubItems(0).Tag = lstVal.Item(1).ToString()
                                End If
                            End If

                        Else

                            Dim objSubItem As New ListViewItem.ListViewSubItem
                            If lstVal.Count > 0 Then
                                objSubItem.Text = lstVal.Item(0).ToString()
                                If lstVal.Count >= 2 Then
                                    objSubItem.Tag = lstVal.Item(1).ToString()
                                End If
                            End If

                            ' Index 1 puts the value in the second column, directly after the
                            ' item's own text.
                            objListItem.SubItems.Insert(1, objSubItem)

                        End If
                    End If

                Next strKeyVal
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AddAccountFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Records which profile a report uses in tblHostsListForObjectEnum. It deletes that report's
    ''' rows for the source type, then appends one row with an empty host name and the profile name.
    ''' Filepath is used as the report name.
    ''' </summary>
    Private Sub SaveAccountProfileToDb(ByVal Filepath As String, ByRef SourceType As String, ByVal ProfileName As String)
        Dim blnout As Boolean
        Dim objConn As Object = Nothing
        Dim objRecSet As Object = Nothing
        Dim blnSuccess As Boolean
        Dim hostname As String = String.Empty

        Dim strQuery As String = String.Empty
        Dim strReportName As String
        Dim strTableName As String = String.Empty

        strReportName = String.Empty
        blnout = False
        blnSuccess = False
        strTableName = String.Empty
        Try

            ' The MDB backend uses a fresh ADODB connection with no table prefix. The other
            ' backend opens through OpenDBConnectionEx and prefixes table names with
            ' GetTableResName's value.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objConn = CreateObject("ADODB.Connection")
                blnout = OpenConnection(objConn, GObj_DataHandler.DbName("TempScheduleInfo"))
            Else

                blnout = OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                strTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            If blnout Then

                strReportName = Filepath


                ' Deleting before inserting means a repeated save for the same report and type
                ' replaces the earlier rows instead of adding to them. adExecuteNoRecords tells
                ' ADO that no rowset comes back.
                objConn.Execute("Delete from [" & strTableName & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(strReportName) & " and [Enum Object Type] = " & Quotes(SourceType), , mGlob.adExecuteNoRecords)

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objRecSet = CreateObject("ADODB.Recordset")
                    ' "where 1=2" matches no rows, so the recordset opens empty but updatable with
                    ' the table's columns, ready for AddNew.
                    blnSuccess = OpenRecordSet(objRecSet, "Select * from tblHostsListForObjectEnum where 1=2", objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnSuccess = OpenRecordsetEx(objConn, objRecSet, "Select * from [" & strTableName & "tblHostsListForObjectEnum] where 1=2")
                End If

                If blnSuccess Then
                    objRecSet.AddNew()
                    objRecSet("Host Name") = System.String.Empty
                    objRecSet("Report Name") = strReportName
                    objRecSet("Enum Object Type") = SourceType
                    objRecSet("HostOption") = 3
                    objRecSet("ProfileName") = ProfileName

                    objRecSet.Update()
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AddAccountProfileToDBUserEnumeration")
        Finally
            ' Finally runs whether or not the save succeeded or was logged as an error. The two
            ' flags tell CloseReportDbObjects which of the connection and recordset were opened.
            CloseReportDbObjects(objConn, objRecSet, blnout, blnSuccess)
        End Try
    End Sub


    ''' <summary>
    ''' Returns False and warns the user when the wizard has reached the delivery step and none of
    ''' ChkExport, ChkPrint or SelectAllCheckBox is checked. The step that triggers the check
    ''' depends on the report kind. Standard reports use step 4 when they are both domain and server
    ''' reports, and step 3 otherwise. Non-standard reports use step 3 for permission reports
    ''' without a user selection, and step 4 in every other case. Example: a standard domain-only
    ''' report at step 3 with all boxes unchecked gets False, while at step 2 it gets True.
    ''' </summary>
    Public Function ValidateDeliveryOptions(ByVal IsPermission As Boolean, ByVal IsPermUserSel As Boolean, ByVal IsDomainreport As Boolean, ByVal IsServerreport As Boolean, ByVal istandard As Boolean) As Boolean
        ValidateDeliveryOptions = True
        Try
            If istandard = True Then
                If IsDomainreport And IsServerreport Then
                    If _currentStep >= 4 Then
                        ' VB's And evaluates all three CheckState comparisons, and the message
                        ' appears only when every box is Unchecked.
                        If (ChkExport.CheckState = System.Windows.Forms.CheckState.Unchecked And ChkPrint.CheckState = System.Windows.Forms.CheckState.Unchecked And SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Return False
                        End If
                    End If
                ElseIf IsDomainreport Or IsServerreport Then
                    If _currentStep >= 3 Then
                        If (ChkExport.CheckState = System.Windows.Forms.CheckState.Unchecked And ChkPrint.CheckState = System.Windows.Forms.CheckState.Unchecked And SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Return False
                        End If
                    End If
                Else
                    If _currentStep >= 3 Then
                        If (ChkExport.CheckState = System.Windows.Forms.CheckState.Unchecked And ChkPrint.CheckState = System.Windows.Forms.CheckState.Unchecked And SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Return False
                        End If
                    End If
                End If

            Else
                ' Non-standard reports branch on the permission flag before the domain and server
                ' flags, so a permission report ignores IsDomainreport and IsServerreport.
                If IsPermission Then
                    If Not IsPermUserSel Then
                        If _currentStep >= 3 Then
                            If (ChkExport.CheckState = System.Windows.Forms.CheckState.Unchecked And ChkPrint.CheckState = System.Windows.Forms.CheckState.Unchecked And SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
                                MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Return False
                            End If
                        End If
                    Else
                        If _currentStep >= 4 Then
                            If (ChkExport.CheckState = System.Windows.Forms.CheckState.Unchecked And ChkPrint.CheckState = System.Windows.Forms.CheckState.Unchecked And SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
                                MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Return False
                            End If
                        End If
                    End If
                ElseIf IsDomainreport Then
                    If _currentStep >= 4 Then
                        If (ChkExport.CheckState = System.Windows.Forms.CheckState.Unchecked And ChkPrint.CheckState = System.Windows.Forms.CheckState.Unchecked And SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Return False
                        End If
                    End If
                ElseIf IsServerreport Then
                    If _currentStep >= 4 Then
                        If (ChkExport.CheckState = System.Windows.Forms.CheckState.Unchecked And ChkPrint.CheckState = System.Windows.Forms.CheckState.Unchecked And SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Return False
                        End If
                    End If
                Else
                    If _currentStep >= 4 Then
                        If (ChkExport.CheckState = System.Windows.Forms.CheckState.Unchecked And ChkPrint.CheckState = System.Windows.Forms.CheckState.Unchecked And SelectAllCheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
                            MsgBox("Please select Export or Print or E-mail", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Return False
                        End If
                    End If

                End If
            End If


        Catch ex As Exception
            ' An exception is logged and the result stays True from the opening assignment, so the
            ' wizard is not blocked.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "ValidateDeliveryOptions")
        End Try
    End Function

    ''' <summary>
    ''' Returns True only for a non-empty name that IsValidAccountName accepts. An empty name or a
    ''' rejected name returns False and shows an info balloon on txtRunas explaining which problem
    ''' occurred. An exception leaves the value that had been assigned before it was thrown.
    ''' </summary>
    Public Function IsValidRunAsName(ByVal strRunAsUserName As String) As Boolean
        IsValidRunAsName = False
        Try
            If Not String.IsNullOrEmpty(strRunAsUserName) Then

                If IsValidAccountName(strRunAsUserName) Then
                    IsValidRunAsName = True
                Else

                    IsValidRunAsName = False
                    ShowTip(ToolTip1, "Enter a valid user name in domain\username format.", txtRunas, "NTFS Security Manager", ToolTipIcon.Info)
                    ShowTip(ToolTip1, "Enter a valid user name in domain\username format.", txtRunas, "NTFS Security Manager", ToolTipIcon.Info)

                End If
            Else
                IsValidRunAsName = False
                ShowTip(ToolTip1, "Enter a value for 'Run As'.", txtRunas, "NTFS Security Manager", ToolTipIcon.Info)
                ShowTip(ToolTip1, "Enter a value for 'Run As'.", txtRunas, "NTFS Security Manager", ToolTipIcon.Info)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "IsValidRunAsName")
        End Try
    End Function

    ''' <summary>
    ''' Shows the account-load dialog modally. On OK it passes that dialog's tvwUserListServers tree
    ''' to CollectSelectedUsers with both flags False. After the dialog is disposed,
    ''' UpdateRemoveButtonState refreshes the remove button for the new list contents.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowse.Click
        Dim frmAccLdDlg As NTFSManagerDomainScanner.frmAccLoadDlg = New NTFSManagerDomainScanner.frmAccLoadDlg
        Dim cmdValue As DialogResult = New DialogResult

        Try
            cmdValue = frmAccLdDlg.ShowDialog()
            If cmdValue = System.Windows.Forms.DialogResult.OK Then
                CollectSelectedUsers(frmAccLdDlg.tvwUserListServers, False, False)
            End If
            frmAccLdDlg.Dispose()
            frmAccLdDlg = Nothing
            UpdateRemoveButtonState()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdBrowse_Click_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds SelectedDC and SelectedWk from the checked nodes of DetailTreeView. Clearing them
    ''' first makes servers that were unchecked since the last call drop out.
    ''' </summary>
    Public Sub GetSelectedServers(ByRef trvServers As System.Windows.Forms.TreeView)

        Dim strServerName As String
        Dim pNode() As String = Nothing
        Dim strRelativePath As String = String.Empty
        Try

            SelectedDC.Clear()
            SelectedWk.Clear()
            For Each NODE As TreeNode In DetailTreeView.Nodes
                If NODE.Checked Then
                    AddSelecetedServerstoDictionary(NODE)

                End If
                ' A checked root is offered to AddSelecetedServerstoDictionary here and again at
                ' the start of SearchSubNodes. The ContainsKey checks stop the second pass from
                ' adding a duplicate.
                SearchSubNodes(NODE)
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "GetSelectedServers")
        End Try
    End Sub
    ''' <summary>
    ''' Only nodes whose Tag is "server" (case-insensitive) are recorded. The parent's Tag chooses
    ''' SelectedDC for "DC" or SelectedWk for "WKC", and any other parent tag is ignored. The key is
    ''' the node text and the value is the grandparent's text. Example: "corp" &gt; node tagged "DC"
    ''' &gt; "SRV1" tagged "server" gives SelectedDC("SRV1") = "corp". If the same server name
    ''' appears under two domains, the first one found is kept.
    ''' </summary>
    Public Sub AddSelecetedServerstoDictionary(ByVal CurrentNode As TreeNode)
        Dim strServerName As String = String.Empty
        Dim strTag As String = String.Empty
        Dim strKeyTag As String = String.Empty
        Dim strDomainParent As String = String.Empty
        Try
            strTag = CurrentNode.Tag
            If String.Equals("server", strTag, System.StringComparison.InvariantCultureIgnoreCase) Then
                strServerName = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    strKeyTag = CurrentNode.Parent.Tag
                    ' A server node with a parent but no grandparent throws here, and the
                    ' exception is logged, so that node is not recorded.
                    strDomainParent = CurrentNode.Parent.Parent.Text
                    If String.Equals(strKeyTag, "DC", System.StringComparison.InvariantCultureIgnoreCase) Then
                        If Not SelectedDC.ContainsKey(strServerName) Then
                            SelectedDC.Add(strServerName, strDomainParent)
                        End If

                    ElseIf String.Equals(strKeyTag, "WKC", System.StringComparison.InvariantCultureIgnoreCase) Then
                        If Not SelectedWk.ContainsKey(strServerName) Then
                            SelectedWk.Add(strServerName, strDomainParent)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AddSelecetedSeverstoDictionary")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first, to a depth equal to the tree's depth. Each checked child is
    ''' offered here and again when its own call begins, and the dictionaries ignore the repeat.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Try
            If PresentNode.Checked Then
                AddSelecetedServerstoDictionary(PresentNode)

            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each NODE As TreeNode In PresentNode.Nodes

                    If NODE.Checked Then
                        AddSelecetedServerstoDictionary(NODE)

                    End If

                    SearchSubNodes(NODE)
                Next
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SearchSubNodes")
        End Try
    End Sub

    Public Sub AddAllItems()
        Try
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AddAllItems")
        End Try
    End Sub

    ''' <summary>
    ''' The status updater raises ProcessStart with a process name. Cancel is turned off and the bar
    ''' switched to marquee before the matching work runs. Names other than the two listed do
    ''' nothing.
    ''' </summary>
    Private Sub OnStatusProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    For Each key As String In SelectedDC.Keys
                        ' IIf evaluates both of its branches, so DbName and SingleSQLDbName are
                        ' both called on every pass. CStr converts IIf's Object result to the
                        ' database name string.
                        AddDCAllAccountsListToListView(key, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
                    Next

                    ' Workstation servers load after all domain controllers, each from the same
                    ' "Enumerator" database.
                    For Each wksKey As String In SelectedWk.Keys
                        AddAllWksAccountsListToListView(wksKey, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
                    Next
            End Select
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "objStatusUpdater_ProcessStart")
        End Try

    End Sub
    ''' <summary>
    ''' Copies each item of lvw into the lvwSelectedAccounts parameter, which shadows the form field
    ''' of the same name. Names already present are skipped. The source's second-column text and Tag
    ''' go into the new item. A source item without a second column makes SubItems(1) throw, which
    ''' is logged and stops the copy at that item.
    ''' </summary>
    Private Sub CopyAccountItems(ByRef lvw As ListView, ByRef lvwSelectedAccounts As ListView)
        Dim objListItem As ListViewItem = New ListViewItem
        Dim objSubItem As ListViewItem.ListViewSubItem
        Dim strAccountName As String = String.Empty
        Dim strTag As String = String.Empty
        Try


            For Each itmList As ListViewItem In lvw.Items

                If Not ListItemPresent(lvwSelectedAccounts, itmList.Text) Then
                    objListItem = lvwSelectedAccounts.Items.Add(itmList.Text, itmList.Text, "")
                    ' A freshly added item has only its own sub-item, so the value is normally
                    ' inserted at column 1 by the Else branch.
                    If objListItem.SubItems.Count > 2 Then
                        strAccountName = itmList.SubItems(1).Text
                        strTag = itmList.SubItems(1).Tag
                        objListItem.SubItems(0).Text = strAccountName
                        objListItem.SubItems(0).Tag = strTag
                    Else
                        objSubItem = New ListViewItem.ListViewSubItem
                        strAccountName = itmList.SubItems(1).Text
                        objSubItem.Text = strAccountName
                        objSubItem.Tag = itmList.SubItems(1).Tag
                        objListItem.SubItems.Insert(1, objSubItem)

                    End If
                End If

            Next

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "AllSelectedEnumAccounts")
        End Try
    End Sub
End Class
End Namespace
