' Gathers account names into the form's shared SelectedAccountlist, either from a list view or
' from checked nodes of a share tree, and hands that list to a permission analyser that adds the
' accounts to a folder's permissions. CollectSelectedUsers walks the root nodes and passes each
' one to SearchSharesSubNodesUsers, which recurses through all descendants. Both use
' AddAccountIfMissing, so the list holds no duplicates. AddBasicAccount runs the account dialog,
' confirmation, collection, analysis, logging and reporting in that order, then reloads the grids
' for the same folder path. Smaller helpers fill a tree with drive nodes, map toolbar tags to
' images, restore inheritance on a path and toggle a checkbox from the rights combo.
Option Explicit On


Imports System.IO
Imports System
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports NTFSManagerCommon
Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds SelectedAccountlist from scratch using the trimmed item texts. Blank entries are
    ''' skipped and a repeated name is kept once, so the items "Admins", " Admins " and "" give the
    ''' single entry "Admins".
    ''' </summary>
    Public Sub CollectSelectedUsersfromListview(ByRef lvwSelectedAccounts As ListView)
        SelectedAccountlist.Clear()

        For Each lvwItem As ListViewItem In lvwSelectedAccounts.Items
            If Not String.IsNullOrEmpty(lvwItem.Text.Trim) Then
                If Not SelectedAccountlist.Contains(lvwItem.Text.Trim) Then
                    SelectedAccountlist.Add(lvwItem.Text.Trim)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike the list-view variant, this does not clear SelectedAccountlist, so new accounts are
    ''' added to whatever is already collected. A node counts only when its ImageKey is "checked1",
    ''' its Tag is neither "server" nor "scanserver", and the Tag starts with the marker prefix. The
    ''' node's Text is then used as the account name.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strShareDetails As String = String.Empty
        Dim stComputerName As String = String.Empty
        Dim blnAccountSelected As Boolean = False
        Dim intTotalAccountSelected As Integer = 0
        Try

            For Each parent As TreeNode In trvShareFolder.Nodes
                If (parent IsNot Nothing) And parent.ImageKey = "checked1" And (parent.Tag <> "server" And parent.Tag <> "scanserver") Then
                    stComputerName = CType(parent.Tag, String)

                End If

                If parent.ImageKey = "checked1" And (parent.Tag <> "server" And parent.Tag <> "scanserver") Then
                    strShareDetails = CType(parent.Tag, String)
                    Dim strFolderPath As String = strShareDetails.Replace("*$^&@", "").Trim()
                    ' When blnIsCanelled is True nothing is added, but the recursive walk below
                    ' still runs.
                    If Not blnIsCanelled And Not String.IsNullOrEmpty(strShareDetails) AndAlso strShareDetails.StartsWith("*$^&@") Then
                        AddAccountIfMissing(parent.Text)
                    End If


                End If

                ' Every root is searched, checked or not, so a checked account under an unchecked
                ' parent is still found.
                SearchSharesSubNodesUsers(parent, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' An exception ends the loop over the remaining roots, and the list keeps whatever was
            ' added before the failure.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the name only when it is not already present, so visiting the same node text more than
    ''' once leaves one entry.
    ''' </summary>
    Private Sub AddAccountIfMissing(ByVal strAccountname As String)
        If Not SelectedAccountlist.Contains(strAccountname) Then
            SelectedAccountlist.Add(strAccountname)
        End If
    End Sub

    Private Sub AddCollectedUsersToListview(ByRef lvwAccounts As ListView, ByRef strComputerName As String, ByRef strAccountName As String, ByVal strShareDetails As String)
        Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Tests PresentNode itself, then each child, then recurses into each child. Each child is
    ''' therefore tested twice: once here and once as PresentNode in the recursive call.
    ''' AddAccountIfMissing makes the second test add nothing.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strShareDetails As String = String.Empty
        Dim stComputerName As String = String.Empty
        Dim blnAccountSelected As Boolean = False
        Dim intTotalAccountSelected As Integer = 0
        Try
            Dim strFolderPath As String
            If (PresentNode IsNot Nothing) And PresentNode.ImageKey = "checked1" And (PresentNode.Tag <> "server" And PresentNode.Tag <> "scanserver") Then
                stComputerName = CType(PresentNode.Tag, String)

            End If

            If PresentNode.ImageKey = "checked1" And (PresentNode.Tag <> "server" And PresentNode.Tag <> "scanserver") Then
                strShareDetails = CType(PresentNode.Tag, String)

            End If
            ' For an unchecked node strShareDetails stays empty, so the IsNullOrEmpty test below
            ' skips it.
            strFolderPath = strShareDetails.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled And Not String.IsNullOrEmpty(strShareDetails) AndAlso strShareDetails.StartsWith("*$^&@") Then
                AddAccountIfMissing(PresentNode.Text)
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each child As TreeNode In PresentNode.Nodes
                    If child IsNot Nothing Then
                        stComputerName = String.Empty
                        stComputerName = CType(child.Tag, String)
                        ' Reset for each child so that a previous sibling's tag cannot carry over
                        ' into this child's test.
                        strShareDetails = String.Empty
                        If child.ImageKey = "checked1" And (child.Tag <> "server" And child.Tag <> "scanserver") Then
                            strShareDetails = CType(child.Tag, String)
                            strFolderPath = strShareDetails.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled And Not String.IsNullOrEmpty(strShareDetails) AndAlso strShareDetails.StartsWith("*$^&@") Then
                                AddAccountIfMissing(child.Text)
                            End If
                        End If
                    End If

                    SearchSharesSubNodesUsers(child, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' The exception is caught inside this call, so only this subtree stops and the
            ' caller's loop over the remaining siblings continues.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar button and BrowseButton both end up in AddBasicAccount.
    ''' </summary>
    Private Sub HandleAddBasicAccountClick(ByVal sender As Object, ByVal e As EventArgs) Handles tsbAddBasicAccount.Click
        AddBasicAccount(sender, e)
    End Sub

    ''' <summary>
    ''' Configures a permission-info object as a search-style permission report aimed at
    ''' _fallbackFolderPath. After the dialog and a Yes confirmation, it passes the chosen accounts
    ''' to the analyser with ReadandExecute on this folder, subfolders and files.
    ''' </summary>
    Private Sub AddBasicAccount(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseButton.Click
        Dim objAccountSelection As frmAccountSelection = Nothing
        Dim objPermissionMgr As NTFSManagerCommon.PermissionManagerinfo = Nothing
        Dim strSharePath As String = String.Empty
        Dim strParameter As String = String.Empty
        Dim siReply As System.Windows.Forms.DialogResult = Nothing
        Dim stAccount As String
        Try
            objPermissionMgr = New NTFSManagerCommon.PermissionManagerinfo
            objPermissionMgr.ReportCategory = "Permission Manager"
            objPermissionMgr.IspermissionReport = True
            objPermissionMgr.IsSearchReport = True
            mGlob.IsSearchReport = True

            strSharePath = _fallbackFolderPath
            objAccountSelection = New frmAccountSelection

            objPermissionMgr.IsDialogCancelled = True
            _evalWarningShown = False
            ' _isLicensed is True only when the evaluation type is VssEvalTypeEval. In that case
            ' the next test runs the task only while EvalRestrictioncount is below
            ' EvalRestrictionvalue; otherwise the task runs without that limit.
            If NTFSManagerCommon.gVssEvalType = NTFSManagerCommon.VSSEvalType.VssEvalTypeEval Then
                _isLicensed = True
            Else
                _isLicensed = False
            End If
            If Not _isLicensed OrElse NTFSManagerCommon.EvalRestrictioncount < EvalRestrictionvalue Then
                ' FolderTree needs a selected node here. Its full path decides the local-drive
                ' flag; for example "Local Drives\C:\Data" sets IslocalDrive to True.
                _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString

                If _selectedNodePath.StartsWith("Local Drives") Then
                    objPermissionMgr.IslocalDrive = True
                Else
                    objPermissionMgr.IslocalDrive = False
                End If
                objAccountSelection.Visible = False

                Dim siResult As DialogResult = objAccountSelection.ShowDialog()

                If siResult = Windows.Forms.DialogResult.OK Then
                    '' Ask for confirmation

                    siReply = MessageBox.Show("Are you sure want to add the selected account(s) to the Basic Permissions list?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                    If siReply = Windows.Forms.DialogResult.Yes Then
                        ' SelectedAccountlist is rebuilt from the dialog's list view and then
                        ' given to the permission object, so the analyser and the log see the same
                        ' names.
                        CollectSelectedUsersfromListview(objAccountSelection.lvwSelectedAccounts)

                        objPermissionMgr.SelectedAccounts = SelectedAccountlist
                        objPermissionMgr.SharedFolder = strSharePath
                        Dim objNtfsPermission As New NTFSManagerAnalyser.PermissionAnalyser()
                        objNtfsPermission.BRSelectionInfoObject = objPermissionMgr
                        NTFSManagerCommon.AddAccountsModifierLog("Add new Accounts", strSharePath, SelectedAccountlist, "ReadandExecute", "This folder, Subfolders and files")

                        stAccount = Nothing

                        ' Joins the names with ", " for the report, so A, B and C give "A, B, C".
                        ' stAccount starts as Nothing, which compares equal to "", so no leading
                        ' separator is written.
                        For Each strAccount As String In SelectedAccountlist
                            If stAccount <> "" Then
                                stAccount = stAccount & ", "
                            End If
                            stAccount = stAccount & strAccount
                        Next
                        ' Runs the add operation. The counter is raised afterwards whether or not
                        ' the operation succeeded, and it counts toward the evaluation limit.
                        objNtfsPermission.Collect("AddAccountintoSharesPermissionlist")
                        NTFSManagerCommon.EvalRestrictioncount = NTFSManagerCommon.EvalRestrictioncount + 1
                        NTFSManagerCommon.TaskStatusReport(objPermissionMgr.IsErrorFreeStatus, objPermissionMgr.ErrorDescription)
                        ' On success any collected messages follow the headline; on failure they
                        ' follow "Errors: ". In both cases the messages are joined with no
                        ' separator between them.
                        If objPermissionMgr.IsErrorFreeStatus Then
                            strParameter = "Task Completed Successfully. "
                            strParameter = strParameter & vbCrLf
                            If objPermissionMgr.ErrorDescription.Count <> 0 Then
                                For Each stError As String In objPermissionMgr.ErrorDescription
                                    strParameter = strParameter & stError
                                Next
                            End If
                        Else
                            strParameter = "Task completed with the following errors."
                            strParameter = strParameter & vbCrLf & "Errors: "
                            For Each stError As String In objPermissionMgr.ErrorDescription
                                strParameter = strParameter & stError
                            Next
                        End If
                        DomainTreeHelpers.ModifierReport("Add new Accounts", strSharePath, stAccount, "ReadandExecute", True, "Allow", strParameter, "This folder, subfolders and files")

                        objPermissionMgr = Nothing
                        objNtfsPermission = Nothing


                        '' Clear existing collection
                        shareEnum.Clear()
                        ' After the change, the path is reloaded and the account grid refilled.
                        ' The detail grids are emptied, and the filter panel is shown disabled
                        ' with the default scope selected.
                        HandleDroppedPath(strSharePath)
                        Call FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
                        ThirdGrid.Rows.Clear()
                        GrantsGrid.Rows.Clear()
                        FilterPanel.Enabled = False
                        cmboxRightsOption.Text = "This folder, subfolders and files"
                        FilterPanel.Show()
                        FilterPanel.BringToFront()
                    End If
                End If
            ElseIf Not _evalWarningShown Then
                ' _evalWarningShown is reset to False at the start of every call, so this message
                ' appears on each blocked click.
                _evalWarningShown = True
                MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, "NTFS Security Manager")
                Exit Sub
            End If
            objAccountSelection = Nothing
            objPermissionMgr = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnAddBasicAccount_Click")
        End Try

    End Sub
    '' Function to set the toolbar images
    Public Sub SetToolButtonsImage(ByRef objToolBar As ToolStrip, ByRef objImageList As Object)
        ' On Error Resume Next makes a failing item skip silently to the next one. Items whose Tag
        ' is empty or missing keep their current image.
        On Error Resume Next
        objToolBar.ImageList = objImageList
        Dim intI As Short
        With objToolBar.Items
            For intI = 0 To .Count - 1
                If .Item(intI).Tag <> "" Then
                    .Item(intI).ImageKey = CType(.Item(intI).Tag, String)
                End If
            Next
        End With
    End Sub


    ''' <summary>
    ''' Adds a bold "Local Drives" root once, then one child per logical drive such as "C:\". Each
    ''' drive gets a placeholder "#FOLDER#" child so the tree shows an expand sign before its
    ''' folders are loaded.
    ''' </summary>
    Private Sub PopulateLocalDrives(ByRef objChecNodes As TreeView)
        Dim strDrives() As String = System.IO.Directory.GetLogicalDrives()
        Dim parrentnode As TreeNode = Nothing
        Dim mainnode As TreeNode
        Dim newNode As TreeNode


        If strDrives.Count > 0 Then
            If Not objChecNodes.Nodes.ContainsKey("LOCAL DRIVES") Then
                objChecNodes.Nodes.Add("LOCAL DRIVES", "Local Drives")

                objChecNodes.Nodes("LOCAL DRIVES").ImageKey = "System"
                objChecNodes.Nodes("LOCAL DRIVES").SelectedImageKey = "System"
                objChecNodes.Nodes("LOCAL DRIVES").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                newNode = objChecNodes.Nodes("LOCAL DRIVES")

                newNode.Text = newNode.Text & ""
            End If

            For Each strDrive As String In strDrives

                ' A second call appends the drives again under the existing root. Every drive node
                ' shares the key "RootDir", so a lookup by that key finds only the first one.
                If objChecNodes.Nodes.ContainsKey("LOCAL DRIVES") Then
                    parrentnode = objChecNodes.Nodes("LOCAL DRIVES").Nodes.Add("RootDir", strDrive)
                    parrentnode.ImageKey = "RootDir"
                End If

                '' To add dummy node to show +/- in the treeview
                If Not parrentnode.Nodes.ContainsKey("#FOLDER#") Then
                    mainnode = parrentnode.Nodes.Add("#FOLDER#", "Folder")
                    mainnode.Tag = "#FOLDER#"
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' SetAccessRuleProtection(False, True) turns inheritance back on for the path, and the second
    ''' argument has no effect when protection is off. Works for a directory or a file. A missing
    ''' path or any exception sets IsErrorFreeStatus to False and adds one message to
    ''' ErrorDescription, skipping duplicates.
    ''' </summary>
    Private Sub AllowInheritedPermission(ByVal Sourcefolder As String)
        Try
            statusupdater.OnProcessStatusUpdate("Allowing inheritance...")
            If System.IO.Directory.Exists(Sourcefolder) Then
                Dim acl As DirectorySecurity = System.IO.Directory.GetAccessControl(Sourcefolder, AccessControlSections.Access)
                Dim dirInfo As New DirectoryInfo(Sourcefolder)
                acl.SetAccessRuleProtection(False, True)
                Directory.SetAccessControl(Sourcefolder, acl)
                dirInfo.SetAccessControl(acl)

            ElseIf System.IO.File.Exists(Sourcefolder) Then
                Dim acl As FileSecurity = System.IO.File.GetAccessControl(Sourcefolder, AccessControlSections.Access)
                Dim fileInfo As New FileInfo(Sourcefolder)
                acl.SetAccessRuleProtection(False, True)
                File.SetAccessControl(Sourcefolder, acl)
                fileInfo.SetAccessControl(acl)
            Else
                IsErrorFreeStatus = False
                If Not ErrorDescription.Contains(Sourcefolder & " not found") Then
                    ErrorDescription.Add(Sourcefolder & " not found")
                End If
                WriteToLog(Err.Number, Sourcefolder & " not found", MODULE_NAME, "AllowinheritedpermissionfromParent")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllowInheritedPermissionfromparent")
        End Try
    End Sub

    ''' <summary>
    ''' OptionCheckBox is enabled only for scopes that reach below the folder. "This folder only" or
    ''' empty text disables it.
    ''' </summary>
    Private Sub UpdateApplyButtonState(ByVal sender As Object, ByVal e As EventArgs) Handles cmboxRightsOption.SelectedIndexChanged
        If Not (cmboxRightsOption.Text = "This folder only" Or cmboxRightsOption.Text = String.Empty) Then
            OptionCheckBox.Enabled = True
        Else
            OptionCheckBox.Enabled = False
        End If
    End Sub

End Class
End Namespace
