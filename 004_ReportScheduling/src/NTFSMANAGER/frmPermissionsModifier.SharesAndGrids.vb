Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    Public Sub ProcessshareinputandConnect(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Try
            If colSharedFoldersInfo Is Nothing Then
                colSharedFoldersInfo = New Microsoft.VisualBasic.Collection
            End If
            Dim reportInstance As Short = Replace(REPORT_ID, "Report", "")
            If reportInstance > 220 Then
                Dim strServerList As List(Of String)
                Dim strShareInfoDict As Dictionary(Of String, String)
                strServerList = New List(Of String)()
                strShareInfoDict = New Dictionary(Of String, String)

                If Not strServerList.Contains(strServerName) Then
                    strServerList.Add(strServerName)
                End If


                Cursor.Current = Cursors.WaitCursor

                If Not blnIsRefresh Then

                    Dim statusReportTableName As String = "Reports-Enumeration-Shares"
                    Dim databasename As String = IIf(ADConnectionManager.BackEndDatabase() = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))
                    If CheckReportStatus(strServerList, statusReportTableName, databasename, GObj_DataHandler.GetTableResName("Enumerator")) Then
                        CollectFolderInfoForServers(strServerList, False)
                    End If
                Else
                    CollectFolderInfoForServers(strServerList, True)
                End If

                Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ProcessManualUserServerInput")
        End Try
    End Sub

    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        Try
            If colSharedFoldersInfo Is Nothing Then
                colSharedFoldersInfo = New Microsoft.VisualBasic.Collection
            End If
            Dim reportInstance As Short = Replace(REPORT_ID, "Report", "")
            If reportInstance > 220 Then
                Dim strServerList As List(Of String)
                Dim strShareInfoDict As Dictionary(Of String, String)
                strServerList = New List(Of String)()
                strShareInfoDict = New Dictionary(Of String, String)

                If Not strServerList.Contains(strServerName) Then
                    strServerList.Add(strServerName)
                End If


                Cursor.Current = Cursors.WaitCursor

                If Not blnIsRefresh Then

                    Dim statusReportTableName As String = "Reports-Enumeration-Shares"
                    Dim databasename As String = IIf(ADConnectionManager.BackEndDatabase() = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))
                    If CheckReportStatus(strServerList, statusReportTableName, databasename, GObj_DataHandler.GetTableResName("Enumerator")) Then
                        CollectFolderInfoForServers(strServerList, False)
                    End If
                Else
                    CollectFolderInfoForServers(strServerList, True)

                End If


                Dim dbpath As String = IIf(ADConnectionManager.BackEndDatabase() = mGlob.DatabaseOption.MDB, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))
                LoadSharesToTreeView(strServerList, ReferenceNode, dbpath, GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)
                Cursor.Current = Cursors.Default
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ProcessManualUserServerInput")
        End Try
    End Sub

    Private Function LoadSharesToTreeView(ByVal ComputerNameList As List(Of String), ByVal ReferenceNode As TreeNode, ByVal prDbPath As String, ByVal strTableResName As String, ByVal IsStatusShouldbeChecked As Boolean, ByVal IsProfile As Boolean) As Boolean
        Dim BoolValue As Boolean
        Dim AccountType As Boolean = False
        Try
            Dim objShareConn As Object = Nothing
            Dim objShareRS As Object = Nothing
            Dim strsystemrecord As String = String.Empty
            Dim sharePath As String = String.Empty
            Dim strQuotedServers As String = String.Empty
            Dim strresult As String
            If Not ComputerNameList Is Nothing Then

                If ComputerNameList.Count > 0 Then
                    For Each attr In ComputerNameList
                        strresult = attr
                        sharePath = strresult
                        If InStr(sharePath, "\") <> 0 Then
                            sharePath = Mid(sharePath, InStr(sharePath, "\") + 1)
                        End If
                        strQuotedServers = strQuotedServers + Quotes("\\" + sharePath) & ","
                    Next
                End If
            End If
            If Len(strQuotedServers) <> 0 Then

                If (strQuotedServers.EndsWith(",")) Then
                    strQuotedServers = strQuotedServers.Remove(Len(strQuotedServers) - 1, 1)
                End If

                colSharedFoldersInfo = New Microsoft.VisualBasic.Collection
                If ADConnectionManager.BackEndDatabase() = mGlob.DatabaseOption.MDB Then
                    objShareConn = CreateObject("ADODB.Connection")
                    If OpenConnection(objShareConn, prDbPath) Then
                        Try
                            objShareRS = CreateObject("ADODB.Recordset")
                            If OpenRecordSet(objShareRS, "Select * from [tblShares] where [ServerName] in (" + strQuotedServers + ")", objShareConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                                Do While Not objShareRS.EOF
                                    AddSharesToDomain(objShareRS("DomainName").Value, objShareRS("ServerName").Value, objShareRS("Share Path").Value, ReferenceNode, IsStatusShouldbeChecked, IsProfile)
                                    objShareRS.MoveNext()
                                Loop
                                BoolValue = True
                            End If
                        Finally
                            CloseRecordset(objShareRS, True)
                            CloseConnection(objShareConn)
                        End Try
                    End If
                ElseIf ADConnectionManager.BackEndDatabase() = DatabaseType.SQL Then
                    If OpenDBConnectionEx(objShareConn, prDbPath) Then
                        Try
                            If OpenRecordsetEx(objShareConn, objShareRS, "Select * from [" + strTableResName + "tblShares] where [ServerName] in (" + strQuotedServers + ")") Then
                                Do While Not objShareRS.EOF
                                    AddSharesToDomain(objShareRS("DomainName").Value, objShareRS("ServerName").Value, objShareRS("Share Path").Value, ReferenceNode, IsStatusShouldbeChecked, IsProfile)
                                    objShareRS.MoveNext()
                                Loop
                                BoolValue = True
                            End If
                        Finally
                            CloseRecordsetEx(objShareRS)
                            CloseDBConnectionEx(objShareConn)
                        End Try
                    End If
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")

        End Try

        Return BoolValue
    End Function

    Private Sub AddSharesToDomain(ByVal strDomainStr As String, ByVal strSerName As String, ByVal SharefoldersPath As String, ByRef objParentNode As TreeNode, ByVal ISServerStatusShouldbechecked As Boolean, ByVal IsProfile As Boolean)
        Dim Collectedattributes As String = String.Empty
        Dim SelectedDomaindomainname As String = String.Empty
        Dim boolIsServerHaveData As Boolean = False
        Dim intCount As Integer = 0

        Try
            If strSerName.StartsWith("\\") Then
                SelectedDomaindomainname = strSerName.Remove(0, 2)
            End If

            If Not objParentNode.Nodes.ContainsKey("*$^&@" + SharefoldersPath) Then
                Dim objDomainNode As TreeNode = objParentNode.Nodes.Add("*$^&@" + SharefoldersPath, SharefoldersPath, "shares", "shares")
                If Not objDomainNode.Nodes.ContainsKey("#FOLDER#") Then

                    objDomainNode.Nodes.Add("#FOLDER#", "").Tag = "#FOLDER#"
                    objDomainNode.Nodes("#FOLDER#").ImageKey = "#FOLDER#"
                End If
                objParentNode.Nodes("*$^&@" + SharefoldersPath).Tag = "*$^&@" + Collectedattributes
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharestoRespectiveDomain")
        End Try
    End Sub

    Private Function CheckReportStatus(ByRef ComputerlistReport As List(Of String), ByRef status_reportname As String, ByRef strDbName As String, ByVal strTableResName As String) As Boolean
        Dim subKey As String = String.Empty
        Dim strTodate As String = String.Empty
        Dim boolResult As Boolean = False
        Dim Server As String = Mid(status_reportname, InStr(status_reportname, "-") + 1)

        If ComputerlistReport.Count > 0 Then
            If ADConnectionManager.BackEndDatabase() = mGlob.DatabaseOption.MDB Then
                strTableResName = String.Empty
            End If

            For Each attr As String In ComputerlistReport

                If Not InStr(attr, "\") = 0 Then
                    subKey = Mid(attr, InStr(attr, "\") + 1)
                Else
                    subKey = attr
                End If

                strTodate = "Select * from [" + strTableResName + "tblStatus]where [Src] = " + Quotes("\\" + subKey) + "  And [ReportName] = " + Quotes(Server)
                If Not HasData(strTodate, strDbName) Then
                    boolResult = True
                    Exit For
                End If
            Next

        End If
        Return boolResult
    End Function

    Private Sub CollectFolderInfoForServers(ByVal ComputerlistReport As List(Of String), ByVal blnIsrefresh As Boolean)
        Dim enumshares As NTFSManagerAnalyser.Enumerator
        Dim arrDomainUserNamePassword As List(Of DomainUserNameandPasswordInfo)
        Dim arr() As String = Nothing
        arrDomainUserNamePassword = New List(Of DomainUserNameandPasswordInfo)
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        enumshares = New NTFSManagerAnalyser.Enumerator
        enumshares.GObj_DataHandler = GObj_DataHandler
        If ComputerlistReport IsNot Nothing Then
            If ComputerlistReport.Count > 0 Then
                ReDim arr(ComputerlistReport.Count - 1)
            End If

            Dim listCount As Integer = ComputerlistReport.Count - 1
            Dim Enumerator As Int32
            For Enumerator = 0 To listCount

                Dim val As String = String.Empty
                val = ComputerlistReport.Item(Enumerator).ToString()
                Dim valfull As String = String.Empty
                valfull = val
                Dim objDomainInfo As New DomainUserNameandPasswordInfo
                If InStr(val, "\") <> 0 Then
                    val = Mid(val, InStr(val, "\") + 1)
                End If
                arr(Enumerator) = val
                Dim strDomainName As String = String.Empty
                If InStr(valfull, "\") <> 0 Then
                    strDomainName = Mid(valfull, 1, InStr(valfull, "\") - 1)
                End If

                objDomainInfo = GetComputerDomainNameUserNamePasswordList(val, Handle.ToInt32, strDomainName)
                arrDomainUserNamePassword.Add(objDomainInfo)

            Next

            If ADConnectionManager.BackEndDatabase() = mGlob.DatabaseOption.MDB Then

                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase() = DatabaseType.SQL Then

                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            enumshares.CollectFolderWithDictionary(arrDomainUserNamePassword, blnIsrefresh)

        End If
        enumshares = Nothing
        arr = Nothing
    End Sub

    Private Sub LoadUsersForDirectory(ByVal strPath As String)
        Try
            Dim dirSecurity As DirectorySecurity = Directory.GetAccessControl(strPath, AccessControlSections.Access)
            Dim disableinh As Boolean = dirSecurity.AreAccessRulesProtected
            If disableinh = True Then
                SubfolderCheckBox.Checked = False

            Else
                SubfolderCheckBox.Checked = True
            End If

            Dim acl As FileSystemAccessRule
            Dim computerNameFromPath As String = GetServerNameFromUNCPath(strPath)
            Dim i As Integer = 0

            statusupdater.OnProcessStatusUpdate("Loading Accounts from the Share")
            For Each acl In dirSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
                Dim stringaccount As String = TranslateAccountSid(CType(acl.IdentityReference, SecurityIdentifier), computerNameFromPath, _ownerSid, _ownerName)

                Dim Unknowncheck As Boolean = String.Equals(stringaccount, "Unknown Account", StringComparison.InvariantCultureIgnoreCase)
                If Unknowncheck = True Then
                    stringaccount += "(" + acl.IdentityReference.ToString + ")"

                    mGlob.shareEnum.Add(strPath, stringaccount, acl.FileSystemRights, CShort(acl.AccessControlType), CShort(acl.InheritanceFlags), CShort(acl.PropagationFlags), acl.IsInherited, CType(acl.IdentityReference, SecurityIdentifier))
                Else
                    mGlob.shareEnum.Add(strPath, stringaccount, acl.FileSystemRights, CShort(acl.AccessControlType), CShort(acl.InheritanceFlags), CShort(acl.PropagationFlags), acl.IsInherited, CType(acl.IdentityReference, SecurityIdentifier))
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If (Err.Number = 76) Then
                ErrorDescription.Add(strPath + " not found")
                WriteToLog(Err.Number, strPath + " not found", MODULE_NAME, "LoadUsersforDirectory")
            End If
        End Try
    End Sub

    Private Sub FillAccountGridWithDelegate(ByRef UserGrid As DataGridView, ByRef SharedGrid As DataGridView)
        Try


            UserGrid.Rows.Clear()
            SharedGrid.Rows.Clear()
            Dim flag As Boolean = False
            Dim item As Object()
            Dim items As Object()
            Dim nameRowIndex As Integer
            Dim sidRowIndex As Integer

            If mGlob.shareEnum.ShareCount > 0 Then


                For shareIndex As Integer = 0 To mGlob.shareEnum.Shares.Length - 1
                    items = New Object(4) {}

                    items(0) = mGlob.shareEnum.Shares(shareIndex).AccountName
                    items(1) = FormatAccessType(mGlob.shareEnum.Shares(shareIndex).AccessType)
                    items(2) = FormatInherited(mGlob.shareEnum.Shares(shareIndex).Isinherited)
                    items(3) = mGlob.shareEnum.Shares(shareIndex).Index
                    items(4) = mGlob.shareEnum.Shares(shareIndex).Sidvalue.ToString

                    item = New Object(1) {}

                    item(0) = mGlob.shareEnum.Shares(shareIndex).AccountName
                    item(1) = mGlob.shareEnum.Shares(shareIndex).Index


                    SharedGrid.Invoke(New AddAdvancedAccountGridRow(AddressOf AddGridRow), New Object() {SharedGrid, items})

                    If UserGrid.Rows.Count = 0 Then
                        UserGrid.Invoke(New AddBasicAccountGridRow(AddressOf AddGridRow), New Object() {UserGrid, item})
                    Else

                        Dim unknownaccounttype As Boolean = String.Equals(mGlob.shareEnum.Shares(shareIndex).AccountName, "Unknown Account", StringComparison.InvariantCultureIgnoreCase)
                        If unknownaccounttype = False Then
                            For nameRowIndex = 0 To UserGrid.Rows.Count - 1
                                If Object.Equals(UserGrid(0, nameRowIndex).Value, mGlob.shareEnum.Shares(shareIndex).AccountName) Then
                                    flag = True
                                    Exit For
                                Else
                                    flag = False
                                End If
                            Next nameRowIndex
                        Else

                            For sidRowIndex = 0 To UserGrid.Rows.Count - 1
                                If (mGlob.shareEnum.Shares(CInt(UserGrid(1, sidRowIndex).Value)).Sidvalue = mGlob.shareEnum.Shares(shareIndex).Sidvalue) Then
                                    flag = True
                                    Exit For
                                Else
                                    flag = False
                                End If
                            Next sidRowIndex
                        End If
                        If flag = False Then

                            UserGrid.Invoke(New AddBasicAccountGridRow(AddressOf AddGridRow), New Object() {UserGrid, item})

                        End If

                    End If
                    UserGrid.CurrentCell.Selected = False
                    SharedGrid.CurrentCell.Selected = False
                Next shareIndex

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FillAccountGridwithDelegate")
        End Try
    End Sub

    Public Shared Sub AddGridRow(ByRef ContentGrid As DataGridView, ByVal values As Object())
        Try
            Dim newRow As New DataGridViewRow
            newRow.CreateCells(ContentGrid, values)
            ContentGrid.Rows.Add(newRow)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRow")
        End Try
    End Sub

    Private Sub FillAccountGrids()
        SecondaryGrid.Rows.Clear()
        ResultsGrid.Rows.Clear()
        Dim flag As Boolean = False
        Dim shareIndex As Integer
        Dim rowIndex As Integer

        For shareIndex = 0 To mGlob.shareEnum.Shares.Length - 1
            If SecondaryGrid.Rows.Count = 0 Then
                SecondaryGrid.Rows.Add(New Object() {mGlob.shareEnum.Shares(shareIndex).AccountName})
            Else
                For rowIndex = 0 To SecondaryGrid.Rows.Count - 1
                    If Object.Equals(SecondaryGrid(0, rowIndex).Value, mGlob.shareEnum.Shares(shareIndex).AccountName) Then
                        flag = True
                        Exit For
                    Else
                        flag = False
                    End If
                Next rowIndex
                If flag = False Then
                    SecondaryGrid.Rows.Add(New Object() {mGlob.shareEnum.Shares(shareIndex).AccountName, mGlob.shareEnum.Shares(shareIndex).Index})
                End If
            End If
            ResultsGrid.Rows.Add(New Object() {mGlob.shareEnum.Shares(shareIndex).AccountName, FormatAccessType(mGlob.shareEnum.Shares(shareIndex).AccessType), FormatInherited(mGlob.shareEnum.Shares(shareIndex).Isinherited), mGlob.shareEnum.Shares(shareIndex).Index})
        Next shareIndex
    End Sub

    Private Function FormatInherited(ByVal isInherited As Boolean) As String
        If isInherited Then
            _inheritanceText = "Yes"
        Else
            _inheritanceText = "No"
        End If
        Return _inheritanceText
    End Function

    Private Function FormatAccessType(ByVal accessType As Short) As String
        Dim result As String = String.Empty
        If accessType <> AccessControlType.Allow Then
            result = "Deny"
        Else
            result = "Allow"
        End If
        Return result
    End Function


End Class
End Namespace
