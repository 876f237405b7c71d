' Renders grouped cells in a DataGridView and keeps the action-pane options as name/value rows in
' a settings table. Each database member reads `ADConnectionManager.BackEndDatabase` to choose
' between the ADODB helpers with `tblCustomPropertySettings` for MDB and the `...Ex` helpers with
' a prefixed or `Info` table name otherwise. `GetActionPaneSetting` returns all four options in
' one pass through its ByRef strings. Each Set method rewrites one row as 'Y' or 'N'. The tree
' helpers work out domain and host names from the selected node, and fill a TreeView with domains
' while `Processing` is set and window updates are locked.
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Drawing.Drawing2D
Imports System.Security.AccessControl
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Call from a CellPainting handler so that runs of equal consecutive values in ColumnIndex
    ''' look like one merged cell, with the text on the run's first row and a bottom line only where
    ''' the run ends. A change in any column to the left also ends a run. For example, with col0 =
    ''' A,A,B and col1 = x,x,x and ColumnIndex 1, row 1 gets a bottom line and row 2 shows "x"
    ''' again.
    ''' </summary>
    Public Sub MergeSelectedRow(ByVal DGridView As System.Windows.Forms.DataGridView, ByVal ColumnIndex As Integer, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)

        ' Errors such as calling ToString on a Nothing cell value are skipped, so painting carries
        ' on instead of raising out of the paint event.
        On Error Resume Next

        ' Only the chosen column's data cells are drawn here; header cells (RowIndex -1) and other
        ' columns keep default painting.
        If e.ColumnIndex <> ColumnIndex OrElse e.RowIndex = -1 Then Exit Sub

        Using gridBrush As Brush = New SolidBrush(DGridView.GridColor), backColorBrush As Brush = New SolidBrush(e.CellStyle.BackColor)

            Using gridLinePen As Pen = New Pen(gridBrush)

                ' Erase the cell.
                e.Graphics.FillRectangle(backColorBrush, e.CellBounds)

                ' The bottom line closes the run only when the next row holds a different value;
                ' the last row has no next row, so none is drawn here.
                If e.RowIndex < DGridView.Rows.Count - 1 AndAlso DGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString() <> e.Value.ToString() Then

                    ' Draw the grid lines (only the bottom line 
                    ' when the cell has a span value).

                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, _
            e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)

                End If

                ' The loop walks the columns left of ColumnIndex, nearest first, so a group change
                ' further left also splits this column's run.
                If e.ColumnIndex > 0 Then

                    ' Draw the grid lines (only the right part of the cells).
                    For i As Integer = ColumnIndex - 1 To 0 Step -1

                        If e.RowIndex < DGridView.Rows.Count - 1 AndAlso _
            e.ColumnIndex > 0 AndAlso _
            DGridView.Rows(e.RowIndex + 1).Cells(i).Value.ToString() _
            <> DGridView.Rows(e.RowIndex).Cells(i).Value.ToString() Then

                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, _
                    e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                            ' One line is enough, so the scan stops at the first differing column.
                            Exit For

                        End If
                    Next
                End If

                ' Draw the grid lines between two span cells.
                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, _
                  e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

                If Not (e.Value Is Nothing) Then


                    ' Text is drawn only on the first row, or when the value differs from the row
                    ' above, so repeated values stay blank.
                    If (e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString() _
          = e.Value.ToString()) Then

                    Else

                        ' The first cell must be drawed.
                        e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, _
                        Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, _
                      StringFormat.GenericDefault)

                    End If

                    ' A repeated value still starts a new run when a column to its left changed
                    ' from the previous row, so the text is drawn again. On row 0 the test fails
                    ' at the first column checked, so the text is drawn.
                    If e.ColumnIndex > 0 AndAlso e.RowIndex <= DGridView.Rows.Count - 1 Then

                        For i As Integer = ColumnIndex - 1 To 0 Step -1

                            If (e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(i).Value.ToString() = DGridView.Rows(e.RowIndex).Cells(i).Value.ToString()) Then


                                ' This column matches the row above, so the next column to the
                                ' left is checked.
                                Continue For

                            End If

                            ' The first cell must be drawed.
                            e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, _
                            Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, _
                    StringFormat.GenericDefault)

                            Exit For

                        Next
                    End If
                End If
                ' Without Handled = True the grid would paint its default cell over the custom
                ' drawing.
                e.Handled = True
            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Loads every row of the settings table and copies the values of the four known property names
    ''' into the ByRef strings. It returns True only if at least one row was read.
    ''' </summary>
    Public Function GetActionPaneSetting(Optional ByRef strShowActionPane As String = "", Optional ByRef strAutoHideMode As String = "", Optional ByRef strActionPaneALertMSG As String = "", Optional ByRef strEnumMode As String = "") As Boolean
        Dim objConnectionEmployees As Object = Nothing
        Dim objRecordSetEmployees As Object = Nothing
        Dim blnOpenMode As Boolean = False
        Dim blnIsOpenRecordSet As Boolean = False
        Try

            ' The MDB path creates late-bound ADODB COM objects here; the other path leaves
            ' creating the connection to OpenDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objConnectionEmployees = CreateObject("ADODB.Connection")
                objRecordSetEmployees = CreateObject("ADODB.Recordset")
                blnOpenMode = OpenConnection(objConnectionEmployees, StartupHelpers.GObj_DataHandler.DbName("Filter"))
            Else

                blnOpenMode = OpenDBConnectionEx(objConnectionEmployees, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter"))

            End If

            If blnOpenMode = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    blnIsOpenRecordSet = OpenRecordSet(objRecordSetEmployees, "Select * from tblCustomPropertySettings", objConnectionEmployees, CursorType.adOpenDynamic, LockType.adLockPessimistic)
                Else
                    blnIsOpenRecordSet = OpenRecordsetEx(objConnectionEmployees, objRecordSetEmployees, "Select * from [InfotblCustomPropertySettings]")
                End If
                If blnIsOpenRecordSet = True Then
                    ' Each row is one name/value pair, read through late binding on the recordset
                    ' fields.
                    Do While Not objRecordSetEmployees.EOF

                        ' Unknown names are ignored. If a name repeats, the last row wins; if a
                        ' name is absent, the caller's argument keeps the value it had on entry.
                        Select Case objRecordSetEmployees("Property Name").Value

                            Case "ShowActionPane"

                                strShowActionPane = objRecordSetEmployees("Property Value").Value

                            Case "AutoHideMode"

                                strAutoHideMode = objRecordSetEmployees("Property Value").Value


                            Case "ActionPaneAlertMSG"

                                strActionPaneALertMSG = objRecordSetEmployees("Property Value").Value


                            Case "EnumMode"

                                strEnumMode = objRecordSetEmployees("Property Value").Value

                        End Select

                        objRecordSetEmployees.MoveNext()
                        ' This is set inside the loop, so an empty table leaves the function's
                        ' default False.
                        GetActionPaneSetting = True

                    Loop

                    ' Finally close the recordset


                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRecordSetEmployees, True)
                    Else
                        CloseRecordsetEx(objRecordSetEmployees)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnectionEmployees)
                Else
                    CloseDBConnectionEx(objConnectionEmployees)
                End If
            End If

        Catch ex As Exception
            ' A failure at any point returns False, but any arguments already assigned keep their
            ' values.
            GetActionPaneSetting = False

        Finally
            ' Finally closes the recordset and connection on every path, including after the close
            ' calls inside the Try.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRecordSetEmployees, True)
            Else
                CloseRecordsetEx(objRecordSetEmployees)
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnectionEmployees)
            Else
                CloseDBConnectionEx(objConnectionEmployees)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Writes 'Y' or 'N' into the ActionPaneAlertMSG row; the ByRef argument is only read.
    ''' </summary>
    Public Sub SetActionPaneAlertSetting(ByRef blnActionPaneAlertSetting As Boolean)

        Dim objConnectionEmployees As Object = Nothing
        Try


            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnectionEmployees = CreateObject("ADODB.Connection")
                If OpenConnection(objConnectionEmployees, StartupHelpers.GObj_DataHandler.DbName("Filter")) Then

                    ' If no row has this property name, the update changes nothing and raises no
                    ' error.
                    objConnectionEmployees.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnActionPaneAlertSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ActionPaneAlertMSG'", , mGlob.adExecuteNoRecords)

                    CloseConnection(objConnectionEmployees)

                End If
            Else
                If OpenDBConnectionEx(objConnectionEmployees, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) Then

                    ' On the SQL path the table name is the prefix from GetTableResName("Filter")
                    ' joined to tblCustomPropertySettings.
                    objConnectionEmployees.Execute("Update [" & StartupHelpers.GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings] set [Property Value] = '" & IIf(blnActionPaneAlertSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ActionPaneAlertMSG'", , mGlob.adExecuteNoRecords)

                    CloseDBConnectionEx(objConnectionEmployees)

                End If
            End If


        Catch ex As Exception

            ' Inside the Catch, Err carries the number and description of the caught exception for
            ' the log entry.
            WriteToLog(Err.Number, Err.Description, "mGlob", "SetActionPaneAlertSetting")

        Finally
            ' The connection is closed in Finally whether or not the update ran.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnectionEmployees)
            Else
                CloseDBConnectionEx(objConnectionEmployees)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes 'Y' or 'N' into the ShowActionPane row, following the same open, update and close
    ''' order as the alert setter.
    ''' </summary>
    Public Sub SetShowActionPaneSetting(ByRef blnShowActionPaneSetting As Boolean)

        Dim objConnectionEmployees As Object = Nothing

        Try


            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnectionEmployees = CreateObject("ADODB.Connection")
                If OpenConnection(objConnectionEmployees, StartupHelpers.GObj_DataHandler.DbName("Filter")) Then
                    objConnectionEmployees.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnShowActionPaneSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ShowActionPane'", , mGlob.adExecuteNoRecords)
                    CloseConnection(objConnectionEmployees)
                End If
            Else
                If OpenDBConnectionEx(objConnectionEmployees, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) Then
                    ' This SQL path uses the fixed table name InfotblCustomPropertySettings
                    ' instead of the GetTableResName lookup.
                    objConnectionEmployees.Execute("Update [InfotblCustomPropertySettings] set [Property Value] = '" & IIf(blnShowActionPaneSetting = True, "Y", "N") & "' WHERE [Property Name] = 'ShowActionPane'", , mGlob.adExecuteNoRecords)
                    CloseDBConnectionEx(objConnectionEmployees)
                End If
            End If


        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "mGlob", "SetShowActionPaneSetting")

        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnectionEmployees)
            Else
                CloseDBConnectionEx(objConnectionEmployees)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes 'Y' or 'N' into the AutoHideMode row.
    ''' </summary>
    Public Sub SetAutoHideModeSetting(ByRef blnAutoHideModeSetting As Boolean)


        Dim objConnectionEmployees As Object = Nothing

        Try


            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnectionEmployees = CreateObject("ADODB.Connection")
                If OpenConnection(objConnectionEmployees, StartupHelpers.GObj_DataHandler.DbName("Filter")) Then
                    objConnectionEmployees.Execute("Update tblCustomPropertySettings set [Property Value] = '" & IIf(blnAutoHideModeSetting = True, "Y", "N") & "' WHERE [Property Name] = 'AutoHideMode'", , mGlob.adExecuteNoRecords)
                    CloseConnection(objConnectionEmployees)
                End If
            Else
                ' The table prefix is looked up before the connection is opened and then joined
                ' into the UPDATE text.
                Dim strTableName As String = StartupHelpers.GObj_DataHandler.GetTableResName("Filter")
                If OpenDBConnectionEx(objConnectionEmployees, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) Then
                    objConnectionEmployees.Execute("Update [" & strTableName & "tblCustomPropertySettings] set [Property Value] = '" & IIf(blnAutoHideModeSetting = True, "Y", "N") & "' WHERE [Property Name] = 'AutoHideMode'", , mGlob.adExecuteNoRecords)
                    CloseDBConnectionEx(objConnectionEmployees)
                End If
            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "mGlob", "SetAutoHideModeSetting")

        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnectionEmployees)
            Else
                'Close SQL Connection Handled here
                CloseDBConnectionEx(objConnectionEmployees)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sets a grid to display only, with whole-row selection.
    ''' </summary>
    Public Sub InitializeDataGridView(ByRef objDataGrid As DataGridView, Optional ByVal blnShowRowHeader As Boolean = False)
        objDataGrid.AllowUserToAddRows = False
        objDataGrid.AllowUserToResizeRows = True
        objDataGrid.AllowUserToDeleteRows = False
        objDataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        ' Together with WrapMode True below, rows grow in height to show wrapped text, while
        ' column widths stay as set.
        objDataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        objDataGrid.ReadOnly = True
        objDataGrid.RowHeadersVisible = blnShowRowHeader
        objDataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        objDataGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        objDataGrid.DefaultCellStyle.WrapMode = DataGridViewTriState.True

    End Sub

    ''' <summary>
    ''' Works out the domain and host names from the selected tree node, in a way that depends on
    ''' the resource kind in AStr_Resource.
    ''' </summary>
    Public Sub GetDomainHost(ByRef ATree As System.Windows.Forms.TreeView, ByRef AStr_Resource As String, ByRef strDomainName As String, ByRef strHostName As String)
        Dim ATreeView As System.Windows.Forms.TreeView

        On Error GoTo ErrorHandler

        ' With no tree given, the output arguments are left unchanged.
        If ATree Is Nothing Then Exit Sub

        ATreeView = ATree

        Select Case AStr_Resource

            Case "Registrys"
                ' By default the node text is taken as the domain; the branches below refine this.
                strDomainName = ATreeView.SelectedNode.Text
                strHostName = ""

                ' A node with an empty Name and the "computers" image is treated as a domain
                ' group.
                If ATreeView.SelectedNode.Name = "" And ATreeView.SelectedNode.ImageKey = "computers" Then

                    strDomainName = ATreeView.SelectedNode.Text
                    strHostName = ""

                ElseIf ATreeView.SelectedNode.ImageKey = "greencomputer" Then

                    ' The host is the text after the first backslash, e.g. "DOM\PC1" gives "PC1";
                    ' text with no backslash is used whole.
                    strHostName = IIf(InStr(ATreeView.SelectedNode.Text, "\") = 0, ATreeView.SelectedNode.Text, Mid(ATreeView.SelectedNode.Text, InStr(ATreeView.SelectedNode.Text, "\") + 1))
                    ' The domain is taken from the node Name from its second character up to the
                    ' backslash, so "XDOM\PC1" gives "DOM". A Name with no backslash gives a
                    ' negative length, which makes Mid raise and sends control to the error
                    ' handler.
                    strDomainName = Mid(ATreeView.SelectedNode.Name, 2, InStr(ATreeView.SelectedNode.Name, "\") - 2)

                End If

            ' For these resources the selected node itself is a domain.
            Case "Domains", "EnvironmentInfos"
                strDomainName = ATreeView.SelectedNode.Text
                strHostName = ""

            ' Policy nodes are treated as host names with no domain.
            Case "Policies"
                strHostName = ATreeView.SelectedNode.Text
                strDomainName = ""

            Case Else
                ' Any other resource takes the host from the text after the first backslash and
                ' leaves the domain empty.
                strHostName = IIf(InStr(ATreeView.SelectedNode.Text, "\") = 0, ATreeView.SelectedNode.Text, Mid(ATreeView.SelectedNode.Text, InStr(ATreeView.SelectedNode.Text, "\") + 1))
                strDomainName = ""
        End Select

        ATreeView = Nothing
        Exit Sub

' Errors, such as having no selected node, end up here and are logged; outputs assigned before the
' error keep their values.
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomain_Host")

    End Sub

    ''' <summary>
    ''' Fills the tree with domains, either from a named profile or by the current enumeration mode,
    ''' under an optional bold root node that is then expanded and selected.
    ''' </summary>
    Public Sub FillTreeWithDomainsEX(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)

        Dim objTreeNode As TreeNode = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ATTreeView.Refresh()
        ' Repainting of the whole form is suppressed while nodes are added; the Finally block
        ' calls LockWindowUpdate(0) to release it.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        ' Processing stays True while the tree is being filled and is reset in Finally.
        Processing = True
        Try

            ' Without AB_Forced, new nodes are added after the existing ones.
            If AB_Forced Then
                ATTreeView.Nodes.Clear()
            End If

            ATTreeView.ImageList = My.Forms.MainForm.img16by16

            If ABWithRoot Then

                ' AddRootTreeNode hands back the new root through objTreeNode, which is used after
                ' the fill to expand and select it.
                If AddRootTreeNode(ATTreeView, StartupHelpers.GObj_DataHandler.GStr_Resource, objTreeNode, "net") Then

                    ' In the computer-chooser form the root is relabelled "Enterprise".
                    If ATTreeView.FindForm().Name = "frmChooseComputers" Then
                        objTreeNode.Text = "Enterprise"
                    End If
                    objTreeNode.ForeColor = SystemColors.Highlight
                    objTreeNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                    With objTreeNode
                        .Text = .Text + ""
                    End With

                End If

            End If

            ' A non-empty DomainProfileName takes priority; otherwise the enumeration mode picks
            ' the source, and any other mode adds no domain nodes.
            If String.IsNullOrEmpty(DomainProfileName) Then
                Select Case ADConnectionManager.EnumerationMode

                    Case mGlob.ServerEnumeration.BrowserService
                        PopulateDomainNodes(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
                    Case mGlob.ServerEnumeration.ActiveDirectory


                        ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
                End Select
            Else : PopulateDomainTree(DomainProfileName, ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict)
            End If

            ' The root is expanded only after it has been filled, so its children are shown.
            If ABWithRoot Then
                If Not objTreeNode Is Nothing Then
                    objTreeNode.Expand()
                    ATTreeView.SelectedNode = objTreeNode
                End If
            End If


        Finally
            ' There is no Catch, so an exception still propagates, but only after the flag, window
            ' lock and cursor are restored.
            Processing = False
            LockWindowUpdate(0)

            Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Sub


End Module
End Namespace
