' Saves the accounts listed in a ListView as rows of an accounts-list table, keyed by task name
' and report ID, with variants for SQL and MDB back ends. Every method follows the same order: it
' calls Zap or ZapSQLTable with the table and a [TaskName] condition, opens a connection, opens an
' empty recordset to get the columns, then adds one row per list item with AddNew/Update and
' closes. The variants differ in target table, in helper set (the Ex helpers, or
' OpenConnection/OpenRecordSet on ADODB objects made with CreateObject), and in where ServerName
' comes from: a parameter, SubItems(1).Tag or SubItems(0).Name. Error handling also differs:
' Try/Catch with logging, On Error Resume Next, or Finally only.
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmRevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every row gets the same strHostName as ServerName, and the account name comes from the
    ''' item's Text; any exception is logged in the Catch, which then closes both objects itself.
    ''' </summary>
    Public Sub SaveAccountsListSQLSearch(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim intCount As Integer
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strServerName As String = String.Empty
        Try
            ' The condition is built by wrapping strTaskName with Quotes; this call runs before
            ' the connection opens and its outcome is not checked, so it has already run even if
            ' the opens below fail.
            ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            If (OpenDBConnectionEx(cn, strDBName)) Then
                ' The condition 1=2 matches no row, so the recordset opens empty but carries the
                ' table's columns, ready for AddNew without reading existing data.
                If (OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblAccountsList] where 1=2")) Then
                    ' With an empty list the body never runs and no rows are added, though the
                    ' ZapSQLTable call above has still run.
                    For intCount = 0 To objListView.Items.Count - 1 Step 1
                        rs.AddNew()
                        ' TaskName is written only when ISEmpty does not report the trimmed name
                        ' as empty; otherwise the column is left unset on the new row.
                        If Not ISEmpty(Trim(strTaskName)) Then
                            rs("TaskName").Value = strTaskName
                        End If
                        rs("ServerName").Value = strHostName
                        rs("Account Name").Value = objListView.Items.Item(intCount).Text
                        rs("ReportID").Value = strReportID
                        rs.Update()
                    Next
                    CloseRecordsetEx(rs)
                End If
                CloseDBConnectionEx(cn)
            End If
            ' Exit Sub inside Try still runs the Finally block, so rs is set to Nothing on the
            ' success path as well.
            Exit Sub
        Catch ex As Exception
            ' In a VB Catch block the Err object reflects the caught exception, so its number and
            ' description are logged; the closes are repeated here because the ones in the normal
            ' path were skipped by the throw.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveAccountsListSQLSearch")
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(cn)
        Finally
            rs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Takes no host parameter: ServerName is read per item from SubItems(1).Tag. Under On Error
    ''' Resume Next a failing statement is skipped and the next one runs, and this method logs
    ''' nothing.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLSearch(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim intCount As Integer
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
        If (OpenDBConnectionEx(cn, strDBName)) Then
            If (OpenRecordsetEx(cn, rs, "Select * from [PowerSearchtblAccountsList] where 1=2")) Then
                Dim strServerName As String
                For intCount = 0 To objListView.Items.Count - 1 Step 1
                    rs.AddNew()
                    If Not ISEmpty(Trim(strTaskName)) Then
                        rs("TaskName").Value = strTaskName
                    End If
                    ' Reset on each pass so that, if reading the Tag fails and is skipped, the row
                    ' gets an empty server rather than the previous item's value.
                    strServerName = String.Empty
                    ' Tag is an Object and is converted to String on assignment; an item without a
                    ' second subitem raises an error here, which is skipped, leaving the empty
                    ' string.
                    strServerName = objListView.Items.Item(intCount).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strServerName) Then
                        ' A leading double backslash is stripped, so "\\host" is stored as "host";
                        ' a value without that prefix is stored unchanged.
                        If strServerName.StartsWith("\\")
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    rs("ServerName").Value = strServerName
                    rs("Account Name").Value = objListView.Items.Item(intCount).Text
                    rs("ReportID").Value = strReportID
                    rs.Update()
                Next
                CloseRecordsetEx(rs)
            End If
            CloseDBConnectionEx(cn)
        End If
        rs = Nothing
    End Sub

    ''' <summary>
    ''' This method has no Catch, so any failure goes to the caller; the closes at the end still run
    ''' in the Finally block.
    ''' </summary>
    Public Sub SaveAccountsListForRevoke(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim intCount As Integer
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim boolResult As Boolean = False
        ' Holds whether the recordset opened, not the connection; the loop runs only when it is
        ' True.
        Dim m_boolConnectionOpened As Boolean = False
        ' BackEndDatabase is read here and again inside the Try. MDB uses Zap, an ADODB.Connection
        ' and tblRevokeAccountsList; any other value uses the SQL helpers and
        ' PermissionManagertblRevokeAccountsList. Both checks must pick the same branch so the
        ' recordset matches the connection type.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Zap("tblRevokeAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
            cn = CreateObject("ADODB.Connection")
            boolResult = OpenConnection(cn, strDBName)
        Else
            ZapSQLTable("[PermissionManagertblRevokeAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            boolResult = OpenDBConnectionEx(cn, strDBName)
        End If
        Try
            If (boolResult) Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    rs = CreateObject("ADODB.Recordset")
                    ' A forward-only cursor with optimistic locking is enough here because rows
                    ' are only appended, never scrolled or re-read.
                    m_boolConnectionOpened = OpenRecordSet(rs, "Select * from [tblRevokeAccountsList] where 1=2", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
                Else
                    m_boolConnectionOpened = OpenRecordsetEx(cn, rs, "Select * from [PermissionManagertblRevokeAccountsList] where 1=2")
                End If

                If (m_boolConnectionOpened) Then
                    For intCount = 0 To objListView.Items.Count - 1 Step 1
                        rs.AddNew()
                        If Not ISEmpty(Trim(strTaskName)) Then
                            rs("TaskName").Value = strTaskName
                        End If
                        rs("ServerName").Value = strHostName
                        rs("Account Name").Value = objListView.Items.Item(intCount).Text
                        rs("ReportID").Value = strReportID
                        rs.Update()
                    Next
                End If
            End If
        Finally
            ' These closes run on every path, including when an exception is raised and when the
            ' connection or recordset did not open.
            mGlob.CloseReportDbObjects(cn, rs)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the host-parameter variants, ServerName is taken per item from the first subitem's
    ''' Name, while the account name still comes from the item's Text.
    ''' </summary>
    Public Sub SaveAccountsListforRevokeAllAccountSql(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        Dim intCount As Integer
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strServerName As String = String.Empty
        Try
            ZapSQLTable("[PermissionManagertblRevokeAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            If (OpenDBConnectionEx(cn, strDBName)) Then
                If (OpenRecordsetEx(cn, rs, "Select * from [PermissionManagertblRevokeAccountsList] where 1=2")) Then
                    For intCount = 0 To objListView.Items.Count - 1 Step 1
                        rs.AddNew()
                        If Not ISEmpty(Trim(strTaskName)) Then
                            rs("TaskName").Value = strTaskName
                        End If
                        ' SubItems(0) of a ListViewItem is the item's own first column, so its
                        ' Text equals the item Text; its Name property is what carries the server
                        ' name here.
                        rs("ServerName").Value = objListView.Items.Item(intCount).SubItems(0).Name
                        rs("Account Name").Value = objListView.Items.Item(intCount).Text
                        rs("ReportID").Value = strReportID
                        rs.Update()
                    Next
                    CloseRecordsetEx(rs)
                End If
                CloseDBConnectionEx(cn)
            End If
            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveAccountsListSQLSearch")
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(cn)
        Finally
            rs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' MDB counterpart of the method above, using ADODB objects made with CreateObject. Errors are
    ''' skipped by On Error Resume Next and logged once after the loop, so only the most recent
    ''' error since the method began is recorded, including one from Zap or the opens.
    ''' </summary>
    Public Sub SaveAccountsListForRevokeAllAccount(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim intCount As Integer
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Zap("tblRevokeAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))

        cn = CreateObject("ADODB.Connection")
        If (OpenConnection(cn, strDBName)) Then
            rs = CreateObject("ADODB.Recordset")

            If (OpenRecordSet(rs, "Select * from [tblRevokeAccountsList] where 1=2", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)) Then
                Dim strServerName As String
                Dim strAccountName As string
                For intCount = 0 To objListView.Items.Count - 1 Step 1
                    rs.AddNew()
                    If Not ISEmpty(Trim(strTaskName)) Then
                        rs("TaskName").Value = strTaskName
                    End If
                    strServerName = String.Empty
                    strAccountName = objListView.Items.Item(intCount).Text
                    strServerName = objListView.Items.Item(intCount).SubItems(0).Name
                    rs("ServerName").Value = strServerName
                    rs("Account Name").Value = strAccountName
                    rs("ReportID").Value = strReportID
                    ' With adLockOptimistic each Update writes its row at once, so rows saved
                    ' before a failing one stay in the table while the loop moves on.
                    rs.Update()
                Next
                ' Checked here, before the closes below clear Err.
                If Err.Number <> 0 Then
                    WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveAccountsListForRevokeAllAccount")
                End If
                CloseRecordset(rs, True)
            End If
            ' Reached only when OpenConnection succeeded; if it failed, nothing is closed and
            ' nothing is logged.
            CloseConnection(cn)
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the SQL search variant, but the target is
    ''' PermissionManagertblRevokeAccountsList; every row takes strHostName as ServerName.
    ''' </summary>
    Public Sub SaveAccountsListSQLforRevoke(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim intCount As Integer
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strServerName As String = String.Empty
        Try
            ZapSQLTable("[PermissionManagertblRevokeAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            If (OpenDBConnectionEx(cn, strDBName)) Then
                If (OpenRecordsetEx(cn, rs, "Select * from [PermissionManagertblRevokeAccountsList] where 1=2")) Then
                    For intCount = 0 To objListView.Items.Count - 1 Step 1
                        rs.AddNew()
                        If Not ISEmpty(Trim(strTaskName)) Then
                            rs("TaskName").Value = strTaskName
                        End If
                        rs("ServerName").Value = strHostName
                        rs("Account Name").Value = objListView.Items.Item(intCount).Text
                        rs("ReportID").Value = strReportID
                        rs.Update()
                    Next
                    CloseRecordsetEx(rs)
                End If
                CloseDBConnectionEx(cn)
            End If
            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveAccountsListSQLforGrant")
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(cn)
        Finally
            rs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' MDB scan-profile variant: ServerName comes from SubItems(1).Tag with any leading double
    ''' backslash stripped, and errors are skipped during the loop and logged once before the
    ''' recordset closes.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileRevoke(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim intCount As Integer
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Zap("tblRevokeAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))

        cn = CreateObject("ADODB.Connection")
        If (OpenConnection(cn, strDBName)) Then
            rs = CreateObject("ADODB.Recordset")

            If (OpenRecordSet(rs, "Select * from [tblRevokeAccountsList] where 1=2", cn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)) Then
                Dim strServerName As String
                For intCount = 0 To objListView.Items.Count - 1 Step 1
                    rs.AddNew()
                    If Not ISEmpty(Trim(strTaskName)) Then
                        rs("TaskName").Value = strTaskName
                    End If
                    strServerName = String.Empty
                    ' As in the SQL scan-profile method, a missing second subitem or a Nothing Tag
                    ' leaves the empty string set just above, and the row is still added.
                    strServerName = objListView.Items.Item(intCount).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strServerName) Then
                        If strServerName.StartsWith("\\")
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    rs("ServerName").Value = strServerName
                    rs("Account Name").Value = objListView.Items.Item(intCount).Text
                    rs("ReportID").Value = strReportID
                    rs.Update()
                Next
                ' Checked here, before the closes below clear Err.
                If Err.Number <> 0 Then
                    WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SaveAccountsListForScanProfileRevoke")
                End If
                CloseRecordset(rs, True)
            End If
            CloseConnection(cn)
        End If

    End Sub

End Class


End Namespace
