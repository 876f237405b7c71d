' Holds the helper and event logic of the archive comparison wizard: check-state helpers for the
' archive trees and list views, step navigation, the summary text, and the Finish action. The
' category radio button stores "By Date" or "By reports" in
' ReportScheduling.DomainTreeHelpers.SelectedCategory. That string then decides which forward
' steps apply and which branch OnFinishClicked takes. Each step is shown by raising its panel to
' the front and lowering earlier panels, then setting Back, Next and Finish. On Finish, the form
' fields (_referenceArchive, _comparedArchives, _reportNames, _comparedReports) are packed into
' ComparisonInputs and passed to the export or procedure routines. The Intalizeresultwindow
' methods fill a frmComparison from its CompareParmater and show it as an MDI child.
Imports NTFSManagerCommon

Namespace NTFSMANAGER
  Partial Public Class frmArchiveComparisonwizard
        Inherits Form


        Public Sub CheckallNodes(ByVal reftreeview As TreeView, ByVal state As Boolean)
            Try
                ' For each child of the root with text T, the leaves are not read from that
                ' child's own Nodes. They are read from the root child keyed
                ' "ArchiveNamesSubNodes" & T, so text "Weekly" looks up key
                ' "ArchiveNamesSubNodesWeekly". If that key is missing, the lookup ends in an
                ' exception, which the Catch shows as a message box.
                For Each n As TreeNode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes
                    n.Checked = state
                    For Each n1 As TreeNode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & n.Text).Nodes
                        n1.Checked = state
                    Next
                Next


            Catch ex As Exception
                ' Nodes checked before the failure keep their new state; nothing is rolled back.
                MessageBox.Show(ex.Message, NameOf(CheckallNodes))
            End Try
        End Sub
        ''' <summary>
        ''' Sets only the leaves belonging to the given parent, matched by Text rather than by
        ''' reference. The parent's own Checked value is not changed here, and every root child
        ''' whose text equals parentnode.Text is matched.
        ''' </summary>
        Public Sub CheckChildNodes(ByVal reftreeview As TreeView, ByVal state As Boolean, ByVal parentnode As TreeNode)
            Try
                For Each n As TreeNode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes
                    If n.Text = parentnode.Text Then
                        For Each n1 As TreeNode In reftreeview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & n.Text).Nodes
                            n1.Checked = state
                        Next
                    End If

                Next


            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(CheckChildNodes))
            End Try
        End Sub
        ''' <summary>
        ''' Works like CheckChildNodes, but for a tree with no "ArchiveNamesRootNode" level: the
        ''' group nodes and their keyed leaf nodes sit directly in reftreeview.Nodes.
        ''' </summary>
        Public Sub CheckChildNodes_ReportSelection(ByVal reftreeview As TreeView, ByVal state As Boolean, ByVal parentnode As TreeNode)
            Try
                For Each n As TreeNode In reftreeview.Nodes
                    If n.Text = parentnode.Text Then
                        For Each n1 As TreeNode In reftreeview.Nodes("ArchiveNamesSubNodes" & n.Text).Nodes
                            n1.Checked = state
                        Next
                    End If

                Next


            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(CheckChildNodes_ReportSelection))
            End Try
        End Sub

        ''' <summary>
        ''' Appends the text of every checked leaf to the caller's list without clearing it first,
        ''' so earlier contents stay. The Contains test keeps names distinct: if "Users" is checked
        ''' under two groups, it is added once.
        ''' </summary>
        Private Sub GetCheckedReports(ByVal trvreport As TreeView, ByRef reportpath As List(Of String))
            Try
                For Each n As TreeNode In trvreport.Nodes("ArchiveNamesRootNode").Nodes
                    For Each n1 As TreeNode In trvreport.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" & n.Text).Nodes
                        If n1.Checked = True Then
                            If reportpath.Contains(n1.Text) = False Then
                                reportpath.Add(n1.Text)
                            End If
                        End If

                    Next
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "GetreportsChecked")
            End Try
        End Sub
        ''' <summary>
        ''' Rebuilds the output list from scratch. Each compared archive path is reduced to its bare
        ''' file name, for example "D:\Arch\Run1.csv" becomes "Run1", and GetRootCategory maps that
        ''' name to a category. Each category is kept once, in first-seen order.
        ''' </summary>
        Private Sub GetRootCategories(ByVal ComparedArchives As List(Of String), ByRef Comparedreadablenames As List(Of String))
            Try
                Dim rootcategory As String
                Comparedreadablenames.Clear() ' Clear the List before new scanning
                For Each comparearchive In ComparedArchives

                    ' Reset for every archive, so a value left from the previous archive is not
                    ' reused if GetRootCategory leaves the ByRef argument unassigned.
                    rootcategory = String.Empty
                    GetRootCategory(IO.Path.GetFileNameWithoutExtension(comparearchive), rootcategory)
                    If Comparedreadablenames.Contains(rootcategory) = False Then
                        Comparedreadablenames.Add(rootcategory)
                    End If
                Next


            Catch ex As Exception
                ' Errors here are only written to the log through the VB Err object; the user sees
                ' no message box.
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetItemsRoots")
            End Try
        End Sub
        ''' <summary>
        ''' List items are matched by ImageKey, which acts as their identity here. Only the first
        ''' item with the same ImageKey as CurrrentItem is checked; other items keep their check
        ''' state. CurrrentItem is selected even when no item matched.
        ''' </summary>
        Private Sub CheckReferenceItem(ByVal displayarea As ListView, ByVal CurrrentItem As ListViewItem)
            Try
                For Each currentitem1 As ListViewItem In displayarea.Items
                    If currentitem1.ImageKey = CurrrentItem.ImageKey Then
                        currentitem1.Checked = True
                        Exit For
                    End If

                Next
                CurrrentItem.Selected = True
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UncheckReferenceItem")
            End Try
        End Sub
        ''' <summary>
        ''' Gives single-choice behaviour: every item with a different ImageKey is unchecked and
        ''' deselected, then CurrrentItem is selected and checked. Items sharing its ImageKey keep
        ''' their own state.
        ''' </summary>
        Private Sub CheckOnlyItem(ByVal displayarea As ListView, ByVal CurrrentItem As ListViewItem)
            Try
                'Uncheck other previously checked ListViewItems
                For Each currentitem1 As ListViewItem In displayarea.Items
                    If currentitem1.ImageKey <> CurrrentItem.ImageKey Then
                        currentitem1.Checked = False
                        currentitem1.Selected = False

                    End If

                Next
                CurrrentItem.Selected = True
                CurrrentItem.Checked = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "UnCheckOtheritems")
            End Try
        End Sub
        ''' <summary>
        ''' Same single-choice logic as CheckOnlyItem, but public, and it names itself in the error
        ''' caption.
        ''' </summary>
        Public Sub SelectOnlyReference(ByVal displayarea As ListView, ByVal CurrrentItem As ListViewItem)
            Try
                'Uncheck other previously checked ListViewItems
                For Each currentitem1 As ListViewItem In displayarea.Items
                    If currentitem1.ImageKey <> CurrrentItem.ImageKey Then
                        currentitem1.Checked = False
                        currentitem1.Selected = False

                    End If

                Next
                CurrrentItem.Selected = True
                CurrrentItem.Checked = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(SelectOnlyReference))
            End Try
        End Sub

        ''' <summary>
        ''' Like SelectOnlyReference, but it changes selection only; the checked state of every item
        ''' is left as it was.
        ''' </summary>
        Private Sub DeselectOtherItems(ByVal displayarea As ListView, ByVal CurrrentItem As ListViewItem)
            Try
                For Each currentitem1 As ListViewItem In displayarea.Items
                    If currentitem1.ImageKey <> CurrrentItem.ImageKey Then
                        currentitem1.Selected = False

                    End If

                Next
                CurrrentItem.Selected = True

            Catch ex As Exception
                MessageBox.Show(ex.Message, "UnCheckOtheritems")
            End Try
        End Sub

        ''' <summary>
        ''' Clicking any node except the root reloads ArchiveListView with the time details of the
        ''' group named by the node's text. The select-all handler is then called directly, with a
        ''' placeholder sender, on every click including clicks on the root.
        ''' </summary>
        Private Sub OnReportNodeClicked(sender As Object, e As TreeNodeMouseClickEventArgs) Handles trvArchiveNameCompSelByArchives.NodeMouseClick
            Dim tempobject As New Object
            If e.Node.Name <> "ArchiveNamesRootNode" Then
                LoadArchiveTimeDetailsByGroup(ArchiveListView, e.Node.Text)
            End If
            OnSelectAllCheckedChanged(tempobject, New System.EventArgs)

        End Sub

        ''' <summary>
        ''' The two strings stored here must match the literals compared in OnFinishClicked exactly.
        ''' Any other value sends Finish down the by-reports branch. SetStepDetails is called again
        ''' so the current step reflects the new category.
        ''' </summary>
        Private Sub OnCategoryChanged(sender As Object, e As EventArgs) Handles optByDate.CheckedChanged
            If optByDate.Checked = True Then
                ReportScheduling.DomainTreeHelpers.SelectedCategory = "By Date"
            Else
                ReportScheduling.DomainTreeHelpers.SelectedCategory = "By reports"
            End If
            SetStepDetails(_currentStep, True)
        End Sub

        ''' <summary>
        ''' Choosing "show results" disables the export group box; any other state of that option
        ''' enables it again.
        ''' </summary>
        Private Sub OnCompareCheckChanged(sender As Object, e As EventArgs) Handles optShowresults.CheckedChanged
            If optShowresults.Checked = True Then
                SetCompareEnabled(False)
            Else
                SetCompareEnabled(True)
            End If
        End Sub

        Private Sub SetCompareEnabled(ByVal state As Boolean)
            gbExport.Enabled = state
        End Sub
        ''' <summary>
        ''' The text box changes only when the dialog returns OK; on Cancel the previous path stays.
        ''' The dialog starts at the Desktop root and lets the user create a new folder.
        ''' </summary>
        Private Sub BrowseForFolder(ByVal ExportPath As TextBox)
            Dim objfolderdialog As New System.Windows.Forms.FolderBrowserDialog
            Try
                objfolderdialog.ShowNewFolderButton = True
                objfolderdialog.RootFolder = Environment.SpecialFolder.Desktop
                If objfolderdialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ExportPath.Text = objfolderdialog.SelectedPath
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ShowBrowseoption")
            End Try
        End Sub
        Private Sub OnBrowseClicked(sender As Object, e As EventArgs) Handles cmdExportBrowse.Click
            BrowseForFolder(txtExportPath)
        End Sub

        Public Function IsPermissionReport(reportname As String) As Boolean
            Try

            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(IsPermissionReport))
            End Try
        End Function
        ''' <summary>
        ''' Returns True when the folder contains a top-level .csv file whose name without extension
        ''' equals the second argument. String.Equals here is ordinal and case-sensitive: for
        ''' "Run1.csv", the value "Run1" matches but "run1" or a full path does not. A missing
        ''' folder returns False.
        ''' </summary>
        Private Function HasComparedArchive(ByVal archivepath As String, ByVal comparedarchiveabsolutepath As String) As Boolean
            Dim boolstatus As Boolean = False ' False if does not exists true if exists
            Dim currentarchivepath As String
            Dim comparedarchiveName As String
            Try

                If IO.Directory.Exists(archivepath) Then
                    Dim archives() As String = IO.Directory.GetFiles(archivepath, "*.csv")
                    ' Stops at the first match; the order of the file list does not affect the
                    ' result.
                    For i = 0 To archives.Length - 1
                        currentarchivepath = archives(i)
                        comparedarchiveName = IO.Path.GetFileNameWithoutExtension(currentarchivepath)
                        If String.Equals(comparedarchiveName, comparedarchiveabsolutepath) Then
                            boolstatus = True
                            Exit For

                        End If

                    Next

                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message, "IsvalidComparedArchive")
            End Try

            Return boolstatus
        End Function


        ''' <summary>
        ''' The wizard pages are stacked panels, and the one brought to the front is the visible
        ''' step. Each forward method lowers the panels of earlier steps so none of them covers the
        ''' new one.
        ''' </summary>
        Public Sub GetReferenceselectionForwardByarchives()
            Try
                pnlCategorySelection.SendToBack()
                pnlRefSelByArchives.BringToFront()
                cmdBack.Enabled = True
                cmdNext.Enabled = True
                cmdFinish.Enabled = False
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, NameOf(GetReferenceselectionForwardByarchives))
            End Try
        End Sub

        ''' <summary>
        ''' Lowers both earlier by-archives panels before raising the compared-archive selection.
        ''' Going straight here from the category step still leaves the right panel on top.
        ''' </summary>
        Public Sub GetComparedSelectionForwardByarchives()
            Try
                pnlCategorySelection.SendToBack()
                pnlRefSelByArchives.SendToBack()
                pnlCompSelByArchives.BringToFront()
                cmdBack.Enabled = True
                cmdNext.Enabled = True
                cmdFinish.Enabled = False
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, NameOf(GetComparedSelectionForwardByarchives))
            End Try
        End Sub
        ''' <summary>
        ''' Export settings is not the last by-archives step, so Next stays enabled and Finish
        ''' disabled.
        ''' </summary>
        Public Sub GetExporSettingsForwardByarchives()
            Try
                pnlCategorySelection.SendToBack()
                pnlRefSelByArchives.SendToBack()
                pnlCompSelByArchives.SendToBack()
                pnlExportSettings.BringToFront()
                cmdBack.Enabled = True
                cmdNext.Enabled = True
                cmdFinish.Enabled = False
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, NameOf(GetExporSettingsForwardByarchives))
            End Try
        End Sub

        ''' <summary>
        ''' The summary is the final by-archives step: Next is disabled and Finish is the only way
        ''' forward.
        ''' </summary>
        Public Sub GetSummaryPanelForwardByarchives()
            Try
                pnlCategorySelection.SendToBack()
                pnlRefSelByArchives.SendToBack()
                pnlCompSelByArchives.SendToBack()
                pnlExportSettings.SendToBack()
                SummaryPanel.BringToFront()
                cmdBack.Enabled = True
                cmdNext.Enabled = False
                cmdFinish.Enabled = True
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, NameOf(GetSummaryPanelForwardByarchives))
            End Try
        End Sub
        ''' <summary>
        ''' Next is disabled on entry to report selection, so something else must enable it before
        ''' the user can continue.
        ''' </summary>
        Public Sub GetReportselectionForwardByreports()
            pnlCategorySelection.SendToBack()
            PnlRepSelByReports.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = False
            cmdFinish.Enabled = False
        End Sub

        ''' <summary>
        ''' The right pane of the split container is uncollapsed, and the server tree is emptied
        ''' before the two update calls. Without the Clear, domain names from an earlier visit would
        ''' be added again.
        ''' </summary>
        Public Sub GetServerSelection_Forward_Byreports()
            pnlCategorySelection.SendToBack()
            PnlRepSelByReports.SendToBack()
            PnlServerSelByreports.BringToFront()
            SpCon5ServerSelByreports.Panel2Collapsed = False
            trvSerSettingsByreports.Nodes.Clear() 'clear old domainnames
            UpdateTreeview()
            UpdateTreeview_Domains()

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdFinish.Enabled = False
        End Sub

        ''' <summary>
        ''' Unlike the by-archives version, only the category panel is lowered here, so the
        ''' by-reports panels rely on the export panel being raised above them.
        ''' </summary>
        Public Sub GetExporSettings_Forward_Byreports()
            pnlCategorySelection.SendToBack()
            pnlExportSettings.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdFinish.Enabled = False
        End Sub
        ''' <summary>
        ''' Finish is already enabled on this step, so the wizard can be completed from the
        ''' time-period pages without reaching the summary.
        ''' </summary>
        Public Sub GetReferenceServer_TimePeriods_byreports()
            pnlCategorySelection.SendToBack()
            PnlRepSelByReports.SendToBack()
            PnlServerSelByreports.SendToBack()
            pnlRefServerTimeSelByreports.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdFinish.Enabled = True
        End Sub
        ''' <summary>
        ''' Lowers all four earlier by-reports panels, including the reference time panel, before
        ''' raising the compared time selection.
        ''' </summary>
        Public Sub GetComparedServer_TimePeriods_byreports()
            pnlCategorySelection.SendToBack()
            PnlRepSelByReports.SendToBack()
            PnlServerSelByreports.SendToBack()
            pnlRefServerTimeSelByreports.SendToBack()
            pnlCompTimeSelection.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdFinish.Enabled = True
        End Sub

        ''' <summary>
        ''' Final by-reports step; the button states match the by-archives summary step.
        ''' </summary>
        Public Sub GetSummaryPanel_Forward_Byreports()
            pnlCategorySelection.SendToBack()
            pnlExportSettings.SendToBack()
            SummaryPanel.BringToFront()
            cmdBack.Enabled = True
            cmdNext.Enabled = False
            cmdFinish.Enabled = True
        End Sub
        ''' <summary>
        ''' Rebuilds the summary from scratch after clearing the box. The sections are written in
        ''' call order: title, category, reference archive, then the compared archives. Each
        ''' compared archive is numbered from 1 and followed by a blank line, so two archives give
        ''' "1. ..." and "2. ...".
        ''' </summary>
        Public Function WriteSummaryPanel() As Boolean
            Dim count As Integer = 1
            Try
                SummaryRichTextBox.Clear()
                ReportScheduling.DomainTreeHelpers.MakeUnderline("Summary" & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)

                ReportScheduling.DomainTreeHelpers.MakeBold("Selected category:" & Space(2) & ReportScheduling.DomainTreeHelpers.SelectedCategory & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)
                'Make a line between subsections
                ReportScheduling.DomainTreeHelpers.MakeBold("Reference archive" & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)
                'write reference archive name
                ReportScheduling.DomainTreeHelpers.MakeNormal(ReportScheduling.DomainTreeHelpers.GetArchiveFormatDetails(_referenceArchive) & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)

                'Make a line between subsections
                ReportScheduling.DomainTreeHelpers.MakeBold("Compared archive(s)" & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)


                For Each archivepath In _comparedArchives
                    ReportScheduling.DomainTreeHelpers.MakeNormal(count & "." & Space(1) & ReportScheduling.DomainTreeHelpers.GetArchiveFormatDetails(archivepath) & vbCrLf, SummaryRichTextBox)
                    'Make a line between subsections
                    ReportScheduling.DomainTreeHelpers.MakeNormal(vbCrLf, SummaryRichTextBox)
                    count += 1
                Next


            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(WriteSummaryPanel))
            End Try
        End Function
        ''' <summary>
        ''' Uses the same layout as WriteSummaryPanel. The line under "Reference archive" is built
        ''' from _exportFormat, and the numbered list is built from _comparedReports.
        ''' </summary>
        Public Function WriteSummaryPanel_Byreprots() As Boolean
            Dim count As Integer = 1
            Try
                SummaryRichTextBox.Clear()
                ReportScheduling.DomainTreeHelpers.MakeUnderline("Summary" & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)

                ReportScheduling.DomainTreeHelpers.MakeBold("Selected category:" & Space(2) & ReportScheduling.DomainTreeHelpers.SelectedCategory & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)
                'Make a line between subsections
                ReportScheduling.DomainTreeHelpers.MakeBold("Reference archive" & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)
                'write reference archive name
                ReportScheduling.DomainTreeHelpers.MakeNormal(ReportScheduling.DomainTreeHelpers.GetArchiveFormatDetails(_exportFormat) & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)

                'Make a line between subsections
                ReportScheduling.DomainTreeHelpers.MakeBold("Compared archive(s)" & vbCrLf, SummaryRichTextBox)
                ReportScheduling.DomainTreeHelpers.MakeBold(vbCrLf, SummaryRichTextBox)


                For Each archivepath In _comparedReports
                    ReportScheduling.DomainTreeHelpers.MakeNormal(count & "." & Space(1) & ReportScheduling.DomainTreeHelpers.GetArchiveFormatDetails(archivepath) & vbCrLf, SummaryRichTextBox)
                    'Make a line between subsections
                    ReportScheduling.DomainTreeHelpers.MakeNormal(vbCrLf, SummaryRichTextBox)
                    count += 1
                Next


            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOf(WriteSummaryPanel))
            End Try
        End Function

        ''' <summary>
        ''' Builds the comparison inputs for the chosen category, starts either the export or the
        ''' in-window procedure, and then closes the wizard. Close runs whichever routine was
        ''' started.
        ''' </summary>
        Private Sub OnFinishClicked(sender As Object, e As EventArgs) Handles cmdFinish.Click
            'Prepare data for reporting

            Dim comparedata As New ComparisonInputs
            Dim alldatainputs As New List(Of ComparisonInputs)
            ' By Date produces one ComparisonInputs from the wizard fields and the export path
            ' typed by the user.
            If ReportScheduling.DomainTreeHelpers.SelectedCategory = "By Date" Then
                comparedata.ReferenceArchive = _referenceArchive
                comparedata.CompareArchive = _comparedArchives
                comparedata.Absolutereports = _reportNames
                comparedata.Exportpath = txtExportPath.Text
            ElseIf ReportScheduling.DomainTreeHelpers.SelectedCategory = "By reports" Then
                ' Runs for i = 0, 1 and 2, giving three inputs. For example, i = 1 yields
                ' ReferenceArchive "TempReportName1", Exportpath "TempExportPath1" and a report
                ' list holding "1". All three share the same _comparedReports list object. After
                ' the loop, _compReportNames refers to the list holding "2".
                For i = 0 To 2 'At least 3 times will be executed.
                    Dim tempdata1 As New ComparisonInputs
                    _compReportNames = New List(Of String)
                    _compReportNames.Add(CStr(i))
                    tempdata1.ReferenceArchive = "TempReportName" & i
                    tempdata1.CompareArchive = _comparedReports
                    tempdata1.Absolutereports = _compReportNames
                    tempdata1.Exportpath = "TempExportPath" & i
                    alldatainputs.Add(tempdata1)
                Next
            End If
            ' Only an exact "By Date" takes the first branch. Any other category, including one
            ' matching neither literal, goes to the by-reports routines; in that case
            ' alldatainputs may be empty.
            If ReportScheduling.DomainTreeHelpers.SelectedCategory = "By Date" Then
                'Start comparison
                If optExportresults.Checked = True Then
                    'Export result
                    StartExporting(comparedata)
                Else
                    StartProcedure(comparedata)
                End If
            Else
                'By reports
                If optExportresults.Checked = True Then
                    'Export result
                    StartExporting_ForReports(alldatainputs)
                Else
                    StartProcedure_ForReports(alldatainputs)
                End If
            End If



            Me.Close()
        End Sub

        ''' <summary>
        ''' The text box shows the formatted reference name while its Tag keeps the raw path.
        ''' Itemdictionary maps each formatted compared name shown in the combo back to its archive
        ''' path, so the combo text can be turned into a path again.
        ''' </summary>
        Public Sub Intalizeresultwindow(ByVal objresultwindow As frmComparison)
            Dim totalcount As Integer
            Try

                objresultwindow.Itemdictionary.Clear()
                objresultwindow.ComparedArchiveComboBox.Items.Clear()
                objresultwindow.ReferenceArchiveTextBox.Text = ReportScheduling.DomainTreeHelpers.GetArchiveFormatDetails(objresultwindow.CompareParmater.ReferenceArchive)
                objresultwindow.ReferenceArchiveTextBox.Tag = objresultwindow.CompareParmater.ReferenceArchive
                For Each comparearchiveitem In objresultwindow.CompareParmater.CompareArchive


                    Dim comparedarchivename As String = String.Empty
                    comparedarchivename = ReportScheduling.DomainTreeHelpers.GetArchiveFormatDetails(comparearchiveitem)
                    objresultwindow.ComparedArchiveComboBox.Items.Add(comparedarchivename)
                    objresultwindow.Itemdictionary.Add(comparedarchivename, comparearchiveitem)
                Next


                ' The condition totalcount >= 1 And totalcount <> 1 holds only for two or more
                ' compared archives. Only then is the tree loaded with the flag True and a
                ' "Compare all" entry added. For example, three archives give four combo entries,
                ' with "Compare all" last.
                totalcount = objresultwindow.CompareParmater.CompareArchive.Count
                'Check
                If totalcount >= 1 And totalcount <> 1 Then
                    ReportScheduling.DomainTreeHelpers.LoadTreeviewItemsResultWindow(objresultwindow.CompareParmater.Absolutereports, "Report list", objresultwindow.ReportsTree, True)

                Else
                    ReportScheduling.DomainTreeHelpers.LoadTreeviewItemsResultWindow(objresultwindow.CompareParmater.Absolutereports, "Report list", objresultwindow.ReportsTree, False)
                End If
                If totalcount >= 1 And totalcount <> 1 Then
                    objresultwindow.ComparedArchiveComboBox.Items.Add("Compare all")
                    objresultwindow.Itemdictionary.Add("Compare all", "Compare all")
                End If

                ' Requires at least three node levels under the first root node. If any level is
                ' empty, the indexer throws. The Catch shows the message, and the window is never
                ' shown because Show comes later.
                objresultwindow.ReportsTree.SelectedNode = objresultwindow.ReportsTree.Nodes(0).Nodes(0).Nodes(0) 'Set first node as the one to select
                ' Index 0 is the first compared archive, because "Compare all" is added after the
                ' archives.
                objresultwindow.ComparedArchiveComboBox.SelectedIndex = 0
                ' MdiParent is set before Show so the window opens inside the main form.
                objresultwindow.MdiParent = MainForm
                objresultwindow.Show()


            Catch ex As Exception
                MessageBox.Show(ex.Message, "LoadAnalyzerwindow")
            End Try
        End Sub
        ''' <summary>
        ''' Fills the result window the same way as Intalizeresultwindow but does not select a tree
        ''' node. It selects the first combo entry only when the combo has items, so an empty
        ''' archive list does not fail on the index. Errors are logged instead of shown.
        ''' </summary>
        Public Sub IntalizeresultwindowByReports(ByVal objresultwindow As frmComparison)

            Dim totalcount As Integer
            Try

                objresultwindow.Itemdictionary.Clear()
                objresultwindow.ComparedArchiveComboBox.Items.Clear()
                objresultwindow.ReferenceArchiveTextBox.Text = ReportScheduling.DomainTreeHelpers.GetArchiveFormatDetails(objresultwindow.CompareParmater.ReferenceArchive)
                objresultwindow.ReferenceArchiveTextBox.Tag = objresultwindow.CompareParmater.ReferenceArchive
                For Each comparearchiveitem In objresultwindow.CompareParmater.CompareArchive


                    Dim comparedarchivename As String = String.Empty
                    comparedarchivename = ReportScheduling.DomainTreeHelpers.GetArchiveFormatDetails(comparearchiveitem)
                    objresultwindow.ComparedArchiveComboBox.Items.Add(comparedarchivename)
                    objresultwindow.Itemdictionary.Add(comparedarchivename, comparearchiveitem)
                Next


                totalcount = objresultwindow.CompareParmater.CompareArchive.Count
                'Check
                If totalcount >= 1 And totalcount <> 1 Then
                    ReportScheduling.DomainTreeHelpers.LoadTreeviewItemsResultWindow(objresultwindow.CompareParmater.Absolutereports, "Report list", objresultwindow.ReportsTree, True)

                Else
                    ReportScheduling.DomainTreeHelpers.LoadTreeviewItemsResultWindow(objresultwindow.CompareParmater.Absolutereports, "Report list", objresultwindow.ReportsTree, False)
                End If
                If totalcount >= 1 And totalcount <> 1 Then
                    objresultwindow.ComparedArchiveComboBox.Items.Add("Compare all")
                    objresultwindow.Itemdictionary.Add("Compare all", "Compare all")
                End If

                If objresultwindow.ReportsTree.Nodes.Count > 0 Then

                End If
                If objresultwindow.ComparedArchiveComboBox.Items.Count > 0 Then
                    objresultwindow.ComparedArchiveComboBox.SelectedIndex = 0

                End If


                objresultwindow.MdiParent = MainForm
                objresultwindow.Show()


            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, NameOf(IntalizeresultwindowByReports))
            End Try
        End Sub

    End Class
End Namespace
