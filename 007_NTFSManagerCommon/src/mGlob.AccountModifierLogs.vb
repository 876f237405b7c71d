' Shows the domain controllers of one domain in a TreeView, copies a grid row into a ListView, and
' appends permission-change entries to Activitylog.log. The tree method reads from an MDB list
' file or a SQL back end, chosen by ADConnectionManager.BackEndDatabase. It first asks a COM
' component to gather the domain's computers when the back end has no rows for that domain. The
' log writers share one sequence: InitModifierLog, a free file number, an append open, the writes,
' then a close block that is also reached on any error. Errors in the tree method are sent to
' WriteToLog, while the log writers jump to their close block without reporting anything.
Partial Public Module mGlob

    ''' <summary>
    ''' The result is set to True before any database work, and no shown path changes it, including
    ''' the early exit and the error path. Callers therefore learn about an empty domain only from
    ''' the tree.
    ''' </summary>
    Public Function GetComputersInDomainOnlyDC(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean

        On Error GoTo L1

        Dim objDomain As Object
        Dim nodServer As TreeNode
        Dim objRS As Object = Nothing
        Dim objConnectionForDom As Object = Nothing
        Dim objRecSQL As Object
        Dim objConnectionSQL As Object
        Dim bInDepth As Boolean
        Dim bIsDCFetched As Boolean
        Dim strDomainName As String
        Dim strQuery As String = String.Empty

        objConnectionSQL = Nothing
        objRecSQL = Nothing
        bIsDCFetched = False

        bInDepth = False

        ' With ABWithRoot True and a node given, the node's text names the domain. Otherwise the
        ' AStr_DomainName argument is used, even when ABWithRoot is True but the node is Nothing.
        If ABWithRoot = True And Not ANodeDomain Is Nothing Then
            strDomainName = ANodeDomain.Text
        Else
            strDomainName = AStr_DomainName
        End If

        GetComputersInDomainOnlyDC = True

        If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
            strQuery = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then
            strQuery = "Select * from [MainDBtblServers]"
        End If
        ' Single quotes are doubled so the name stays inside the SQL literal; for example, ab'c
        ' becomes ab''c.
        Dim strSearchQuery As String = strQuery & " where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"

        ' For MDB the second argument to HasData is the path of the list file; for SQL it is a
        ' connection name built from this machine's name.
        Dim DBPath As String = IIf(ADConnectionManager.BackEndDatabase = DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)

        ' The COM lookup runs only when no row for this domain exists yet, so later calls read
        ' straight from the stored rows.
        If Not HasData(strSearchQuery, DBPath) Then

            objDomain = CreateObject("NTFSManagerSupport.ARKInfo")
            With objDomain
                .ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            End With

            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                objDomain.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then
                objDomain.IsMDB = False

                ' The condition 1=2 matches no rows, so the recordset carries only the column
                ' layout of MainDBtblServers. If it cannot be opened, the function exits still
                ' returning True, and the tree is left untouched.
                If Not GetSQLRecordSet(objConnectionSQL, objRecSQL, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then
                    Exit Function
                End If
                objDomain.rsSQLConnct = objRecSQL

            End If
            ' The MDB list path is passed in both modes; for SQL the component also holds the
            ' empty recordset set just above.
            objDomain.GetComputersInDomain(strDomainName, CurrentPath("NTFSManagerMain.lst", True), 0)

            If ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then
                CloseRecordsetEx(objRecSQL)
                CloseDBConnectionEx(objConnectionSQL)
            End If

            objDomain = Nothing

        End If
        ' This second query keeps only rows whose Server Type is 'DC'. The MDB read is
        ' forward-only and read-only, so rows can be walked once with MoveNext.
        If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
            objConnectionForDom = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")
            OpenConnection(objConnectionForDom, CurrentPath("NTFSManagerMain.lst", True))
            OpenRecordSet(objRS, "Select * from tblServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "' and [Server Type]='DC'", objConnectionForDom, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then
            If OpenDBConnectionEx(objConnectionForDom, "NTFSSecurityManager-" & My.Computer.Name) Then
                OpenRecordsetEx(objConnectionForDom, objRS, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "' and [Server Type]='DC'")
            End If
        End If

        Dim i As Short = 0
        ' In root mode the domain node is expected to already hold a first child, which acts as a
        ' placeholder. In the other mode the tree's top level is replaced.
        If ABWithRoot = True And Not ANodeDomain Is Nothing Then

            ' With no rows, the placeholder child is reused as the message node, and both nodes
            ' get error images. With rows, the placeholder is removed before any server is added.
            If objRS.EOF Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ANodeDomain.Nodes.Item(0).Remove()
                ' Each node key is "D", the domain text, a backslash and the host name; domain
                ' CORP with host SRV1 gives key DCORP\SRV1 and text SRV1.
                Do Until objRS.EOF
                    'The textvalue is avoid D<domainname> Since all computer belongs to a single domain.
                    nodServer = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & objRS("Host Name").value, objRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture = True Then
                        nodServer.SelectedImageKey = "greencomputersel"
                    End If
                    objRS.MoveNext()
                Loop
            End If
        Else
            ' Clear drops every top-level node first. An empty result leaves exactly one message
            ' node with an empty key.
            ATree.Nodes.Clear()
            If objRS.EOF Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do Until objRS.EOF
                    'The textvalue is avoid D<domainname> Since all computer belongs to a single domain.
                    nodServer = ATree.Nodes.Add("D" & strDomainName & "\" & objRS("Host Name").Value, objRS("Host Name").Value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture = True Then
                        nodServer.SelectedImageKey = "greencomputersel"
                    End If
                    objRS.MoveNext()
                Loop
            End If
        End If
' Both normal completion and the error handler end here, so the read objects and the SQL helper
' objects are released on each path.
L0:
        CloseReportDbObjects(objConnectionForDom, objRS)
        CloseRecordsetEx(objRecSQL)
        CloseDBConnectionEx(objConnectionSQL)
        Exit Function
L1:
        ' The module and method names go to the log before Resume L0 runs the cleanup.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainOnlyDC")
        Resume L0
    End Function
    ''' <summary>
    ''' There is no error handler, so a cell whose Value is Nothing raises on ToString back to the
    ''' caller.
    ''' </summary>
    Public Sub AddSelectedRowsToListView(ByRef objlistview As ListView, ByRef row As DataGridViewRow)

        ' Cell 0 serves as both key and caption, and the image key is empty.
        Dim Item As ListViewItem = objlistview.Items.Add(row.Cells(0).Value.ToString, row.Cells(0).Value.ToString, "")
        ' A newly added item holds one subitem for its own text, so Count is 1 and the Else branch
        ' runs. That branch puts cell 1 as text and cell 2 as Tag at index 1.
        If Item.SubItems.Count > 1 Then
            Item.SubItems.Item(0).Text = row.Cells(1).Value.ToString
            Item.SubItems.Item(0).Tag = row.Cells(2).Value.ToString
        Else
            Dim subItm As New ListViewItem.ListViewSubItem
            subItm.Text = row.Cells(1).Value.ToString
            subItm.Tag = row.Cells(2).Value.ToString
            Item.SubItems.Insert(1, subItm)

        End If

    End Sub

    ''' <summary>
    ''' On success, a status header is written and then any messages, each indented two spaces. On
    ''' failure, an Errors heading precedes the list. A Nothing list raises after the first two
    ''' lines are written, and the handler then only closes the file.
    ''' </summary>
    Public Sub TaskStatusReport(ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
        On Error GoTo L1


        InitModifierLog()

        Dim intModifierFile As Short

        ' FreeFile returns an unused file number. Append mode creates the log file if it is
        ' missing and writes at its end.
        intModifierFile = FreeFile()
        FileOpen(intModifierFile, CurrentPath("Activitylog.log", True), OpenMode.Append)

        If IsErrorFreeStatus = True Then
            PrintLine(intModifierFile, "Task Status: ")
            PrintLine(intModifierFile, Space(2) & "Task Completed Successfully")
            If ErrorDescription.Count <> 0 Then

                For Each Page As String In ErrorDescription

                    PrintLine(intModifierFile, Space(2) & Page)

                Next
            End If

        Else
            PrintLine(intModifierFile, "Task Status: ")
            PrintLine(intModifierFile, Space(2) & "Task completed with the following errors.")
            PrintLine(intModifierFile, "Errors: ")

            For Each Page As String In ErrorDescription

                PrintLine(intModifierFile, Space(2) & Page)

            Next
        End If

L0:

        ' A nonzero file number converts to True; zero means the error came before FreeFile
        ' assigned one, so there is nothing to close.
        If intModifierFile Then
            FileClose(intModifierFile)
        End If

        Exit Sub
L1:
        ' Any error lands here and resumes at the close block, so a failed write leaves a partial
        ' entry and nothing is reported.
        Resume L0
    End Sub

    Public Sub RemoveBasicAccountModifierLog(ByVal permissionsession As String, ByVal path As String, ByVal Accountname As String, ByVal status As String)
        '@The procedure is used to update the basic remove account info in log file dat.log '


        On Error GoTo L1

        InitModifierLog()

        Dim intModifierFile As Short

        intModifierFile = FreeFile()
        FileOpen(intModifierFile, CurrentPath("Activitylog.log", True), OpenMode.Append)


        ' A null or empty session writes no header block. Otherwise a blank line, the marker and
        ' the action line open a new entry in the log.
        If String.IsNullOrEmpty(permissionsession) Then
            PrintLine(intModifierFile, permissionsession)
        Else
            PrintLine(intModifierFile, " ")
            PrintLine(intModifierFile, "<Modify Permissions>")
            PrintLine(intModifierFile, "Action performed:" & Space(1) & permissionsession)
        End If
        ' Print adds no line break, so the label, the MM-DD-YYYY date and the hh:mm:ss time end up
        ' on one line. The format 0# pads to two digits, turning 7 into 07.
        Print(intModifierFile, "Date and Time:")
        Print(intModifierFile, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(intModifierFile, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(intModifierFile, "Folder\File path:" & Space(1) & path)
        PrintLine(intModifierFile, "Accountname:" & Space(1) & Accountname)

        'status
        PrintLine(intModifierFile, "Task Status: ")
        PrintLine(intModifierFile, Space(2) & status)

L0:

        If intModifierFile Then
            FileClose(intModifierFile)
        End If

        Exit Sub
L1:
        Resume L0
    End Sub

    ''' <summary>
    ''' Follows the same entry layout as the basic remove log, adding permissions, access control
    ''' type and apply-to lines before the status.
    ''' </summary>
    Public Sub RemoveAdvancedAccountModifierLog(ByVal permissionsession As String, ByVal path As String, ByVal Accountname As String, ByVal permissions As String, ByVal ACEtype As String, ByVal Applyonto As String, ByVal status As String)
        '@The procedure is used to update the advanced remove account info in log file dat.log '


        On Error GoTo L1

        InitModifierLog()

        Dim intModifierFile As Short

        intModifierFile = FreeFile()
        FileOpen(intModifierFile, CurrentPath("Activitylog.log", True), OpenMode.Append)


        If String.IsNullOrEmpty(permissionsession) Then
            PrintLine(intModifierFile, permissionsession)
        Else
            PrintLine(intModifierFile, " ")
            PrintLine(intModifierFile, "<Modify Permissions>")
            PrintLine(intModifierFile, "Action performed:" & Space(1) & permissionsession)
        End If
        Print(intModifierFile, "Date and Time:")
        Print(intModifierFile, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(intModifierFile, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(intModifierFile, "Folder\File path:" & Space(1) & path)
        PrintLine(intModifierFile, "Accountname:" & Space(1) & Accountname)
        PrintLine(intModifierFile, "Permissions:" & Space(1) & permissions)
        PrintLine(intModifierFile, "Access Control Type:" & Space(1) & ACEtype)
        PrintLine(intModifierFile, "Apply To:" & Space(1) & Applyonto)


        'status
        PrintLine(intModifierFile, "Task Status: ")
        PrintLine(intModifierFile, Space(2) & status)

L0:

        If intModifierFile Then
            FileClose(intModifierFile)
        End If

        Exit Sub
L1:
        Resume L0
    End Sub

    ''' <summary>
    ''' Unlike the remove logs, this one writes no Task Status block. Each account goes on its own
    ''' line, indented three spaces.
    ''' </summary>
    Public Sub AddAccountsModifierLog(ByVal permissionsession As String, ByVal path As String, ByVal Accountlist As List(Of String), ByVal Permissions As String, Optional ByVal Applyonto As String = "This folder, Subfolders and files")
        '@The procedure is used to update the basic add account info in log file dat.log '

        On Error GoTo L1

        InitModifierLog()

        Dim intModifierFile As Short
        Dim Account As String

        intModifierFile = FreeFile()
        FileOpen(intModifierFile, CurrentPath("Activitylog.log", True), OpenMode.Append)


        If String.IsNullOrEmpty(permissionsession) Then
            ' Print is used here instead of PrintLine, so the Date and Time label continues on the
            ' same line as this output.
            Print(intModifierFile, permissionsession)
        Else
            PrintLine(intModifierFile, " ")
            PrintLine(intModifierFile, "<Modify Permissions>")
            PrintLine(intModifierFile, "Action performed:" & Space(1) & permissionsession)
        End If
        Print(intModifierFile, "Date and Time:")
        Print(intModifierFile, Format(DateAndTime.Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(DateAndTime.Year(Now), "####"))
        PrintLine(intModifierFile, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(DateAndTime.Second(Now), "0#"))
        PrintLine(intModifierFile, "Folder\File path:" & Space(1) & path)
        PrintLine(intModifierFile, "Accounts:")
        ' A Nothing account list raises at this loop after the path line is written, leaving the
        ' entry without its permissions line.
        For Each Account In Accountlist
            PrintLine(intModifierFile, Space(3) & Account)
        Next
        PrintLine(intModifierFile, "Permissions:" & Space(1) & Permissions)

L0:

        If intModifierFile Then
            FileClose(intModifierFile)
        End If

        Exit Sub
L1:
        Resume L0
    End Sub

End Module
