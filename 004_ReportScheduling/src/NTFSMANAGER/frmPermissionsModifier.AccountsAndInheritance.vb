' Manages the permission modifier form's folder tree, account grids and inheritance setting.
' BrowseImportFile stores the chosen text file in _importFilePath and opens a progress dialog
' whose DataCollectorObject is this form. The public Prepare uses that path and controller to run
' ImportUNCFolderPathListFromFile, which adds each resolvable UNC path under a custom tree node.
' Account removal and inheritance changes send a PermissionManagerinfo through
' PermissionAnalyser.Collect, then log and report the outcome. They then clear shareEnum, reload
' the folder through HandleDroppedPath and refill the grids. Both of those handlers first check
' the evaluation task counter in mGlob, which every completed task raises.
Imports System.Security.AccessControl
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports Pelvera.Windows.Application.UI

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes the selected tree node only when its parent node is named "Custom", comparing
    ''' case-insensitively; any other parent gets a warning box. Errors, including having no
    ''' selection, are caught and only written to the log.
    ''' </summary>
    Private Sub RemoveSelectedNode(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            Dim node As TreeNode = Nothing

            ' GetNodeCount(True) counts every descendant, not just direct children, so a selected
            ' node with no child nodes gives 0 and nothing happens.
            Dim Count As Int16 = FolderTree.SelectedNode.GetNodeCount(True)

            If Count = 0 Then
            Else
                Dim CurrentNode As TreeNode = FolderTree.SelectedNode
                If String.Equals(CurrentNode.Parent.Name, "Custom", StringComparison.InvariantCultureIgnoreCase) = True Then

                    ' When siblings remain, only the selected node goes. When it is the last
                    ' child, the "Custom" parent is removed as well, so no empty group is left
                    ' behind.
                    If CurrentNode.Parent.Nodes.Count > 1 Then

                        CurrentNode.Remove()
                        Me.Parent.Refresh()

                    Else
                        ' The parent is captured before Remove, because a removed TreeNode no
                        ' longer has a Parent to reach it through.
                        node = CurrentNode.Parent
                        CurrentNode.Remove()
                        node.Remove()

                    End If

                Else
                    MsgBox("Unable to Remove the selected Folder path.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRemove_Click""")
        End Try

    End Sub

    ''' <summary>
    ''' Reuses the main form's open dialog, resetting its file name and limiting it to .txt files.
    ''' _importFilePath is cleared first, so a cancelled dialog leaves it empty and no progress
    ''' dialog is shown.
    ''' </summary>
    Private Sub BrowseImportFile(ByVal sender As System.Object, ByVal e As System.EventArgs)
        My.Forms.MainForm.dlgOpen.FileName = ""
        My.Forms.MainForm.dlgOpen.Filter = "Text Documents (*.txt)|*.txt"
        _importFilePath = ""
        If My.Forms.MainForm.dlgOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _importFilePath = My.Forms.MainForm.dlgOpen.FileName
        End If
        If Not mGlob.ISEmpty(_importFilePath) Then
            ' A new controller is built for each import and handed this form as its data
            ' collector, which is what Prepare and the import routine later use through
            ' mobjupdateDialog.
            mobjupdateDialog = New ReportScheduling.ProgressDialogController
            mobjupdateDialog.DialogCaption = "Importing..."
            mobjupdateDialog.DataCollectorObject = Me
            mobjupdateDialog.ProgressDialog = My.Forms.ProgressDialogForm
            mobjupdateDialog.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Runs the import behind the progress dialog: it hides the cancel button, shows the file name,
    ''' imports, and then closes the dialog. If mobjupdateDialog is Nothing, bResult stays False and
    ''' the failure message is shown without any import being attempted.
    ''' </summary>
    Public Sub Prepare()
        Try
            Dim bResult As Boolean

            If Not (mobjupdateDialog Is Nothing) Then
                mobjupdateDialog.ShowCancelButton(False)
                mobjupdateDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")

                ' Call subroutine to import list of UNC folder paths
                bResult = ImportUNCFolderPathListFromFile(_importFilePath)
                mobjupdateDialog.CloseDialog()
            End If

            If bResult Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
            Else
                MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            End If
        Catch Ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the file with the legacy FreeFile/FileOpen/Input calls, one delimited field at a time,
    ''' under On Error. Fields that fail IsValidUNCPath, or whose computer or domain name cannot be
    ''' resolved, are skipped without changing the result. Each path that exists adds a tree node
    ''' and sets True. The first resolvable path that exists as neither folder nor file shows a
    ''' message and stops with False, and the nodes already added stay in the tree.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo ErrorHandler

        Dim lngRowIndex As Short
        Dim bResult As Boolean = False
        Dim strUNCPath As String = ""
        Dim strDomainName As String = ""
        Dim strComputer As String = ""
        Dim strActualComputer As String = ""

        ' Ensure that user have specified flat file name.
        If Not mGlob.ISEmpty(strFilePathName) Then

            ' The wait cursor is put back at ExitHandler, which every exit passes through,
            ' including the error path.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            'Get free file number.
            lngRowIndex = FreeFile()

            ' Read the user have provided UNC path from the flat file.
            Call FileOpen(lngRowIndex, strFilePathName, OpenMode.Input)

            ' Read all UNC path from ".txt" file until end of the file.
            Do While Not EOF(lngRowIndex)
                ' Input reads the next comma- or line-delimited field, so one line holding commas
                ' yields several entries.
                Call Input(lngRowIndex, strUNCPath)
                strUNCPath = Trim(strUNCPath)
                ' if UNC path is the root UNC path and contains '\' at end of the path then delete the '\' and save only the UNC path.
                If Strings.Right(strUNCPath, 1) = "\" Then

                    ' A trailing backslash is dropped, so "\\server\share\" becomes
                    ' "\\server\share" before validation.
                    strUNCPath = Mid(strUNCPath, 1, Len(strUNCPath) - 1)
                End If
                ' Ensure that UNC path is valid one.
                Dim mstrUNCPath As String = Trim(strUNCPath)

                If DomainTreeHelpers.IsValidUNCPath(mstrUNCPath) Then

                    If (mobjupdateDialog IsNot Nothing) Then
                        mobjupdateDialog.SetReportItemDescription(strUNCPath)
                    End If

                    ' These are reset for each entry so that names resolved for an earlier line
                    ' cannot satisfy the emptiness check for this one.
                    strComputer = String.Empty
                    strActualComputer = String.Empty
                    strDomainName = String.Empty

                    Dim strErrorDesc As Object = Nothing

                    ' Call the subroutine to get the computer name from UNC path..
                    mGlob.GetComputerNameFromUncPath(strUNCPath, strComputer)

                    ' Call the subroutine to get the domain name and actual computer name from the computer name.
                    mGlob.GetComputerDomainName(strComputer, Nothing, Nothing, True, Me.Handle.ToInt32, strActualComputer, strDomainName, strErrorDesc)

                    ' Add shared folders to the Folder list screen.
                    If Not mGlob.ISEmpty(strActualComputer) And Not mGlob.ISEmpty(strDomainName) Then
                        ' Ensure that UNC path has valid folder path.
                        If System.IO.Directory.Exists(strUNCPath) Then
                            ' Add UNC path to the folder tree view.
                            Call AddCustomFolderNode(FolderTree, strUNCPath)
                            ' Return that import operation completed successfully.
                            bResult = True
                        Else
                            ' A path that names an existing file, not only a folder, is also
                            ' accepted and added as a custom node.
                            If System.IO.File.Exists(strUNCPath) Then
                                Call AddCustomFolderNode(FolderTree, strUNCPath)
                                bResult = True
                            Else
                                ' Show message to user that UNC path is incorrect.
                                MsgBox("The folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                ' Jumping to ExitHandler still closes the file and restores the
                                ' cursor; the remaining lines of the file are not read.
                                bResult = False
                                GoTo ExitHandler
                            End If
                        End If
                    End If
                End If
            Loop
        End If

' A file number of 0 means FileOpen was never reached, as with an empty file name, so FileClose is
' skipped.
ExitHandler:
        ' Close the file.
        If lngRowIndex Then
            FileClose(lngRowIndex)
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' Return the result.
        ImportUNCFolderPathListFromFile = bResult
        Exit Function

' Any runtime error is logged and the result is forced to False. Resume then continues at
' ExitHandler so the file is still closed.
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ImportUNCFolderPathListFromFile")
        bResult = False
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Removes the account in the first selected SecondaryGrid row from the folder's basic
    ''' permissions. When gVssEvalType is VssEvalTypeEval, _isLicensed is set True and control first
    ''' goes to Mylabel. At or above EvalRestrictionvalue tasks it only shows the limit message;
    ''' below it, it jumps back to Line0 to do the work. Because _evalWarningShown is reset at the
    ''' start of each click, the message appears on every blocked click.
    ''' </summary>
    Private Sub RemoveBasicAccount(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuxiliaryButtonFour.Click

        Dim strUNCpath As String = ""
        Dim strSharedFolder As String = String.Empty
        Dim strMessage As String = String.Empty
        Dim myInfo As PermissionManagerinfo = New PermissionManagerinfo
        Try

            ' The folder path comes from the first loaded share entry; with no entries loaded this
            ' throws and the exception is only logged.
            strSharedFolder = shareEnum.Shares(0).sharepath

            lstindex.Clear()
            SelectedAccount.Clear()
            _evalWarningShown = False
            Dim userChoice As DialogResult
            If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                _isLicensed = True
            Else
                _isLicensed = False
            End If
            If _isLicensed = True Then
                GoTo Mylabel
            End If
Line0:
            ' Only the first selected row is used. Cell 0 holds the account name and cell 1 an
            ' index into shareEnum.Shares.
            If SecondaryGrid.SelectedRows.Count >= 1 Then
                strUNCpath = SecondaryGrid.SelectedRows(0).Cells(0).Value

                userChoice = MessageBox.Show("Are you sure want to remove '" & strUNCpath & "' account from the Basic Permissions list?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If userChoice = Windows.Forms.DialogResult.Yes Then
                    strUNCpath = SecondaryGrid.SelectedRows(0).Cells(0).Value
                    Dim Value As Integer = SecondaryGrid.SelectedRows(0).Cells(1).Value
                    ' Walks Shares backwards and keeps the Index of every entry whose name matches
                    ' and whose Sidvalue equals that of the entry the row points at. The Contains
                    ' check keeps indexes unique, which also stops SelectedAccount.Add from
                    ' meeting a duplicate key.
                    For j As Integer = shareEnum.Shares.Length - 1 To 0 Step -1
                        If String.Equals(strUNCpath, shareEnum.Shares(j).AccountName, StringComparison.InvariantCultureIgnoreCase) Then

                            If shareEnum.Shares(Value).Sidvalue = shareEnum.Shares(j).Sidvalue Then

                                If lstindex.Contains(shareEnum.Shares(j).Index) = False Then
                                    lstindex.Add(shareEnum.Shares(j).Index)
                                    SelectedAccount.Add(shareEnum.Shares(j).Index, shareEnum.Shares(j).AccountName)
                                End If

                            End If

                        End If
                    Next

                    _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString

                    ' A tree path under "Local Drives" marks the target as a local drive rather
                    ' than a share for the analyser.
                    If _selectedNodePath.StartsWith("Local Drives") Then
                        myInfo.IslocalDrive = True
                    Else
                        myInfo.IslocalDrive = False
                    End If
                    myInfo.SharedFolder = strSharedFolder
                    myInfo.lstSelectedIndex = lstindex
                    myInfo.SelectedAccountIndex = SelectedAccount

                    Dim collector As New PermissionAnalyser
                    collector.BRSelectionInfoObject = myInfo
                    ' The analyser works on myInfo; its IsErrorFreeStatus and ErrorDescription are
                    ' read back afterwards to build the report message.
                    collector.Collect("RemoveAccountforModifier")

                    ' The evaluation counter is raised whether the removal succeeded or reported
                    ' errors.
                    mGlob.EvalRestrictioncount += 1

                    If myInfo.IsErrorFreeStatus = True Then
                        strMessage = "Task Completed Successfully"
                    Else
                        ' Error texts are appended one after another with no separator between
                        ' them.
                        strMessage = "Task completed with the following errors."
                        strMessage += vbCrLf
                        strMessage += "Errors: "
                        For Each strErrorMessage As String In myInfo.ErrorDescription
                            strMessage += strErrorMessage
                        Next
                    End If
                    mGlob.RemoveBasicAccountModifierLog("Remove Basic Account", strSharedFolder, strUNCpath, strMessage)

                    DomainTreeHelpers.ModifierReport("Remove Basic Account", strSharedFolder, strUNCpath, " ", True, " ", strMessage, " ")

                    myInfo = Nothing
                    collector = Nothing

                    ' Reloads the same folder and refills the account grids so they show the
                    ' permissions as they are after the removal. The detail grids are cleared and
                    ' the rights option is reset to its default text.
                    shareEnum.Clear()
                    HandleDroppedPath(strSharedFolder)
                    FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)

                    ThirdGrid.Rows.Clear()
                    GrantsGrid.Rows.Clear()
                    FilterPanel.Enabled = False
                    cmboxRightsOption.Text = "This folder, subfolders and files"
                    FilterPanel.Show()
                    FilterPanel.BringToFront()

                End If
            Else
                MsgBox("Select at least one account to remove from the Basic Permissions accounts.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                ' Both branches end at Line1 so that the evaluation block placed after the main
                ' path is not run a second time.
                GoTo Line1
            End If
            GoTo Line1
Mylabel:
            'Show Message for Evaluation version limitation
            If mGlob.EvalRestrictioncount >= EvalRestrictionvalue Then
                If _evalWarningShown = False Then
                    _evalWarningShown = True
                    MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, "NTFS Security Manager")
                Else
                    GoTo Line1
                End If
            Else
                GoTo Line0
            End If
Line1:
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "btnRemoveAccount_Click", MODULE_NAME)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True as soon as any row's cell 5 holds "Check", ignoring case. An empty grid, or an
    ''' exception (which is logged), leaves the function's default False.
    ''' </summary>
    Private Function HasCheckedAccountInColumn5(ByVal dw As DataGridView) As Boolean
        Try

            Dim gvgrid As DataGridViewCell
            Dim blnIsSelected As Boolean = False

            Dim intCount As Integer
            For intCount = 0 To dw.Rows.Count - 1
                gvgrid = dw.Rows(intCount).Cells(5)

                If String.Equals(gvgrid.Value, "Check", StringComparison.InvariantCultureIgnoreCase) = True Then
                    blnIsSelected = True
                    Exit For
                End If
            Next

            HasCheckedAccountInColumn5 = blnIsSelected

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAccountSelected")
        End Try
    End Function

    ''' <summary>
    ''' Same test as HasCheckedAccountInColumn5, but on cell 3 of the given grid.
    ''' </summary>
    Private Function HasCheckedAccountInColumn3(ByVal drgrid As DataGridView) As Boolean

        Try

            Dim intRowCounter As Integer
            Dim gvgrid As DataGridViewCell
            Dim blnIsSelected As Boolean = False

            For intRowCounter = 0 To drgrid.Rows.Count - 1
                gvgrid = drgrid.Rows(intRowCounter).Cells(3)

                If String.Equals(gvgrid.Value, "Check", StringComparison.InvariantCultureIgnoreCase) = True Then
                    blnIsSelected = True
                    Exit For
                End If
            Next

            HasCheckedAccountInColumn3 = blnIsSelected

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAccountSelected")
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the shared lstindex and SelectedAccount from both grids and returns
    ''' SelectedAccount. A checked ResultsGrid row contributes its column 4 value as the key and its
    ''' column 1 value as the name. A checked SecondaryGrid row's column 1 name pulls in every share
    ''' entry with that name whose Index is not already listed. Checked ResultsGrid rows need
    ''' distinct column 4 values, since Dictionary.Add rejects a repeated key and this method has no
    ''' Try block.
    ''' </summary>
    Private Function CollectSelectedAccounts() As Dictionary(Of Integer, String)
        Dim blnIsSelected As String = String.Empty

        SelectedAccount.Clear()
        lstindex.Clear()

        Dim k As Int16
        For k = 0 To ResultsGrid.Rows.Count - 1

            If String.Equals(ResultsGrid.Item(5, k).Value, "Check", StringComparison.InvariantCultureIgnoreCase) = True Then
                lstindex.Add(ResultsGrid.Item(4, k).Value)

                SelectedAccount.Add(ResultsGrid.Item(4, k).Value, ResultsGrid.Item(1, k).Value)
            End If

        Next
        Dim u As Int16
        For u = 0 To SecondaryGrid.RowCount - 1
            If String.Equals(SecondaryGrid.Item(3, u).Value, "Check", StringComparison.InvariantCultureIgnoreCase) = True Then
                blnIsSelected = SecondaryGrid.Item(1, u).Value

                For i As Integer = shareEnum.Shares.Length - 1 To 0 Step -1
                    If String.Equals(blnIsSelected, shareEnum.Shares(i).AccountName, StringComparison.InvariantCultureIgnoreCase) = True Then
                        If lstindex.Contains(shareEnum.Shares(i).Index) = False Then
                            lstindex.Add(shareEnum.Shares(i).Index)
                            SelectedAccount.Add(shareEnum.Shares(i).Index, shareEnum.Shares(i).AccountName)
                        End If
                    End If
                Next
            End If
        Next

        Return SelectedAccount
    End Function

    ''' <summary>
    ''' Passes the click, with the same sender and arguments, on to UpdatePermissions.
    ''' </summary>
    Private Sub ForwardInheritanceClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuxiliaryButtonTwo.Click
        UpdatePermissions(sender, e)
    End Sub

    ''' <summary>
    ''' Clears only GrantsGrid; the other grids keep their rows.
    ''' </summary>
    Private Sub ClearDetailRows(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuxiliaryButtonOne.Click
        GrantsGrid.Rows.Clear()
    End Sub


    ''' <summary>
    ''' Applies the inheritance change the check box click asks for. Checked is read as the state
    ''' the click produced: answering No, or being blocked by the evaluation limit, reverts it. The
    ''' evaluation check works as in RemoveBasicAccount, with LineEvalRestriction instead of
    ''' Mylabel.
    ''' </summary>
    Private Sub ApplyInheritanceOption(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SubfolderCheckBox.MouseClick

        Dim BRSelectionInfoObject As PermissionManagerinfo = New PermissionManagerinfo
        Dim blnIsSelected As Object

        Dim fInheritanceOptions As frmInheritanceoptions = Nothing
        Dim collector As PermissionAnalyser = Nothing

        Dim strMessage As String = String.Empty

        Try
            _evalWarningShown = False

            If mGlob.gVssEvalType = mGlob.VSSEvalType.VssEvalTypeEval Then
                _isLicensed = True
            Else
                _isLicensed = False
            End If

            If _isLicensed = True Then
                GoTo LineEvalRestriction
            End If
Line0:
            ' The target path is chosen in this order: the first loaded share's path; the tree
            ' node's Name for Folder or File images; the node's Text for Shares; otherwise
            ' _fallbackFolderPath.
            If Not (shareEnum.ShareCount = 0) Then
                _accountName = shareEnum.Shares(0).sharepath

            ElseIf String.Equals(FolderTree.SelectedNode.ImageKey, "Folder", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(FolderTree.SelectedNode.ImageKey, "File", StringComparison.InvariantCultureIgnoreCase) Then
                _accountName = FolderTree.SelectedNode.Name
            ElseIf String.Equals(FolderTree.SelectedNode.ImageKey, "Shares", StringComparison.InvariantCultureIgnoreCase) Then
                _accountName = FolderTree.SelectedNode.Text
            Else
                _accountName = _fallbackFolderPath
            End If

            ' The form-level status and error list are reset so that errors from an earlier task
            ' are not reported again for this one.
            IsErrorFreeStatus = True
            ErrorDescription.Clear()
            _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString
            If SubfolderCheckBox.Checked = True Then

                blnIsSelected = MsgBox("Are you sure you want to allow the inherited permissions from the parent to propagate to this object?", MsgBoxStyle.YesNo, "NTFS Security Manager")

                If blnIsSelected = MsgBoxResult.Yes Then
                    ' Local drive targets are handled through statusupdater, with the result read
                    ' from this form's own IsErrorFreeStatus and ErrorDescription. The grids are
                    ' then refreshed and the sub returns early, skipping the analyser path below.
                    If _selectedNodePath.StartsWith("Local Drives") Then
                        statusupdater.StartProcess(Me, "Allowinheritance", Nothing)
                        mGlob.InheritanceLog("Allow Inheritance", _accountName)
                        mGlob.EvalRestrictioncount = mGlob.EvalRestrictioncount + 1

                        mGlob.TaskStatusReport(Me.IsErrorFreeStatus, Me.ErrorDescription)
                        If Me.IsErrorFreeStatus = True Then
                            strMessage = "Task Completed Successfully"
                        Else
                            strMessage = "Task completed with the following errors."
                            strMessage += vbCrLf
                            strMessage += "Errors: "
                            For Each strErrorMessage As String In Me.ErrorDescription
                                strMessage += strErrorMessage
                            Next
                        End If
                        DomainTreeHelpers.ModifierReport("Allow Inheritance", _accountName, " ", " ", True, " ", strMessage, " ")

                        BRSelectionInfoObject = Nothing
                        fInheritanceOptions = Nothing
                        shareEnum.Clear()
                        HandleDroppedPath(_accountName)
                        ThirdGrid.Rows.Clear()
                        GrantsGrid.Rows.Clear()
                        FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
                        FilterPanel.Show()
                        FilterPanel.BringToFront()
                        Exit Sub
                    End If

                    fInheritanceOptions = New frmInheritanceoptions
                    BRSelectionInfoObject.SharedFolder = _accountName
                    ' Option code 3 is the one this path logs and reports as "Allow Inheritance";
                    ' shares take this route through the analyser.
                    BRSelectionInfoObject.inheritanceoptions = 3
                    BRSelectionInfoObject.IsErrorFreeStatus = IsErrorFreeStatus
                    BRSelectionInfoObject.ErrorDescription = ErrorDescription
                    collector = New PermissionAnalyser
                    collector.BRSelectionInfoObject = BRSelectionInfoObject
                    collector.Collect("ApplyselectedInheritanceoptions")

                    mGlob.EvalRestrictioncount = mGlob.EvalRestrictioncount + 1
                    mGlob.InheritanceLog("Allow Inheritance", _accountName)
                    mGlob.TaskStatusReport(BRSelectionInfoObject.IsErrorFreeStatus, BRSelectionInfoObject.ErrorDescription)
                    If BRSelectionInfoObject.IsErrorFreeStatus = True Then
                        strMessage = "Task Completed Successfully"
                    Else
                        strMessage = "Task completed with the following errors."
                        strMessage += vbCrLf
                        strMessage += "Errors: "
                        For Each strErrorMessage As String In BRSelectionInfoObject.ErrorDescription
                            strMessage += strErrorMessage
                        Next
                    End If
                    DomainTreeHelpers.ModifierReport("Allow Inheritance", _accountName, " ", " ", True, " ", strMessage, " ")
                    collector = Nothing

                Else
                    SubfolderCheckBox.Checked = False
                    Exit Sub

                End If
            Else
                ' Unchecking opens frmInheritanceoptions on the same info object. The object's
                ' IsDialogCancelled and inheritanceoptions values are read back after the dialog
                ' closes.
                BRSelectionInfoObject.SharedFolder = _accountName
                fInheritanceOptions = New frmInheritanceoptions
                fInheritanceOptions.ManagerSelectionInfoObject = BRSelectionInfoObject
                BRSelectionInfoObject.IsErrorFreeStatus = IsErrorFreeStatus
                BRSelectionInfoObject.ErrorDescription = ErrorDescription
                fInheritanceOptions.ShowDialog()

                If Not (BRSelectionInfoObject.IsDialogCancelled) Then

                    ' Option 2 applies nothing and goes straight to the refresh. Option 0 is
                    ' logged as "Copy Inheritance" and option 1 as "Remove Inheritance". Any
                    ' option other than 2 runs the analyser and raises the evaluation counter.
                    If Not (BRSelectionInfoObject.inheritanceoptions = 2) Then
                        collector = New PermissionAnalyser
                        collector.BRSelectionInfoObject = BRSelectionInfoObject
                        collector.Collect("ApplyselectedInheritanceoptions")
                        mGlob.EvalRestrictioncount = mGlob.EvalRestrictioncount + 1
                        If BRSelectionInfoObject.inheritanceoptions = 0 Then
                            mGlob.InheritanceLog("Copy Inheritance", _accountName)
                            mGlob.TaskStatusReport(BRSelectionInfoObject.IsErrorFreeStatus, BRSelectionInfoObject.ErrorDescription)
                            If BRSelectionInfoObject.IsErrorFreeStatus = True Then
                                strMessage = "Task Completed Successfully"
                            Else
                                strMessage = "Task completed with the following errors."
                                strMessage += vbCrLf
                                strMessage += "Errors: "
                                For Each strErrorMessage As String In BRSelectionInfoObject.ErrorDescription
                                    strMessage += strErrorMessage
                                Next
                            End If
                            DomainTreeHelpers.ModifierReport("Copy Inheritance", _accountName, " ", " ", True, " ", strMessage, " ")

                        ElseIf BRSelectionInfoObject.inheritanceoptions = 1 Then
                            mGlob.InheritanceLog("Remove Inheritance", _accountName)
                            mGlob.TaskStatusReport(BRSelectionInfoObject.IsErrorFreeStatus, BRSelectionInfoObject.ErrorDescription)
                            If BRSelectionInfoObject.IsErrorFreeStatus = True Then
                                strMessage = "Task Completed Successfully"
                            Else
                                strMessage = "Task completed with the following errors."
                                strMessage += vbCrLf
                                strMessage += "Errors: "
                                For Each strErrorMessage As String In BRSelectionInfoObject.ErrorDescription
                                    strMessage += strErrorMessage
                                Next
                            End If
                            DomainTreeHelpers.ModifierReport("Remove Inheritance", _accountName, " ", " ", True, " ", strMessage, " ")
                        End If
                        collector = Nothing

                    End If


                End If

            End If

            ' Common refresh for the share and dialog paths: reload the target folder, clear the
            ' detail grids, and refill the account grids.
            BRSelectionInfoObject = Nothing
            fInheritanceOptions = Nothing
            shareEnum.Clear()

            HandleDroppedPath(_accountName)
            ThirdGrid.Rows.Clear()
            GrantsGrid.Rows.Clear()

            FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
            FilterPanel.Show()
            FilterPanel.BringToFront()
            GoTo Line1

' Over the limit, the check box is flipped back to its state before the click, and the limit
' message is shown. Under the limit, control returns to Line0.
LineEvalRestriction:
            If mGlob.EvalRestrictioncount >= EvalRestrictionvalue Then
                If SubfolderCheckBox.Checked = True Then
                    SubfolderCheckBox.Checked = False
                Else
                    SubfolderCheckBox.Checked = True
                End If
                If _evalWarningShown = False Then
                    _evalWarningShown = True
                    MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, "NTFS Security Manager")
                Else
                    GoTo Line1
                End If
            Else
                GoTo Line0
            End If
Line1:
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkAllowinheritance_MouseClick")
        End Try
    End Sub

    ''' <summary>
    ''' Clears both rights lists so the result reflects only inObj. ExtractRights turns the value
    ''' into strings and JoinAdvancedRights joins the advanced ones. On an exception the error is
    ''' logged and an empty string is returned.
    ''' </summary>
    Private Function SeparateBasicAndAdvancedPermissions(ByVal inObj As System.Security.AccessControl.FileSystemRights) As String
        Dim strBuilder As String = String.Empty
        Dim resObj As List(Of String) = Nothing
        Try

            _basicRightsList.Clear()
            _advancedRightsList.Clear()
            resObj = ExtractRights(inObj)
            strBuilder = JoinAdvancedRights(resObj)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateBasicandAdvancedPermission")
        End Try
        Return strBuilder
    End Function

    ''' <summary>
    ''' True when every bit of at least one of Write, ReadAndExecute, Read, Modify or FullControl is
    ''' set. Read is a composite flag, so ReadData alone gives False, while ReadAndExecute alone
    ''' passes both the Read and ReadAndExecute tests.
    ''' </summary>
    Private Function HasBasicRightFlags(ByVal fRights As System.Security.AccessControl.FileSystemRights) As Boolean
        Dim blnres As Boolean = False


        If (fRights And FileSystemRights.Write) = FileSystemRights.Write Or (fRights And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Or (fRights And FileSystemRights.Read) = FileSystemRights.Read Or (fRights And FileSystemRights.Modify) = FileSystemRights.Modify Or (fRights And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            blnres = True
        Else
            blnres = False
        End If
        Return blnres

    End Function

    ''' <summary>
    ''' Passes each string to SeparateRights, then joins whatever _advancedRightsList holds with
    ''' _listSeparator between items. For entries A, B and C the result is "A", separator, "B",
    ''' separator, "C"; an empty list gives "".
    ''' </summary>
    Private Function JoinAdvancedRights(ByVal linkedListofAccessEntries As List(Of String)) As String

        Dim strBuilder As System.Text.StringBuilder
        Dim resultStr As String = String.Empty
        strBuilder = New System.Text.StringBuilder

        Dim k As Int16
        Try

            For Each rigt As String In linkedListofAccessEntries

                SeparateRights(rigt)

            Next

            For k = 0 To _advancedRightsList.Count - 1
                If (k <> _advancedRightsList.Count - 1) Then
                    strBuilder.Append(_advancedRightsList(k).ToString()).Append(_listSeparator)
                Else
                    strBuilder.Append(_advancedRightsList(k).ToString())
                End If
            Next
            resultStr = strBuilder.ToString

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TraverseListandSeperateRights")
        End Try
        Return resultStr
    End Function

End Class
End Namespace
