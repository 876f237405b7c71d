Imports Pelvera.NTFSManager.Common
Imports System.Management
Imports Microsoft.Win32
Imports Pelvera.NTFSManager.Analyser.API
Imports CommonFramework
Imports System.ActivityModel
Imports System.Activities.Statements
Imports System.Activities
Imports System.Data.SqlClient
Imports System.Activities.Core.Presentation
Imports System.Activities.Presentation
Imports System.IO
Imports System.Data.OleDb
Imports NTFSLoggerEx

Namespace ReportScheduling
Partial Module DomainTreeHelpers

  Public Sub LoadAllAccountsListToListView_test(ByRef objListView As ListView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
    On Error Resume Next
    Dim strSTMT As String
    Dim objRS As Object = Nothing
    Dim objLI As ListViewItem
    Dim objDB As Object = Nothing
    If ISEmpty(strFilter) Then
      strSTMT = "Select * from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
    Else
      strSTMT = "Select * from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
    End If
    objDB = CreateObject("ADODB.Connection")
    objListView.Items.Clear()
    objListView.BeginUpdate()
    If OpenConnection(objDB, strDBName) Then
      objRS = CreateObject("ADODB.Recordset")
      If OpenRecordSet(objRS, strSTMT, objDB, CursorType.adOpenForwardOnly, LockType.adLockPessimistic) Then
        Do While Not objRS.EOF
          objLI = objListView.Items.Add(LCase(objRS("Account Name").Value), objRS("Account Name").Value, "")
          If objLI.SubItems.Count > 1 Then
            objLI.SubItems(1).Text = objRS("Account Type").Value
          Else
            objLI.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, objRS("Account Type").Value))
          End If
          Err.Clear()
          objRS.MoveNext()
        Loop
        CloseRecordset(objRS, True)
      End If
      CloseConnection(objDB)
    End If
    objListView.EndUpdate()
  End Sub

  Public Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
    On Error GoTo LoadFailed
    Dim strSTMT As String = String.Empty
    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      If ISEmpty(strFilter) Then
        strSTMT = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
      Else
        strSTMT = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
      End If
    Else : If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
        If ISEmpty(strFilter) Then
          strSTMT = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
        Else
          strSTMT = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
        End If
      End If
    End If
    Dim objConnection As OleDbConnection = Nothing
    Dim AllAccViewAdapter As OleDbDataAdapter = Nothing
    Dim objSQLConnection As SqlConnection = Nothing
    Dim SQLAllAccViewAdapter As SqlDataAdapter
    objgrdview.DataSource = Nothing
    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      If OpenOLEDBConnection(objConnection, strDBName) Then
        AllAccViewAdapter = New OleDbDataAdapter(strSTMT, objConnection)
        Dim AllAccviewds As DataSet = New DataSet
        AllAccViewAdapter.Fill(AllAccviewds, "ResultTable")
        objgrdview.DataSource = AllAccviewds.Tables("ResultTable")
      End If
      CloseOLEDBConnection(objConnection)
    Else : If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
        If OpenSQLConnection(objSQLConnection, "") Then
          SQLAllAccViewAdapter = New SqlDataAdapter(strSTMT, objSQLConnection)
          Dim SQLAllAccViewds As DataSet = New DataSet
          SQLAllAccViewAdapter.Fill(SQLAllAccViewds, "ResultTable")
          objgrdview.DataSource = SQLAllAccViewds.Tables("ResultTable")
          SQLAllAccViewAdapter = Nothing
        End If
        CloseSQLConnection(objSQLConnection, False)
      End If
    End If
    Exit Sub
