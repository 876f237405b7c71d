' Fills a Windows Forms tree with the servers and workstations stored for one domain, and appends
' a plain-text record of a permission copy to an activity log. AddNodes picks its data source from
' ADConnectionManager.BackEndDatabase: a local list file reached through late-bound ADODB objects,
' or a database connection opened by name. It opens its own connection and recordset, sorts each
' row under a domain-controller or workstation group node, and closes both objects before
' returning. Copypermissionlognew uses classic file-number I/O and closes the log on both normal
' and error exit.
Imports System.Windows.Forms

Partial Public Module mGlob

    ''' <summary>
    ''' The domain comes from the node's text when ABWithRoot is set and a node is passed, otherwise
    ''' from AStr_DomainName. Host nodes are keyed "D" + domain + "\" + host. For example, domain
    ''' CORP and host FS01 give the key "DCORP\FS01", and the ContainsKey checks use that key to
    ''' skip repeated rows for the same host. Errors are swallowed, so a failure can leave the tree
    ''' partly filled.
    ''' </summary>
    Public Sub AddNodes(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim LConn As Object = New Object
        Dim LConn_Child As Object = Nothing
        Dim LRs As Object = Nothing
        Dim LRs_Child As Object = Nothing
        Dim LStr_Child As String
        Dim LSNode As TreeNode
        Dim LSub_Node As TreeNode
        Dim LBOpnSuccess As Boolean = False
        Dim LROpenSuccess As Boolean = False
        Dim LStr_TGet As String = String.Empty
        Dim LItm_Enum As Short
        Try
            ' Both conditions must hold to use the node's text. An empty or missing
            ' AStr_DomainName simply matches whatever rows have that domain value.
            If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                LStr_TGet = ANodeDomain.Text
            Else
                LStr_TGet = AStr_DomainName
            End If
            ' The MDB back end opens the file from CurrentPath with ADODB objects created at run
            ' time. The other back end opens a connection whose name ends with this computer's
            ' name.
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                LConn_Child = CreateObject("ADODB.Connection")
                LRs_Child = CreateObject("ADODB.Recordset")
                LBOpnSuccess = OpenConnection(LConn_Child, CurrentPath("NTFSManagerMain.lst", True))
            Else
                LBOpnSuccess = OpenDBConnectionEx(LConn_Child, "NTFSSecurityManager-" & My.Computer.Name)
            End If
            If LBOpnSuccess = True Then
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    ' Doubling single quotes keeps a name like O'Neil valid inside the SQL
                    ' literal, where it becomes O''Neil.
                    LROpenSuccess = OpenRecordSet(LRs_Child, "Select distinct * from tblADServers where [Domain Name]='" & Replace(LStr_TGet, "'", "''") & "'", LConn_Child, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                Else
                    LROpenSuccess = OpenRecordsetEx(LConn_Child, LRs_Child, "Select distinct * from [MainDBtblADServers] where [Domain Name]='" & Replace(LStr_TGet, "'", "''") & "'")
                End If
                If LROpenSuccess = True Then
                    LItm_Enum = 0
                    If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                        ' With no matching rows, the domain node's existing first child is
                        ' relabelled as the message. Both nodes get error images, so this branch
                        ' expects that child to exist.
                        If LRs_Child.EOF = True Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' When rows exist, the first child is dropped before any host is
                            ' added, so the group nodes built below become the only children.
                            ANodeDomain.Nodes.RemoveAt(0)
                            While (LRs_Child.EOF = False)
                                LStr_Child = LRs_Child("Server Type").value.ToString
                                ' Only a Server Type equal to DC_KEY counts as a domain
                                ' controller. Any other value, including an empty one, goes under
                                ' the workstation group.
                                If LStr_Child = DC_KEY Then
                                    If Not ANodeDomain Is Nothing Then
                                        ' The group node is created on the first matching row,
                                        ' with key and tag both DC_KEY, so later rows find it by
                                        ' key.
                                        If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
                                            LSNode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            LSNode.Tag = DC_KEY
                                        End If
                                        If Not ANodeDomain Is Nothing And ANodeDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & LRs_Child("Host Name").value) = False Then
                                            LSub_Node = ANodeDomain.Nodes(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & LRs_Child("Host Name").value, LRs_Child("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            LSub_Node.Tag = "server"
                                            ' When requested, the selected image is overridden for
                                            ' this host only. The normal image stays AStr_SelPict.
                                            If ABWithSelectedPicture = True Then
                                                LSub_Node.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ' With no domain node, the host goes straight to the
                                        ' tree's top level, keyed with the domain text taken from
                                        ' LStr_TGet.
                                        ATree.Nodes.Add("D" & LStr_TGet & "\" & LRs_Child("Host Name").value, LRs_Child("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                Else
                                    If Not ANodeDomain Is Nothing Then
                                        If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
                                            LSNode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                            LSNode.Tag = WK_KEY
                                        End If
                                        If ANodeDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & LRs_Child("Host Name").value) = False Then
                                            LSub_Node = ANodeDomain.Nodes(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & LRs_Child("Host Name").value, LRs_Child("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            LSub_Node.Tag = "server"
                                            If ABWithSelectedPicture = True Then
                                                LSub_Node.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & LStr_TGet & "\" & LRs_Child("Host Name").value, LRs_Child("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                End If
                                LRs_Child.MoveNext()
                            End While
                        End If
                    Else
                        ' Without a root, the tree's top-level nodes are cleared first. An empty
                        ' result then leaves a single message node with an empty key and the
                        ' "domainerror" image.
                        ATree.Nodes.Clear()
                        If LRs_Child.EOF = True Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            ' This loop repeats the grouping above. Hosts land under the domain
                            ' node when one was passed, otherwise at the top level.
                            While (LRs_Child.EOF = False)
                                LStr_Child = LRs_Child("Server Type").value.ToString
                                If LStr_Child = DC_KEY Then
                                    If Not ANodeDomain Is Nothing Then
                                        If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
                                            LSNode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            LSNode.Tag = DC_KEY
                                        End If
                                        If ANodeDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & LRs_Child("Host Name").value) = False Then
                                            LSub_Node = ANodeDomain.Nodes(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & LRs_Child("Host Name").value, LRs_Child("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            LSub_Node.Tag = "server"
                                            If ABWithSelectedPicture = True Then
                                                LSub_Node.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & LStr_TGet & "\" & LRs_Child("Host Name").value, LRs_Child("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                Else
                                    If Not ANodeDomain Is Nothing Then
                                        If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
                                            LSNode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                            LSNode.Tag = WK_KEY
                                        End If
                                        If ANodeDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & LRs_Child("Host Name").value) = False Then
                                            LSub_Node = ANodeDomain.Nodes(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & LRs_Child("Host Name").value, LRs_Child("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            LSub_Node.Tag = "server"
                                            If ABWithSelectedPicture = True Then
                                                LSub_Node.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & LStr_TGet & "\" & LRs_Child("Host Name").value, LRs_Child("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                End If
                                LRs_Child.MoveNext()
                            End While
                        End If
                    End If
                End If
                ' The recordset is closed only when the connection opened. The connection close
                ' below runs either way.
                If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                    CloseRecordset(LRs_Child, True)
                Else
                    CloseRecordsetEx(LRs_Child)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                CloseConnection(LConn_Child)
            Else
                CloseDBConnectionEx(LConn_Child)
            End If
        Catch exp As Exception
            ' The open-success flag tells CloseReportDbObjects whether the connection was opened.
            ' The locals are then released, and the exception is not rethrown.
            CloseReportDbObjects(LConn_Child, LRs_Child, True, LBOpnSuccess)
            If Not LConn_Child Is Nothing Then
                LConn_Child = Nothing
            End If
            If Not LRs_Child Is Nothing Then
                LRs_Child = Nothing
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Appends one block to Activitylog.log: the task title, template name, timestamp, selected
    ''' options, source and target paths, and each checked access entry, numbered from 1.
    ''' </summary>
    Public Sub Copypermissionlognew(ByVal Managertask As String, ByVal sourcepathlst As List(Of String), ByVal targetpathlst As List(Of String), ByVal selectedAccountlist As ListView, ByVal Reportname As String, ByVal selectedoptions As List(Of String))
        ' Any run-time error jumps to ErrHandler, which resumes at CloseLog. This means the log
        ' file is closed even when writing fails partway.
        On Error GoTo ErrHandler
        Dim sourceitm As String = Nothing
        Dim targetitm As String = Nothing
        Dim accessitm As String = Nothing
        Dim Accitm As String = Nothing
        Dim colcnt As Integer
        Dim iCount As Short
        Dim Accitem As ListViewItem
        InitModifierLog()
        ' FreeFile returns a file number not in use. Opening in Append mode creates the log if it
        ' is absent and otherwise writes after its existing content.
        iCount = CShort(FreeFile())
        FileOpen(iCount, CurrentPath("Activitylog.log", True), OpenMode.Append)
        PrintLine(iCount, "")
        PrintLine(iCount, Managertask)
        PrintLine(iCount, "Template Name:" & Space(1) & Reportname)
        Print(iCount, "Date and Time:")
        ' Print writes no line break, so the date and the time that follows share one line. The
        ' month and day are padded to two digits, so month 3 and day 7 print as "03-07".
        Print(iCount, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(iCount, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(iCount, "Selected options:")
        For Each selectedoption As String In selectedoptions
            PrintLine(iCount, Space(3) & selectedoption)
        Next
        PrintLine(iCount, "Source Folder\File path:")
        For Each sourceitm In sourcepathlst
            PrintLine(iCount, Space(3) & sourceitm)
        Next
        PrintLine(iCount, "Target Folder(s)\File(s) path:")
        For Each targetitm In targetpathlst
            PrintLine(iCount, Space(3) & targetitm)
        Next
        PrintLine(iCount, "Selected Permissions/Access control entries:")
        ' The counter advances only for checked items, so numbering has no gaps even when
        ' unchecked rows sit between them.
        colcnt = 1
        For Each Accitem In selectedAccountlist.CheckedItems
            Accitm = Accitem.Text.Trim()
            accessitm = Accitem.SubItems(1).Text
            sourceitm = Accitem.SubItems(2).Text
            ' Items with exactly five columns log the target text from column index 4, skipping
            ' index 3. For example, this gives "1.Users-->Read-->C:\Src-->D:\Dst". Any other
            ' column count logs only three fields, and at least three columns are read in every
            ' case.
            If Accitem.SubItems.Count() = 5 Then
                targetitm = Accitem.SubItems(4).Text
                PrintLine(iCount, colcnt & "." & Accitm & "-->" & accessitm & "-->" & sourceitm & "-->" & targetitm)
                colcnt = colcnt + 1
            Else
                PrintLine(iCount, colcnt & "." & Accitm & "-->" & accessitm & "-->" & sourceitm)
                colcnt = colcnt + 1
            End If
        Next
CloseLog:
        ' iCount stays 0 until FreeFile has run, so an error raised before that point skips
        ' FileClose.
        If iCount <> 0 Then
            FileClose(iCount)
        End If
        Exit Sub
ErrHandler:
        ' Resume clears the error state and continues at CloseLog, so the caller never sees the
        ' failure.
        Resume CloseLog
    End Sub
End Module
