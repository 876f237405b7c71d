Imports NTFSManagerCommon
Imports Pelvera.Windows.Application
Imports System.DirectoryServices

Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    Private Function LoadSharesToTreeView(ByVal SelectedServerList As List(Of String), ByVal aServerNode As TreeNode, ByVal ObjConnStringMain As String, ByVal strQueryPrefix As String, ByVal RemoveAccessDeniedShares As Boolean, ByVal UpdateDB As Boolean) As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnRet As Boolean = False
        Dim errorcode As Int32 = 0
        Dim connstring As String = ""
        Dim strConn As String = ""
        Dim pDomainName As String = String.Empty
        Dim pServerName As String = String.Empty
        Dim strServerList As String = String.Empty
        Try
            If SelectedServerList IsNot Nothing Then
                If SelectedServerList.Count > 0 Then
                    For Each str As String In SelectedServerList
                        pDomainName = str

                        If InStr(pDomainName, "\") Then
                            pDomainName = Mid(pDomainName, InStr(pDomainName, "\") + 1)
                        End If

                        strServerList = strServerList & NTFSManagerCommon.mGlob.Quotes("\\" & pDomainName) & ","
                    Next
                End If
            End If
            If Len(strServerList) = 0 Then Exit Try
            If strServerList.EndsWith(",") Then strServerList = strServerList.Remove(Len(strServerList) - 1, 1)
            colSharedFoldersInfo = New Microsoft.VisualBasic.Collection()
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnRet = mGlob.OpenConnection(objConnection, ObjConnStringMain)
                If blnRet = True Then
                    objRecordSet = CreateObject("ADODB.Recordset")
                    blnRet = mGlob.OpenRecordSet(objRecordSet, "Select * from " & "[tblShares] where [ServerName] in (" & strServerList & ")", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                    If blnRet = True Then
                        While objRecordSet.EOF = False
                            AddSharesToRespectiveDomain(objRecordSet("DomainName").Value, objRecordSet("ServerName").Value, objRecordSet("Share Path").Value, aServerNode, RemoveAccessDeniedShares, UpdateDB)
                            objRecordSet.MoveNext()
                        End While
                        mGlob.CloseRecordset(objRecordSet, True)
                    End If
                    mGlob.CloseConnection(objConnection)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                If mGlob.OpenDBConnectionEx(objConnection, ObjConnStringMain) = True Then
                    blnRet = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from " & "[" & strQueryPrefix & "tblShares] where [ServerName] in (" & strServerList & ")")
                    If blnRet = True Then
                        While objRecordSet.EOF = False
                            AddSharesToRespectiveDomain(objRecordSet("DomainName").Value, objRecordSet("ServerName").Value, objRecordSet("Share Path").Value, aServerNode, RemoveAccessDeniedShares, UpdateDB)
                            objRecordSet.MoveNext()
                        End While
                        mGlob.CloseRecordsetEx(objRecordSet)
                    End If
                    mGlob.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
            blnRet = False
            mGlob.CloseRecordset(objRecordSet, True)
            mGlob.CloseConnection(objConnection)
        End Try
        Return blnRet
    End Function

    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)
        Try
            If RootNode.Nodes.Count > 0 Then
                For Each SubNode As TreeNode In RootNode.Nodes
                    If SubNode.Tag = "scanserver" Then

                        If SubNode.Nodes.ContainsKey("#SHARE#") Then
                            SubNode.Nodes.Item("#SHARE#").Remove()
                        End If
                        If SubNode.Nodes.ContainsKey("#USER_NAME#") Then
                            SubNode.Nodes.Item("#USER_NAME#").Remove()
                        End If

                        Me.ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, False, SubNode, True)
                        System.Windows.Forms.Application.DoEvents()
                    End If
                    For Each ChildNode As TreeNode In SubNode.Nodes
                        TraverseSubNodeAndEnumerateShares(ChildNode)
                    Next
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "LoadSharesToTreeView")
        End Try
    End Sub
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)
        If SubNode.Tag = "scanserver" Then
            If SubNode.Nodes.ContainsKey("#SHARE#") Then
                SubNode.Nodes.Item("#SHARE#").Remove()
            End If
            If SubNode.Nodes.ContainsKey("#USER_NAME#") Then
                SubNode.Nodes.Item("#USER_NAME#").Remove()
            End If

            Me.ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, False, SubNode, True)
            System.Windows.Forms.Application.DoEvents()
        End If
        If SubNode.Nodes.Count > 0 Then
            For Each ChildNode As TreeNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(ChildNode)
            Next
        End If
    End Sub

    Public Sub FillTreeWithComputersEX( _
            ByRef ATTreeView As TreeView _
            , ByRef ANodeDomain As TreeNode _
            , Optional ByRef ABWithSelectedPicture As Boolean = True _
            , Optional ByRef AStr_SelPict As String = "greencomputer" _
            , Optional ByRef AStr_DomainName As String = "" _
            , Optional ByRef ABWithRoot As Boolean = True)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
        ATTreeView.Refresh()
        NTFSManagerCommon.mGlob.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        mGlob.Processing = True

        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then

            PopulateDomainServers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

        ElseIf ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then

            Dim strDomainName As String = String.Empty
            If ABWithRoot And ANodeDomain IsNot Nothing Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If

            If ADConnectionManager.GetBindingOptions(strDomainName, False, Nothing) = True Then

                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                Dim blnlocal As Boolean = False
                ADConnectionManager.GetBindingCredentials(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, blnlocal)
                ADConnectionManager.IsLocalBinding = blnlocal
                ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, _
                                                                         ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, _
                                                                         AStr_SelPict, AStr_DomainName, ABWithRoot)
                mGlob.AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                mGlob.Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & NTFSManagerCommon.mGlob.Quotes(strDomainName))

                mGlob.AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                If ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

        Else

            mGlob.AddNodes(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

            If ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If

        Finally
        ATTreeView.FindForm.Enabled = True
        mGlob.Processing = False
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    Public Function SetChildNodes(ByRef ANode As TreeNode, ByRef blnCheck As Boolean) As Short
        Dim nodGrandChildNode As TreeNode
        Dim nodChildNode As TreeNode
        Dim sCheckedCount As Short
        nodChildNode = ANode.FirstNode
        Do While nodChildNode IsNot Nothing
            If nodChildNode.GetNodeCount(False) > 0 Then
                If (nodChildNode.Checked = True Or nodChildNode.Checked = False) Then
                    If nodChildNode.Checked <> IIf(blnCheck, True, False) Then
                        sCheckedCount = sCheckedCount + 1
                    End If
                    nodChildNode.Checked = IIf(blnCheck, True, False)
                End If
                nodGrandChildNode = nodChildNode.FirstNode
                Do While nodGrandChildNode IsNot Nothing
                    If (nodGrandChildNode.Checked = True Or nodGrandChildNode.Checked = False) Then
                        If nodGrandChildNode.Checked <> IIf(blnCheck, True, False) Then
                            sCheckedCount = sCheckedCount + 1
                        End If
                        nodGrandChildNode.Checked = IIf(blnCheck, True, False)
                    End If
                    If nodGrandChildNode.GetNodeCount(False) > 0 Then
                        Dim objNode As TreeNode
                        objNode = nodGrandChildNode.FirstNode
                        Do While objNode IsNot Nothing
                            If (objNode.Checked = True Or objNode.Checked = False) Then
                                If objNode.Checked <> IIf(blnCheck, True, False) Then
                                    sCheckedCount = sCheckedCount + 1
                                End If
                                objNode.Checked = IIf(blnCheck, True, False)
                            End If
                            objNode = objNode.NextNode
                        Loop
                    Else
                        If (nodGrandChildNode.Checked = True Or nodGrandChildNode.Checked = False) Then
                            If nodGrandChildNode.Checked <> IIf(blnCheck, True, False) Then
                                sCheckedCount = sCheckedCount + 1
                            End If
                            nodGrandChildNode.Checked = IIf(blnCheck, True, False)
                        End If
                    End If
                    nodGrandChildNode = nodGrandChildNode.NextNode
                Loop
            Else
                If (nodChildNode.Checked = True Or nodChildNode.Checked = False) Then
                    If nodChildNode.Checked <> IIf(blnCheck, True, False) Then
                        sCheckedCount = sCheckedCount + 1
                    End If
                    nodChildNode.Checked = IIf(blnCheck, True, False)
                End If
            End If
            nodChildNode = nodChildNode.NextNode
        Loop
        Return sCheckedCount
    End Function
    Public Sub SetDomainScanOption(ByRef strDomainName As String, ByRef iScanOption As Short, Optional ByVal strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False)
        On Error GoTo L1
        Dim blnRet, blnRstCreated As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        blnRet = False
        blnRstCreated = False
        Dim strScanProfile, strToConnect As String
        Dim strTable As String = String.Empty
        Dim strQueryPrefix As String = String.Empty
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            If blnFromSchedule = True Then
                strTable = "tblDomainScanOption"
                strToConnect = _dataHandler.DbName("TempScheduleInfo")
            Else
                strTable = "tblDomainScanOption"
                strToConnect = _dataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule = True Then
                strQueryPrefix = _dataHandler.GetTableResName("TempScheduleInfo")
                strTable = "[" & strQueryPrefix & "tblDomainScanOption" & "]"
                strToConnect = _dataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strQueryPrefix = _dataHandler.GetTableResName("Schedule")
                strTable = "[" & strQueryPrefix & "tblDomainScanOption" & "]"
                strToConnect = _dataHandler.SingleSQLDbName("Schedule")
            End If
        End If
        strScanProfile = "Delete from " & strTable & " where [Domain Name] = " & NTFSManagerCommon.mGlob.Quotes(strDomainName)
        If NTFSManagerCommon.mGlob.ISEmpty(strReport) = False Then strScanProfile = strScanProfile & " And [Report Name] = " & NTFSManagerCommon.mGlob.Quotes(strReport)
        If NTFSManagerCommon.mGlob.ISEmpty(strTaskName) = False Then strScanProfile = strScanProfile & " And [TaskName] = " & NTFSManagerCommon.mGlob.Quotes(strTaskName)

        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnRet = mGlob.OpenConnection(objConnection, strToConnect)
            If blnRet = True Then
                objRecordSet = CreateObject("ADODB.Recordset")
                blnRstCreated = mGlob.OpenRecordSet(objRecordSet, "Select * from " & strTable & " where 1=2", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
            End If
        Else
            blnRet = mGlob.OpenDBConnectionEx(objConnection, strToConnect)
            If blnRet = True Then
                blnRstCreated = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from " & strTable & " where 1=2")
            End If
        End If
        If blnRet = True Then
            objConnection.Execute(strScanProfile, , mGlob.adExecuteNoRecords)
            If blnRstCreated = True Then
                objRecordSet.AddNew()
                objRecordSet("Domain Name") = strDomainName
                objRecordSet("Scan Option") = iScanOption
                If NTFSManagerCommon.mGlob.ISEmpty(strReport) = False Then objRecordSet("Report Name") = strReport
                If NTFSManagerCommon.mGlob.ISEmpty(strTaskName) = False Then objRecordSet("TaskName") = strTaskName
                objRecordSet.Update()
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordSet, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordSet)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If
L0:
        mGlob.CloseRecordset(objRecordSet, True)
        mGlob.CloseConnection(objConnection)
        Exit Sub
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetDomainScanOption")
        Resume L0
    End Sub
    Public Function GetScanProfileType(ByVal strProfileName As String, ByRef ProfileType As mVariables.ScanProfileTypeEnum) As Boolean
        On Error GoTo L1
        ProfileType = mVariables.ScanProfileTypeEnum.spTypeUnknown
        Dim blnRet As Boolean = False
        Dim objScanProfile As New NTFSManagerDomainScanner.ScanProfile
        With objScanProfile
            If .Initialize(mGlob.CurrentPath(Nothing, True), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "2.0") = True Then
                blnRet = .GetProfileType(strProfileName, ProfileType)
            End If
        End With
L0:
        objScanProfile = Nothing
        Return blnRet
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "GetScanProfileType")
        Resume L0
    End Function

    Public Sub FillTreeWithDomainsEX( _
                ByRef ATTreeView As TreeView _
                , ByRef ABOnlyDomains As Boolean _
                , Optional ByRef ABWithRoot As Boolean = True _
                , Optional ByRef AStr_SelPict As String = "computers" _
                , Optional ByRef AB_Forced As Boolean = False)

        Dim nodDomain As TreeNode = Nothing

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()
        NTFSManagerCommon.mGlob.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        mGlob.Processing = True
        If AB_Forced Then ATTreeView.Nodes.Clear()

        ATTreeView.ImageList = img16by16
        ' The domains below go under the tree's first node: this root, once the tree is empty or cleared.
        If ABWithRoot Then nodDomain = ATTreeView.Nodes.Add("", "Enterprise", "net", "net")

        If ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.BrowserService Then
            LoadDomains(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        ElseIf ADConnectionManager.EnumerationMode = NTFSManagerCommon.mGlob.ServerEnumeration.ActiveDirectory Then
            ADConnectionManager.GetADDomainsEX(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
        End If

        If ABWithRoot Then
            If Not nodDomain Is Nothing Then
                nodDomain.Expand()
                ATTreeView.SelectedNode = nodDomain
            End If
        End If

        mGlob.Processing = False
        NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
End Class
End Namespace