LoadFailed:
    Dim objLoadErr As Exception = Err.GetException()
    If Not objConnection Is Nothing Then CloseOLEDBConnection(objConnection)
    If Not objSQLConnection Is Nothing Then CloseSQLConnection(objSQLConnection, False)
    Throw objLoadErr
  End Sub

  Public Sub LoadAllAccountsListToListViewtt(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strFilter As String, ByRef strDBName As String)
    On Error Resume Next
    Dim strSTMT As String
    If ISEmpty(strFilter) Then
      strSTMT = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
    Else
      strSTMT = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
    End If
    Dim objConnection As OleDbConnection = Nothing
    Dim AllAccViewAdapter As OleDbDataAdapter = Nothing
    objgrdview.DataSource = Nothing
    If OpenOLEDBConnection(objConnection, strDBName) Then
      AllAccViewAdapter = New OleDbDataAdapter(strSTMT, objConnection)
      Dim AllAccviewds As DataSet = New DataSet
      AllAccViewAdapter.Fill(AllAccviewds, "ResultTable")
      objgrdview.DataSource = AllAccviewds.Tables("ResultTable")
    End If
    CloseOLEDBConnection(objConnection)
  End Sub


  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  ''Name         : SaveAccountsList()
  ''Created Date : 30-June-2006
  ''Arguments    : objListView as ListView (Omitted)
  ''Arguments    : strTaskName as String (Omitted)
  ''Arguments    : strReportID as String (Omitted)
  ''Arguments    : strHostName as String (Omitted)
  ''Arguments    : strDBName as String (Omitted)
  ''Description  : Saves the selected accounts
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  Public Sub SaveAccountsList(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String, ByVal strResName As String)
    Dim blnConnOpen As Boolean
    Dim intCount As Integer
    Dim objDB As Object = Nothing
    Dim objRS As Object = Nothing
    blnConnOpen = False
    Dim isOpen As Boolean = False

    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      Zap("tblAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))
      objDB = CreateObject("ADODB.Connection")
      blnConnOpen = OpenConnection(objDB, strDBName)
    Else
      ZapSQLTable("[" & strResName & "tblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))
      blnConnOpen = OpenDBConnectionEx(objDB, strDBName)
    End If

    If blnConnOpen Then
      If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        objRS = CreateObject("ADODB.Recordset")
        isOpen = OpenRecordSet(objRS, "Select * from [tblAccountsList] where 1=2", objDB, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
      Else
        isOpen = OpenRecordsetEx(objDB, objRS, "Select * from [" & strResName & "tblAccountsList] where 1=2")
      End If
      If isOpen Then

        For intCount = 0 To objListView.Items.Count - 1
          objRS.AddNew()

          If Not ISEmpty(Trim(strTaskName)) Then
            objRS("TaskName").Value = strTaskName
          End If

          objRS("ServerName").Value = strHostName
          objRS("Account Name").Value = objListView.Items(intCount).Text
          objRS("ReportID").Value = strReportID


          objRS.Update()
        Next

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
          CloseRecordset(objRS, True)
        Else
          CloseRecordsetEx(objRS)
        End If
      End If

      If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        CloseConnection(objDB)
      Else
        CloseDBConnectionEx(objDB)
      End If
    End If

    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      CloseRecordset(objRS, True)
    Else
      CloseRecordsetEx(objRS)
    End If

    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
      CloseConnection(objDB)
    Else
      CloseDBConnectionEx(objDB)
    End If

  End Sub

  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  ''Name         : ListItemPresent()
  ''Created Date : 30-June-2006
  ''Arguments    : objListView as ListView (Omitted)
  ''Arguments    : strAccountName as String (Omitted)
  ''Description  : Gets whether the item is present in the listview
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  Public Function ListItemPresent(ByRef objListView As ListView, ByRef strAccountName As String) As Boolean
    On Error Resume Next
    Dim objLI As ListViewItem
    If Not ISEmpty(strAccountName) Then
      Err.Clear()
      objLI = objListView.Items(LCase(strAccountName))
      If Err.Number = 0 And Not objLI Is Nothing Then
        ListItemPresent = True
      End If
    End If
  End Function

  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  ''Name         : IsValidUNCPath()
  ''Created Date : 30-June-2006
  ''Arguments    : strUncpath as String (Omitted)
  ''Description  : Validates the given Path
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  Public Function IsValidUNCPath(ByRef strUncpath As String) As Boolean
    IsValidUNCPath = False

    If ISEmpty(strUncpath) Then
      Exit Function
    End If
    If Left(strUncpath, 2) <> "\\" Then
      Exit Function
    End If
    If Right(strUncpath, 1) = "\" Then
      Exit Function
    End If
    If Occurs(strUncpath, "\\") > 1 Then
      Exit Function
    End If
    If InStr(strUncpath, "/") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, "[") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, "]") <> 0 Then
      Exit Function
    End If

    If InStr(strUncpath, ":") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, "|") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, "<") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, ">") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, "+") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, ";") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, ",") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, "?") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, "*") <> 0 Then
      Exit Function
    End If
    If InStr(strUncpath, "=") <> 0 Then
      Exit Function
    End If
    If InStr(3, strUncpath, "\") = 0 Then
      Exit Function
    End If
    IsValidUNCPath = True

  End Function

  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  ''Name         : ModifyListItemCheckState()
  ''Created Date : 30-June-2006
  ''Arguments    : objListView as ListView (Omitted)
  ''Arguments    : blnSelect as boolean (Omitted)
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  Public Sub ModifyListItemCheckState(ByRef objListView As ListView, ByRef blnSelect As Boolean)
    Dim intCount As Short
    For intCount = 0 To objListView.Items.Count - 1
      objListView.Items(intCount).Checked = blnSelect
    Next
  End Sub

End Module
End Namespace
