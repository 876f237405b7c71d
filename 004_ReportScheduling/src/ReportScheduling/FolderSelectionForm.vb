' Provides a dialog for picking shared folders. It lists the folders from
' `gSharedFolderInfo.SourceSharedFoldersListview` with checkboxes and pre-checks those already in
' `ApplyToSharedFoldersListview`. On OK, the destination list is replaced with the checked
' folders. The Load handler sets up the list first; the first Activated event then fills it, and
' `bAllowFormActivatedEvent` stops later activations from reloading it. Items are keyed by their
' lower-cased path, which lets the destination's keys find the matching source rows.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
Friend Class FolderSelectionForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Must be assigned by the caller before the form is shown, because both the Activated and OK
	''' handlers read it.
	''' </summary>
	Public gSharedFolderInfo As SharedFolderOptions
	''' <summary>
	''' False after Load and set True on the first activation, so the lists fill only once per
	''' showing.
	''' </summary>
	Private bAllowFormActivatedEvent As Boolean
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClearAll.Click
		Call DomainTreeHelpers.ModifyListItemCheckState(lvwFolders, False)
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		' OK is refused while nothing is checked, so the destination is never emptied through this
		' dialog.
		If ((DomainTreeHelpers.IsAnySharedFolderSelectedInListview(lvwFolders) = False)) Then
			Call MsgBox("Select at least one folder.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
			Exit Sub
		Else
			Call Me.CopyCheckedListItemsToOtherListview(gSharedFolderInfo.ApplyToSharedFoldersListview)
			Me.Close()
		End If
	End Sub
	
	Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectAll.Click
		Call DomainTreeHelpers.ModifyListItemCheckState(lvwFolders, True)
	End Sub
	
	Private Sub frmApplyFolderOptions_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		If (bAllowFormActivatedEvent = True) Then Exit Sub
		bAllowFormActivatedEvent = True
		
		Call Me.InitializeSourceSharedFoldersListview(gSharedFolderInfo.SourceSharedFoldersListview)
		Call Me.InitializeDestinatioListview(gSharedFolderInfo.ApplyToSharedFoldersListview)
	End Sub
	
	Private Sub frmApplyFolderOptions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Call Me.PrepareListview(lvwFolders)
		bAllowFormActivatedEvent = False
	End Sub
	
	Private Sub PrepareListview(ByRef lvwList As System.Windows.Forms.ListView)
		With lvwList
			.LabelEdit = False
			.FullRowSelect = True
			.CheckBoxes = True
			.HideSelection = False
			.View = System.Windows.Forms.View.Details
			.Items.Clear()
			.Columns.Clear()
			Call .Columns.Add("Folder Path")
			' Sets the only column to 90% of the list's width, converting through twips and back
			' to pixels.
			.Columns.Item(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(.Width) * 0.9)
		End With
	End Sub
	
	Private Sub InitializeSourceSharedFoldersListview(ByRef lvwList As System.Windows.Forms.ListView)
		If lvwList Is Nothing Then Exit Sub
		
		Dim i As Short
		Dim sThisText As String
		
		Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' Rebuilds the list from the source each time, keyed by the lower-cased path.
		Me.lvwFolders.Items.Clear()
		For i = 0 To lvwList.Items.Count - 1
			sThisText = lvwList.Items.Item(i).Text
			Call Me.lvwFolders.Items.Add(LCase(sThisText), sThisText, "")
		Next 
		
		Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub CopyCheckedListItemsToOtherListview(ByRef lvwList As System.Windows.Forms.ListView)
		If lvwList Is Nothing Then Exit Sub
		
		Dim i As Short
		Dim sThisText As String
		
		Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' The destination is cleared first, so unchecked folders drop out of it rather than being
		' merged.
		lvwList.Items.Clear()
		
		For i = 0 To Me.lvwFolders.Items.Count - 1
			If Me.lvwFolders.Items.Item(i).Checked = True Then
				sThisText = Me.lvwFolders.Items.Item(i).Text
				
				Call lvwList.Items.Add(LCase(sThisText), sThisText, "")
			End If
		Next 
		
		Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub InitializeDestinatioListview(ByRef lvwList As System.Windows.Forms.ListView)
		' A destination key missing from the source list makes the lookup return Nothing. The
		' resulting error is ignored, so that entry is skipped.
		On Error Resume Next
		
		Dim i As Short
		Dim sThisText As String
		
		If lvwList Is Nothing Then
			Exit Sub
		End If
		
		For i = 0 To lvwList.Items.Count - 1
			' Uses the item's key (`Name`), which was stored lower-cased when it was copied, so it
			' matches the keys given to `lvwFolders` items.
			sThisText = lvwList.Items.Item(i).Name
			Me.lvwFolders.Items.Item(sThisText).Checked = True
		Next 
	End Sub
End Class
End Namespace
