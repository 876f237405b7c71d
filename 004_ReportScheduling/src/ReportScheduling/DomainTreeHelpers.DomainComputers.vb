' Fills a Windows Forms TreeView with the computers stored for one domain in the servers table of
' the back end chosen by ADConnectionManager, which is an Access MDB file or a SQL Server
' connection. GetComputersInDomain first asks HasData whether the table has any rows for the
' domain. If it has none, the method runs the NTFSManagerSupport.ARKInfo COM object's own
' GetComputersInDomain before reading the rows back. Each row becomes a node keyed "D" & domain &
' "\" & host, placed under a group node when a domain node is given and at the tree root
' otherwise. Both the normal path and the error handler reach label L0, where the recordsets and
' connections are closed.
Option Strict Off
Option Explicit On

Imports Pelvera.NTFSManager.Common

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Serves as the key and Tag of the domain-controller group node, and is also the exact "Server
    ''' Type" value that sends a row into that group.
    ''' </summary>
    Public Const DC_KEY As String = "DC"
    ''' <summary>
    ''' Key and Tag of the group node for every row whose "Server Type" is not exactly DC_KEY.
    ''' </summary>
    Public Const WK_KEY As String = "WKC"
    Public Const DC_TEXT As String = "Domain Controllers"
    Public Const WK_TEXT As String = "Servers/Workstations"
    ''' <summary>
    ''' Used only for the HasData check on the MDB back end; the MDB read further down builds its
    ''' own query on tblServers.
    ''' </summary>
    Public Const NTFS_MDB_COMPUTER_QUERY As String = "Select * from [tblServers]"

    ''' <summary>
    ''' AStr_SelPict is used as both the normal and the selected image key of each computer node.
    ''' AStr_DomainName is read only when ABWithRoot is False or ANodeDomain is Nothing. On the
    ''' rooted path, ANodeDomain's first child is expected to be a placeholder that is either
    ''' relabelled or removed.
    ''' </summary>
    Public Function GetComputersInDomain(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo L1
        Dim Conn_SQL, Conn As Object
        Dim Rs_SQL, Rs As Object
        Dim Obj_ARKInfo As Object
        Dim Str_Qry As String
        Dim Str_Domain As String
        Dim Str_ServerType As String
        Dim Bo_ProgressDone As Boolean
        Dim Traverse_ComputerNode As TreeNode
        Dim Traverse_DomainNode As TreeNode
        Dim I As Short

        Conn_SQL = Nothing
        Rs_SQL = Nothing
        Bo_ProgressDone = False

        ' With a root node, the domain comes from the node text, so the query and the node keys
        ' below use the same name.
        If ABWithRoot And (Not ANodeDomain Is Nothing) Then
            Str_Domain = ANodeDomain.Text
        Else
            Str_Domain = AStr_DomainName
        End If

        ' Set before any database work, and nothing below sets it again. An exit at the SQL setup
        ' or a logged error after this point therefore still returns True.
        GetComputersInDomain = True

        ''Open shared computers database.
        ''Retrieve computer/server belong to selected domain
        Dim Str_Query_SSM As String

        Str_Query_SSM = String.Empty

        ' If the back end is neither option, the query prefix stays empty, and only the WHERE
        ' clause is sent to HasData.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Str_Query_SSM = NTFS_MDB_COMPUTER_QUERY
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            Str_Query_SSM = "Select * from [" & "MainDBtblServers" & "]"
        End If

        ' Single quotes are doubled for the SQL literal, so a domain O'Neil becomes ... where
        ' [Domain Name]='O''Neil'.
        Str_Qry = Str_Query_SSM & " where [" & "Domain Name" & "]" & "=" & "'" & Replace(Str_Domain, "'", "''") & "'"

        ' IIf evaluates both of its branches, so CurrentPath runs even on the SQL back end.
        ' HasData receives either the MDB path or the connection name "NTFSSecurityManager-" plus
        ' the machine name.
        If HasData(Str_Qry, IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager" & "-" & My.Computer.Name)) = False Then

            Obj_ARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")

            With Obj_ARKInfo
                .ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    .IsMDB = True
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    .IsMDB = False

                    ' "where 1=2" matches no rows, so this opens an empty recordset that carries
                    ' only the table's columns. It is handed to ARKInfo through rsSQLConnct.
                    If GetSQLRecordSet(Conn_SQL, Rs_SQL, "NTFSSecurityManager" & "-" & My.Computer.Name, "Select * from [" & "MainDBtblServers" & "] where 1=2") = False Then
                        Exit Function
                    End If
                    .rsSQLConnct = Rs_SQL
                End If

                ' The MDB path is passed on both back ends. This call has to finish before the
                ' read below, which only sees rows already in the table.
                Call .GetComputersInDomain(Str_Domain, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)
            End With

            ' Closed here on the SQL path; they are closed again at L0, which matters when an
            ' error skips this step.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(Rs_SQL)
                CloseDBConnectionEx(Conn_SQL)
            End If

            Obj_ARKInfo = Nothing
        End If

        ' The read query repeats the domain filter from the HasData query, so it returns the rows
        ' that check looked for, plus any rows added in between.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Conn = CreateObject("ADODB.Connection")
            Rs = CreateObject("ADODB.Recordset")

            OpenConnection(Conn, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))
            OpenRecordSet(Rs, "Select * from tblServers where [" & "Domain Name" & "]" & "=" & "'" & Replace(Str_Domain, "'", "''") & "'", Conn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ' If the SQL connection does not open, Rs stays Nothing. The first EOF read then
            ' raises an error, and the handler logs it and resumes at cleanup.
            If OpenDBConnectionEx(Conn, "NTFSSecurityManager" & "-" & My.Computer.Name) = True Then
                OpenRecordsetEx(Conn, Rs, "Select * from [" & "MainDBtblServers" & "] where [" & "Domain Name" & "]" & "=" & "'" & Replace(Str_Domain, "'", "''") & "'")
            End If
        End If

        I = 0
        If ABWithRoot And (Not ANodeDomain Is Nothing) Then
            ' An empty result keeps the placeholder child and relabels it, and the domain and
            ' placeholder get error images.
            If Rs.EOF Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ''Firstly remove the dummy node added.
                ANodeDomain.Nodes.Item(0).Remove()

                Do While Not (Rs.EOF)
                    ' A null "Server Type" gives an empty string here, so that row goes into the
                    ' WKC group.
                    Str_ServerType = Rs("Server Type").value.ToString
                    If Str_ServerType = DC_KEY Then
                        If Not (ANodeDomain Is Nothing) Then
                            If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                Traverse_DomainNode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                Traverse_DomainNode.Tag = DC_KEY
                            End If

                            ' Domain CORP and host FS01 give the key "DCORP\FS01". The ContainsKey
                            ' check skips a host already present, so reloading or repeated rows
                            ' add no duplicates.
                            If Not ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & Rs("Host Name").value) Then
                                Traverse_ComputerNode = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & Rs("Host Name").value, Rs("Host Name").value, AStr_SelPict, AStr_SelPict)
                                Traverse_ComputerNode.Tag = "server"
                                If ABWithSelectedPicture = True Then
                                    Traverse_ComputerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ATree.Nodes.Add("D" & Str_Domain & "\" & Rs("Host Name").value, Rs("Host Name").value, AStr_SelPict, AStr_SelPict)
                            ATree.Nodes.Item("D" & Str_Domain & "\" & Rs("Host Name").value).Tag = "server"
                        End If
                    Else
                        If Not (ANodeDomain Is Nothing) Then
                            If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                Traverse_DomainNode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                Traverse_DomainNode.Tag = WK_KEY
                            End If

                            If Not ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & Rs("Host Name").value) Then
                                Traverse_ComputerNode = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & Rs("Host Name").value, Rs("Host Name").value, AStr_SelPict, AStr_SelPict)
                                Traverse_ComputerNode.Tag = "server"
                                If ABWithSelectedPicture = True Then
                                    Traverse_ComputerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ATree.Nodes.Add("D" & Str_Domain & "\" & Rs("Host Name").value, Rs("Host Name").value, AStr_SelPict, AStr_SelPict)
                            ATree.Nodes.Item("D" & Str_Domain & "\" & Rs("Host Name").value).Tag = "server"
                        End If
                    End If

                    Rs.MoveNext()
                Loop
            End If
        Else
            ' The whole tree is cleared before the flat or grouped list is built. The message node
            ' added on an empty result has an empty key.
            ATree.Nodes.Clear()
            If Rs.EOF Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                ' This loop serves ABWithRoot False. When ANodeDomain is given, rows are still
                ' grouped under it, otherwise they go straight to the root.
                Do While Not (Rs.EOF)
                    Str_ServerType = Rs("Server Type").value.ToString
                    If Str_ServerType = DC_KEY Then
                        If Not (ANodeDomain Is Nothing) Then
                            If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                Traverse_DomainNode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                Traverse_DomainNode.Tag = DC_KEY
                            End If

                            If Not ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & Rs("Host Name").value) Then
                                Traverse_ComputerNode = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & Rs("Host Name").value, Rs("Host Name").value, AStr_SelPict, AStr_SelPict)
                                Traverse_ComputerNode.Tag = "server"

                                If ABWithSelectedPicture = True Then
                                    Traverse_ComputerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' No ContainsKey check is made here, so a repeated host adds a second
                            ' root node under the same key. Item(key) then finds the first such
                            ' node when the Tag is set.
                            Traverse_ComputerNode = ATree.Nodes.Add("D" & Str_Domain & "\" & Rs("Host Name").value, Rs("Host Name").value, AStr_SelPict, AStr_SelPict)
                            ATree.Nodes.Item("D" & Str_Domain & "\" & Rs("Host Name").value).Tag = "server"
                            If ABWithSelectedPicture = True Then
                                Traverse_ComputerNode.SelectedImageKey = "greencomputersel"
                            End If
                        End If
                    Else
                        If Not (ANodeDomain Is Nothing) Then
                            If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                ' This path labels the WKC group "Workstation(s)" instead of
                                ' WK_TEXT.
                                Traverse_DomainNode = ANodeDomain.Nodes.Add(WK_KEY, "Workstation(s)")
                                Traverse_DomainNode.Tag = WK_KEY
                            End If

                            If Not ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & Rs("Host Name").value) Then
                                Traverse_ComputerNode = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & Rs("Host Name").value, Rs("Host Name").value, AStr_SelPict, AStr_SelPict)
                                Traverse_ComputerNode.Tag = "server"
                                If ABWithSelectedPicture = True Then
                                    Traverse_ComputerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            Traverse_ComputerNode = ATree.Nodes.Add("D" & Str_Domain & "\" & Rs("Host Name").value, Rs("Host Name").value, AStr_SelPict, AStr_SelPict)
                            ATree.Nodes.Item("D" & Str_Domain & "\" & Rs("Host Name").value).Tag = "server"
                            If ABWithSelectedPicture = True Then
                                Traverse_ComputerNode.SelectedImageKey = "greencomputersel"
                            End If
                        End If
                    End If

                    Rs.MoveNext()
                Loop
            End If
        End If

' Rs_SQL and Conn_SQL start as Nothing, so on the MDB path the first two close calls receive
' Nothing.
L0:
        ' The scan objects are still open here only when the scan did not reach its own cleanup.
        CloseRecordsetEx(Rs_SQL)
        CloseDBConnectionEx(Conn_SQL)
        ' Each back end is closed with its own helpers, matching how Rs and Conn were opened
        ' above.
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(Rs, True)
            CloseConnection(Conn)
        Else
            CloseRecordsetEx(Rs)
            CloseDBConnectionEx(Conn)
        End If

        Exit Function
L1:
        ' Resume L0 clears the error and routes a failure through the same cleanup as a normal
        ' finish, so no connection is left open.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain")
        Resume L0
    End Function

End Module
End Namespace
