' Saves the copy-permissions wizard's choices into the Permission Manager database so later stages
' can read them back by task name. Each routine follows the same sequence. It checks
' ADConnectionManager.BackEndDatabase where it needs to, deletes any existing rows for its key,
' and opens an empty recordset with "where 1=2". It then appends one row per item with
' AddNew/Update and closes with the helper pair that matches the back end. MDB paths create ADODB
' objects and use unprefixed table names, while SQL paths go through the Ex helpers and tables
' prefixed "PermissionManager". Because of the delete-then-insert order, saving the same task
' again replaces its rows rather than adding duplicates.
Imports Pelvera.Windows.Application
Imports Pelvera.NTFSManager.DomainScanner
Imports Microsoft.VisualBasic.PowerPacks
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.Common
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes a single host row that ties a profile name to a task and enumeration type in the
    ''' grant-hosts list. Host Name is left empty and HostOption is fixed. strHostName becomes
    ''' TaskName and strDBName becomes Enum Object Type, and the delete below uses that same pair as
    ''' its key, so repeated calls leave exactly one row for it. Any exception is logged and
    ''' swallowed, so the caller gets no failure signal.
    ''' </summary>
    Private Sub AddAccountProfileToDBUserEnumeration(ByVal strHostName As String, ByRef strDBName As String, ByVal strProfileName As String)

        Dim objDBConnection1 As Object = Nothing
        Dim objDBRecordSet1 As Object = Nothing
        Dim blnConnection As Boolean = False
        Dim blnRecordset As Boolean = False
        Dim strTaskName As String = String.Empty
        Dim strReportName As String = String.Empty
        ' Written unchanged into the HostOption column of every row this method adds.
        Const intHostOption As Integer = 2
        Dim strTempString As String = String.Empty

        strReportName = String.Empty
        strTaskName = String.Empty

        blnConnection = False
        blnRecordset = False

        Try

            ' Only the MDB path creates the connection object here; the SQL branch passes the
            ' variable while it is still Nothing, and the Execute call below relies on
            ' OpenDBConnectionEx having set it whenever it returns True.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objDBConnection1 = CreateObject("ADODB.Connection")

                blnConnection = OpenConnection(objDBConnection1, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))

            Else

                blnConnection = OpenDBConnectionEx(objDBConnection1, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))

            End If

            ' If no connection opens, nothing is deleted or written and nothing is logged.
            If blnConnection = True Then

                strTaskName = strHostName

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    ' Removing the earlier row for this task and object type before appending is
                    ' what keeps the pair unique across saves.
                    objDBConnection1.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " _
                                             & Quotes(strTaskName) _
                                             & " and [Enum Object Type] = " _
                                             & Quotes(strDBName), , mGlob.adExecuteNoRecords)

                    objDBRecordSet1 = CreateObject("ADODB.Recordset")

                    ' The condition 1=2 matches no rows, giving an empty recordset that carries
                    ' the table's columns for AddNew without reading existing data.
                    blnRecordset = OpenRecordSet(objDBRecordSet1, "Select * from tblGrantHostsListForObjectEnum where 1=2", _
                                                objDBConnection1, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

                Else

                    objDBConnection1.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " _
                                             & Quotes(strTaskName) _
                                             & " and [Enum Object Type] = " _
                                             & Quotes(strDBName), , mGlob.adExecuteNoRecords)

                    blnRecordset = OpenRecordsetEx(objDBConnection1, objDBRecordSet1, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")

                End If

                ' The delete above has already run by this point, so if the recordset cannot open,
                ' the task ends up with no row at all.
                If blnRecordset = True Then

                    objDBRecordSet1.AddNew()

                    objDBRecordSet1("Host Name") = String.Empty
                    objDBRecordSet1("TaskName") = strTaskName
                    objDBRecordSet1("Enum Object Type") = strDBName
                    objDBRecordSet1("HostOption") = intHostOption
                    objDBRecordSet1("ProfileName") = strProfileName

                    objDBRecordSet1.Update()

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                        CloseRecordset(objDBRecordSet1, True)

                    Else

                        CloseRecordsetEx(objDBRecordSet1)

                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    CloseConnection(objDBConnection1)

                Else

                    CloseDBConnectionEx(objDBConnection1)
                End If


            End If

        Catch ex As Exception

            ' Reached for failures in any step above, including the delete; the log entry names
            ' this form and method.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddAccountProfileToDBUserEnumeration")

        End Try

    End Sub

    ''' <summary>
    ''' Replaces the tblCopyAccountsList rows for strTaskName with one row per list item, in list
    ''' order. The account comes from the item's Text and the server from the Tag of its second
    ''' column. This overload always uses the MDB helpers whatever the configured back end. Under On
    ''' Error Resume Next a failing statement is skipped and the loop carries on, so a bad item can
    ''' still produce a partial row.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileCopy(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, _
                                                  ByVal strReportID As String, ByVal strDBName As String)
        'Method to add the Accounts List items into tblCopyAccountsList
        On Error Resume Next
        Dim intCount As Integer
        Dim dbCon As Object = Nothing
        Dim recSet As Object = Nothing

        ' The clear runs before the connection is opened, so a task's old rows are gone even when
        ' the new ones cannot be written.
        Zap("tblCopyAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))

        dbCon = CreateObject("ADODB.Connection")
        If OpenConnection(dbCon, strDBName) = True Then
            recSet = CreateObject("ADODB.Recordset")
            If OpenRecordSet(recSet, "Select * from [tblCopyAccountsList] where 1=2", _
                            dbCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic) = True Then
                For intCount = 0 To objListView.Items.Count - 1
                    recSet.AddNew()
                    ' A blank or whitespace-only task name leaves the TaskName field unset for the
                    ' new row.
                    If Not ISEmpty(Trim(strTaskName)) Then
                        recSet("TaskName").Value = strTaskName
                    End If

                    Dim strServername As String = String.Empty

                    ' The Tag is converted to a String on assignment; an unset Tag yields Nothing,
                    ' which the null check below lets through unchanged. For example, a Tag of
                    ' "\\FS01" is stored as "FS01", and "FS01" is stored as is.
                    strServername = objListView.Items(intCount).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strServername) Then
                        If strServername.StartsWith("\\") Then
                            strServername = strServername.Remove(0, 2)
                        End If
                    End If

                    recSet("ServerName").Value = strServername
                    recSet("Account Name").Value = objListView.Items(intCount).Text
                    recSet("ReportID").Value = strReportID
                    recSet.Update()
                Next
                CloseRecordset(recSet, True)
            End If
            CloseConnection(dbCon)
        End If
    End Sub

    ''' <summary>
    ''' Same as the ListView overload, but it takes the checked-items collection, so only ticked
    ''' entries are saved.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileCopy(ByRef objListView As System.Windows.Forms.ListView.CheckedListViewItemCollection, _
                                                  ByVal strTaskName As String, ByVal strReportID As String, _
                                                  ByVal strDBName As String)

        'Method to add the Accounts List items into tblCopyAccountsList
        On Error Resume Next
        Dim intCount As Integer
        Dim dbCon As Object = Nothing
        Dim recSet As Object = Nothing

        Zap("tblCopyAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))

        dbCon = CreateObject("ADODB.Connection")
        If OpenConnection(dbCon, strDBName) = True Then
            recSet = CreateObject("ADODB.Recordset")
            If OpenRecordSet(recSet, "Select * from [tblCopyAccountsList] where 1=2", _
                            dbCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic) = True Then
                ' Count and Item(index) on the checked collection cover only checked items, in
                ' their list order.
                For intCount = 0 To objListView.Count - 1
                    recSet.AddNew()
                    If Not ISEmpty(Trim(strTaskName)) Then
                        recSet("TaskName").Value = strTaskName
                    End If

                    Dim strServername As String = String.Empty

                    strServername = objListView.Item(intCount).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strServername) Then
                        If strServername.StartsWith("\\") Then
                            strServername = strServername.Remove(0, 2)
                        End If
                    End If

                    recSet("ServerName").Value = strServername
                    recSet("Account Name").Value = objListView.Item(intCount).Text
                    recSet("ReportID").Value = strReportID
                    recSet.Update()
                Next
                CloseRecordset(recSet, True)
            End If
            CloseConnection(dbCon)
        End If
    End Sub

    ''' <summary>
    ''' SQL counterpart of the checked-items overload. It writes the same row shape to the prefixed
    ''' table through ZapSQLTable and the Ex helpers. It never reads BackEndDatabase, so the caller
    ''' decides whether this version or the MDB one runs.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLCopy(ByRef objListView As System.Windows.Forms.ListView.CheckedListViewItemCollection, _
                                                    ByVal strTaskName As String, ByVal strReportID As String, _
                                                    ByVal strDBName As String)

        On Error Resume Next
        Dim intCount As Integer
        Dim dbCon As Object = Nothing
        Dim recSet As Object = Nothing

        ZapSQLTable("[PermissionManagertblCopyAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))

        ' No CreateObject is needed here; OpenDBConnectionEx receives the Nothing variable and the
        ' recordset call below depends on it being set when True is returned.
        If OpenDBConnectionEx(dbCon, strDBName) = True Then
            If OpenRecordsetEx(dbCon, recSet, "Select * from [PermissionManagertblCopyAccountsList] where 1=2") = True Then
                For intCount = 0 To objListView.Count - 1
                    recSet.AddNew()
                    If Not ISEmpty(Trim(strTaskName)) Then
                        recSet("TaskName").Value = strTaskName
                    End If

                    Dim strServername As String = String.Empty

                    ' Leading "\\" is stripped exactly as in the MDB versions, so both back ends
                    ' store bare server names.
                    strServername = objListView.Item(intCount).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(strServername) Then
                        If strServername.StartsWith("\\") Then
                            strServername = strServername.Remove(0, 2)
                        End If
                    End If

                    recSet("ServerName").Value = strServername
                    recSet("Account Name").Value = objListView.Item(intCount).Text
                    recSet("ReportID").Value = strReportID
                    recSet.Update()
                Next
                CloseRecordsetEx(recSet)
            End If
            CloseDBConnectionEx(dbCon)
        End If

        ' Drops this method's reference to the recordset after the Ex helpers have closed it.
        recSet = Nothing

    End Sub

    ''' <summary>
    ''' Records one host row in the copy-hosts list, then saves the report's host input option as
    ''' coming from the network. The parameters shift roles. strDBName is the TaskName, the Report
    ''' Name and the delete key, strHostName becomes ProfileName, and strServerName becomes Host
    ''' Name without any backslash stripping. Example: strDBName "R1", strHostName "P1",
    ''' strServerName "\\S1" writes TaskName R1, Report Name R1, Host Name \\S1, ProfileName P1.
    ''' </summary>
    Private Sub AddServersForPermissionsReportsInDBInteractive(ByRef strServerName As String, ByRef strEnumObjectType As String, _
                                                              ByVal strDBName As String, ByVal intHostOption As Integer, _
                                                              ByVal strHostName As String)

        Dim objDBConnection1 As Object = Nothing
        Dim objDBRecordSet1 As Object = Nothing
        Dim blnConnection As Boolean = False
        Dim blnRecordset As Boolean = False
        Dim strTaskName As String = String.Empty
        Dim strReportName As String
        Dim serverNames As String = String.Empty

        serverNames = strServerName
        strReportName = String.Empty
        strTaskName = String.Empty

        blnConnection = False
        blnRecordset = False

        Try

            ' Both back ends are tested explicitly here; any other BackEndDatabase value leaves
            ' blnConnection False, and the method then writes nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                objDBConnection1 = CreateObject("ADODB.Connection")

                blnConnection = OpenConnection(objDBConnection1, StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                blnConnection = OpenDBConnectionEx(objDBConnection1, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))

            End If

            If blnConnection = True Then

                strReportName = strDBName
                strTaskName = strHostName

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    ' The delete keys on strDBName because that is the value stored as TaskName
                    ' below, so a new row for the same report and type replaces the old one.
                    objDBConnection1.Execute("Delete from [tblCopyHostsListForObjectEnum] where [TaskName] = " _
                                             & Quotes(strDBName) _
                                             & " and [Enum Object Type] = " _
                                             & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                    objDBRecordSet1 = CreateObject("ADODB.Recordset")

                    blnRecordset = OpenRecordSet(objDBRecordSet1, "Select * from tblCopyHostsListForObjectEnum where 1=2", _
                                                objDBConnection1, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    objDBConnection1.Execute("Delete from [PermissionManagertblCopyHostsListForObjectEnum] where [TaskName] = " _
                                             & Quotes(strDBName) _
                                             & " and [Enum Object Type] = " _
                                             & Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                    blnRecordset = OpenRecordsetEx(objDBConnection1, objDBRecordSet1, "Select * from [PermissionManagertblCopyHostsListForObjectEnum] where 1=2")

                End If

                If blnRecordset = True Then
                    Dim strReportPath As String
                    ' The host value is taken from the copy made at entry, so the ByRef server
                    ' name argument is only read.
                    strReportPath = serverNames

                    objDBRecordSet1.AddNew()

                    objDBRecordSet1("TaskName") = strDBName
                    objDBRecordSet1("Host Name") = strReportPath
                    objDBRecordSet1("Report Name") = strReportName
                    objDBRecordSet1("Enum Object Type") = strEnumObjectType
                    objDBRecordSet1("HostOption") = intHostOption
                    objDBRecordSet1("ProfileName") = strTaskName

                    objDBRecordSet1.Update()

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                        CloseRecordset(objDBRecordSet1, True)

                    Else

                        CloseRecordsetEx(objDBRecordSet1)

                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    CloseConnection(objDBConnection1)

                Else

                    CloseDBConnectionEx(objDBConnection1)

                End If

                ' Runs only when the connection opened, after it has been closed, and even if the
                ' recordset could not be opened. strReportName here equals strDBName.
                SavePermissionReportHostInputOption(strReportName, NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork, _
               Nothing, Nothing, 0, True, strDBName)

            End If

        Catch ex As Exception

            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddServersForPermissionsReportsInDBInteractive")

        End Try

    End Sub

    ''' <summary>
    ''' Replaces the selected-accounts rows for strTaskName, choosing tblCopySelectedAccounts or its
    ''' prefixed SQL table by back end. Each list item becomes one row, with its Text and the text
    ''' of SubItems 1 to 4 copied into Account Name, Access Type, Rights, IsInherited and ApplyTo.
    ''' Every item therefore needs at least five sub-items. This method has no error handler, so any
    ''' exception reaches the caller.
    ''' </summary>
    Public Sub SaveAccountsListForCopy(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, _
                                          ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)

        Dim intCount As Integer
        Dim dbCon As Object = Nothing
        Dim recSet As Object = Nothing
        Dim blnconnection As Boolean = False
        Dim blnrecordset As Boolean = False

        ' The old rows are cleared before any connection attempt, using Zap for MDB and
        ' ZapSQLTable for SQL.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Zap("tblCopySelectedAccounts", strDBName, "[TaskName] = " & Quotes(strTaskName))
            dbCon = CreateObject("ADODB.Connection") 'open connection

            blnconnection = OpenConnection(dbCon, strDBName)
        Else
            ZapSQLTable("[PermissionManagertblCopySelectedAccounts]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            blnconnection = OpenDBConnectionEx(dbCon, strDBName)
        End If

        If blnconnection = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                recSet = CreateObject("ADODB.Recordset") 'open recordset

                blnrecordset = OpenRecordSet(recSet, "Select * from [tblCopySelectedAccounts] where 1=2", _
                                             dbCon, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic)
            Else
                blnrecordset = OpenRecordsetEx(dbCon, recSet, "Select * from [PermissionManagertblCopySelectedAccounts] where 1=2")
            End If

            If blnrecordset = True Then
                For intCount = 0 To objListView.Items.Count - 1
                    recSet.AddNew()
                    ' As in the other savers, a blank task name leaves TaskName unset on the row.
                    If Not ISEmpty(Trim(strTaskName)) Then
                        recSet("TaskName").Value = strTaskName
                    End If

                    recSet("Account Name").Value = objListView.Items(intCount).Text
                    recSet("Access Type").value = objListView.Items(intCount).SubItems(1).Text
                    recSet("Rights").value = objListView.Items(intCount).SubItems(2).Text
                    recSet("IsInherited").value = objListView.Items(intCount).SubItems(3).Text
                    recSet("ApplyTo").Value = objListView.Items(intCount).SubItems(4).Text
                    recSet("ReportID").Value = strReportID

                    recSet.Update()
                Next

                ' The close helper must match the back end that opened the recordset, so the same
                ' test is repeated here and for the connection below.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(recSet, True)
                Else
                    CloseRecordsetEx(recSet)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(dbCon)
            Else
                CloseDBConnectionEx(dbCon)
            End If

        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            CloseRecordset(recSet, True)

        Else

            CloseRecordsetEx(recSet)

        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            CloseConnection(dbCon)

        Else

            CloseDBConnectionEx(dbCon)

        End If

    End Sub

End Class
End Namespace
