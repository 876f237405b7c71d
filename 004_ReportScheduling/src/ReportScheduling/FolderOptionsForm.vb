' Edits the subfolder settings of one SharedFolderOptions object and copies them onto rows of a
' source list view and entries of a keyed collection. Load calls ShowSharedFolderOptions to put
' the object's values into the check boxes and the level spinner. OK checks the level, calls
' SaveSharedFolderOptions to write the controls back into the object, and then calls
' ApplyToAllFolders. ApplyToAllFolders looks up each target row's key in the source list view, and
' ApplyToSharedFolder rewrites that row's columns and the matching collection entry. Load reads
' gSharedFolderInfo, so its values must be in place before the form is shown.
Namespace ReportScheduling
Friend Class FolderOptionsForm

    ''' <summary>
    ''' OK reads this object's source list view and collection, and writes the edited settings back
    ''' into it.
    ''' </summary>
    Public gSharedFolderInfo As SharedFolderOptions
    ''' <summary>
    ''' Set to True while ShowSharedFolderOptions checks chkTraverse, so the CheckState handler does
    ''' not move focus to the spinner during loading.
    ''' </summary>
    Private SettingNewValue As Boolean
    Private Sub chkinclude_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkinclude.CheckStateChanged
		' CheckState converts to Boolean by value: Unchecked (0) gives False, while Checked (1)
		' and Indeterminate (2) both give True.
		chkTraverse.Enabled = chkinclude.CheckState
		lblLevel.Enabled = chkinclude.CheckState
		' The spinner follows chkTraverse's own state, not chkinclude.
		UDLevel.Enabled = chkTraverse.CheckState
		' An enabled spinner gets the Window colour and a disabled one the Control colour; IIf
		' returns Object, so the choice goes through OLE colour values.
		UDLevel.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(UDLevel.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
	End Sub

	Private Sub chkTraverse_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles chkTraverse.CheckStateChanged
        UDLevel.Enabled = chkTraverse.CheckState
		UDLevel.BackColor = System.Drawing.ColorTranslator.FromOle(IIf(UDLevel.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)))
        ' Only a user's click moves focus to the spinner; a programmatic check does not.
        If Not SettingNewValue Then
            If UDLevel.Enabled Then
                UDLevel.Focus()
            End If
        End If
    End Sub

	Private Sub ShowSharedFolderOptions(ByRef SharedFolderInfoObj As SharedFolderOptions)
        txtFolderPath.Text = SharedFolderInfoObj.SharedFolderName
        If SharedFolderInfoObj.IncludeSubFolders Then
            chkinclude.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkinclude.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        If SharedFolderInfoObj.TraverseFolders Then
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        ' A positive level checks chkTraverse whatever TraverseFolders held. For example,
        ' TraverseFolders False with level 3 shows as checked with 3. A level of 0 or less leaves
        ' it unchecked with the spinner at 1, the lowest value OK accepts.
        If SharedFolderInfoObj.SubFolderLevel > 0 Then
            SettingNewValue = True
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked
            UDLevel.Value = CDec(SharedFolderInfoObj.SubFolderLevel)
            SettingNewValue = False
        Else
            chkTraverse.CheckState = System.Windows.Forms.CheckState.Unchecked
            UDLevel.Value = 1
        End If
    End Sub
    Private Sub SaveSharedFolderOptions(ByRef SharedFolderInfoObj As SharedFolderOptions)
        If chkinclude.CheckState = System.Windows.Forms.CheckState.Checked Then
            SharedFolderInfoObj.IncludeSubFolders = True
        Else
            SharedFolderInfoObj.IncludeSubFolders = False
        End If
        If chkTraverse.CheckState = System.Windows.Forms.CheckState.Checked Then
            SharedFolderInfoObj.TraverseFolders = True
            ' If the spinner reads 0 or less, SubFolderLevel keeps its earlier value.
            If UDLevel.Value > 0 Then
                SharedFolderInfoObj.SubFolderLevel = CShort(UDLevel.Value)
            End If
        Else
            SharedFolderInfoObj.TraverseFolders = False
            SharedFolderInfoObj.SubFolderLevel = 0
        End If
        ' IsDirty is set on every save, even when no value changed.
        SharedFolderInfoObj.IsDirty = True
    End Sub

    Private Sub cmdApplyTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' On failure the spinner is reset to 1 and the form stays open, so the user must press OK
        ' again.
        If chkTraverse.CheckState Then
            If UDLevel.Value <= 0 Then
                UDLevel.Value = 1
                MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Exit Sub
            End If
        End If
        ' With no targets chosen, the edited folder itself becomes the only target. Its key is the
        ' lowercase name, which is what the source list view and collection lookups use.
        If lvwApplyToFolders.Items.Count = 0 Then
            lvwApplyToFolders.Items.Add(LCase(gSharedFolderInfo.SharedFolderName), gSharedFolderInfo.SharedFolderName, "")
        End If
        SaveSharedFolderOptions(gSharedFolderInfo)

        ' Only IncludeSubFolders and SubFolderLevel are passed. With include checked and traverse
        ' unchecked, the save sets the level to 0, so the row's level column shows "All".
        ApplyToAllFolders(gSharedFolderInfo.IncludeSubFolders, gSharedFolderInfo.SubFolderLevel, lvwApplyToFolders, gSharedFolderInfo.SourceSharedFoldersListview, gSharedFolderInfo.SharedFoldersListCollection)

        Close()
    End Sub
   
    Private Sub frmFolderOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		SettingNewValue = False
        ShowSharedFolderOptions(gSharedFolderInfo)
        ' Setting CheckState raises the event only when the state changes, so the handler is
        ' called directly to sync the enabled states after loading.
        chkinclude_CheckStateChanged(chkinclude, New System.EventArgs())
	End Sub
    Private Sub ApplyToAllFolders(ByRef IncludeSubFolders As Boolean, ByRef SubFolderLevel As Short, ByRef TargetListView As ListView, ByRef SourceListView As ListView, ByRef SharedFolderListCollection As Microsoft.VisualBasic.Collection)
        ' If a lookup fails, for example a target name missing from the collection, the error
        ' propagates up from ApplyToSharedFolder. Execution then resumes at the next statement, so
        ' the loop goes on and the final LockWindowUpdate call still runs.
        On Error Resume Next
        If TargetListView Is Nothing Then Exit Sub
        If SourceListView Is Nothing Then Exit Sub
        If SharedFolderListCollection Is Nothing Then Exit Sub
        Dim Index As Short
        Dim lvwItemFolder As System.Windows.Forms.ListViewItem
        Dim SharedFoldername As String
        mGlob.LockWindowUpdate(SourceListView.Handle.ToInt32)

        For Index = 0 To TargetListView.Items.Count - 1
            SharedFoldername = TargetListView.Items.Item(Index).Name
            lvwItemFolder = Nothing
            ' Rows are matched by key, so a target name with no row in the source list view
            ' returns Nothing and is skipped.
            lvwItemFolder = SourceListView.Items(SharedFoldername)
            If Not lvwItemFolder Is Nothing Then
                ApplyToSharedFolder(lvwItemFolder, SharedFoldername, IncludeSubFolders, SubFolderLevel, SharedFolderListCollection)
            End If
        Next Index
        'allow windows to continue repainting
        mGlob.LockWindowUpdate(0)
    End Sub

    ''' <summary>
    ''' Column 1 gets IncludeSubFolders as "True" or "False". Column 2 gets the level, "All" for
    ''' level 0, or "Not Applicable" when subfolders are excluded. A missing column is inserted.
    ''' </summary>
    Private Sub ApplyToSharedFolder(ByRef lvwItem As System.Windows.Forms.ListViewItem, ByRef SharedFolderName As String, ByRef IncludeSubFolders As Boolean, ByRef SubFolderLevel As Short, ByRef SharedFolderListCollection As Microsoft.VisualBasic.Collection)
        Dim SharedFolderInfoObj As SharedFolderOptions
        If Not lvwItem Is Nothing Then
            SharedFolderInfoObj = SharedFolderListCollection.Item(LCase(SharedFolderName))

            With lvwItem
                If .SubItems.Count > 1 Then
                    .SubItems.Item(1).Text = CStr(IncludeSubFolders)
                Else
                    .SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(IncludeSubFolders)))
                End If
                If IncludeSubFolders Then
                    ' A negative level with include on leaves column 2 and the stored level
                    ' untouched.
                    If SubFolderLevel > 0 Then
                        If .SubItems.Count > 2 Then
                            .SubItems.Item(2).Text = CStr(SubFolderLevel)
                        Else
                            .SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, CStr(SubFolderLevel)))
                        End If
                        SharedFolderInfoObj.SubFolderLevel = SubFolderLevel
                    ElseIf SubFolderLevel = 0 Then
                        If .SubItems.Count > 2 Then
                            .SubItems.Item(2).Text = "All"
                        Else
                            .SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                        SharedFolderInfoObj.SubFolderLevel = 0
                    End If
                ElseIf Not IncludeSubFolders Then
                    If .SubItems.Count > 2 Then
                        .SubItems.Item(2).Text = "Not Applicable"
                    Else
                        .SubItems.Insert(2, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                    End If
                End If
            End With
            SharedFolderInfoObj.IncludeSubFolders = IncludeSubFolders
        End If
    End Sub

    ''' <summary>
    ''' Checking the box opens the selection form modally with this form's target list view
    ''' attached; unchecking does nothing.
    ''' </summary>
    Private Sub chkApplyThisoption_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ApplyToAllCheckBox.CheckedChanged
        If ApplyToAllCheckBox.Checked Then
            gSharedFolderInfo.ApplyToSharedFoldersListview = lvwApplyToFolders
            FolderSelectionForm.gSharedFolderInfo = gSharedFolderInfo
            FolderSelectionForm.ShowDialog()
            FolderSelectionForm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Checked is True only for CheckState.Checked, so here the Indeterminate state disables the
    ''' spinner, whereas the CheckState handler enables it.
    ''' </summary>
    Private Sub chkTraverse_CheckedChanged(sender As Object, e As EventArgs) Handles chkTraverse.CheckedChanged
        If chkTraverse.Checked Then
            UDLevel.Enabled = True
        ElseIf Not (chkTraverse.Checked) Then
            UDLevel.Enabled = False
        End If
    End Sub
End Class
End Namespace
