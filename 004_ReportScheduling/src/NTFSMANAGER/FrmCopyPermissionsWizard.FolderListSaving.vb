' Saves the copy-permissions wizard's account and folder selections into per-task database tables,
' and re-points host tables from one task name to another. Each save routine first deletes the
' task's existing rows, then opens a connection and an empty recordset, adds one row per ListView
' item, and closes the recordset before the connection. The folder savers and both update routines
' branch on ADConnectionManager.BackEndDatabase: the Access (MDB) path uses bare table names and
' ADODB objects created here, while the SQL path prefixes table names with a product resource
' name. The two update routines rewrite TaskName on rows currently keyed by ReportPath, so they
' depend on that form property being set beforehand.
Imports System.IO
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
   Inherits System.Windows.Forms.Form


   '=========================
   'ACTION: Save the Data Object List values in SQL Table
   'INPUT PARAM: ListView1 object
   'OUTPUT PARAM: None
   '==========================
   Public Sub SaveAccountsListSQLforCopy(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
      ' Walks ListView rows from 0 to Count-1, so an empty list inserts nothing but still loses
      ' the deleted rows, because the deletion below runs unconditionally first.
      Dim in_row As Integer
      'var for Db connection
      Dim cnDb As Object = Nothing
      ' Stays Nothing until OpenRecordsetEx fills it, so the Catch block can reach
      ' CloseRecordsetEx with it still unset if the failure happens earlier.
      Dim rec As Object = Nothing
      Dim strDir As String = String.Empty
      ' The delete runs before the connection is opened and whatever the list holds, so saving
      ' replaces the task's account rows rather than merging with them.
      Try
         'Delete the existing records
         mGlob.ZapSQLTable("[PermissionManagertblCopyAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
         '  Open a Connection...
         If mGlob.OpenDBConnectionEx(cnDb, strDBName) = True Then
            'Collect the Existing records
            If mGlob.OpenRecordsetEx(cnDb, rec, "Select * from [PermissionManagertblCopyAccountsList] where 1=2") = True Then
               ' Using a loop structure evaluate each entry in the list box.

               'first condition already given in Query
               For in_row = 0 To objListView.Items.Count - 1
                  ' The recordset was opened with "where 1=2", which matches no rows and only
                  ' supplies the column layout, so every row here is newly added.
                  rec.AddNew()
                  ' A blank or whitespace-only task name leaves the TaskName column unassigned on
                  ' the new row.
                  If mGlob.ISEmpty(Trim(strTaskName)) = False Then
                     rec("TaskName").Value = strTaskName
                  End If
                  rec("ServerName").Value = strHostName
                  ' Column order is fixed: item Text is the account, and subitems 1 to 3 hold
                  ' access type, rights and inherited flag, so each item needs at least four
                  ' subitems or the indexing throws into the Catch.
                  rec("Account Name").Value = objListView.Items(in_row).Text
                  rec("Access Type").value = objListView.Items(in_row).SubItems(1).Text
                  rec("Rights").value = objListView.Items(in_row).SubItems(2).Text
                  rec("IsInherited").value = objListView.Items(in_row).SubItems(3).Text
                  ' ApplyTo, from subitem 4, is written only when the first checked source entry
                  ' is an existing directory; if nothing is checked, CheckedItems(0) throws and
                  ' the Catch logs and closes.
                  If Directory.Exists(SourcePermissionsList.CheckedItems(0).Text) Then
                     rec("ApplyTo").Value = objListView.Items(in_row).SubItems(4).Text
                  End If
                  rec("ReportID").Value = strReportID

                  ' Each row is passed to Update before the next AddNew, so rows written before a
                  ' failure are not removed by the Catch block.
                  rec.Update()
               Next

               '     Close the recordset
               mGlob.CloseRecordsetEx(rec)
            End If
            'Close the database connection
            mGlob.CloseDBConnectionEx(cnDb)
         End If

      Catch ex As Exception
         'Write error
         mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SaveAccountsListSQLforGrant")
         ' Both handles are closed on any exception so a mid-loop failure does not leave the
         ' connection open.
         mGlob.CloseRecordsetEx(rec)
         mGlob.CloseDBConnectionEx(cnDb)
      Finally
         ' Only the recordset reference is cleared here; cnDb is left as the close helpers leave
         ' it.
         rec = Nothing
      End Try
   End Sub
   '************************************************************
   'ACTION: Save the List view items for Folders
   '************************************************************
   Private Sub SaveSourceFoldersList(ByRef objListView As ListView, ByRef strReportID As String, ByRef strTaskName As String, ByRef objDetailedList As Collection, ByRef strDBName As String, ByVal strProductName As String)
      ' With Resume Next, any failing statement is skipped and execution continues, so a failed
      ' lookup or conversion inside the loop does not stop later rows from being written.
      On Error Resume Next
      '  Variable Declarations
      Dim in_listcount As Short
      '  Connection and Recordset Declarations
      Dim cnDB As Object
      Dim rec As Object = Nothing
      Dim strDataObject As String = String.Empty
      Dim strHostName As String = String.Empty
      Dim strDomainName As String = String.Empty
      cnDB = Nothing
      'variables
      Dim bsuccess As Boolean = False
      Dim bResult As Boolean = False
      Dim p_in_level As Short
      Dim p_bIsrecursive As Boolean

      ' An empty or missing list exits before the delete, so the task's previously saved source
      ' folders are kept in that case.
      If objListView Is Nothing Then Exit Sub
      If objListView.Items.Count = 0 Then Exit Sub

      ' Access needs an ADODB connection object created here before OpenConnection, while the SQL
      ' helper fills cnDB itself; the SQL table name is built as "[" + product prefix +
      ' "tblCopySourceFoldersList]".
      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

         cnDB = CreateObject("ADODB.Connection")
         mGlob.Zap("tblCopySourceFoldersList", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
         bsuccess = mGlob.OpenConnection(cnDB, strDBName)

      ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
         mGlob.ZapSQLTable("[" & strProductName & "tblCopySourceFoldersList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
         bsuccess = mGlob.OpenDBConnectionEx(cnDB, strDBName)
      End If
      ' If neither backend option matches, bsuccess stays False and nothing is opened or written.
      If bsuccess Then
         If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            rec = CreateObject("ADODB.Recordset")
            ' A forward-only, optimistic-lock recordset is enough because rows are only appended
            ' in order, never read back.
            bResult = mGlob.OpenRecordSet(rec, "Select * from [tblCopySourceFoldersList] where 1=2", cnDB, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
         ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bResult = mGlob.OpenRecordsetEx(cnDB, rec, "Select * from [" & strProductName & "tblCopySourceFoldersList] where 1=2")
         End If
         If bResult Then
            For in_listcount = 0 To objListView.Items.Count - 1
               strDataObject = objListView.Items(in_listcount).Text
               ' The host is the text between the leading "\\" and the next backslash, e.g.
               ' "\\srv01\share\dir": InStr(3, ..., "\") gives 8, so Mid(path, 3, 5) yields
               ' "srv01"; a path with no further backslash makes the length negative, the error is
               ' skipped, and strHostName keeps the previous row's value.
               strHostName = Mid(strDataObject, 3, InStr(3, strDataObject, "\") - 3)
               ' The item's ImageKey is used to carry the domain name stored with the folder.
               strDomainName = objListView.Items(in_listcount).ImageKey

               Dim objobjectsinfo As SharedFolderOptions = Nothing
               ' The details collection is keyed by lower-cased path; a missing key raises an
               ' error that Resume Next skips, leaving objobjectsinfo as Nothing, since the Dim
               ' above re-initialises it each pass, which selects the fallback below.
               objobjectsinfo = DirectCast(objDetailedList.Item(LCase(strDataObject)), SharedFolderOptions)
               If Not objobjectsinfo Is Nothing Then
                  p_bIsrecursive = objobjectsinfo.IncludeSubFolders
                  p_in_level = objobjectsinfo.SubFolderLevel
               Else
                  ' The fallback reads subitem 1 as a Boolean and subitem 2 as a level only when
                  ' the item has more than two subitems; otherwise both values carry over from the
                  ' previous row because they are declared outside the loop.
                  If objListView.Items(in_listcount).SubItems.Count > 2 Then
                     p_bIsrecursive = objListView.Items(in_listcount).SubItems(1).Text
                  End If
                  If objListView.Items(in_listcount).SubItems.Count > 2 Then

                     If (objListView.Items(in_listcount).SubItems(2).Text) = "All" Then
                        ' The text "All" is stored as level 0; any other text is converted
                        ' implicitly to Short, and a non-numeric value fails and is skipped,
                        ' leaving the prior level.
                        p_in_level = 0
                     Else
                        p_in_level = (objListView.Items(in_listcount).SubItems(2).Text)
                     End If
                  End If
               End If

               ' The stored Folder Path keeps the item's original casing even though the lookup
               ' above used the lower-cased form.
               rec.AddNew()
               rec("TaskName").Value = strTaskName
               rec("ReportID").Value = strReportID
               rec("ServerName").Value = strHostName
               rec("Folder Path").Value = strDataObject
               rec("Folder Level").Value = p_in_level
               rec("Include subFolders").Value = p_bIsrecursive
               rec("DomainName").Value = strDomainName
               rec.Update()
            Next

            ' Each close helper must match the backend that opened the object, so the same backend
            ' test is repeated here and for the connection.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
               mGlob.CloseRecordset(rec, True)
            Else
               mGlob.CloseRecordsetEx(rec)
            End If
         End If
         If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(cnDB)
         Else
            mGlob.CloseDBConnectionEx(cnDB)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Same steps as SaveSourceFoldersList, applied to the target-folder table; only the table name
   ''' and parameter names differ.
   ''' </summary>
   Private Sub SaveTargetFoldersList(ByRef objListTreeView As ListView, ByRef strReportID As String, ByRef strTaskName As String, ByRef objFoldersDetails As Collection, ByRef strDBName As String, ByVal strProductName As String)
      On Error Resume Next
      '  Variable Declarations
      Dim in_listcount As Short
      '  Connection and Recordset Declarations
      Dim cnDB As Object
      Dim rec As Object = Nothing
      Dim strFolderPath As String = String.Empty
      Dim strHostName As String = String.Empty
      Dim strDomainName As String = String.Empty

      'variables
      Dim bsuccess As Boolean = False
      Dim bResult As Boolean = False
      Dim p_in_level As Short
      Dim p_bIsrecursive As Boolean

      cnDB = Nothing
      ' An empty or missing list exits before the delete, so the task's previously saved target
      ' folders are kept.
      If objListTreeView Is Nothing Then Exit Sub
      If objListTreeView.Items.Count = 0 Then Exit Sub

      If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
         cnDB = CreateObject("ADODB.Connection")
         mGlob.Zap("tblCopyTargetFoldersList", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
         bsuccess = mGlob.OpenConnection(cnDB, strDBName)
      ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
         mGlob.ZapSQLTable("[" & strProductName & "tblCopyTargetFoldersList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
         bsuccess = mGlob.OpenDBConnectionEx(cnDB, strDBName)
      End If

      If bsuccess Then
         If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            rec = CreateObject("ADODB.Recordset")
            bResult = mGlob.OpenRecordSet(rec, "Select * from [tblCopyTargetFoldersList] where 1=2", cnDB, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
         ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bResult = mGlob.OpenRecordsetEx(cnDB, rec, "Select * from [" & strProductName & "tblCopyTargetFoldersList] where 1=2")
         End If

         If bResult Then
            For in_listcount = 0 To objListTreeView.Items.Count - 1
               strFolderPath = objListTreeView.Items(in_listcount).Text
               ' Same host extraction: the text between "\\" and the next backslash, with a
               ' carried-over value if the path has no second separator.
               strHostName = Mid(strFolderPath, 3, InStr(3, strFolderPath, "\") - 3)
               strDomainName = objListTreeView.Items(in_listcount).ImageKey

               Dim objFolderDetails As SharedFolderOptions = Nothing
               ' A missing lower-cased key is skipped under Resume Next, leaving objFolderDetails
               ' as Nothing and falling back to the subitem columns.
               objFolderDetails = DirectCast(objFoldersDetails.Item(LCase(strFolderPath)), SharedFolderOptions)

               If Not objFolderDetails Is Nothing Then
                  p_bIsrecursive = objFolderDetails.IncludeSubFolders
                  p_in_level = objFolderDetails.SubFolderLevel
               Else


                  ' With two or fewer subitems, the recursion flag and level keep the values from
                  ' the previous row.
                  If objListTreeView.Items(in_listcount).SubItems.Count > 2 Then
                     p_bIsrecursive = objListTreeView.Items(in_listcount).SubItems(1).Text
                  End If
                  If objListTreeView.Items(in_listcount).SubItems.Count > 2 Then

                     ' "All" maps to level 0; other text must convert to Short or the previous
                     ' level stays.
                     If (objListTreeView.Items(in_listcount).SubItems(2).Text) = "All" Then
                        p_in_level = 0
                     Else
                        p_in_level = (objListTreeView.Items(in_listcount).SubItems(2).Text)
                     End If
                  End If
               End If

               rec.AddNew()
               rec("TaskName").Value = strTaskName
               rec("ReportID").Value = strReportID
               rec("ServerName").Value = strHostName
               rec("Folder Path").Value = strFolderPath
               rec("Folder Level").Value = p_in_level
               rec("Include subFolders").Value = p_bIsrecursive
               rec("DomainName").Value = strDomainName
               rec.Update()
            Next

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
               mGlob.CloseRecordset(rec, True)
            Else
               mGlob.CloseRecordsetEx(rec)
            End If
         End If
         If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(cnDB)
         Else
            mGlob.CloseDBConnectionEx(cnDB)
         End If
      End If
   End Sub

#Region "SQL Functions"
   ''' <summary>
   ''' Rewrites TaskName in the hosts-for-enumeration table, moving rows currently filed under
   ''' ReportPath to strOldTaskName.
   ''' </summary>
   Private Sub UpdateServersForSearchReports(ByVal strNewTaskName As String, ByVal strOldTaskName As String)
      Dim bSuccess As Boolean
      'Declare the Recordset Variable
      Dim cnDB As Object = Nothing
      Dim Rec As Object = Nothing
      bSuccess = False
      Dim bResult As Boolean = False
      Dim strQuery As String = String.Empty
      Dim strProductName As String = String.Empty
      Try
         If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            cnDB = CreateObject("ADODB.Connection")
            ' Access opens the database by DbName, while SQL uses SingleSQLDbName plus a
            ' GetTableResName prefix on the table name.
            bSuccess = mGlob.OpenConnection(cnDB, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            ' Values pass through mGlob.Quotes and are concatenated into the statement text before
            ' it is executed.
            strQuery = "Update [tblCopyHostsListForObjectEnum] Set [TaskName]=" & mGlob.Quotes(strOldTaskName) & "where [TaskName]=" & mGlob.Quotes(ReportPath)
         ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bSuccess = mGlob.OpenDBConnectionEx(cnDB, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            strProductName = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
            strQuery = "Update [" & strProductName & "tblCopyHostsListForObjectEnum] Set [TaskName]=" & mGlob.Quotes(strOldTaskName) & "where [TaskName]=" & mGlob.Quotes(ReportPath)
         End If

         If bSuccess Then
            ' The update runs directly on the connection; the number of affected rows is not
            ' checked, so no matching rows is not treated as an error.
            cnDB.Execute(strQuery)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
               mGlob.CloseConnection(cnDB)
            Else
               mGlob.CloseDBConnectionEx(cnDB)
            End If
         End If
      Catch ex As Exception
         mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "UpdateServersForSearchReports")
         If bSuccess Then
            ' Cleanup runs only when the connection opened; no recordset is passed because none is
            ' used here.
            mGlob.CloseReportDbObjects(cnDB, Nothing, True, False)
         End If
      End Try
   End Sub

   'Update Host setting for Copy Permissions
   Private Sub UpdateHostSettingsForSearchReports(ByVal strNewTaskName As String, ByVal strOldTaskName As String)
      ' Same pattern as UpdateServersForSearchReports, applied to the host input-settings table.
      Dim bSuccess As Boolean
      Dim cnDB As Object = Nothing
      Dim Rec As Object = Nothing
      bSuccess = False
      Dim bResult As Boolean = False
      Dim strQuery As String = String.Empty
      Dim strProductName As String = String.Empty
      Try
         If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            cnDB = CreateObject("ADODB.Connection")
            bSuccess = mGlob.OpenConnection(cnDB, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))
            ' Rows currently under ReportPath are re-labelled with strOldTaskName.
            strQuery = "Update [tblCopyReportHostInputSettings] Set [TaskName]=" & mGlob.Quotes(strOldTaskName) & "where [TaskName]=" & mGlob.Quotes(ReportPath)
         ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            bSuccess = mGlob.OpenDBConnectionEx(cnDB, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            strProductName = StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
            ' The SQL table name gets the same product prefix used by the folder savers.
            strQuery = "Update [" & strProductName & "tblCopyReportHostInputSettings] Set [TaskName]=" & mGlob.Quotes(strOldTaskName) & "where [TaskName]=" & mGlob.Quotes(ReportPath)
         End If

         If bSuccess Then
            ' A failure here jumps to the Catch, which logs it and closes the open connection.
            cnDB.Execute(strQuery)
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
               mGlob.CloseConnection(cnDB)
            Else
               mGlob.CloseDBConnectionEx(cnDB)
            End If
         End If
      Catch ex As Exception
         mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "UpdateHostSettingsForSearchReports")
         If bSuccess Then
            ' Closing depends on bSuccess, so a failed open leaves nothing to release.
            mGlob.CloseReportDbObjects(cnDB, Nothing, True, False)
         End If
      End Try
   End Sub
#End Region

End Class
End Namespace
