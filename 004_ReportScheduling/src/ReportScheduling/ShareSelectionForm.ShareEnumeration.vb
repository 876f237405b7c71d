Imports Pelvera.NTFSManager.Common
Namespace ReportScheduling
Partial Friend Class ShareSelectionForm
    Inherits System.Windows.Forms.Form
    Private Sub AddShareToDomainNode(ByVal strDomainName As String, ByVal strServerName As String, ByVal strSharePath As String, ByRef nReferenceNode As TreeNode, _
    ByVal blnIsCurrentDomain As Boolean, ByVal IsUserMgtAvailable As Boolean)

        Dim FullyQualifiedDomainName As String = String.Empty
        Dim strPureServerName As String = String.Empty
        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0
        Try
            FullyQualifiedDomainName = GetDomianName(strDomainName, blnIsCurrentDomain)

            If strServerName.StartsWith("\\") Then
                strPureServerName = strServerName.Remove(0, 2)
            End If

            If Not nReferenceNode.Nodes.ContainsKey("*$^&@" & strSharePath) Then
                nReferenceNode.Nodes.Add("*$^&@" & strSharePath, strSharePath, "unchecked1", "unchecked1")
                nReferenceNode.Nodes("*$^&@" & strSharePath).Tag = "*$^&@" & FullyQualifiedDomainName
                _currentShare = New SharedFolderOptions
                _currentShare.SharedFolderName = strSharePath
                IncludeSubFolders = _currentShare.IncludeSubFolders
                SubFolderLevel = _currentShare.SubFolderLevel
                colSharedFoldersInfo.Add(_currentShare, LCase(strSharePath))
                _currentShare = Nothing
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "AddSharestoRespectiveDomain")
        End Try

    End Sub
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String

        Dim strDomainName As String = String.Empty

        Try
            strDomainName = strFormattedName

            If Not InStr(strDomainName, "\") = 0 Then
                strDomainName = Mid(strDomainName, 1, InStr(strDomainName, "\") - 1)
            End If

            If blnRemoveFirstName = True Then
                strDomainName = strDomainName.Remove(0, 1)
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "GetDomianName")
        End Try

        Return strDomainName

    End Function
    Private Function LoadSharesForServers(ByVal lstServers As List(Of String), _
        ByVal nParentNode As TreeNode, ByVal db_Filename As String, ByVal strTableNamePrefix As String, _
        ByVal blnIsCurrentDomain As Boolean, ByVal IsUserMgtAvailable As Boolean) As Boolean

        Dim strServerName As String = String.Empty
        Dim blnFlag As Boolean = False
        Dim cnMainConnection, rsRecorset As Object
        Dim strServerList As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim db As Boolean = False
        Dim dbExcl As Boolean = False

        cnMainConnection = Nothing
        rsRecorset = Nothing

        Try
            If Not lstServers Is Nothing Then
                If lstServers.Count > 0 Then
                    For Each Server As String In lstServers
                        strServerName = Server
                        If Not (InStr(strServerName, "\") = 0) Then
                            strServerName = Mid(strServerName, InStr(strServerName, "\") + 1)
                        End If
                        strServerList = strServerList & Quotes("\\" & strServerName) & ","
                    Next
                End If
            End If

            If Not Len(strServerList) = 0 Then
                If strServerList.EndsWith(",") Then strServerList = strServerList.Remove(Len(strServerList) - 1, 1)
                colSharedFoldersInfo = New Collection
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    cnMainConnection = CreateObject("ADODB.Connection")
                    If OpenConnection(cnMainConnection, db_Filename) Then
                        Try
                        rsRecorset = CreateObject("ADODB.Recordset")
                        If OpenRecordSet(rsRecorset, "Select * from [tblShares]" & " where [ServerName] in (" & strServerList & ")", cnMainConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                            Do While Not rsRecorset.EOF
                                AddShareToDomainNode(rsRecorset("DomainName").Value, rsRecorset("ServerName").Value, rsRecorset("Share Path").Value, nParentNode, blnIsCurrentDomain, IsUserMgtAvailable)
                                rsRecorset.MoveNext()
                            Loop
                            blnFlag = True
                        End If
                        Finally
                        CloseRecordset(rsRecorset, True)
                        CloseConnection(cnMainConnection)
                        End Try
                    End If
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    If OpenDBConnectionEx(cnMainConnection, db_Filename) Then
                        Try
                        If OpenRecordsetEx(cnMainConnection, rsRecorset, "Select * from [" & strTableNamePrefix & "tblShares]" & _
                        " where [ServerName] in (" & strServerList & ")") Then
                            Do While Not rsRecorset.EOF
                                AddShareToDomainNode(rsRecorset("DomainName").Value, rsRecorset("ServerName").Value, rsRecorset("Share Path").Value, nParentNode, blnIsCurrentDomain, IsUserMgtAvailable)
                                rsRecorset.MoveNext()
                            Loop
                            blnFlag = True
                        End If
                        Finally
                        CloseRecordsetEx(rsRecorset)
                        CloseDBConnectionEx(cnMainConnection)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
        End Try

        Return blnFlag
    End Function
    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)
        Try
            If RootNode.Nodes.Count > 0 Then
                For Each SubNode As TreeNode In RootNode.Nodes
                    If SubNode.Tag = "scanserver" Then
                        If SubNode.Nodes.ContainsKey("#SHARE#") = True Then
                            SubNode.Nodes("#SHARE#").Remove()
                        End If
                        If SubNode.Nodes.ContainsKey("#USER_NAME#") = True Then
                            SubNode.Nodes("#USER_NAME#").Remove()
                        End If
                        MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & SubNode.Text & "' ..."
                        ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, False, SubNode, True)
                        System.Windows.Forms.Application.DoEvents()
                        MainForm.MessageLabel.Text = ""
                    End If
                    For Each tvn As TreeNode In SubNode.Nodes
                        TraverseSubNodeAndEnumerateShares(tvn)
                    Next
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
        End Try
    End Sub
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)
        If SubNode.Tag = "scanserver" Then
            If SubNode.Nodes.ContainsKey("#SHARE#") = True Then
                SubNode.Nodes("#SHARE#").Remove()
            End If
            If SubNode.Nodes.ContainsKey("#USER_NAME#") = True Then
                SubNode.Nodes("#USER_NAME#").Remove()
            End If
            MainForm.MessageLabel.Text = "Searching shares inServers/Workstations '" & SubNode.Text & "' ..."
            ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, False, SubNode, True)
            System.Windows.Forms.Application.DoEvents()
            MainForm.MessageLabel.Text = ""
        End If
        If SubNode.Nodes.Count > 0 Then
            For Each tvn As TreeNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(tvn)
            Next
        End If
    End Sub
End Class
End Namespace
