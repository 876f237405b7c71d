' Copies the account names shown in a ListView into a per-task account table, for either the
' search tables (tblAccountsList / PowerSearchtblAccountsList) or the grant tables
' (tblGrantAccountsList / PermissionManagertblGrantAccountsList). Every method follows the same
' order: delete the task's existing rows, open a connection, open an empty recordset for the
' table, add one row per list item, then close the recordset and the connection. The ForSearch and
' ForGrant methods choose the Access (MDB) or SQL helpers from
' ADConnectionManager.BackEndDatabase, while the other methods always use one backend. ScanProfile
' variants read each row's server from the item's second subitem instead of taking one host name
' for all rows. Error handling differs: none, Try/Catch, or On Error GoTo.
Imports System.Security
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports VB = Microsoft.VisualBasic
Imports System.Security.Permissions
Imports Pelvera.NTFSManager.Common
Imports Pelvera.DirectoryServices
Imports Pelvera.Windows.Application
Imports System.ComponentModel
Imports Pelvera.Common
Imports Pelvera.NTFSManager
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads ADConnectionManager.BackEndDatabase again at every branch, so the delete, the opens
    ''' and the closes all use the same backend only while that value stays the same during the
    ''' call. There is no error handling, so an exception from the helpers or the recordset reaches
    ''' the caller.
    ''' </summary>
    Public Sub SaveAccountsListForSearch(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim objRS As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim iCount As Integer
        Dim bResult As Boolean = False
        ' The task's old rows are deleted before the connection is opened, so if the connection or
        ' recordset cannot be opened the task is left with no rows at all.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            mGlob.Zap("tblAccountsList", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
            ' On the MDB path the COM connection object is created here before it is opened. On
            ' the SQL path objConnection is still Nothing when it is passed to OpenDBConnectionEx.
            objConnection = CreateObject("ADODB.Connection")
            bResult = mGlob.OpenConnection(objConnection, strDBName)
        Else
            mGlob.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
            bResult = mGlob.OpenDBConnectionEx(objConnection, strDBName)
        End If
        If (bResult = True) Then
            Dim blnOpenRecordset As Boolean = False
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objRS = CreateObject("ADODB.Recordset")
                ' The condition 1=2 is never true, so the recordset returns the table's columns
                ' but no rows. It is used only to append new records, which is why forward-only
                ' with optimistic locking is enough.
                blnOpenRecordset = mGlob.OpenRecordSet(objRS, "Select * from [tblAccountsList] where 1=2", objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            Else
                blnOpenRecordset = mGlob.OpenRecordsetEx(objConnection, objRS, "Select * from [PowerSearchtblAccountsList] where 1=2")
            End If
            If (blnOpenRecordset = True) Then
                ' An empty list writes no rows, which leaves the task with no accounts once the
                ' delete above has run.
                For iCount = 0 To objListView.Items.Count - 1
                    objRS.AddNew()
                    ' When mGlob.ISEmpty reports the trimmed name as empty (for example "   "
                    ' trims to ""), TaskName is not assigned, so the new row keeps whatever the
                    ' column holds by default.
                    If Not (mGlob.ISEmpty(Trim$(strTaskName))) Then
                        objRS!TaskName.Value = strTaskName
                    End If
                    objRS!ServerName.Value = strHostName
                    ' The stored account is the item's display Text. Items are not checked for
                    ' duplicates, so two items with the same text produce two rows.
                    objRS("Account Name").Value = objListView.Items(iCount).Text
                    objRS!ReportID.Value = strReportID
                    objRS.Update()
                Next
                ' The recordset must be closed with the helper that matches the backend that
                ' opened it.
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(objRS, True)
                Else
                    mGlob.CloseRecordsetEx(objRS)
                End If

            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If

        ' These closes run on every path, including when the connection or recordset failed to
        ' open, so objRS may still be Nothing here and objects may already have been closed above.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            mGlob.CloseRecordset(objRS, True)
        Else
            mGlob.CloseRecordsetEx(objRS)
        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            mGlob.CloseConnection(objConnection)
        Else
            mGlob.CloseDBConnectionEx(objConnection)
        End If
    End Sub

    ''' <summary>
    ''' Always writes to the SQL search table, whatever BackEndDatabase is set to. Failures are
    ''' logged and swallowed, so the caller cannot tell a failed save from a successful one.
    ''' </summary>
    Public Sub SaveAccountsListSQLSearch(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim objRS As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim iCount As Integer
        Dim strSQL As String = String.Empty
        Try
            ' The delete runs before the connection opens and outside the connection used below.
            ' If the open then fails, the task keeps no rows.
            mGlob.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
            If (mGlob.OpenDBConnectionEx(objConnection, strDBName) = True) Then
                If (mGlob.OpenRecordsetEx(objConnection, objRS, "Select * from [PowerSearchtblAccountsList] where 1=2") = True) Then
                    For iCount = 0 To objListView.Items.Count - 1
                        objRS.AddNew()
                        If Not (mGlob.ISEmpty(Trim$(strTaskName))) Then
                            objRS!TaskName.Value = strTaskName
                        End If
                        objRS!ServerName.Value = strHostName
                        objRS("Account Name").Value = objListView.Items(iCount).Text
                        objRS!ReportID.Value = strReportID
                        objRS.Update()
                    Next
                    mGlob.CloseRecordsetEx(objRS)
                End If
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        Catch ex As Exception
            ' Inside a Catch block, Visual Basic fills the Err object from the caught exception,
            ' so Err.Number and Err.Description describe that exception.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveAccountsListSQLSearch")
            ' If the failure happened before the recordset or connection was opened, these close
            ' calls receive objects that are still Nothing.
            mGlob.CloseRecordsetEx(objRS)
            mGlob.CloseDBConnectionEx(objConnection)
        Finally
            objRS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Has no host parameter. Each row's server comes from the list item itself, and the method
    ''' always uses the SQL search table.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLSearch(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)

        ' A failing statement is logged and stops the save; rows added before it remain saved.
        On Error GoTo ErrHandler

        Dim iCount As Integer
        Dim strServerName As String
        Dim objRS As Object = Nothing
        Dim objConnection As Object = Nothing

        mGlob.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
        If (mGlob.OpenDBConnectionEx(objConnection, strDBName) = True) Then
            If (mGlob.OpenRecordsetEx(objConnection, objRS, "Select * from [PowerSearchtblAccountsList] where 1=2") = True) Then
                For iCount = 0 To objListView.Items.Count - 1
                    objRS.AddNew()
                    If Not (mGlob.ISEmpty(Trim$(strTaskName))) Then
                        objRS!TaskName.Value = strTaskName
                    End If
                    ' Cleared on each pass so that a server name from the previous item cannot
                    ' carry over to an item that has no second subitem.
                    strServerName = String.Empty
                    ' SubItems(0) is the item's own text, so a count above 1 means a second column
                    ' exists. Its Tag is an Object that is implicitly converted to String. A Tag
                    ' of Nothing becomes Nothing, which the next check treats the same as an empty
                    ' string.
                    If objListView.Items.Item(iCount).SubItems.Count > 1 Then strServerName = objListView.Items.Item(iCount).SubItems.Item(1).Tag
                    If Not String.IsNullOrEmpty(strServerName) Then
                        ' Only the first two characters are removed. For example, "\\FS01" becomes
                        ' "FS01", "FS01" stays the same, and "\\\\FS01" becomes "\\FS01".
                        If strServerName.StartsWith("\\") Then
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    objRS!ServerName.Value = strServerName
                    objRS("Account Name").Value = objListView.Items(iCount).Text
                    objRS!ReportID.Value = strReportID
                    objRS.Update()
                Next
                mGlob.CloseRecordsetEx(objRS)
            End If
            mGlob.CloseDBConnectionEx(objConnection)
        End If
        ' Exit Sub keeps the normal path from falling through into the handler below.
        objRS = Nothing
        Exit Sub
' The handler has no Resume, so after logging and closing, the method returns with only the rows
' written before the error.
ErrHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveAccountsListForScanProfileSQLSearch")
        mGlob.CloseRecordsetEx(objRS)
        mGlob.CloseDBConnectionEx(objConnection)
    End Sub

    ''' <summary>
    ''' Grant-table counterpart of SaveAccountsListForSearch, with the same backend switching and
    ''' the same unconditional closing at the end. It writes one host name for every row.
    ''' </summary>
    Public Sub SaveAccountsListForGrant(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim objRS As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim iCount As Integer
        Dim bResult As Boolean = False
        ' As in the search version, the task's rows are removed before any connection is opened.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            mGlob.Zap("tblGrantAccountsList", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
            objConnection = CreateObject("ADODB.Connection")
            bResult = mGlob.OpenConnection(objConnection, strDBName)
        Else
            mGlob.ZapSQLTable("[PermissionManagertblGrantAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
            bResult = mGlob.OpenDBConnectionEx(objConnection, strDBName)
        End If
        If (bResult = True) Then
            Dim blnOpenRecordset As Boolean = False
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objRS = CreateObject("ADODB.Recordset")
                blnOpenRecordset = mGlob.OpenRecordSet(objRS, "Select * from [tblGrantAccountsList] where 1=2", objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            Else
                blnOpenRecordset = mGlob.OpenRecordsetEx(objConnection, objRS, "Select * from [PermissionManagertblGrantAccountsList] where 1=2")
            End If
            ' With an empty ListView the loop does not run, so the task ends with no grant rows.
            If (blnOpenRecordset = True) Then
                For iCount = 0 To objListView.Items.Count - 1
                    objRS.AddNew()
                    If Not (mGlob.ISEmpty(Trim$(strTaskName))) Then
                        objRS!TaskName.Value = strTaskName
                    End If
                    objRS!ServerName.Value = strHostName
                    objRS("Account Name").Value = objListView.Items(iCount).Text
                    objRS!ReportID.Value = strReportID
                    objRS.Update()
                Next
                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    mGlob.CloseRecordset(objRS, True)
                Else
                    mGlob.CloseRecordsetEx(objRS)
                End If
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If
        ' Also reached when opening failed, so objRS may still be Nothing when it reaches these
        ' helpers.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            mGlob.CloseRecordset(objRS, True)
        Else
            mGlob.CloseRecordsetEx(objRS)
        End If
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            mGlob.CloseConnection(objConnection)
        Else
            mGlob.CloseDBConnectionEx(objConnection)
        End If
    End Sub


    ''' <summary>
    ''' Always writes to the SQL grant table regardless of BackEndDatabase. Errors are logged and
    ''' swallowed, as in SaveAccountsListSQLSearch.
    ''' </summary>
    Public Sub SaveAccountsListSQLforGrant(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim objRS As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim iCount As Integer
        Dim strSQL As String = String.Empty
        Try
            mGlob.ZapSQLTable("[PermissionManagertblGrantAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
            If (mGlob.OpenDBConnectionEx(objConnection, strDBName) = True) Then
                If (mGlob.OpenRecordsetEx(objConnection, objRS, "Select * from [PermissionManagertblGrantAccountsList] where 1=2") = True) Then
                    For iCount = 0 To objListView.Items.Count - 1
                        objRS.AddNew()
                        If Not (mGlob.ISEmpty(Trim$(strTaskName))) Then
                            objRS!TaskName.Value = strTaskName
                        End If
                        objRS!ServerName.Value = strHostName
                        objRS("Account Name").Value = objListView.Items(iCount).Text
                        objRS!ReportID.Value = strReportID
                        objRS.Update()
                    Next
                    mGlob.CloseRecordsetEx(objRS)
                End If
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        Catch ex As Exception
            ' The logged method name lets a log entry be traced back to the grant save rather than
            ' the search save.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveAccountsListSQLforGrant")
            mGlob.CloseRecordsetEx(objRS)
            mGlob.CloseDBConnectionEx(objConnection)
        Finally
            objRS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Always uses the Access helpers and tblGrantAccountsList, whatever BackEndDatabase is set to.
    ''' Each server name comes from the item's second subitem.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileGrant(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)

        ' Any failing statement, including the delete, jumps to ErrHandler, which logs the error
        ' and closes whatever was opened.
        On Error GoTo ErrHandler

        Dim iCount As Integer
        Dim strServerName As String
        Dim objRS As Object = Nothing
        Dim objConnection As Object = Nothing

        mGlob.Zap("tblGrantAccountsList", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
        ' The connection object is created before OpenConnection is called. If the error happens
        ' earlier, during Zap, the handler receives objConnection as Nothing.
        objConnection = CreateObject("ADODB.Connection")
        If (mGlob.OpenConnection(objConnection, strDBName) = True) Then
            objRS = CreateObject("ADODB.Recordset")
            If (mGlob.OpenRecordSet(objRS, "Select * from [tblGrantAccountsList] where 1=2", objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic) = True) Then
                For iCount = 0 To objListView.Items.Count - 1
                    objRS.AddNew()
                    If Not (mGlob.ISEmpty(Trim$(strTaskName))) Then
                        objRS!TaskName.Value = strTaskName
                    End If
                    strServerName = String.Empty
                    ' If an item has only its own text, no second subitem exists and the row is
                    ' stored with an empty server name.
                    If objListView.Items.Item(iCount).SubItems.Count > 1 Then strServerName = objListView.Items.Item(iCount).SubItems.Item(1).Tag

                    If Not String.IsNullOrEmpty(strServerName) Then
                        ' Strips a leading double backslash, so a UNC-style name such as "\\SRV2"
                        ' is stored as "SRV2".
                        If strServerName.StartsWith("\\") Then
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    objRS!ServerName.Value = strServerName
                    objRS("Account Name").Value = objListView.Items(iCount).Text
                    objRS!ReportID.Value = strReportID
                    objRS.Update()
                Next
                ' The True argument is passed the same way as on every other Access close in this
                ' class.
                mGlob.CloseRecordset(objRS, True)
            End If
            mGlob.CloseConnection(objConnection)
        End If
        ' Unlike the SQL scan-profile methods, objRS is not set to Nothing before returning.
        Exit Sub
ErrHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveAccountsListForScanProfileGrant")
        ' objRS is still Nothing here if the error came before the recordset was created.
        mGlob.CloseRecordset(objRS, True)
        mGlob.CloseConnection(objConnection)
    End Sub

    ''' <summary>
    ''' SQL counterpart of SaveAccountsListForScanProfileGrant. It always uses
    ''' PermissionManagertblGrantAccountsList and reads each server name from the item's second
    ''' subitem.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLGrant(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)

        On Error GoTo ErrHandler

        Dim iCount As Integer
        Dim strServerName As String
        Dim objRS As Object = Nothing
        Dim objConnection As Object = Nothing

        ' The delete also falls under On Error, so a failure here skips the insert loop entirely
        ' and goes to the handler.
        mGlob.ZapSQLTable("[PermissionManagertblGrantAccountsList]", strDBName, "[TaskName] = " & mGlob.Quotes(strTaskName))
        If (mGlob.OpenDBConnectionEx(objConnection, strDBName) = True) Then
            If (mGlob.OpenRecordsetEx(objConnection, objRS, "Select * from [PermissionManagertblGrantAccountsList] where 1=2") = True) Then
                For iCount = 0 To objListView.Items.Count - 1
                    objRS.AddNew()
                    If Not (mGlob.ISEmpty(Trim$(strTaskName))) Then
                        objRS!TaskName.Value = strTaskName
                    End If
                    strServerName = String.Empty
                    ' Same lookup as in the other scan-profile methods: the second subitem's Tag
                    ' supplies the server, and items without one get an empty name.
                    If objListView.Items.Item(iCount).SubItems.Count > 1 Then strServerName = objListView.Items.Item(iCount).SubItems.Item(1).Tag
                    If Not String.IsNullOrEmpty(strServerName) Then
                        If strServerName.StartsWith("\\") Then
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    objRS!ServerName.Value = strServerName
                    objRS("Account Name").Value = objListView.Items(iCount).Text
                    objRS!ReportID.Value = strReportID
                    objRS.Update()
                Next
                mGlob.CloseRecordsetEx(objRS)
            End If
            mGlob.CloseDBConnectionEx(objConnection)
        End If
        ' Clearing the reference before Exit Sub leaves the success path with objRS set to
        ' Nothing. The handler path does not clear it.
        objRS = Nothing
        Exit Sub
ErrHandler:
        ' Logs under this method's own name, then closes both objects, either of which may still
        ' be Nothing if the error came early.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveAccountsListForScanProfileSQLGrant")
        mGlob.CloseRecordsetEx(objRS)
        mGlob.CloseDBConnectionEx(objConnection)
    End Sub

End Class
End Namespace
