' Implements a modal settings dialog that edits a report's column layout, sort column,
' table-header options and header values on working copies of the lists held by the manager's RDL
' generator, then writes them back and rebuilds the report. On load, LoadCurrentReportSettings
' copies the generator's lists into the lstCache fields and fills the controls. Each control
' handler then edits one entry in either the full per-column list (lstCacheTableInitialProperties)
' or the list for the chosen column subset (lstCacheTableFinalProperties). A non-empty final list
' marks subset mode, and combo-box positions line up with the active list. OK runs
' SaveCurrentSettingsIntoManagerProperties, which merges subset edits back, replaces the
' generator's lists and reloads the report. Cancel discards the copies.
Namespace Pelvera.ReportViewer.Manager
Partial Friend Class ReportSettingsDialog
    Inherits System.Windows.Forms.Form

    Private currentReportLayout As ReportDefinition.RdlGenerator = Nothing
    ''' <summary>
    ''' Source name passed as the first argument of every WriteToLog call in this dialog.
    ''' </summary>
    Private thisClassName As String = "Pelvera RVM - ReportSettingsDialog"
    ''' <summary>
    ''' Owning manager, set by the constructor. Every handler reaches the RDL generator through
    ''' ReportManager.InstRdlGenerator and logs through ReportManager.WriteToLog, so both must be
    ''' non-null before the form loads.
    ''' </summary>
    Public ReportManager As Pelvera.ReportViewer.Manager.Main = Nothing
    ''' <summary>
    ''' Shared scratch slot used by every column handler: a list entry is read into it, one or more
    ''' fields are changed, and it is then written back into the same list position. Handlers that
    ''' skip the write-back leave the list unchanged.
    ''' </summary>
    Public TablePropertiesStructure As ReportStructures.TableProperties
    ''' <summary>
    ''' Scratch slot used the same way as TablePropertiesStructure, but only by
    ''' SaveReportHeaderValues, to update one report header at a time.
    ''' </summary>
    Public ReportHeadersStructure As ReportStructures.ReportHeaders
    Public ReportBorderLineColor As System.Drawing.Color = System.Drawing.SystemColors.Control

    '-----Cache variables-----
    Public lstCacheTableInitialProperties As New List(Of ReportStructures.TableProperties)
    ''' <summary>
    ''' Subset-mode list: entries for the columns chosen in the column picker, in the picker's
    ''' order. When it is empty, the dialog edits lstCacheTableInitialProperties (one entry per
    ''' report column) directly. When it is non-empty, combo index i refers to entry i of this list.
    ''' </summary>
    Public lstCacheTableFinalProperties As New List(Of ReportStructures.TableProperties)
    ''' <summary>
    ''' Working copy of the report headers. Its count (TotalHeadersCount) picks how many of the ten
    ''' header text boxes are shown and saved.
    ''' </summary>
    Public lstCacheReportHeaders As New List(Of ReportStructures.ReportHeaders)
    ''' <summary>
    ''' Names returned by the column picker. An empty list means all columns are used, and
    ''' LoadCurrentReportSettings and btnSelectColumns_Click empty it whenever the selection covers
    ''' every column.
    ''' </summary>
    Public lstCacheSelectedColumnNames As New List(Of String)
    ''' <summary>
    ''' Full column-name list given to the column picker. In all-columns mode it is rebuilt from the
    ''' ColumnName of each initial entry, so its order matches lstCacheTableInitialProperties.
    ''' </summary>
    Public lstCacheAllColumnNames As New List(Of String)
    ''' <summary>
    ''' Backing field for SelectedColumnNamesCount.
    ''' </summary>
    Private iSelectedColumnNames As Integer
    ''' <summary>
    ''' Working values for the two table-header options. They are filled from the generator on load
    ''' and copied back by UpdateTableHeaderSettings on OK.
    ''' </summary>
    Public IsRepeatTableHeaderRowsOnEachPage As Boolean
    Public IsTableHeaderVisibleWhenScrolling As Boolean
    ''' <summary>
    ''' Number of report headers, set from lstCacheReportHeaders.Count. Only values 1 to 10 match a
    ''' case in LoadReportHeaders and SaveReportHeaderValues.
    ''' </summary>
    Public TotalHeadersCount As Integer

    ''' <summary>
    ''' Builds the designer controls and stores the manager. Nothing is loaded here, because the
    ''' Load event does the data work.
    ''' </summary>
    Public Sub New(ByVal manager As Pelvera.ReportViewer.Manager.Main)

        ' This call is required by the Windows Form Designer.
        Try
            Me.InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ReportManager = manager
        Catch exp As Exception
            ' The failure is logged through the manager argument rather than ReportManager,
            ' because that field is only assigned after InitializeComponent succeeds.
            manager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Several handlers use this count as the subset-mode switch: below 1 means they edit the
    ''' initial list, and 1 or more means they edit the final list. Other handlers test
    ''' lstCacheTableFinalProperties.Count instead, and both tests agree whenever the final list is
    ''' built from the selection.
    ''' </summary>
    Public Property SelectedColumnNamesCount() As Integer
        Get
            Return iSelectedColumnNames
        End Get
        Set(ByVal value As Integer)
            iSelectedColumnNames = value
        End Set
    End Property

    ''' <summary>
    ''' Runs once when the form is first shown and fills every control from the generator's current
    ''' state.
    ''' </summary>
    Private Sub ReportSettingsDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Loading runs before the tab check, so the cached lists are filled even when the
            ' Table tab is then removed.
            LoadCurrentReportSettings()
            ' For a chart report the Table tab is removed, so the column, sorting and table-header
            ' controls cannot be reached. The cached table lists are still copied back on OK.
            If ReportManager.InstRdlGenerator.IsChartEnabled = True Then
                tbsReportSettings.TabPages.Remove(tabTable)
            End If

        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ReportSettingsDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout

    End Sub

    ''' <summary>
    ''' Opens the column picker with the full name list. On OK it swaps in the new selection,
    ''' refills the combo box with those names and rebuilds the subset list. If the user picked
    ''' every column, the dialog drops back to all-columns mode.
    ''' </summary>
    Private Sub btnSelectColumns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectColumns.Click
        ' Passes this form and the full name list so the picker can offer every report column.
        Dim columnListDialog As New ShowHideColumnNameListDialog(ReportManager, Me, lstCacheAllColumnNames)
        Dim columnName As String = ""
        Try
            ' A cancelled picker changes nothing: the old selection, combo items and lists stay as
            ' they were.
            If columnListDialog.ShowDialog() = DialogResult.OK Then
                ' The old list is emptied before the variable is pointed at the list the picker
                ' returns.
                lstCacheSelectedColumnNames.Clear()
                lstCacheSelectedColumnNames = columnListDialog.GetSelectedColumnNames()

                ' Assigning Nothing to an Integer stores 0. The next line sets the real count.
                SelectedColumnNamesCount = Nothing
                SelectedColumnNamesCount = lstCacheSelectedColumnNames.Count
                ' DropDown style is needed for the placeholder text. With DropDownList the Text
                ' property can only hold one of the items.
                cmbColumnNames.DropDownStyle = ComboBoxStyle.DropDown
                ' Setting Text rather than SelectedIndex leaves no item selected, so the column
                ' handlers, which all require SelectedIndex >= 0, stay idle until the user picks a
                ' column.
                cmbColumnNames.Text = "Select a column"
                cmbColumnNames.Items.Clear()
                columnName = ""
                ' The combo items follow the picker's order, which is the same order
                ' UpdateCurrentTableSettingsToFinalTable uses to build the final list, so combo
                ' index i matches final entry i.
                For Each columnName In lstCacheSelectedColumnNames
                    cmbColumnNames.Items.Add(columnName)
                Next
                ' Both groups stay disabled until cmbColumnNames_SelectedIndexChanged loads a
                ' column's values into them.
                grpColumnSettings.Enabled = False
                grpSorting.Enabled = False
                ' Edits held in the old final list are copied into the initial list first. The
                ' rebuild below clears the final list, so this step must come before it.
                If lstCacheTableFinalProperties.Count >= 1 Then
                    ' Merging uses the new SelectedColumnNamesCount set above. If the new
                    ' selection is empty, UpdateInitialPropertiesFromFinalProperties skips the
                    ' copy.
                    UpdateInitialPropertiesFromFinalProperties()
                End If

                ' Rebuilds the final list from the new selection. Each entry takes its width,
                ' hide, merge and sort values from the matching initial entry.
                UpdateCurrentTableSettingsToFinalTable()
                ' When the selection is a strict subset (for example 3 of 8 columns), the freshly
                ' built final entries are merged back into the initial list by name.
                If SelectedColumnNamesCount <> lstCacheTableInitialProperties.Count Then
                    UpdateInitialPropertiesFromFinalProperties()
                End If

                ' Equal counts mean every column was selected (for example 8 of 8). The selection
                ' and subset list are then dropped and the dialog works in all-columns mode again.
                If lstCacheTableFinalProperties.Count = lstCacheTableInitialProperties.Count Then
                    lstCacheSelectedColumnNames.Clear()
                    lstCacheTableFinalProperties.Clear()
                End If

                ' Recomputed so the count reads 0 after the reset above, or the subset size
                ' otherwise.
                SelectedColumnNamesCount = lstCacheSelectedColumnNames.Count


            End If

        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the column width for the selected column. If it passes, it saves everything and
    ''' rebuilds the report.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            ' Width is checked only while a column is selected. With no selection the text box was
            ' not loaded from any column.
            If cmbColumnNames.SelectedIndex >= 0 Then
                Try
                    ' Accepts 0 to 10 inclusive. For example, "12" fails the upper bound, "-1"
                    ' fails the lower bound, and "abc" or an empty box makes Convert.ToDecimal
                    ' throw and lands in the catch below with the same message.
                    If Convert.ToDecimal(txtColumnWidth.Text) > 10 Or Convert.ToDecimal(txtColumnWidth.Text) < 0 Then
                        MessageBox.Show("The specified column width value is not valid and it should be between 0 to " & UDColumnWidth.Maximum.ToString, "Column width settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        txtColumnWidth.Focus()
                        ' Setting DialogResult back to None keeps a modal dialog open after the
                        ' button click, so the user can correct the width.
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Exit Sub
                    End If
                Catch exp As Exception
                    ' Parse failures from Convert.ToDecimal get the same message, focus and None
                    ' result as out-of-range values.
                    MessageBox.Show("The specified column width value is not valid and it should be between 0 to " & UDColumnWidth.Maximum.ToString, "Column width settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtColumnWidth.Focus()
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End Try

            End If
            ' Reached only when no column is selected or the width passed.
            SaveCurrentSettingsIntoManagerProperties()

        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel empties the dialog's own copies. The generator's lists are untouched because
    ''' LoadCurrentReportSettings copied them into new lists.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Must run before Close. After it, every lstCache field is Nothing, so no handler that
        ' touches the lists may run later.
        CleanCacheValues()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the selected column's width, hide-repeated and merge settings onto every entry of the
    ''' active list. Sort flags are left alone, so only one column stays the sort column.
    ''' </summary>
    Private Sub btnApplyThisColumnSettingForAllColumns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApplyThisColumnSettingForAllColumns.Click
        Dim lp As ReportStructures.TableProperties

        Try
            ' Requires a selected column, because its entry is the source of the values.
            If cmbColumnNames.SelectedIndex >= 0 Then
                ' With no subset selected, the initial list is both source and target. Otherwise
                ' the final list is, and the combo index addresses the final list.
                If SelectedColumnNamesCount < 1 Then
                    ' The outer loop visits every position. The inner For Each exits after its
                    ' first pass, so each position is written once.
                    For intTableProp As Integer = 0 To lstCacheTableInitialProperties.Count - 1
                        For Each lp In lstCacheTableInitialProperties
                            ' The source entry is read at each step. When intTableProp reaches the
                            ' source position, it is written with its own values and stays the
                            ' same.
                            TablePropertiesStructure = lstCacheTableInitialProperties.Item(intTableProp)
                            TablePropertiesStructure.ColumnWidth = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).ColumnWidth
                            TablePropertiesStructure.IsHideRepeatedValues = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).IsHideRepeatedValues
                            TablePropertiesStructure.IsMergeCells = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).IsMergeCells
                            lstCacheTableInitialProperties.Item(intTableProp) = TablePropertiesStructure
                            Exit For
                        Next
                    Next
                Else
                    ' Subset mode: the same copy runs over the final list, so only the selected
                    ' columns change. UpdateInitialPropertiesFromFinalProperties carries the
                    ' change into the initial list on save.
                    For intTableProp As Integer = 0 To lstCacheTableFinalProperties.Count - 1
                        For Each lp In lstCacheTableFinalProperties
                            TablePropertiesStructure = lstCacheTableFinalProperties.Item(intTableProp)
                            TablePropertiesStructure.ColumnWidth = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).ColumnWidth
                            TablePropertiesStructure.IsHideRepeatedValues = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).IsHideRepeatedValues
                            TablePropertiesStructure.IsMergeCells = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).IsMergeCells
                            lstCacheTableFinalProperties.Item(intTableProp) = TablePropertiesStructure
                            Exit For
                        Next
                    Next
                End If
            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the merge-cells flag for the selected column. The checked and unchecked branches are
    ''' identical except for the stored value, which is taken from the checkbox.
    ''' </summary>
    Private Sub chkMergeCells_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMergeCells.CheckedChanged
        Try
            ' Also runs when code sets chkMergeCells.Checked, for example when loading a column or
            ' clearing hide-repeated values. Those writes store the same value the code just set.
            If cmbColumnNames.SelectedIndex >= 0 Then
                If chkMergeCells.Checked = True Then
                    ' This handler picks the list by whether the final list is empty, not by
                    ' SelectedColumnNamesCount. The two agree whenever the final list was built
                    ' from the current selection.
                    If lstCacheTableFinalProperties.Count < 1 Then
                        TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsMergeCells = chkMergeCells.Checked
                        lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    Else
                        TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsMergeCells = chkMergeCells.Checked
                        lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    End If
                Else
                    If lstCacheTableFinalProperties.Count < 1 Then
                        TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsMergeCells = chkMergeCells.Checked
                        lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    Else
                        TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsMergeCells = chkMergeCells.Checked
                        lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    End If
                End If
            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Makes the selected column the single sort column, or clears its sort flag. It also enables
    ''' the direction radio buttons only while the column sorts.
    ''' </summary>
    Private Sub chkSortOnThisColumn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSortOnThisColumn.CheckedChanged
        ' Captures the stored direction before the radio buttons are touched, because checking a
        ' radio button fires its handler, which writes the direction back.
        Dim isSortByAscendingOrderCurrentChk As Boolean = False
        Try
            If cmbColumnNames.SelectedIndex >= 0 Then
                ' The initial list is edited when no subset is selected, and the final list
                ' otherwise.
                If SelectedColumnNamesCount < 1 Then
                    isSortByAscendingOrderCurrentChk = False
                    ' The direction is read before any flag changes, so the radio button shown
                    ' matches the column's saved direction.
                    isSortByAscendingOrderCurrentChk = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).IsSortByAscendingOrder
                    ' Checking enforces a single sort column. For example, if B sorts among A, B
                    ' and C and the user checks C, the loop clears B and then C is set.
                    If chkSortOnThisColumn.Checked = True Then
                        rdbtnAscending.Enabled = True
                        rdbtnDescending.Enabled = True
                        lblSortDirection.Enabled = True
                        'set all sort by columns # false.
                        For i As Integer = 0 To lstCacheTableInitialProperties.Count - 1
                            ' Every entry is written back with the flag cleared, including entries
                            ' that were already false.
                            TablePropertiesStructure = lstCacheTableInitialProperties.Item(i)
                            TablePropertiesStructure.IsSortOnThisColumn = False
                            lstCacheTableInitialProperties.Item(i) = TablePropertiesStructure
                        Next
                        'setting prop to true for current column.
                        TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                        ' The write-back stores True, since this branch only runs when the
                        ' checkbox is checked.
                        TablePropertiesStructure.IsSortOnThisColumn = chkSortOnThisColumn.Checked
                        lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        ' Setting Checked fires that radio button's handler, which stores the same
                        ' direction for this column.
                        If isSortByAscendingOrderCurrentChk = True Then
                            rdbtnAscending.Checked = True
                        Else
                            rdbtnDescending.Checked = True
                        End If
                    Else
                        ' Unchecking only clears this column's flag. Other columns were already
                        ' false, so no column sorts afterwards.
                        lblSortDirection.Enabled = False
                        rdbtnAscending.Enabled = False
                        rdbtnDescending.Enabled = False
                        TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsSortOnThisColumn = chkSortOnThisColumn.Checked
                        lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    End If
                Else
                    ' Subset mode repeats the same steps on the final list.
                    ' UpdateInitialPropertiesFromFinalProperties copies no sort flags into the
                    ' initial list.
                    isSortByAscendingOrderCurrentChk = False
                    isSortByAscendingOrderCurrentChk = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).IsSortByAscendingOrder
                    If chkSortOnThisColumn.Checked = True Then
                        rdbtnAscending.Enabled = True
                        rdbtnDescending.Enabled = True
                        lblSortDirection.Enabled = True
                        'set all sort by columns # false.
                        For i As Integer = 0 To lstCacheTableFinalProperties.Count - 1
                            TablePropertiesStructure = lstCacheTableFinalProperties.Item(i)
                            TablePropertiesStructure.IsSortOnThisColumn = False
                            lstCacheTableFinalProperties.Item(i) = TablePropertiesStructure
                        Next
                        'setting prop to true for current column.
                        TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsSortOnThisColumn = chkSortOnThisColumn.Checked
                        lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        If isSortByAscendingOrderCurrentChk = True Then
                            rdbtnAscending.Checked = True
                        Else
                            rdbtnDescending.Checked = True
                        End If
                    Else
                        lblSortDirection.Enabled = False
                        rdbtnAscending.Enabled = False
                        rdbtnDescending.Enabled = False
                        TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsSortOnThisColumn = chkSortOnThisColumn.Checked
                        lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    End If
                End If

            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The checkbox is read only when saving, by UpdateTableHeaderSettings, so clicks need no
    ''' bookkeeping here.
    ''' </summary>
    Private Sub chkRepeatTableHeaderRowsOnEachPage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRepeatTableHeaderRowsOnEachPage.CheckedChanged
    End Sub

    ''' <summary>
    ''' Read only when saving, by UpdateTableHeaderSettings, like the repeat-rows checkbox.
    ''' </summary>
    Private Sub chkTableHeaderVisibleWhenScrolling_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTableHeaderVisibleWhenScrolling.CheckedChanged
    End Sub

    ''' <summary>
    ''' Stores the hide-repeated flag for the selected column. Merge cells depends on it: merging is
    ''' offered only while repeated values are hidden.
    ''' </summary>
    Private Sub chkHideRepeatedValues_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHideRepeatedValues.CheckedChanged
        Try
            If cmbColumnNames.SelectedIndex >= 0 Then
                ' Turning hiding on only enables the merge checkbox. The stored merge flag keeps
                ' whatever value it had.
                If chkHideRepeatedValues.Checked = True Then
                    chkMergeCells.Enabled = True
                    If lstCacheTableFinalProperties.Count < 1 Then
                        TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsHideRepeatedValues = chkHideRepeatedValues.Checked
                        lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    Else
                        TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsHideRepeatedValues = chkHideRepeatedValues.Checked
                        lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    End If
                Else
                    ' Turning hiding off forces merge off as well, so a column never stores merge
                    ' without hide through this handler.
                    chkMergeCells.Enabled = False
                    ' Unchecking fires chkMergeCells_CheckedChanged, which already stores False
                    ' for the column. The explicit assignment below does the same.
                    chkMergeCells.Checked = False

                    If lstCacheTableFinalProperties.Count < 1 Then
                        TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsHideRepeatedValues = chkHideRepeatedValues.Checked
                        ' Reads the checkbox after it was unchecked above, so the stored merge
                        ' flag is False.
                        TablePropertiesStructure.IsMergeCells = chkMergeCells.Checked
                        lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    Else
                        TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                        TablePropertiesStructure.IsHideRepeatedValues = chkHideRepeatedValues.Checked
                        TablePropertiesStructure.IsMergeCells = chkMergeCells.Checked
                        lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                    End If
                End If
            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the sort direction when the ascending button changes, but only while the column is
    ''' the sort column. When the user switches buttons, both radio handlers fire and write the same
    ''' value.
    ''' </summary>
    Private Sub rdbtnAscending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbtnAscending.CheckedChanged
        Try
            If cmbColumnNames.SelectedIndex >= 0 Then
                ' With sorting off the radio buttons are disabled. Any programmatic change to them
                ' leaves the stored direction alone.
                If chkSortOnThisColumn.Checked = True Then
                    ' Checked means ascending. Becoming unchecked means descending was chosen, so
                    ' False is stored.
                    If rdbtnAscending.Checked = True Then
                        ' The list is picked by subset mode, as in
                        ' chkSortOnThisColumn_CheckedChanged.
                        If SelectedColumnNamesCount < 1 Then
                            TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                            TablePropertiesStructure.IsSortByAscendingOrder = True
                            lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        Else
                            TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                            TablePropertiesStructure.IsSortByAscendingOrder = True
                            lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        End If
                    Else
                        If SelectedColumnNamesCount < 1 Then
                            TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                            TablePropertiesStructure.IsSortByAscendingOrder = False
                            lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        Else
                            TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                            TablePropertiesStructure.IsSortByAscendingOrder = False
                            lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        End If
                    End If
                End If
            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of the ascending handler: a checked descending button stores False, an unchecked one
    ''' stores True. Either handler alone keeps the direction consistent.
    ''' </summary>
    Private Sub rdbtnDescending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbtnDescending.CheckedChanged
        Try
            If cmbColumnNames.SelectedIndex >= 0 Then
                If chkSortOnThisColumn.Checked = True Then
                    ' Descending checked stores IsSortByAscendingOrder = False.
                    If rdbtnDescending.Checked = True Then
                        If SelectedColumnNamesCount < 1 Then
                            TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                            TablePropertiesStructure.IsSortByAscendingOrder = False
                            lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        Else
                            TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                            TablePropertiesStructure.IsSortByAscendingOrder = False
                            lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        End If
                    Else
                        If SelectedColumnNamesCount < 1 Then
                            TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                            TablePropertiesStructure.IsSortByAscendingOrder = True
                            lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        Else
                            TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                            TablePropertiesStructure.IsSortByAscendingOrder = True
                            lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                        End If
                    End If
                End If
            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the chosen column's stored values into the settings controls. Each control assignment
    ''' fires that control's handler, which writes the same value back to the same list entry,
    ''' because SelectedIndex already points to the new column.
    ''' </summary>
    Private Sub cmbColumnNames_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbColumnNames.SelectedIndexChanged
        Try
            ' Both groups are enabled here, since a column is now chosen.
            grpColumnSettings.Enabled = True
            grpSorting.Enabled = True
            ' Direction controls start disabled and are re-enabled below only if the column is the
            ' sort column.
            rdbtnAscending.Enabled = False
            rdbtnDescending.Enabled = False
            lblSortDirection.Enabled = False
            ' Switching to DropDownList stops free typing once a real column is picked.
            ' btnSelectColumns_Click switches back to show its placeholder.
            cmbColumnNames.DropDownStyle = ComboBoxStyle.DropDownList
            ' An empty final list means all-columns mode, where the combo index addresses the
            ' initial list.
            If lstCacheTableFinalProperties.Count < 1 Then
                ' Setting the text fires txtColumnWidth_TextChanged, which stores the same width
                ' back.
                txtColumnWidth.Text = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).ColumnWidth.ToString
                ' A width outside the spinner's Minimum..Maximum makes this assignment throw,
                ' which is logged and shown by the catch below.
                UDColumnWidth.Value = Convert.ToDecimal(txtColumnWidth.Text)
                ' Hide is loaded before merge, because the hide handler may uncheck and disable
                ' merge.
                chkHideRepeatedValues.Checked = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).IsHideRepeatedValues
                ' Merge is offered only while repeated values are hidden, matching the rule in
                ' chkHideRepeatedValues_CheckedChanged.
                If chkHideRepeatedValues.Checked = False Then
                    chkMergeCells.Enabled = False
                Else
                    chkMergeCells.Enabled = True
                End If

                ' Merge is loaded after hide, so this stored value is what the checkbox finally
                ' shows.
                chkMergeCells.Checked = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).IsMergeCells
                ' Setting this fires chkSortOnThisColumn_CheckedChanged. If True, it clears the
                ' flag on other entries and reselects this column's direction.
                chkSortOnThisColumn.Checked = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).IsSortOnThisColumn
                ' When the column does not sort, the radio buttons keep their previous state,
                ' disabled.
                If chkSortOnThisColumn.Checked = True Then
                    rdbtnAscending.Enabled = True
                    rdbtnDescending.Enabled = True
                    lblSortDirection.Enabled = True
                    If lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex).IsSortByAscendingOrder = True Then
                        rdbtnAscending.Checked = True
                    Else
                        rdbtnDescending.Checked = True
                    End If
                End If
            Else
                ' Subset mode reads the same fields from the final list, where the combo index
                ' matches the picker's order.
                txtColumnWidth.Text = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).ColumnWidth.ToString
                UDColumnWidth.Value = Convert.ToDecimal(txtColumnWidth.Text)
                chkHideRepeatedValues.Checked = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).IsHideRepeatedValues
                If chkHideRepeatedValues.Checked = False Then
                    chkMergeCells.Enabled = False
                Else
                    chkMergeCells.Enabled = True
                End If
                chkMergeCells.Checked = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).IsMergeCells
                chkSortOnThisColumn.Checked = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).IsSortOnThisColumn
                If chkSortOnThisColumn.Checked = True Then
                    rdbtnAscending.Enabled = True
                    rdbtnDescending.Enabled = True
                    lblSortDirection.Enabled = True
                    If lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex).IsSortByAscendingOrder = True Then
                        rdbtnAscending.Checked = True
                    Else
                        rdbtnDescending.Checked = True
                    End If
                End If
            End If

        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the spinner into the text box. The text box handler then stores the width.
    ''' </summary>
    Private Sub UDColumnWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDColumnWidth.ValueChanged
        Try
            ' The resulting TextChanged finds the spinner equal to the parsed text and does not
            ' set it again.
            txtColumnWidth.Text = UDColumnWidth.Value.ToString
        Catch exp As Exception
            MessageBox.Show("The specified value is not valid and it should be between 0 to " & UDColumnWidth.Maximum.ToString, "Column width settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the typed width for the selected column and keeps the spinner in step.
    ''' </summary>
    Private Sub txtColumnWidth_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtColumnWidth.TextChanged
        Try
            ' An empty box is skipped, so clearing the text leaves the stored width unchanged
            ' until a number is typed.
            If txtColumnWidth.Text <> "" Then
                ' Setting the spinner only when it differs keeps the spinner and text box handlers
                ' from re-triggering each other.
                If UDColumnWidth.Value <> Convert.ToDecimal(txtColumnWidth.Text) Then
                    UDColumnWidth.Value = Convert.ToDecimal(txtColumnWidth.Text)
                End If
                ' Picks the list by whether a subset list exists, as in the other per-column
                ' handlers.
                If lstCacheTableFinalProperties.Count < 1 Then
                    ' With no column selected, Item(-1) throws. That exception, a non-number, or a
                    ' value outside the spinner's range all end in the same message.
                    TablePropertiesStructure = lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex)
                    TablePropertiesStructure.ColumnWidth = Convert.ToDecimal(txtColumnWidth.Text)
                    lstCacheTableInitialProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                Else
                    TablePropertiesStructure = lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex)
                    TablePropertiesStructure.ColumnWidth = Convert.ToDecimal(txtColumnWidth.Text)
                    lstCacheTableFinalProperties.Item(cmbColumnNames.SelectedIndex) = TablePropertiesStructure
                End If
            End If
        Catch exp As Exception
            MessageBox.Show("The specified value is not valid and it should be between 0 to " & UDColumnWidth.Maximum.ToString, "Column width settings", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the two table-header checkboxes into this form's fields and then into the RDL
    ''' generator. It is called only while saving.
    ''' </summary>
    Private Sub UpdateTableHeaderSettings()
        Try
            If chkMergeCells.Checked = True Then
                IsRepeatTableHeaderRowsOnEachPage = chkRepeatTableHeaderRowsOnEachPage.Checked
            Else
                IsRepeatTableHeaderRowsOnEachPage = chkRepeatTableHeaderRowsOnEachPage.Checked
            End If
            If chkTableHeaderVisibleWhenScrolling.Checked = True Then
                IsTableHeaderVisibleWhenScrolling = chkTableHeaderVisibleWhenScrolling.Checked
            Else
                IsTableHeaderVisibleWhenScrolling = chkTableHeaderVisibleWhenScrolling.Checked
            End If
            ' Writing to the generator here means the header options are set before
            ' CreateReportDefinition runs later in the save sequence.
            ReportManager.InstRdlGenerator.IsRepeatTableHeaderRowsOnEachPage = IsRepeatTableHeaderRowsOnEachPage
            ReportManager.InstRdlGenerator.IsTableHeaderVisibleWhenScrolling = IsTableHeaderVisibleWhenScrolling
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    Private Sub UpdateChartSettings()
        Try

        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the text of the first TotalHeadersCount header boxes back into the matching
    ''' report-header entries, keeping each header's name. For example, a count of 3 copies boxes
    ''' 1–3 into entries 0–2. A count of 0 or above 10 matches no case, and nothing is saved.
    ''' </summary>
    Private Sub SaveReportHeaderValues()
        Try
            ' The cases are cumulative: case N updates entries 0 through N-1 from boxes 1 through
            ' N.
            Select Case TotalHeadersCount
                ' A single header uses only box 1.
                Case 1
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                Case 2
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                Case 3
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(2)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue3.Text
                    lstCacheReportHeaders.Item(2) = ReportHeadersStructure
                Case 4
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(2)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue3.Text
                    lstCacheReportHeaders.Item(2) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(3)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue4.Text
                    lstCacheReportHeaders.Item(3) = ReportHeadersStructure
                Case 5
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(2)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue3.Text
                    lstCacheReportHeaders.Item(2) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(3)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue4.Text
                    lstCacheReportHeaders.Item(3) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(4)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue5.Text
                    lstCacheReportHeaders.Item(4) = ReportHeadersStructure
                Case 6
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(2)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue3.Text
                    lstCacheReportHeaders.Item(2) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(3)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue4.Text
                    lstCacheReportHeaders.Item(3) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(4)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue5.Text
                    lstCacheReportHeaders.Item(4) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(5)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue6.Text
                    lstCacheReportHeaders.Item(5) = ReportHeadersStructure
                Case 7
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(2)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue3.Text
                    lstCacheReportHeaders.Item(2) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(3)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue4.Text
                    lstCacheReportHeaders.Item(3) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(4)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue5.Text
                    lstCacheReportHeaders.Item(4) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(5)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue6.Text
                    lstCacheReportHeaders.Item(5) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(6)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue7.Text
                    lstCacheReportHeaders.Item(6) = ReportHeadersStructure
                Case 8
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(2)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue3.Text
                    lstCacheReportHeaders.Item(2) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(3)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue4.Text
                    lstCacheReportHeaders.Item(3) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(4)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue5.Text
                    lstCacheReportHeaders.Item(4) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(5)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue6.Text
                    lstCacheReportHeaders.Item(5) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(6)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue7.Text
                    lstCacheReportHeaders.Item(6) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(7)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue8.Text
                    lstCacheReportHeaders.Item(7) = ReportHeadersStructure
                Case 9
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(2)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue3.Text
                    lstCacheReportHeaders.Item(2) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(3)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue4.Text
                    lstCacheReportHeaders.Item(3) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(4)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue5.Text
                    lstCacheReportHeaders.Item(4) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(5)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue6.Text
                    lstCacheReportHeaders.Item(5) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(6)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue7.Text
                    lstCacheReportHeaders.Item(6) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(7)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue8.Text
                    lstCacheReportHeaders.Item(7) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(8)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue9.Text
                    lstCacheReportHeaders.Item(8) = ReportHeadersStructure
                ' The largest supported count: all ten boxes are written.
                Case 10
                    ReportHeadersStructure = lstCacheReportHeaders.Item(0)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue1.Text
                    lstCacheReportHeaders.Item(0) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(1)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue2.Text
                    lstCacheReportHeaders.Item(1) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(2)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue3.Text
                    lstCacheReportHeaders.Item(2) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(3)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue4.Text
                    lstCacheReportHeaders.Item(3) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(4)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue5.Text
                    lstCacheReportHeaders.Item(4) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(5)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue6.Text
                    lstCacheReportHeaders.Item(5) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(6)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue7.Text
                    lstCacheReportHeaders.Item(6) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(7)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue8.Text
                    lstCacheReportHeaders.Item(7) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(8)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue9.Text
                    lstCacheReportHeaders.Item(8) = ReportHeadersStructure
                    ReportHeadersStructure = lstCacheReportHeaders.Item(9)
                    ReportHeadersStructure.HeaderValue = txtHeaderValue10.Text
                    lstCacheReportHeaders.Item(9) = ReportHeadersStructure
            End Select
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the first TotalHeadersCount label and text-box pairs and fills them from the cached
    ''' headers. For example, a header named Region gets the label "Region:". Pairs beyond the count
    ''' are left in their designer state.
    ''' </summary>
    Private Sub LoadReportHeaders()
        Try
            ' Uses the same cumulative cases as SaveReportHeaderValues, so the boxes shown are
            ' exactly the ones saved back.
            Select Case TotalHeadersCount
                Case 1
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    ' The colon is added only to the label, and HeaderName itself is never
                    ' changed.
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                Case 2
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                Case 3
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    txtHeaderValue3.Visible = True
                    lblHeaderName3.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                    lblHeaderName3.Text = lstCacheReportHeaders.Item(2).HeaderName & ":"
                    txtHeaderValue3.Text = lstCacheReportHeaders.Item(2).HeaderValue
                Case 4
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    txtHeaderValue3.Visible = True
                    lblHeaderName3.Visible = True
                    txtHeaderValue4.Visible = True
                    lblHeaderName4.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                    lblHeaderName3.Text = lstCacheReportHeaders.Item(2).HeaderName & ":"
                    txtHeaderValue3.Text = lstCacheReportHeaders.Item(2).HeaderValue
                    lblHeaderName4.Text = lstCacheReportHeaders.Item(3).HeaderName & ":"
                    txtHeaderValue4.Text = lstCacheReportHeaders.Item(3).HeaderValue
                Case 5
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    txtHeaderValue3.Visible = True
                    lblHeaderName3.Visible = True
                    txtHeaderValue4.Visible = True
                    lblHeaderName4.Visible = True
                    txtHeaderValue5.Visible = True
                    lblHeaderName5.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                    lblHeaderName3.Text = lstCacheReportHeaders.Item(2).HeaderName & ":"
                    txtHeaderValue3.Text = lstCacheReportHeaders.Item(2).HeaderValue
                    lblHeaderName4.Text = lstCacheReportHeaders.Item(3).HeaderName & ":"
                    txtHeaderValue4.Text = lstCacheReportHeaders.Item(3).HeaderValue
                    lblHeaderName5.Text = lstCacheReportHeaders.Item(4).HeaderName & ":"
                    txtHeaderValue5.Text = lstCacheReportHeaders.Item(4).HeaderValue
                Case 6
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    txtHeaderValue3.Visible = True
                    lblHeaderName3.Visible = True
                    txtHeaderValue4.Visible = True
                    lblHeaderName4.Visible = True
                    txtHeaderValue5.Visible = True
                    lblHeaderName5.Visible = True
                    txtHeaderValue6.Visible = True
                    lblHeaderName6.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                    lblHeaderName3.Text = lstCacheReportHeaders.Item(2).HeaderName & ":"
                    txtHeaderValue3.Text = lstCacheReportHeaders.Item(2).HeaderValue
                    lblHeaderName4.Text = lstCacheReportHeaders.Item(3).HeaderName & ":"
                    txtHeaderValue4.Text = lstCacheReportHeaders.Item(3).HeaderValue
                    lblHeaderName5.Text = lstCacheReportHeaders.Item(4).HeaderName & ":"
                    txtHeaderValue5.Text = lstCacheReportHeaders.Item(4).HeaderValue
                    lblHeaderName6.Text = lstCacheReportHeaders.Item(5).HeaderName & ":"
                    txtHeaderValue6.Text = lstCacheReportHeaders.Item(5).HeaderValue
                Case 7
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    txtHeaderValue3.Visible = True
                    lblHeaderName3.Visible = True
                    txtHeaderValue4.Visible = True
                    lblHeaderName4.Visible = True
                    txtHeaderValue5.Visible = True
                    lblHeaderName5.Visible = True
                    txtHeaderValue6.Visible = True
                    lblHeaderName6.Visible = True
                    txtHeaderValue7.Visible = True
                    lblHeaderName7.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                    lblHeaderName3.Text = lstCacheReportHeaders.Item(2).HeaderName & ":"
                    txtHeaderValue3.Text = lstCacheReportHeaders.Item(2).HeaderValue
                    lblHeaderName4.Text = lstCacheReportHeaders.Item(3).HeaderName & ":"
                    txtHeaderValue4.Text = lstCacheReportHeaders.Item(3).HeaderValue
                    lblHeaderName5.Text = lstCacheReportHeaders.Item(4).HeaderName & ":"
                    txtHeaderValue5.Text = lstCacheReportHeaders.Item(4).HeaderValue
                    lblHeaderName6.Text = lstCacheReportHeaders.Item(5).HeaderName & ":"
                    txtHeaderValue6.Text = lstCacheReportHeaders.Item(5).HeaderValue
                    lblHeaderName7.Text = lstCacheReportHeaders.Item(6).HeaderName & ":"
                    txtHeaderValue7.Text = lstCacheReportHeaders.Item(6).HeaderValue
                Case 8
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    txtHeaderValue3.Visible = True
                    lblHeaderName3.Visible = True
                    txtHeaderValue4.Visible = True
                    lblHeaderName4.Visible = True
                    txtHeaderValue5.Visible = True
                    lblHeaderName5.Visible = True
                    txtHeaderValue6.Visible = True
                    lblHeaderName6.Visible = True
                    txtHeaderValue7.Visible = True
                    lblHeaderName7.Visible = True
                    txtHeaderValue8.Visible = True
                    lblHeaderName8.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                    lblHeaderName3.Text = lstCacheReportHeaders.Item(2).HeaderName & ":"
                    txtHeaderValue3.Text = lstCacheReportHeaders.Item(2).HeaderValue
                    lblHeaderName4.Text = lstCacheReportHeaders.Item(3).HeaderName & ":"
                    txtHeaderValue4.Text = lstCacheReportHeaders.Item(3).HeaderValue
                    lblHeaderName5.Text = lstCacheReportHeaders.Item(4).HeaderName & ":"
                    txtHeaderValue5.Text = lstCacheReportHeaders.Item(4).HeaderValue
                    lblHeaderName6.Text = lstCacheReportHeaders.Item(5).HeaderName & ":"
                    txtHeaderValue6.Text = lstCacheReportHeaders.Item(5).HeaderValue
                    lblHeaderName7.Text = lstCacheReportHeaders.Item(6).HeaderName & ":"
                    txtHeaderValue7.Text = lstCacheReportHeaders.Item(6).HeaderValue
                    lblHeaderName8.Text = lstCacheReportHeaders.Item(7).HeaderName & ":"
                    txtHeaderValue8.Text = lstCacheReportHeaders.Item(7).HeaderValue
                Case 9
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    txtHeaderValue3.Visible = True
                    lblHeaderName3.Visible = True
                    txtHeaderValue4.Visible = True
                    lblHeaderName4.Visible = True
                    txtHeaderValue5.Visible = True
                    lblHeaderName5.Visible = True
                    txtHeaderValue6.Visible = True
                    lblHeaderName6.Visible = True
                    txtHeaderValue7.Visible = True
                    lblHeaderName7.Visible = True
                    txtHeaderValue8.Visible = True
                    lblHeaderName8.Visible = True
                    txtHeaderValue9.Visible = True
                    lblHeaderName9.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                    lblHeaderName3.Text = lstCacheReportHeaders.Item(2).HeaderName & ":"
                    txtHeaderValue3.Text = lstCacheReportHeaders.Item(2).HeaderValue
                    lblHeaderName4.Text = lstCacheReportHeaders.Item(3).HeaderName & ":"
                    txtHeaderValue4.Text = lstCacheReportHeaders.Item(3).HeaderValue
                    lblHeaderName5.Text = lstCacheReportHeaders.Item(4).HeaderName & ":"
                    txtHeaderValue5.Text = lstCacheReportHeaders.Item(4).HeaderValue
                    lblHeaderName6.Text = lstCacheReportHeaders.Item(5).HeaderName & ":"
                    txtHeaderValue6.Text = lstCacheReportHeaders.Item(5).HeaderValue
                    lblHeaderName7.Text = lstCacheReportHeaders.Item(6).HeaderName & ":"
                    txtHeaderValue7.Text = lstCacheReportHeaders.Item(6).HeaderValue
                    lblHeaderName8.Text = lstCacheReportHeaders.Item(7).HeaderName & ":"
                    txtHeaderValue8.Text = lstCacheReportHeaders.Item(7).HeaderValue
                    lblHeaderName9.Text = lstCacheReportHeaders.Item(8).HeaderName & ":"
                    txtHeaderValue9.Text = lstCacheReportHeaders.Item(8).HeaderValue
                ' Ten is the most headers the form can show. Extra headers get no controls.
                Case 10
                    txtHeaderValue1.Visible = True
                    lblHeaderName1.Visible = True
                    txtHeaderValue2.Visible = True
                    lblHeaderName2.Visible = True
                    txtHeaderValue3.Visible = True
                    lblHeaderName3.Visible = True
                    txtHeaderValue4.Visible = True
                    lblHeaderName4.Visible = True
                    txtHeaderValue5.Visible = True
                    lblHeaderName5.Visible = True
                    txtHeaderValue6.Visible = True
                    lblHeaderName6.Visible = True
                    txtHeaderValue7.Visible = True
                    lblHeaderName7.Visible = True
                    txtHeaderValue8.Visible = True
                    lblHeaderName8.Visible = True
                    txtHeaderValue9.Visible = True
                    lblHeaderName9.Visible = True
                    txtHeaderValue10.Visible = True
                    lblHeaderName10.Visible = True
                    lblHeaderName1.Text = lstCacheReportHeaders.Item(0).HeaderName & ":"
                    txtHeaderValue1.Text = lstCacheReportHeaders.Item(0).HeaderValue
                    lblHeaderName2.Text = lstCacheReportHeaders.Item(1).HeaderName & ":"
                    txtHeaderValue2.Text = lstCacheReportHeaders.Item(1).HeaderValue
                    lblHeaderName3.Text = lstCacheReportHeaders.Item(2).HeaderName & ":"
                    txtHeaderValue3.Text = lstCacheReportHeaders.Item(2).HeaderValue
                    lblHeaderName4.Text = lstCacheReportHeaders.Item(3).HeaderName & ":"
                    txtHeaderValue4.Text = lstCacheReportHeaders.Item(3).HeaderValue
                    lblHeaderName5.Text = lstCacheReportHeaders.Item(4).HeaderName & ":"
                    txtHeaderValue5.Text = lstCacheReportHeaders.Item(4).HeaderValue
                    lblHeaderName6.Text = lstCacheReportHeaders.Item(5).HeaderName & ":"
                    txtHeaderValue6.Text = lstCacheReportHeaders.Item(5).HeaderValue
                    lblHeaderName7.Text = lstCacheReportHeaders.Item(6).HeaderName & ":"
                    txtHeaderValue7.Text = lstCacheReportHeaders.Item(6).HeaderValue
                    lblHeaderName8.Text = lstCacheReportHeaders.Item(7).HeaderName & ":"
                    txtHeaderValue8.Text = lstCacheReportHeaders.Item(7).HeaderValue
                    lblHeaderName9.Text = lstCacheReportHeaders.Item(8).HeaderName & ":"
                    txtHeaderValue9.Text = lstCacheReportHeaders.Item(8).HeaderValue
                    lblHeaderName10.Text = lstCacheReportHeaders.Item(9).HeaderName & ":"
                    txtHeaderValue10.Text = lstCacheReportHeaders.Item(9).HeaderValue
            End Select
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the generator's lists into the dialog's cache lists, decides between all-columns and
    ''' subset mode, and fills the combo box, option checkboxes, info boxes and header controls.
    ''' </summary>
    Private Sub LoadCurrentReportSettings()
        ' Each array is sized Count - 1 in VB bounds notation, so it holds exactly Count items. An
        ' empty list gives a zero-length array.
        Dim initialProperties(ReportManager.InstRdlGenerator.lstTableInitialProperties.Count - 1) As ReportStructures.TableProperties
        Dim finalProperties(ReportManager.InstRdlGenerator.lstTableFinalProperties.Count - 1) As ReportStructures.TableProperties
        Dim reportHeaders(ReportManager.InstRdlGenerator.lstReportHeaders.Count - 1) As ReportStructures.ReportHeaders
        Dim allColumnNames(ReportManager.InstRdlGenerator.lstAllColumnNames.Count - 1) As String
        Dim selectedColumnNames(ReportManager.InstRdlGenerator.lstSelectedColumnNames.Count - 1) As String
        Dim columnName As String = ""
        Dim tableProperty As ReportStructures.TableProperties
        Try
            ' Copying through arrays into new List objects means edits in this dialog never touch
            ' the generator's lists until OK stores them.
            ReportManager.InstRdlGenerator.lstTableInitialProperties.CopyTo(initialProperties)
            ReportManager.InstRdlGenerator.lstTableFinalProperties.CopyTo(finalProperties)
            ReportManager.InstRdlGenerator.lstReportHeaders.CopyTo(reportHeaders)
            ReportManager.InstRdlGenerator.lstAllColumnNames.CopyTo(allColumnNames)
            ReportManager.InstRdlGenerator.lstSelectedColumnNames.CopyTo(selectedColumnNames)
            ' The cache fields now point to new lists, and the empty lists created by the field
            ' initialisers are dropped.
            lstCacheTableInitialProperties = New List(Of ReportStructures.TableProperties)(initialProperties)
            lstCacheTableFinalProperties = New List(Of ReportStructures.TableProperties)(finalProperties)
            lstCacheReportHeaders = New List(Of ReportStructures.ReportHeaders)(reportHeaders)
            lstCacheSelectedColumnNames = New List(Of String)(selectedColumnNames)
            lstCacheAllColumnNames = New List(Of String)(allColumnNames)
            ' The option values are copied here and shown in their checkboxes further down.
            IsRepeatTableHeaderRowsOnEachPage = ReportManager.InstRdlGenerator.IsRepeatTableHeaderRowsOnEachPage
            IsTableHeaderVisibleWhenScrolling = ReportManager.InstRdlGenerator.IsTableHeaderVisibleWhenScrolling
            ' The selection count is taken before the mode check below, which may reset it.
            SelectedColumnNamesCount = lstCacheSelectedColumnNames.Count
            ' The selection covers every column when the subset list is as long as the full list,
            ' or the selection count equals the column count. For example, 5 columns with 5
            ' selected, or 0 of each. Subset mode is then dropped.
            If lstCacheTableInitialProperties.Count = lstCacheTableFinalProperties.Count Or lstCacheTableInitialProperties.Count = SelectedColumnNamesCount Then
                lstCacheSelectedColumnNames.Clear()
                SelectedColumnNamesCount = 0
                lstCacheTableFinalProperties.Clear()
            End If
            ' The combo box is refilled from scratch on every load.
            cmbColumnNames.Items.Clear()
            columnName = ""
            ' In all-columns mode the full name list is rebuilt from the initial entries, so combo
            ' index i addresses initial entry i.
            If SelectedColumnNamesCount < 1 Then
                ' Any names copied from the generator are replaced by names taken from the
                ' property entries.
                lstCacheAllColumnNames.Clear()
                For Each tableProperty In lstCacheTableInitialProperties
                    lstCacheAllColumnNames.Add(tableProperty.ColumnName)
                Next
                For Each columnName In lstCacheAllColumnNames
                    cmbColumnNames.Items.Add(columnName)
                Next
            Else
                ' Subset mode lists only the selected names, in the order the subset list was
                ' built.
                For Each columnName In lstCacheSelectedColumnNames
                    cmbColumnNames.Items.Add(columnName)
                Next
            End If
            ' The groups stay disabled until a column is chosen in the combo box.
            grpColumnSettings.Enabled = False
            grpSorting.Enabled = False
            ' Read-only information: application name and version joined by a space, and the
            ' generator's current date and time.
            txtApplicationNameValue.Text = ReportManager.InstRdlGenerator.ApplicationName & " " & ReportManager.InstRdlGenerator.ApplicationVersion
            txtCurrentDateTime.Text = ReportManager.InstRdlGenerator.CurrentDateTime.ToString
            chkRepeatTableHeaderRowsOnEachPage.Checked = IsRepeatTableHeaderRowsOnEachPage
            chkTableHeaderVisibleWhenScrolling.Checked = IsTableHeaderVisibleWhenScrolling
            ' The header count is fixed here from the cache and drives both LoadReportHeaders now
            ' and SaveReportHeaderValues on OK.
            TotalHeadersCount = lstCacheReportHeaders.Count
            ' Headers are loaded last, after the count they depend on is set.
            LoadReportHeaders()
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Commits the dialog: stores options and header text, merges subset edits into the full list,
    ''' replaces the generator's lists with the cache lists, builds a report definition from the
    ''' active list and loads the report. Errors are logged only, with no message box.
    ''' </summary>
    Friend Sub SaveCurrentSettingsIntoManagerProperties()
        Dim reportDefinitionStream As System.IO.MemoryStream = Nothing
        Try
            ' Set first, so a modal caller sees OK even if a later step throws and only logs.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            ' Marks the generator as having been through this dialog at least once.
            ReportManager.InstRdlGenerator.IsFirstRun = False
            ' Header options and header text go into the generator and the cache before the lists
            ' are swapped in below.
            UpdateTableHeaderSettings()
            SaveReportHeaderValues()
            ' Called before the report definition is built.
            ReportManager.GetReportName()
            ' Subset edits to width, hide and merge are copied into the matching initial entries,
            ' so the full list keeps them even if subset mode is left later.
            UpdateInitialPropertiesFromFinalProperties()
            ' Must run before SaveCacheValuesIntoManager. Clearing first empties only the
            ' generator's old lists. Reversed, the clear would empty the cache lists just handed
            ' over.
            ClearManagerValues()
            ' After this, the generator holds the same list objects as this form's cache fields,
            ' not copies of them.
            SaveCacheValuesIntoManager()
            If reportDefinitionStream IsNot Nothing Then
                reportDefinitionStream.Dispose()
            End If
            ' A non-empty subset list is used to build the report. Otherwise the full column list
            ' is used.
            If ReportManager.InstRdlGenerator.lstTableFinalProperties.Count >= 1 Then
                reportDefinitionStream = ReportManager.CreateReportDefinition(ReportManager.InstRdlGenerator.lstTableFinalProperties)
            Else
                reportDefinitionStream = ReportManager.CreateReportDefinition(ReportManager.InstRdlGenerator.lstTableInitialProperties)
            End If
            ' The stream is disposed in the Finally block once this call returns, so the report
            ' must be fully loaded from it by then.
            ReportManager.LoadReportWithReportLdl(reportDefinitionStream, ReportManager.dataTable_)
            ' Reached only when every step succeeded. After an exception the form is not closed
            ' here.
            Me.Close()
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        Finally
            ' Runs on success and failure alike, disposing the definition stream built above.
            If reportDefinitionStream IsNot Nothing Then
                reportDefinitionStream.Dispose()
                reportDefinitionStream = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the subset list from the selected names. For each name it adds a new entry with all
    ''' seven fields of the first initial entry whose ColumnName matches.
    ''' </summary>
    Private Sub UpdateCurrentTableSettingsToFinalTable()
        Dim i As Integer
        Dim columnName As String
        Dim tableProperty As ReportStructures.TableProperties
        Try
            ' With no selection the subset list is left as it was.
            If SelectedColumnNamesCount >= 1 Then
                ' Emptied first, so the list ends up in the selection's order with one entry per
                ' matched name. For example, selecting C then A gives [C, A].
                lstCacheTableFinalProperties.Clear()
                ' A name with no matching initial entry adds nothing, and later combo indexes then
                ' no longer line up with this list.
                For i = 0 To lstCacheSelectedColumnNames.Count - 1
                    columnName = ""
                    columnName = lstCacheSelectedColumnNames.Item(i).ToString
                    ' Matching is an exact string comparison on ColumnName, and the first match
                    ' wins.
                    For Each tableProperty In lstCacheTableInitialProperties
                        If columnName = tableProperty.ColumnName Then
                            ' A new entry is constructed from the matched entry's values.
                            ' ColumnIndex is carried over, so the column's original position is
                            ' kept.
                            lstCacheTableFinalProperties.Add(New ReportStructures.TableProperties(tableProperty.ColumnIndex, tableProperty.ColumnName, tableProperty.ColumnWidth, tableProperty.IsHideRepeatedValues, tableProperty.IsMergeCells, tableProperty.IsSortOnThisColumn, tableProperty.IsSortByAscendingOrder))
                            Exit For
                        End If
                    Next
                Next
            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Merges subset edits into the full list. For each subset entry, the first initial entry with
    ''' the same ColumnName takes its width, hide-repeated and merge values. Sort flags are not
    ''' copied, so sort choices made in subset mode live only in the subset list.
    ''' </summary>
    Private Sub UpdateInitialPropertiesFromFinalProperties()
        Dim finalProperty, initialProperty As ReportStructures.TableProperties
        Dim finalIndex, initialIndex As Integer
        Try
            ' With no selection there is no subset to merge, and the initial list is left as it
            ' is.
            If SelectedColumnNamesCount >= 1 Then
                ' Every subset entry is compared against initial entries until a name matches, so
                ' the work grows with the product of the two list sizes.
                For finalIndex = 0 To lstCacheTableFinalProperties.Count - 1
                    For initialIndex = 0 To lstCacheTableInitialProperties.Count - 1
                        finalProperty = lstCacheTableFinalProperties.Item(finalIndex)
                        initialProperty = lstCacheTableInitialProperties.Item(initialIndex)
                        ' For example, a subset entry named Total with width 2.5 updates the
                        ' initial Total entry's width to 2.5.
                        If finalProperty.ColumnName = initialProperty.ColumnName Then
                            ' Only these three fields are copied. ColumnIndex, ColumnName and both
                            ' sort flags of the initial entry are kept.
                            initialProperty.ColumnWidth = finalProperty.ColumnWidth
                            initialProperty.IsHideRepeatedValues = finalProperty.IsHideRepeatedValues
                            initialProperty.IsMergeCells = finalProperty.IsMergeCells
                            lstCacheTableInitialProperties.Item(initialIndex) = initialProperty
                            Exit For
                        End If
                    Next
                Next
            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the cache lists themselves to the generator. It is called right after
    ''' ClearManagerValues while saving.
    ''' </summary>
    Private Sub SaveCacheValuesIntoManager()
        Try
            ' The generator now shares these list objects with the form's cache fields.
            ReportManager.InstRdlGenerator.lstReportHeaders = lstCacheReportHeaders
            ReportManager.InstRdlGenerator.lstAllColumnNames = lstCacheAllColumnNames
            ReportManager.InstRdlGenerator.lstSelectedColumnNames = lstCacheSelectedColumnNames
            ReportManager.InstRdlGenerator.lstTableInitialProperties = lstCacheTableInitialProperties
            ReportManager.InstRdlGenerator.lstTableFinalProperties = lstCacheTableFinalProperties
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empties each cache list and sets the field to Nothing. It skips any list that is already
    ''' Nothing, so calling it twice does no harm.
    ''' </summary>
    Private Sub CleanCacheValues()
        Try
            ' These lists are the dialog's own copies from LoadCurrentReportSettings, so clearing
            ' them leaves the generator's lists unchanged.
            If lstCacheTableInitialProperties IsNot Nothing Then
                lstCacheTableInitialProperties.Clear()
                lstCacheTableInitialProperties = Nothing
            End If
            If lstCacheTableFinalProperties IsNot Nothing Then
                lstCacheTableFinalProperties.Clear()
                lstCacheTableFinalProperties = Nothing
            End If
            If lstCacheAllColumnNames IsNot Nothing Then
                lstCacheAllColumnNames.Clear()
                lstCacheAllColumnNames = Nothing
            End If
            If lstCacheSelectedColumnNames IsNot Nothing Then
                lstCacheSelectedColumnNames.Clear()
                lstCacheSelectedColumnNames = Nothing
            End If
            If lstCacheReportHeaders IsNot Nothing Then
                lstCacheReportHeaders.Clear()
                lstCacheReportHeaders = Nothing
            End If
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the generator's five lists in place before the cache lists replace them. Anything
    ''' else still holding the old generator lists sees them emptied.
    ''' </summary>
    Private Sub ClearManagerValues()
        Try
            ' Any of these lists being Nothing throws here. The exception is logged, and the lists
            ' after it are not cleared.
            ReportManager.InstRdlGenerator.lstReportHeaders.Clear()
            ReportManager.InstRdlGenerator.lstAllColumnNames.Clear()
            ReportManager.InstRdlGenerator.lstSelectedColumnNames.Clear()
            ReportManager.InstRdlGenerator.lstTableInitialProperties.Clear()
            ReportManager.InstRdlGenerator.lstTableFinalProperties.Clear()
        Catch exp As Exception
            ReportManager.WriteToLog(thisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, exp.Message)
        End Try
    End Sub

    Private Sub ResetControls()
    End Sub

End Class
End Namespace
