' Lets the user pick, for each report row in dgServerSelByreports, one reference target and one or
' more compared targets. In "Domain reports" mode these are domains; in "Server reports" mode they
' are servers. A cell holding just "Add" plus CRLF means nothing is chosen yet. Once chosen, a
' cell holds names that each end in CRLF. Clicking a data cell, or the link column just to its
' right, fills the shared objProgressDlg with candidates, marks the cell's current choice, shows
' the dialog, and writes the checked items back. The tree view is then cleared and rebuilt from
' the grid, so the grid is the only record of the selections.
Imports System.Windows.Forms
Imports System.Text
Imports Pelvera.NTFSManager.Common

Namespace NTFSMANAGER
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes every row whose ReportName is not accepted by ISItemPresent_InList against itemlist.
    ''' </summary>
    Public Function RemoveUnwnatedReports_GridView(ByVal itemlist As List(Of String)) As Boolean

        ' Walks backwards so that removing a row does not shift the indexes of rows not yet
        ' visited.
        For index As Integer = dgServerSelByreports.Rows.Count - 1 To 0 Step -1

            Dim dgviewrow As DataGridViewRow = dgServerSelByreports.Rows(index)

            If Not ISItemPresent_InList(dgviewrow.Cells.Item("ReportName").Value, itemlist) = True Then
                dgServerSelByreports.Rows.Remove(dgviewrow)
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns False as soon as any row still holds the "Add" plus CRLF placeholder in one of the
    ''' two columns for the current mode; otherwise it returns True.
    ''' </summary>
    Public Function IsServerSelected_ForAllReports() As Boolean

        ' Starts True, so a grid with no rows counts as fully selected.
        Dim Result As Boolean = True

        ' Any exception ends the scan, and the method returns whatever Result held at that point.
        Try
            For index As Integer = 0 To dgServerSelByreports.Rows.Count - 1

                ' Only "Domain reports" checks the domain columns; every other combo selection
                ' checks the server columns.
                If CboRepSelByreports.SelectedItem = "Domain reports" Then
                    ' A match needs the full placeholder including CRLF, which is the exact text
                    ' FillEmptyCellsWithAdd writes.
                    If (dgServerSelByreports.Rows(index).Cells("Refdomain").Value = "Add" & Chr(13) & Chr(10)) Then

                        Result = False
                        Exit For

                    End If

                    If (dgServerSelByreports.Rows(index).Cells("Compdomain").Value = "Add" & Chr(13) & Chr(10)) Then

                        Result = False
                        Exit For

                    End If

                Else

                    If (dgServerSelByreports.Rows(index).Cells("Refserver").Value = "Add" & Chr(13) & Chr(10)) Then

                        Result = False
                        Exit For

                    End If

                    If (dgServerSelByreports.Rows(index).Cells("Compserver").Value = "Add" & Chr(13) & Chr(10)) Then

                        Result = False
                        Exit For

                    End If

                End If

            Next
        Catch Ex As Exception

        End Try

        ' For example, rows with Refserver "s1" plus CRLF and Compserver "Add" plus CRLF give
        ' False in server mode.
        Return Result

    End Function

    ''' <summary>
    ''' Puts the placeholder into empty selection cells so the user sees where a choice is still
    ''' needed.
    ''' </summary>
    Private Sub FillEmptyCellsWithAdd()

        dgServerSelByreports.Columns.Item("ReportName").Width = 200

        For Each objRow As DataGridViewRow In dgServerSelByreports.Rows

            ' Domain columns are filled in "Domain reports" mode and server columns only in
            ' "Server reports" mode; for any other selection no cell is changed.
            If CboRepSelByreports.SelectedItem = "Domain reports" Then
                ' With VB string comparison, a cell whose Value is Nothing also equals "", so
                ' never-set cells get the placeholder too.
                If objRow.Cells.Item("Refdomain").Value = "" Then
                    objRow.Cells.Item("Refdomain").Value = "Add" & Chr(13) & Chr(10)
                End If

                If objRow.Cells.Item("Compdomain").Value = "" Then
                    objRow.Cells.Item("Compdomain").Value = "Add" & Chr(13) & Chr(10)
                End If
            Else
                If CboRepSelByreports.SelectedItem = "Server reports" Then
                    If objRow.Cells.Item("Refserver").Value = "" Then
                        objRow.Cells.Item("Refserver").Value = "Add" & Chr(13) & Chr(10)
                    End If

                    If objRow.Cells.Item("Compserver").Value = "" Then
                        objRow.Cells.Item("Compserver").Value = "Add" & Chr(13) & Chr(10)
                    End If
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds a text column with the given header and name, then inserts it at index so it sits at
    ''' a fixed position among the grid's columns.
    ''' </summary>
    Private Sub AddTextColumn(ByVal strColumnName As String, ByVal strName As String, ByVal index As Int32)

        Dim dgTextColumn As New DataGridViewTextBoxColumn
        With dgTextColumn

            .HeaderText = strColumnName
            .Name = strName
        End With

        If Not dgServerSelByreports.Columns.Contains(dgTextColumn) Then
            dgServerSelByreports.Columns.Insert(index, dgTextColumn)
        End If

    End Sub


    ''' <summary>
    ''' Builds a link column whose Name equals its header text; HandleAddCellClick matches on that
    ''' name.
    ''' </summary>
    Private Sub AddLinkColumn(ByVal strHeaderText As String, ByVal strLinkText As String)

        Dim ObjTextCol As New DataGridViewLinkColumn

        With ObjTextCol
            .HeaderText = strHeaderText
            .ActiveLinkColor = Color.White
            .LinkBehavior = LinkBehavior.NeverUnderline
            .LinkColor = Color.Blue
            .TrackVisitedState = True
            ' Every cell in the column shows strLinkText instead of its own value.
            .UseColumnTextForLinkValue = True
            .Text = strLinkText
            .Name = strHeaderText
        End With

        dgServerSelByreports.Columns.Add(ObjTextCol)

    End Sub

    ''' <summary>
    ''' Handles clicks on the data cells themselves; link-column clicks are handled by
    ''' HandleAddCellClick.
    ''' </summary>
    Private Sub HandleReferenceCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgServerSelByreports.CellClick

        ' Make sure we're not clicking the header...
        ' this is in case ColumnHeadersVisible = True

        If e.RowIndex < 0 Then
            ' A RowIndex of -1 means the header row was clicked, which has no report to edit.
            Exit Sub
        End If

        ' Each branch follows the same sequence: collect candidates for the row's report, set up
        ' the dialog, pre-mark the current value, show the dialog, and on OK write the result back
        ' into this cell.
        If dgServerSelByreports.Columns.Item(e.ColumnIndex).Name = "Refserver" Then

            ' Candidates are gathered per report, so different rows can offer different servers.
            Dim dicServers As New Dictionary(Of String, String)
            GetServersForSelectedReport(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item("ReportName").Value, dicServers)
            ' Reference mode hides Select All and Clear All because only one reference is kept.
            objProgressDlg.IsReference = True
            objProgressDlg.AddNodesFromdictionary(dicServers)
            objProgressDlg.SelectAllButton.Visible = False
            objProgressDlg.ClearAllButton.Visible = False
            objProgressDlg.Text = "Select reference server"
            If Not dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = "Add" Then
                ' The cell's current text, including its trailing CRLF, is passed so the dialog
                ' can show the earlier reference.
                CheckPreviousItemsReference(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value, objProgressDlg)
            End If
            ' Shown modally, so the code below runs only after the user closes the dialog.
            objProgressDlg.ShowDialog()

            If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                ' Only the first checked item is stored, and it ends in CRLF to keep the same
                ' format as the compared cells.
                dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = objProgressDlg.ServerListBox.CheckedItems.Item(0).ToString() & Chr(13) & Chr(10)
                ' Commits the changed value to the grid at once so later reads see it.
                dgServerSelByreports.CommitEdit(Windows.Forms.DataGridViewDataErrorContexts.Commit)

            End If

        ElseIf dgServerSelByreports.Columns.Item(e.ColumnIndex).Name = "Compserver" Then

            ' Compared servers come from the same per-report candidate set as the reference
            ' server.
            Dim dicServers As New Dictionary(Of String, String)
            GetServersForSelectedReport(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item("ReportName").Value, dicServers)
            objProgressDlg.IsReference = False
            objProgressDlg.AddNodesFromdictionary(dicServers)
            objProgressDlg.SelectAllButton.Visible = True
            objProgressDlg.ClearAllButton.Visible = True
            objProgressDlg.Text = "Select compared server(s)"
            If Not dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = "Add" Then

                Dim comparedServerses As New List(Of String)
                Dim selectedSrva As String = String.Empty
                selectedSrva = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value

                ' Splitting "s1" CRLF "s2" CRLF on CRLF gives "s1", "s2" and a trailing "", which
                ' the check below drops.
                Dim srva() As String = Split(selectedSrva, Chr(13) & Chr(10))
                For indexsv As Integer = 0 To srva.Length() - 1
                    If Not srva(indexsv) = "" Then
                        comparedServerses.Add(srva(indexsv))
                    End If
                Next

                ' Hands the parsed names to the dialog so they start out checked.
                CheckPreviousItems_Compared(comparedServerses, objProgressDlg)
            End If

            objProgressDlg.ShowDialog()

            ' On Cancel the cell is left as it was.
            If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim tempString As New StringBuilder
                ' Clears the cell first so the new selection replaces the old one instead of
                ' adding to it.
                dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = ""
                For Each tempItem As String In objProgressDlg.ServerListBox.CheckedItems
                    ' Adds each checked item followed by CRLF; checking "s1" and "s2" produces
                    ' "s1" CRLF "s2" CRLF.
                    dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value & tempItem & (Chr(13) & Chr(10))
                Next

            End If

        ElseIf dgServerSelByreports.Columns.Item(e.ColumnIndex).Name = "Refdomain" Then

            ' Domain candidates arrive as a plain list, so they are loaded with AddNodes rather
            ' than AddNodesFromdictionary.
            Dim domainList As New List(Of String)
            GetDomians_ForSelectedReport(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item("ReportName").Value, domainList)
            objProgressDlg.IsReference = True
            objProgressDlg.AddNodes(domainList)
            objProgressDlg.SelectAllButton.Visible = False
            objProgressDlg.ClearAllButton.Visible = False
            objProgressDlg.Text = "Select reference domain"
            ' In this branch an empty cell skips the pre-marking step.
            If Not dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = "" Then
                CheckPreviousItemsReference(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value, objProgressDlg)
            End If
            objProgressDlg.ShowDialog()

            If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                ' As with servers, only the first checked domain is kept, with a trailing CRLF.
                dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = objProgressDlg.ServerListBox.CheckedItems.Item(0).ToString() & Chr(13) & Chr(10)
                dgServerSelByreports.CommitEdit(Windows.Forms.DataGridViewDataErrorContexts.Commit)
            End If

        ElseIf dgServerSelByreports.Columns.Item(e.ColumnIndex).Name = "Compdomain" Then

            ' The compared-domain branch repeats the compared-server steps, using the domain list
            ' and the domain column.
            Dim domainList As New List(Of String)
            GetDomians_ForSelectedReport(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item("ReportName").Value, domainList)
            objProgressDlg.IsReference = False
            objProgressDlg.AddNodes(domainList)
            objProgressDlg.SelectAllButton.Visible = True
            objProgressDlg.ClearAllButton.Visible = True
            objProgressDlg.Text = "Select compared domain(s)"
            If Not dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = "Add" Then

                Dim comparedServerses As New List(Of String)
                Dim selectedSrva As String = String.Empty
                selectedSrva = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex).Value

                ' Uses the same CRLF parsing as the compared-server cell, so both cell kinds share
                ' one storage format.
                Dim srva() As String = Split(selectedSrva, Chr(13) & Chr(10))
                For indexsv As Integer = 0 To srva.Length() - 1
                    If Not srva(indexsv) = "" Then
                        comparedServerses.Add(srva(indexsv))
                    End If
                Next

                CheckPreviousItems_Compared(comparedServerses, objProgressDlg)

            End If

            objProgressDlg.ShowDialog()

            If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim tempString As New StringBuilder
                ' The domain cell is rebuilt from scratch from the dialog's checked items.
                dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = ""
                For Each tempItem As String In objProgressDlg.ServerListBox.CheckedItems
                    dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value = dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex).Value & tempItem & (Chr(13) & Chr(10))
                Next
            End If

        End If

        ' UpdateTreeview only adds nodes, so the tree is cleared here first to avoid duplicate
        ' branches.
        trvSerSettingsByreports.Nodes.Clear()
        ' Both rebuilds run on every click; each one chooses by the combo selection whether it
        ' does any work.
        UpdateTreeview()
        UpdateTreeview_Domains()

    End Sub

    ''' <summary>
    ''' Handles clicks on the link columns; each link column edits the data column directly to its
    ''' left.
    ''' </summary>
    Private Sub HandleAddCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgServerSelByreports.CellContentClick

        ' Make sure we're not clicking the header...
        ' this is in case ColumnHeadersVisible = True

        If e.RowIndex < 0 Then
            Exit Sub
        End If

        ' These names must match the header text passed to AddLinkColumn, since that text is also
        ' used as the column Name.
        If dgServerSelByreports.Columns.Item(e.ColumnIndex).Name = "Add reference Server" Then

            Dim dicServers As New Dictionary(Of String, String)
            GetServersForSelectedReport(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item("ReportName").Value, dicServers)
            objProgressDlg.IsReference = True
            objProgressDlg.AddNodesFromdictionary(dicServers)
            objProgressDlg.SelectAllButton.Visible = False
            objProgressDlg.ClearAllButton.Visible = False
            objProgressDlg.Text = "Select reference server"

            ' e.ColumnIndex - 1 requires each link column to sit immediately right of the column
            ' it edits; if the columns are reordered, the wrong cell is read and written.
            If Not dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = "" Then
                CheckPreviousItemsReference(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value, objProgressDlg)
            End If

            objProgressDlg.ShowDialog()

            If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                ' Stores the single reference in the neighbouring data cell, in the same format
                ' HandleReferenceCellClick uses.
                dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = objProgressDlg.ServerListBox.CheckedItems.Item(0).ToString() & Chr(13) & Chr(10)
                dgServerSelByreports.CommitEdit(Windows.Forms.DataGridViewDataErrorContexts.Commit)
            End If

        ElseIf dgServerSelByreports.Columns.Item(e.ColumnIndex).Name = "Add compared Servers" Then

            Dim dicServers As New Dictionary(Of String, String)
            GetServersForSelectedReport(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item("ReportName").Value, dicServers)
            objProgressDlg.IsReference = False
            objProgressDlg.AddNodesFromdictionary(dicServers)
            objProgressDlg.SelectAllButton.Visible = True
            objProgressDlg.ClearAllButton.Visible = True
            objProgressDlg.Text = "Select compared server(s)"

            ' An empty neighbour cell means there is nothing to pre-check, so the parsing step is
            ' skipped.
            If Not dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = "" Then
                Dim comparedServerses As New List(Of String)
                Dim selectedSrva As String = String.Empty
                selectedSrva = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value

                Dim srva() As String = Split(selectedSrva, Chr(13) & Chr(10))
                For indexsv As Integer = 0 To srva.Length() - 1
                    If Not srva(indexsv) = "" Then
                        comparedServerses.Add(srva(indexsv))
                    End If
                Next

                CheckPreviousItems_Compared(comparedServerses, objProgressDlg)
            End If

            objProgressDlg.ShowDialog()

            If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim tempString As New StringBuilder
                ' Resets the neighbouring cell before adding the new compared servers, one per
                ' CRLF-terminated entry.
                dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = ""
                For Each tempItem As String In objProgressDlg.ServerListBox.CheckedItems
                    dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value & tempItem & (Chr(13) & Chr(10))
                Next
            End If

        ElseIf dgServerSelByreports.Columns.Item(e.ColumnIndex).Name = "Add reference domain" Then

            ' The same domain lookup is used here as in the Refdomain data-cell branch, so both
            ' ways of editing offer the same candidates.
            Dim domainList As New List(Of String)
            GetDomians_ForSelectedReport(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item("ReportName").Value, domainList)
            objProgressDlg.IsReference = True
            objProgressDlg.AddNodes(domainList)
            objProgressDlg.SelectAllButton.Visible = False
            objProgressDlg.ClearAllButton.Visible = False
            objProgressDlg.Text = "Select reference domain"

            ' Reads the earlier reference domain from the cell to the left, not from the link
            ' cell.
            If Not dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = "" Then
                CheckPreviousItemsReference(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value, objProgressDlg)
            End If

            objProgressDlg.ShowDialog()

            If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = objProgressDlg.ServerListBox.CheckedItems.Item(0).ToString() & Chr(13) & Chr(10)
                dgServerSelByreports.CommitEdit(Windows.Forms.DataGridViewDataErrorContexts.Commit)
            End If

        ElseIf dgServerSelByreports.Columns.Item(e.ColumnIndex).Name = "Add compared domain(s)" Then

            ' The domain counterpart of "Add compared Servers"; it shows Select All and Clear All
            ' because several domains may be chosen.
            Dim domainList As New List(Of String)
            GetDomians_ForSelectedReport(dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item("ReportName").Value, domainList)
            objProgressDlg.IsReference = False
            objProgressDlg.AddNodes(domainList)
            objProgressDlg.SelectAllButton.Visible = True
            objProgressDlg.ClearAllButton.Visible = True
            objProgressDlg.Text = "Select compared domain(s)"

            ' Cell text is split on CRLF as before, and empty pieces are discarded.
            If Not dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = "" Then

                Dim comparedServerses As New List(Of String)
                Dim selectedSrva As String = String.Empty
                selectedSrva = dgServerSelByreports.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value

                Dim srva() As String = Split(selectedSrva, Chr(13) & Chr(10))
                For indexsv As Integer = 0 To srva.Length() - 1
                    If Not srva(indexsv) = "" Then
                        comparedServerses.Add(srva(indexsv))
                    End If
                Next

                CheckPreviousItems_Compared(comparedServerses, objProgressDlg)

            End If

            objProgressDlg.ShowDialog()

            If objProgressDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim tempString As New StringBuilder
                ' The checked domains replace the cell's contents, each one ending in CRLF.
                dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = ""
                For Each tempItem As String In objProgressDlg.ServerListBox.CheckedItems
                    dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value = dgServerSelByreports.Rows.Item(e.RowIndex).Cells.Item(e.ColumnIndex - 1).Value & tempItem & (Chr(13) & Chr(10))
                Next
            End If
        End If

        ' Rebuilds the tree views so the summary matches the new grid contents.
        trvSerSettingsByreports.Nodes.Clear()
        UpdateTreeview()
        UpdateTreeview_Domains()

    End Sub

    ''' <summary>
    ''' Builds one tree branch per grid row in "Server reports" mode, each from the row's reference
    ''' server, compared servers and report name.
    ''' </summary>
    Public Function UpdateTreeview() As Boolean

        Try

            ' In any other mode the method does nothing, and panel visibility is left unchanged.
            If CboRepSelByreports.SelectedItem = "Server reports" Then

                ' Shows the second panel of the split container, where the tree view is shown.
                SpCon5ServerSelByreports.Panel2Collapsed = False

                For Each objRow As DataGridViewRow In dgServerSelByreports.Rows

                    Dim listofServers As New List(Of String)

                    ' Splits the stored compared-server text back into names; the trailing CRLF
                    ' gives a final empty piece.
                    Dim selServers() As String = Split(objRow.Cells.Item("Compserver").Value, Chr(13) & Chr(10))

                    For index As Integer = 0 To selServers.Length() - 1

                        ' Both Nothing and empty pieces are skipped, so only real names reach
                        ' AddNodes.
                        If Not selServers(index) Is Nothing Then
                            If Not selServers(index) = "" Then

                                listofServers.Add(selServers(index))

                            End If

                        End If

                    Next

                    ' The reference value is passed as stored, including its trailing CRLF.
                    AddNodes(trvSerSettingsByreports, objRow.Cells.Item("Refserver").Value, listofServers, objRow.Cells.Item("ReportName").Value)

                Next

                ' Expands every branch so all selections are visible without clicking.
                trvSerSettingsByreports.ExpandAll()
                ' With an empty tree, Nodes.Item(0) throws, and the empty Catch ends the method
                ' without selecting anything.
                trvSerSettingsByreports.SelectedNode = trvSerSettingsByreports.Nodes.Item(0)

            End If

        Catch ex As Exception

        End Try

    End Function

End Class
End Namespace
