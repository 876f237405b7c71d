' Drives the selection steps of the archive comparison wizard. It reads archive names and export
' records from the archive history table over ADO connections, fills tree views and list views
' with them, and checks the user's reference and compared choices before the wizard moves on.
' Clicking an archive name in the reference tree fills the reference list with that archive's
' exports and resets the report tree to a prompt. The validation functions show a message box and
' return False when a step lacks a checked item. Most methods log an exception and return False or
' leave the control partly filled, rather than passing the exception up.
Imports System.Data.SqlClient
Imports Microsoft
Imports Pelvera
Imports Pelvera.NTFSManager
Imports Pelvera.NTFSManager.Common.Service

Imports Pelvera.NTFSManager.Analyser.PDFReportContainer

Imports NTFSManagerCommon.mGlob
Imports System.Management
Imports Pelvera.NTFSManager.Common
Imports Pelvera.NTFSManager.DomainScanner.Service
Imports Pelvera.NTFSManager.Common.Data
Imports Microsoft.VisualBasic.PowerPacks

Imports System.Activities.Statements
Imports System.Activities
Imports ReportScheduling
Namespace NTFSMANAGER
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

#Region "Variables/Structures/Objects/Arrays"
#End Region

    ''' <summary>
    ''' Resets every row to white, then scans only the checked rows. The first row whose ImageKey
    ''' equals TempReferenceArchive is painted red, a message is shown and the scan stops, so at
    ''' most one row is marked. It returns True only in that case. An exception is logged and gives
    ''' False.
    ''' </summary>
    Private Function IsReferenceSelected(ByVal e As ListView) As Boolean
        Dim itemscheck As ListView.CheckedListViewItemCollection
        Dim items As ListView.ListViewItemCollection
        Dim item, checkeditem As ListViewItem
        Dim isreferencereportsselected As Boolean = False
        Try
            itemscheck = e.CheckedItems
            items = e.Items
            ' This reset removes a red mark left by an earlier call, so only the row found in this
            ' call stays highlighted.
            For Each item In items
                item.BackColor = Color.White
            Next
            For Each checkeditem In itemscheck
                If checkeditem.ImageKey = TempReferenceArchive Then
                    checkeditem.BackColor = Color.Red
                    MessageBox.Show("Please select archive(s) other than reference archive for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    isreferencereportsselected = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsReferenceSelected")
        End Try
        Return isreferencereportsselected
    End Function

    ''' <summary>
    ''' Rebuilds the caller's list from ArchiveListView's checked rows, collecting each row's
    ''' ImageKey rather than its text. A key already in the list is skipped, so two checked rows
    ''' that share a key add one entry. It returns True only when at least one key was collected. An
    ''' exception logs, keeps whatever was added so far and returns False.
    ''' </summary>
    Private Function GetComparedArchives(ByRef e As List(Of String)) As Boolean
        Dim checkitem As ListViewItem
        Dim comparedarchivenames As ListView.CheckedListViewItemCollection
        Dim iscomparedselected As Boolean = False
        Try
            ' Clearing first means keys from an earlier call never carry over into this result.
            e.Clear()
            comparedarchivenames = ArchiveListView.CheckedItems
            For Each checkitem In comparedarchivenames
                If Not e.Contains(checkitem.ImageKey) Then
                    e.Add(checkitem.ImageKey)
                End If
            Next
            iscomparedselected = e.Count > 0
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetComparedArchives")
        End Try
        Return iscomparedselected
    End Function

    ''' <summary>
    ''' Checks only that the reference list has at least one checked item, not which item or how
    ''' many. The result starts as False, so an exception also leaves False.
    ''' </summary>
    Private Function ValidateReferenceStepForArchives() As Boolean
        ValidateReferenceStepForArchives = False
        Try
            If lstRefArchiveNameSelectionByArchives.CheckedItems.Count > 0 Then
                ValidateReferenceStepForArchives = True
            Else
                ValidateReferenceStepForArchives = False
                MessageBox.Show("Please select a reference archive for comparison", "Archive Comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateReferenceStep_Forarchives")
        End Try
    End Function

    ''' <summary>
    ''' Works like IsReferenceSelected, but a checked row is rejected when its ImageKey equals
    ''' _exportFolder instead of TempReferenceArchive.
    ''' </summary>
    Private Function IsReferenceSelectedByReports(ByVal e As ListView) As Boolean
        Dim itemscheck As ListView.CheckedListViewItemCollection
        Dim items As ListView.ListViewItemCollection
        Dim item, checkeditem As ListViewItem
        Dim isreferencereportsselected As Boolean = False
        Try
            itemscheck = e.CheckedItems
            items = e.Items
            For Each item In items
                item.BackColor = Color.White
            Next
            For Each checkeditem In itemscheck
                If checkeditem.ImageKey = _exportFolder Then
                    checkeditem.BackColor = Color.Red
                    MessageBox.Show("Please select archive(s) other than reference archive for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    isreferencereportsselected = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsReferenceSelected_byreports")
        End Try
        Return isreferencereportsselected
    End Function

    ''' <summary>
    ''' Passes when ArchiveListView has one or more checked rows. Otherwise it prompts the user and
    ''' returns False, which is also the result after a logged exception.
    ''' </summary>
    Private Function ValidateComparedStepForArchives() As Boolean
        ValidateComparedStepForArchives = False
        Try
            If ArchiveListView.CheckedItems.Count > 0 Then
                ValidateComparedStepForArchives = True
            Else
                ValidateComparedStepForArchives = False
                MessageBox.Show("Please select at least one compared archive for comparison", "Archive Comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateComparedStepForArchives")
        End Try
    End Function

    ''' <summary>
    ''' Runs on cmdNext.Click and hands the current SelectedCategory to TogglePanelForSteps.
    ''' </summary>
    Private Sub OnReferenceCategoryChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        TogglePanelForSteps(SelectedCategory)
    End Sub

    ''' <summary>
    ''' Runs on cmdBack.Click and hands the current SelectedCategory to TogglePanelForStepsBackWard.
    ''' </summary>
    Private Sub OnComparedCategoryChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        TogglePanelForStepsBackWard(SelectedCategory)
    End Sub

    ''' <summary>
    ''' Handles the form's Load event, so the loading dialog opens once when the form loads, not on
    ''' a button press.
    ''' </summary>
    Private Sub OnStartClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowLoadingDialog("Start")
    End Sub

    Private Sub OnCloseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        GetCloseConfirmation()
    End Sub

    ''' <summary>
    ''' Only a Yes answer runs CleanupSettingsFile and then closes the form. Cleanup runs before
    ''' Close. A No answer leaves the form and its settings untouched.
    ''' </summary>
    Public Sub GetCloseConfirmation()
        Dim result As DialogResult = New DialogResult
        Try
            result = MessageBox.Show("Do you want to cancel the Comparison Process", "Archive comparison", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            If result = DialogResult.Yes Then
                CleanupSettingsFile()
                Me.Close()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetCloseConfirmation")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the tree. Only when the list is not Nothing does it add one root keyed
    ''' "ArchiveNamesRootNode" with a child per string. Each child's key is the prefix plus the
    ''' item, for example "Weekly" gives "ArchiveNamesSubNodesWeekly". The image keys are then set
    ''' by looking the nodes up by key. A Nothing list leaves the tree empty.
    ''' </summary>
    Private Sub LoadTreeViewItems(ByVal lstItems As List(Of String), ByVal rootName As String, ByVal trvitems As TreeView)
        Try
            Dim item As String
            trvitems.Nodes.Clear()
            If lstItems IsNot Nothing Then
                trvitems.Nodes.Add("ArchiveNamesRootNode", rootName)
                trvitems.Nodes("ArchiveNamesRootNode").ImageKey = "root"
                trvitems.Nodes("ArchiveNamesRootNode").SelectedImageKey = "root"
                For Each item In lstItems
                    trvitems.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" & item, item)
                    trvitems.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & item).ImageKey = "subnode"
                    trvitems.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & item).SelectedImageKey = "subnode"
                Next
            End If
            trvitems.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItems")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a three-level tree: root, then each non-empty archive name, then every detail string
    ''' under each name. Each archive gets the same full detail list, not a per-archive subset. When
    ''' lstSubItems is empty, the root itself carries the no-reports message and has no children.
    ''' </summary>
    Private Sub LoadTreeViewItemsByCategory(ByVal lstItems As List(Of String), ByVal lstSubItems As List(Of String), ByVal rootName As String, ByVal trvitems As TreeView)
        Dim arcname As String
        Dim arcdetail As String
        Try
            trvitems.Nodes.Clear()
            If lstSubItems.Count <> 0 Then
                trvitems.Nodes.Add("ArchiveNamesRootNode", rootName)
                For Each arcname In lstItems
                    If arcname <> "" Then
                        trvitems.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" & arcname, arcname)
                        For Each arcdetail In lstSubItems
                            If Not String.IsNullOrEmpty(arcdetail) Then
                                ' This key check skips a detail already added under this archive,
                                ' so a repeated detail string appears once per archive.
                                If Not trvitems.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & arcname).Nodes.ContainsKey("ArchiveNamesSubNodes1" & arcdetail) Then
                                    trvitems.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & arcname).Nodes.Add("ArchiveNamesSubNodes1" & arcdetail, arcdetail)
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                trvitems.Nodes.Add("ArchiveNamesRootNode", "There are no reports available for the selected item")
            End If
            trvitems.ExpandAll()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItemsbyCategory")
        End Try
    End Sub

    ''' <summary>
    ''' Like LoadTreeViewItemsByCategory but without a root node: archive names are top-level nodes,
    ''' and repeated details are not filtered out. After expanding, it selects the first top-level
    ''' node. When there are no sub-items, that node is the no-reports message.
    ''' </summary>
    Private Sub LoadTreeViewItemsForReports(ByVal lstItems As List(Of String), ByVal lstSubItems As List(Of String), ByVal trvitems As TreeView)
        Dim arcname As String
        Dim arcdetail As String
        Try
            trvitems.Nodes.Clear()
            If lstSubItems.Count <> 0 Then
                For Each arcname In lstItems
                    If Not String.IsNullOrEmpty(arcname) Then
                        trvitems.Nodes.Add("ArchiveNamesSubNodes" & arcname, arcname)
                        For Each arcdetail In lstSubItems
                            If Not String.IsNullOrEmpty(arcdetail) Then
                                trvitems.Nodes("ArchiveNamesSubNodes" & arcname).Nodes.Add("ArchiveNamesSubNodes1" & arcdetail, arcdetail)
                            End If
                        Next
                    End If
                Next
            Else
                trvitems.Nodes.Add("There are no reports available for the selected item")
            End If
            trvitems.ExpandAll()
            If trvitems.Nodes.Count > 0 Then
                trvitems.SelectedNode = trvitems.Nodes(0)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadTreeviewItemsbyCategory_ForReports")
        End Try
    End Sub

    ''' <summary>
    ''' GetArchiveReports fills both lists through their references. The two lists are then passed
    ''' straight to LoadTreeViewItemsForReports, so that method's empty-list handling decides what
    ''' the tree shows.
    ''' </summary>
    Private Sub InitializeForReports(ByVal trvitems As TreeView)
        Dim arcrecords As New List(Of String)
        Dim arcsubrecords As New List(Of String)
        Try
            GetArchiveReports(arcrecords, arcsubrecords)
            LoadTreeViewItemsForReports(arcrecords, arcsubrecords, trvitems)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InitializeForReports")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other loaders, an error here is shown to the user in a message box instead of
    ''' being written to the log.
    ''' </summary>
    Private Sub InitializeArchiveNamesTree(ByVal trvitems As TreeView)
        Try
            Dim items As New List(Of String)
            GetUniqueArchiveNames(items)
            LoadTreeViewItems(items, "Archive names", trvitems)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IntialIzeFunctions")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the Archive.src connection and reads the distinct archive names into grp, adding each
    ''' name once. The list is cleared before the connection opens, so a failed open or query leaves
    ''' the caller with an empty list. The Finally block closes the recordset and the connection on
    ''' both the success and the error paths.
    ''' </summary>
    Public Sub GetUniqueArchiveNames(ByRef grp As List(Of String))
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim query As String = String.Empty
        Try
            objConn = CreateObject("ADODB.Connection")
            objRs = CreateObject("ADODB.RecordSet")
            grp.Clear()
            If OpenConnection(objConn, CurrentPath("Archive.src", True)) Then
                query = "Select distinct [Archive Name] from [tblArchiveHistory]"
                If OpenRecordSet(objRs, query, objConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                    Do While Not objRs.eof
                        ' Beside the DISTINCT in the query, the Contains check keeps the list free
                        ' of repeats on its own.
                        If Not grp.Contains(objRs("Archive Name").Value) Then
                            grp.Add(objRs("Archive Name").Value)
                        End If
                        objRs.MoveNext()
                    Loop
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetUniqueArchiveNames")
        Finally
            If (Not objRs Is Nothing) Then
                CloseRecordset(objRs, True)
            End If
            If (Not objConn Is Nothing) Then
                CloseConnection(objConn)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The root node is ignored because of its fixed name. Clicking any archive node loads that
    ''' archive's exports into the reference list, using the node text as the archive name.
    ''' </summary>
    Private Sub OnTreeNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles trvRefNameSelByArchives.NodeMouseClick
        Try
            If e.Node.Name <> "ArchiveNamesRootNode" Then
                LoadArchiveTimeDetailsByGroup(lstRefArchiveNameSelectionByArchives, e.Node.Text)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvRefNameSelByArchives.NodeMouseClick")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the list and adds one row per archive name. The name serves as both key and ImageKey,
    ''' and GetArchiveFormatDetails supplies the displayed text. The ImageKey is what the selection
    ''' checks in this file compare against. A name already present as a key is skipped.
    ''' </summary>
    Public Sub LoadValidArchivesForComparebyreports(ByVal displayarea As ListView, ByVal itemstoload As List(Of String))
        Dim archivename As String
        Try
            displayarea.Items.Clear()
            For Each archivename In itemstoload
                If Not displayarea.Items.ContainsKey(archivename) Then
                    displayarea.Items.Add(GetArchiveFormatDetails(archivename), archivename)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadValidArchivesForComparebyreports")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the list and the report tree, then, for a non-empty name, queries that archive's
    ''' distinct exports. Each row's key and ImageKey are its export path and its text is the
    ''' exported date, so two exports with the same path keep only the first date read.
    ''' </summary>
    Public Sub LoadArchiveTimeDetailsByGroup(ByVal DisplayArea As ListView, ByVal KeyName As String)
        Dim query As String = String.Empty
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Try
            DisplayArea.Items.Clear()
            ' The report tree is cleared on every call, so reports from an earlier selection never
            ' stay beside the new export list.
            trvReportlistRefSeleByArchives.Nodes.Clear()
            If Not String.IsNullOrEmpty(KeyName) Then
                objConn = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.RecordSet")
                ' The archive name goes through Quotes and is concatenated into the query text.
                ' Its quoting therefore decides how names containing quote characters are matched.
                query = "Select Distinct [Exported Date],[ExportPath] from [tblArchiveHistory] where [Archive Name]=" & Quotes(KeyName)
                If OpenConnection(objConn, CurrentPath("Archive.src", True)) Then
                    If OpenRecordSet(objRs, query, objConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                        Do While Not objRs.Eof
                            If Not DisplayArea.Items.ContainsKey(objRs("ExportPath").Value) Then
                                DisplayArea.Items.Add(objRs("ExportPath").Value, objRs("Exported Date").Value, objRs("ExportPath").Value)
                            End If
                            objRs.Movenext()
                        Loop
                    End If
                End If
            End If
            ' The prompt is added after the list is filled, even for an empty name or no matching
            ' rows. It is skipped only when an earlier step throws.
            trvReportlistRefSeleByArchives.Nodes.Add("Please select an item for viewing the list of reports")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadArchiveTimeDetailsByGroup")
        Finally
            If (Not objRs Is Nothing) Then
                CloseRecordset(objRs, True)
            End If
            If (Not objConn Is Nothing) Then
                CloseConnection(objConn)
            End If
        End Try
    End Sub

End Class
End Namespace
