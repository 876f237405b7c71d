' Fills a Windows Forms TreeView with the domain controllers of one domain, read from the
' application's server tables in either an Access (MDB) file or a SQL Server database, as chosen
' by ADConnectionManager.BackEndDatabase. FillTreeWithComputers_OnlyDC is the entry point: it
' shows a wait cursor and locks painting, then picks a reader by enumeration mode.
' GetComputersInDomain_OnlyDC reads tblServers, first calling the support component to fetch
' servers when the domain query returns no data. AddNodes_OnlyDC reads tblADServers. Both keep
' only rows whose Server Type is DC and add one node per host, either under an existing domain
' node or as the tree's entire top level.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    '********************************************************************************************
    Public Const MAIN_DB As String = "MainDB"

    ''' <summary>
    ''' Reads the DC rows of tblServers for one domain into the tree. The domain comes from
    ''' ANodeDomain.Text when ABWithRoot is True and a node is given, and from AStr_DomainName
    ''' otherwise. The result is set to True at the start and never cleared, so callers get True on
    ''' every exit, including the early return and the logged-error path.
    ''' </summary>
    Function GetComputersInDomain_OnlyDC(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean

        ' ABWithRoot true if added to the root
        ' ABWithRoot false if a domain must be processed
        On Error GoTo ErrorHandler

        Dim loARK As Object
        Dim loConnection As Object = Nothing

        Dim lrsComputers As Object = Nothing
        Dim lnodX As TreeNode
        Dim lintI As Short
        Dim lstrCon As String = String.Empty
        Dim lConTemp As Object = Nothing
        Dim lrsConTemp As Object = Nothing
        Dim ll_strCon As String
        Dim lb_DomainOK As Boolean = False
        Dim lb_bolEntered As Boolean = False
        If ABWithRoot = True And (ANodeDomain Is Nothing) = False Then
            ll_strCon = ANodeDomain.Text
        Else
            ll_strCon = AStr_DomainName
        End If

        GetComputersInDomain_OnlyDC = True

        Select Case ADConnectionManager.BackEndDatabase
            Case mGlob.DatabaseOption.MDB
                lstrCon = NTFS_MDB_COMPUTER_QUERY
            Case mGlob.DatabaseOption.SQL
                lstrCon = "Select * from [MainDBtblServers]"
        End Select

        ' Doubling single quotes keeps the domain name inside the SQL string literal, so a domain
        ' named O'Neil becomes [Domain Name]='O''Neil'.
        lstrCon = lstrCon & " where [Domain Name]='" & Replace(ll_strCon, "'", "''") & "'"

        '//////////////////////////////////////////////////////////////////////////
        If HasData(lstrCon, CType(IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name), String)) = False Then
            loARK = CreateObject("NTFSManagerSupport.ARKInfo")
            With loARK
                .ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    .IsMDB = True
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    .IsMDB = False
                    ' On SQL the condition 1=2 returns no rows but still gives a recordset shaped
                    ' like MainDBtblServers, which is handed to the support component. If it
                    ' cannot be opened, the function returns at once, skipping both the fetch and
                    ' the tree fill.
                    If GetSQLRecordSet(lConTemp, lrsConTemp, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") = False Then Exit Function
                    .rsSQLConnct = lrsConTemp
                End If
                .GetComputersInDomain(ll_strCon, mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)
            End With

            ' The temporary SQL recordset and connection exist only for the fetch, so they are
            ' closed here before the main read opens its own.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(lrsConTemp)
                CloseDBConnectionEx(lConTemp)
            End If
            loARK = Nothing
        End If

        '///////////////////////////////////////////////////
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            loConnection = CreateObject("ADODB.Connection")
            lrsComputers = CreateObject("ADODB.Recordset")

            OpenConnection(loConnection, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            ' A forward-only, read-only cursor is enough because the rows are walked once, from
            ' start to EOF.
            OpenRecordSet(lrsComputers, "Select * from tblServers where [Domain Name]='" & Replace(ll_strCon, "'", "''") & "' and [Server Type]='DC'", loConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(loConnection, "NTFSSecurityManager-" & My.Computer.Name) Then
                OpenRecordsetEx(loConnection, lrsComputers, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(ll_strCon, "'", "''") & "' and [Server Type]='DC'")
            End If
        End If


        '///
        lintI = 0
        ' The domain node is expected to hold a placeholder first child. With no rows, that child
        ' is relabelled and both nodes get the error images. With rows, it is removed before the
        ' hosts are added.
        If ABWithRoot = True And (ANodeDomain Is Nothing) = False Then

            If lrsComputers.EOF Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ANodeDomain.Nodes.Item(0).Remove()
                Do Until lrsComputers.EOF
                    ' The node key is "D" + domain + "\" + host, so host DC01 in domain CORP gets
                    ' the key "DCORP\DC01" and the text "DC01". AStr_SelPict serves as both the
                    ' normal and the selected image unless ABWithSelectedPicture overrides the
                    ' selected one.
                    lnodX = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & lrsComputers("Host Name").value, lrsComputers("Host Name").value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        lnodX.SelectedImageKey = "greencomputersel"
                    End If
                    lrsComputers.MoveNext()
                Loop
            End If
        Else
            ' Without a domain node, the whole top level is replaced, so the tree ends up holding
            ' either only this domain's DCs or a single keyless error node.
            ATree.Nodes.Clear()
            If lrsComputers.EOF Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do Until lrsComputers.EOF
                    lnodX = ATree.Nodes.Add("D" & ll_strCon & "\" & lrsComputers("Host Name").Value, lrsComputers("Host Name").Value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        lnodX.SelectedImageKey = "greencomputersel"
                    End If
                    lrsComputers.MoveNext()
                Loop
            End If
        End If
        '///
Cleanup:
        ' Closes the objects of whichever back end is active. On SQL this also closes the
        ' temporary objects from the fetch step, which were already closed there when that step
        ' ran.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(lrsComputers, True)
            CloseConnection(loConnection)
        Else
            CloseRecordsetEx(lrsComputers)
            CloseDBConnectionEx(loConnection)
            CloseRecordsetEx(lrsConTemp)
            CloseDBConnectionEx(lConTemp)
        End If
        Exit Function
ErrorHandler:
        ' The error is logged with its number and description, then Resume Cleanup sends control
        ' back through the closing code, so the objects are released after a failure too.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain_OnlyDC")
        Resume Cleanup

    End Function


    ''' <summary>
    ''' Entry point for showing a domain's controllers. It dispatches on
    ''' ADConnectionManager.EnumerationMode: BrowserService reads tblServers through
    ''' GetComputersInDomain_OnlyDC, ActiveDirectory first applies binding settings and then reads
    ''' tblADServers, and any other mode reads tblADServers directly. The Finally block restores the
    ''' form, the Processing flag, window painting and the cursor, even when a fill throws.
    ''' </summary>
    Sub FillTreeWithComputers_OnlyDC(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The tree takes the main form's 16x16 image list, which must hold the image keys used
        ' here, such as greencomputer, greencomputersel, domainerror and computererror.
        ATTreeView.ImageList = My.Forms.MainForm.img16by16
        ATTreeView.Refresh()

        ' LockWindowUpdate on the form's handle stops repainting while many nodes are added.
        ' LockWindowUpdate(0) in Finally releases it.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Processing = True
        Try

            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then

                GetComputersInDomain_OnlyDC(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName,
                    ABWithRoot)
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                Dim l_strADomainName As String = String.Empty
                Dim lMDBName As Object = String.Empty
                Dim lbWithBindingOptions As Boolean
                Dim lbIsLocalBinding As Boolean

                If ABWithRoot = True And (ANodeDomain Is Nothing) = False Then
                    l_strADomainName = ANodeDomain.Text
                Else
                    l_strADomainName = AStr_DomainName
                End If

                ' lMDBName stays empty on MDB, and it is used only in the SQL branch, where it
                ' builds the prefixed table name.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then lMDBName = MAIN_DB
                lbWithBindingOptions = ADConnectionManager.GetBindingOptions(l_strADomainName, False, Nothing)
                If lbWithBindingOptions Then
                    ' The shared enumeration credentials are cleared before GetBindingCredentials
                    ' fills them for this domain.
                    ADConnectionManager.ServerEnumUserName = String.Empty
                    ADConnectionManager.ServerEnumPassword = String.Empty
                    lbIsLocalBinding = False

                    ADConnectionManager.GetBindingCredentials(l_strADomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, lbIsLocalBinding)
                    ADConnectionManager.IsLocalBinding = lbIsLocalBinding

                    ' Enumeration runs first, with the credentials and the tree arguments, and
                    ' AddNodes_OnlyDC then reads the table it works on.
                    ADConnectionManager.ShowStatusEnumeration("enumerate", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView,
                            ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                    AddNodes_OnlyDC(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' Without binding options, Zap and ZapSQLTable are called on tblADServers
                        ' with a filter on this domain before the table is read back.
                        Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "[Domain Name]=" & Quotes(l_strADomainName))
                    Else
                        ZapSQLTable("[" & lMDBName & "tblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "[Domain Name]=" & Quotes(l_strADomainName))
                    End If

                    AddNodes_OnlyDC(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                    ' A fill at the tree's top level has no domain node to mark.
                    If ANodeDomain IsNot Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                        ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                        ANodeDomain.ImageKey = "domainerror"
                        ANodeDomain.FirstNode.ImageKey = "computererror"
                        ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                    End If
                End If
            Else
                ' Other enumeration modes read tblADServers as it stands, with no fetch or
                ' clearing step first.
                AddNodes_OnlyDC(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                'If user has selected Domain Controllers and there are no dc's in this 
                'particular domain, the domain node needs to be marked in red indication
                If ANodeDomain IsNot Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If

        Finally
            ATTreeView.FindForm.Enabled = True
            Processing = False
            LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub


    ''' <summary>
    ''' Reads the DC rows of tblADServers for one domain and builds nodes with the same keys,
    ''' placeholder handling and error marking as GetComputersInDomain_OnlyDC. The domain source
    ''' follows the same ABWithRoot rule.
    ''' </summary>
    Sub AddNodes_OnlyDC(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        Dim lrsComputers As New Object
        Dim lConnection As Object = Nothing
        Dim lrsConnection As Object = Nothing
        Dim lnodX As TreeNode
        Dim lintI As Short
        Dim lstrDomainName As String = String.Empty
        Dim lbResult As Boolean = False
        Dim lbWasEnabled As Boolean = False

        Try

            If ABWithRoot = True And (ANodeDomain Is Nothing) = False Then
                lstrDomainName = ANodeDomain.Text
            Else
                lstrDomainName = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                lConnection = CreateObject("ADODB.Connection")
                lrsConnection = CreateObject("ADODB.Recordset")
                lbResult = OpenConnection(lConnection, mGlob.CurrentPath("NTFSManagerMain.lst", True))
            Else
                lbResult = OpenDBConnectionEx(lConnection, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            ' Nothing is queried unless the connection opened. The connection is still closed
            ' below in either case.
            If lbResult Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' lbWasEnabled records whether the recordset opened, and the tree is changed
                    ' only when it did.
                    lbWasEnabled = OpenRecordSet(lrsConnection, "Select * from tblADServers where [Domain Name]='" & Replace(lstrDomainName, "'", "''") & "' and [Server Type]='DC'", lConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                Else
                    lbWasEnabled = OpenRecordsetEx(lConnection, lrsConnection, "Select * from [MainDBtblADServers] where [Domain Name]='" & Replace(lstrDomainName, "'", "''") & "' and [Server Type]='DC'")
                End If

                If lbWasEnabled Then
                    lintI = 0
                    If ABWithRoot = True And (ANodeDomain Is Nothing) = False Then
                        If lrsConnection.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' Removing child 0 drops the placeholder before hosts are added, so
                            ' the domain node ends up holding only real DC nodes.
                            ANodeDomain.Nodes.Item(0).Remove()
                            Do Until lrsConnection.EOF
                                lnodX = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & lrsConnection("Host Name").value, lrsConnection("Host Name").value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    lnodX.SelectedImageKey = "greencomputersel"
                                End If
                                lrsConnection.MoveNext()
                            Loop
                        End If
                    Else
                        ' As in the tblServers reader, a fill without a domain node clears and
                        ' rebuilds the whole top level of the tree.
                        ATree.Nodes.Clear()
                        If lrsConnection.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            Do Until lrsConnection.EOF
                                lnodX = ATree.Nodes.Add("D" & lstrDomainName & "\" & lrsConnection("Host Name").Value, lrsConnection("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    lnodX.SelectedImageKey = "greencomputersel"
                                End If
                                lrsConnection.MoveNext()
                            Loop
                        End If
                    End If
                End If

                ' The recordset is closed only inside the branch where the connection opened,
                ' because only that branch queries it.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(lrsConnection, True)
                Else
                    CloseRecordsetEx(lrsConnection)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(lConnection)
            Else
                CloseDBConnectionEx(lConnection)
            End If

            Exit Sub

        Catch ex As Exception
            ' On any exception, the connection and recordset go to CloseReportDbObjects. The
            ' exception is not rethrown, so FillTreeWithComputers_OnlyDC goes on to its
            ' error-marking check.
            CloseReportDbObjects(lConnection, lrsConnection)
        Finally

        End Try

    End Sub

End Module
End Namespace
