' Saves and reloads a saved task's shared-folder list and policy choices in a back-end database,
' which is either an MDB file or SQL, going through ADODB. Each method picks its branch from
' NTFSManagerCommon.ADConnectionManager.BackEndDatabase. The two save methods first run the
' table's Zap routine with a [TaskName] filter, then open an empty recordset and append one row
' per list entry. LoadExistingSearch reads a task back in a fixed order: report details, then the
' name and description boxes, then the folders through LoadSharedFolders, then the policy combo
' through LoadSelectedCAP. The save methods take their connection string from the caller, while
' the load methods open the "Permission Manager" database through StartupHelpers.GObj_DataHandler.
Option Strict Off
Option Explicit On

Imports ReportScheduling
Imports ReportScheduling.DomainTreeHelpers


Namespace NTFSMANAGER
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one row per ListView item, keyed by tasname; Reportname goes into the ReportID
    ''' column. The two Include flags are the same for the whole call, so every row gets the same
    ''' Y/N pair.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef listView As System.Windows.Forms.ListView, ByRef IncludesubFolder As Boolean, ByRef IncludeFiles As Boolean, ByRef Reportname As String, ByRef tasname As String, ByRef cols As Collection, ByRef ConnectionStr As String, ByVal ODBCName As String)
        ' With Resume Next, a failing call or field assignment does not stop the method; execution
        ' continues with the next statement.
        On Error Resume Next

        Dim bFlag As Boolean
        Dim Index As Short
        Dim objCon, objRec As Object
        Dim blnRetVal As Boolean
        Dim strFolderPath As String = String.Empty
        Dim servername As String = String.Empty
        Dim domainnames As String = String.Empty
        objCon = Nothing
        objRec = Nothing
        domainnames = String.Empty
        bFlag = False
        blnRetVal = False

        ' An empty or missing list returns before Zap runs, so the rows already stored for this
        ' task are left as they are.
        If listView Is Nothing Then Exit Sub
        If listView.Items.Count = 0 Then Exit Sub

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objCon = CreateObject("ADODB.Connection")
            ' Zap runs before the connection below is opened, so it happens even if that open
            ' later fails.
            Call Zap("tblApplyCAPSharedFoldersList", ConnectionStr, "[TaskName] = " & Quotes(tasname))
            bFlag = OpenConnection(objCon, ConnectionStr)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' The SQL table name is ODBCName placed directly before the table name inside one
            ' bracket pair; for example, a prefix "X" gives "[XtblApplyCAPSharedFoldersList]".
            Call ZapSQLTable("[" & ODBCName & "tblApplyCAPSharedFoldersList]", ConnectionStr, "[TaskName] = " & Quotes(tasname))
            bFlag = OpenDBConnectionEx(objCon, ConnectionStr)
        End If
        ' bFlag stays False when the back end is neither MDB nor SQL, so nothing is written in
        ' that case.
        If bFlag = False Then Exit Sub

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objRec = CreateObject("ADODB.Recordset")
            ' The condition "1=2" matches no rows, so the recordset opens empty and serves only as
            ' an updatable target for AddNew.
            blnRetVal = OpenRecordSet(objRec, "Select * from [tblApplyCAPSharedFoldersList] where 1=2", objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnRetVal = OpenRecordsetEx(objCon, objRec, "Select * from [" & ODBCName & "tblApplyCAPSharedFoldersList] where 1=2")
        End If

        If blnRetVal = True Then
            For Index = 0 To listView.Items.Count - 1
                strFolderPath = listView.Items.Item(Index).Text
                ' Takes the server name from a UNC-style path: "\\srv01\share" has its next
                ' backslash at position 8, so Mid(path, 3, 8 - 3) gives "srv01".
                servername = Mid(strFolderPath, 3, InStr(3, strFolderPath, "\", CompareMethod.Binary) - 3)
                ' SubItems(1) is the domain column; LoadSharedFolders inserts the domain at that
                ' same index.
                domainnames = listView.Items.Item(Index).SubItems(1).Text
                objRec.AddNew()
                objRec("TaskName").Value = tasname
                objRec("ReportID").Value = Reportname
                objRec("ServerName").Value = servername
                objRec("Folder Path").Value = strFolderPath
                ' LoadSharedFolders sets the two checkboxes from every row it reads, so the pair
                ' repeated here is the one that ends up showing.
                objRec("Include subFolders").Value = IIf(IncludesubFolder = True, "Y", "N")
                objRec("Include Files").Value = IIf(IncludeFiles = True, "Y", "N")
                objRec("DomainName").Value = domainnames
                objRec.update()

            Next
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRec, True)
            Else
                CloseRecordsetEx(objRec)
            End If
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objCon)
        Else
            CloseDBConnectionEx(objCon)
        End If

    End Sub
    ''' <summary>
    ''' Writes each combo item as a "Policy Name" row under TaskName = reportDesc, and copies
    ''' policyName into "Selected Policy" on every row. The Reportname parameter is not written.
    ''' </summary>
    Private Sub SavePolicyDetails(ByRef listbox As System.Windows.Forms.ComboBox, ByRef Reportname As String, ByRef reportDesc As String, ByRef policyName As String, ByRef ConnectionStr As String, ByVal ODBCName As String)
        On Error Resume Next
        Dim bFlag As Boolean
        Dim Index As Short
        Dim objCon, objRec As Object
        Dim blnRetVal As Boolean
        Dim strFolderPath As String
        Dim servername As String
        servername = String.Empty
        objCon = Nothing
        objRec = Nothing
        strFolderPath = String.Empty
        bFlag = False
        blnRetVal = False

        If listbox Is Nothing Then Exit Sub
        ' An empty or missing combo returns before Zap runs, leaving the stored policy rows
        ' unchanged.
        If listbox.Items.Count = 0 Then Exit Sub

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objCon = CreateObject("ADODB.Connection")
            Call Zap("tblCentralPolicyDetails", ConnectionStr, "[TaskName] = " & Quotes(reportDesc))
            bFlag = OpenConnection(objCon, ConnectionStr)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Call ZapSQLTable("[" & ODBCName & "tblCentralPolicyDetails]", ConnectionStr, "[TaskName] = " & Quotes(reportDesc))
            bFlag = OpenDBConnectionEx(objCon, ConnectionStr)
        End If
        If bFlag = False Then Exit Sub

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objRec = CreateObject("ADODB.Recordset")
            ' The empty "1=2" recordset is opened with optimistic locking so that AddNew and
            ' update can append rows.
            blnRetVal = OpenRecordSet(objRec, "Select * from [tblCentralPolicyDetails] where 1=2", objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnRetVal = OpenRecordsetEx(objCon, objRec, "Select * from [" & ODBCName & "tblCentralPolicyDetails] where 1=2")
        End If
        If blnRetVal = True Then
            For Index = 0 To listbox.Items.Count - 1
                ' Combo items are stored as their ToString text, which is also the form
                ' LoadSelectedCAP adds back into the combo.
                strFolderPath = listbox.Items.Item(Index).ToString
                objRec.AddNew()
                objRec("TaskName").Value = reportDesc
                objRec("Policy Name").Value = strFolderPath
                ' Because every row carries the selected policy, any one row read back is enough
                ' to restore the selection.
                objRec("Selected Policy").Value = policyName
                objRec.update()
            Next
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRec, True)
            Else
                CloseRecordsetEx(objRec)
            End If
        End If
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objCon)
        Else
            CloseDBConnectionEx(objCon)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the form from a stored report. strTaskname is passed to IntializeReportInfo as the
    ''' description, so it ends up in PathTextBox. Folders and policies are both looked up by
    ''' strReportName.
    ''' </summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim m_ReportName As String = String.Empty
        Dim objDic As New Dictionary(Of String, List(Of String))
        Dim objvalue As List(Of String) = New List(Of String)
        Dim m_IncludeFiles As Boolean = False
        Dim strPolicyName As String = String.Empty
        Dim strTaskname As String = String.Empty
        Dim strReportDesc As String = String.Empty
        Dim strCapName As String = String.Empty
        Dim strSearchString As String = String.Empty
        Try
            GetReportDetailsforApplyCAP(strReportName, strReportDesc, strTaskname, m_IncludeFiles)

            IntializeReportInfo(strReportName, strTaskname)

            ' The description is set as the combo text only when the combo already has items.
            If SelectionComboBox.Items.Count > 0 Then SelectionComboBox.Text = strReportDesc

            ' The list is cleared first because LoadSharedFolders skips keys that are already
            ' present, so old entries would otherwise remain.
            ItemListView.Items.Clear()
            LoadSharedFolders(ItemListView, EnableCheckBox, OptionCheckBox, strReportName, SharedFolders)

            TypeComboBox.Enabled = True
            ' TypeComboBox is enabled while it is being filled and disabled afterwards, so the
            ' stored policy is shown but the user cannot change it.
            LoadSelectedCAP(strReportName, TypeComboBox, strPolicyName)

            ' The stored "Selected Policy" is selected only if it is among the "Policy Name"
            ' values just added; otherwise the combo keeps its current selection.
            If TypeComboBox.Items.Contains(strPolicyName) = True Then
                TypeComboBox.SelectedItem = strPolicyName
            End If
            TypeComboBox.Enabled = False
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "LoadExistingSearch")
        End Try
    End Sub
    ''' <summary>
    ''' The name box is made read-only, so a report that was loaded keeps the name it is stored
    ''' under.
    ''' </summary>
    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        Try
            NameTextBox.Text = ReportName
            NameTextBox.ReadOnly = True
            PathTextBox.Text = ReportDescription
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "IntializeReportInfo")
        End Try
    End Sub
    ''' <summary>
    ''' Adds each distinct "Policy Name" stored for ReportName to the combo. Because selecteditem is
    ''' ByRef and overwritten on every row, the caller receives the last row's "Selected Policy", or
    ''' its own value unchanged if no rows match.
    ''' </summary>
    Public Sub LoadSelectedCAP(ByVal ReportName As String, ByRef objCombobox As ComboBox, ByRef selecteditem As String)
        On Error Resume Next
        Dim objCon As Object
        Dim objRec As Object
        Dim bFlag As Boolean
        Dim blnRecordsetOpenStat As Boolean
        Dim strReportName As String
        Dim strSQLStr As String
        Dim strTableResName As String = String.Empty

        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' LockWindowUpdate stops the combo from redrawing during the fill; the call with 0 at the
        ' end releases it.
        LockWindowUpdate(objCombobox.Handle.ToInt32)
        objCon = Nothing
        objRec = Nothing
        bFlag = False
        blnRecordsetOpenStat = False

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objCon = CreateObject("ADODB.Connection")
            bFlag = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bFlag = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' On SQL the table prefix comes from GetTableResName, not from the ODBCName value that
            ' the save methods receive.
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
        End If
        If bFlag = True Then

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRec = CreateObject("ADODB.Recordset")
                strSQLStr = "Select * from [tblCentralPolicyDetails] where [TaskName] = " & Quotes(ReportName)
                blnRecordsetOpenStat = OpenRecordSet(objRec, strSQLStr, objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)

            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSQLStr = "Select * from [" & strTableResName & "tblCentralPolicyDetails] where [TaskName] = " & Quotes(ReportName)
                blnRecordsetOpenStat = OpenRecordsetEx(objCon, objRec, strSQLStr)
            End If
            If blnRecordsetOpenStat = True Then

                While objRec.EOF = False
                    strReportName = objRec("Policy Name").Value
                    selecteditem = objRec("Selected Policy").Value
                    ' Clears any error raised while reading the row's fields, so it does not stay
                    ' in Err for the steps that follow.
                    Err.Clear()
                    ' Contains is checked before adding, so repeated policy names across rows
                    ' appear only once.
                    If Not objCombobox.Items.Contains(strReportName) Then
                        objCombobox.Items.Add(strReportName)
                    End If
                    objRec.movenext
                End While
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRec, True)
                Else
                    CloseRecordsetEx(objRec)
                End If
            End If
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objCon)
            Else
                CloseDBConnectionEx(objCon)
            End If
        End If
        ' The redraw unlock and cursor reset run whether or not the connection opened, so a failed
        ' load does not leave the combo frozen.
        LockWindowUpdate(0)
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Lists each stored folder for Reportname, keyed by its lowercased path, so paths that differ
    ''' only in case appear once. The two checkboxes are set from every row, so the last row's flags
    ''' are what remain checked.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef listView As System.Windows.Forms.ListView, ByRef CheckBox As System.Windows.Forms.CheckBox, ByRef CheckBox1 As System.Windows.Forms.CheckBox, ByRef Reportname As String, ByRef cols As Collection)
        On Error Resume Next
        Dim blnfolderChk, blnFilesChk, blnEOF As Boolean
        Dim objCon, objRec As Object
        Dim blnRetVal As Boolean
        Dim bFlag As Boolean
        Dim domain As String
        Dim sqlstr As String
        Dim folderPath As String
        Dim objitm As ListViewItem
        Dim strTableResName As String = String.Empty
        Dim objFolderOptions As SharedFolderOptions

        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        objCon = Nothing
        objRec = Nothing
        bFlag = False
        blnRetVal = False
        LockWindowUpdate(listView.Handle.ToInt32)
        ' The flag is reset on each load, so the evaluation-limit message can appear once per
        ' call.
        _evalLimitWarned = False

        ' Evaluation mode is taken from the global evaluation type on each load and decides below
        ' whether the five-folder cap applies.
        If NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeEval Then
            _isEvaluationMode = True
        Else
            _isEvaluationMode = False

        End If

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objCon = CreateObject("ADODB.Connection")
            bFlag = OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bFlag = OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If bFlag = True Then

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRec = CreateObject("ADODB.Recordset")
                sqlstr = "Select * from [tblApplyCAPSharedFoldersList] where [TaskName] = " & Quotes(Reportname)
                blnRetVal = OpenRecordSet(objRec, sqlstr, objCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                sqlstr = "Select * from [" & strTableResName & "tblApplyCAPSharedFoldersList] where [TaskName] = " & Quotes(Reportname)
                blnRetVal = OpenRecordsetEx(objCon, objRec, sqlstr)
            End If
            If blnRetVal = True Then

                blnEOF = objRec.EOF
                While objRec.EOF = False
                    folderPath = objRec("Folder Path").Value
                    domain = objRec("DomainName").Value
                    ' A flag counts as set only when the column holds exactly "Y", which is the
                    ' value the save routine writes.
                    blnfolderChk = IIf(objRec("Include subFolders").Value = "Y", True, False)
                    blnFilesChk = IIf(objRec("Include Files").Value = "Y", True, False)

                    If blnfolderChk = True Then
                        CheckBox.Checked = True
                    Else
                        CheckBox.Checked = False
                    End If
                    If blnFilesChk = True Then
                        CheckBox1.Checked = True
                    Else
                        CheckBox1.Checked = False
                    End If
                    Err.Clear()
                    ' The Collection is looked up by the lowercased path; if no item matches,
                    ' Resume Next passes over the error and the row is still listed.
                    objFolderOptions = cols.Item(LCase(folderPath))
                    If _isEvaluationMode = False Then
                        If Not listView.Items.ContainsKey(LCase(folderPath)) Then
                            ' The item key is the lowercased path and its text keeps the stored
                            ' case; the domain is then inserted as subitem 1, which
                            ' SaveSharedFolders reads back.
                            listView.Items.Add(LCase(folderPath), folderPath, "")
                            objitm = listView.Items.Item(LCase(folderPath))
                            objitm.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, domain))
                        End If
                    Else
                        ' Once five items are listed, every further row goes to the warning
                        ' branch, including a path that is already listed, and is not added.
                        If listView.Items.Count < 5 Then
                            If Not listView.Items.ContainsKey(LCase(folderPath)) Then
                                listView.Items.Add(LCase(folderPath), folderPath, "")
                                objitm = listView.Items.Item(LCase(folderPath))
                                objitm.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, domain))
                            End If
                        Else

                            ' Only the first row over the limit shows the message; the rows after
                            ' it are skipped without another message.
                            If _evalLimitWarned = False Then
                                _evalLimitWarned = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.OkOnly And MsgBoxStyle.Information, "NTFS Security Manager")
                            End If
                        End If
                    End If

                    objRec.moveNext()
                End While
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRec, True)
                Else
                    CloseRecordsetEx(objRec)
                End If
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objCon)
            Else
                CloseDBConnectionEx(objCon)
            End If
        End If
        ' Redraw is released and the cursor restored after any outcome, including a failed
        ' connection.
        LockWindowUpdate(0)
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
End Class
End Namespace
