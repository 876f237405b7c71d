' Stores and reads one scan-option value per domain, optionally narrowed by report and task, in
' tblDomainScanOption. It uses either an MDB file or a SQL back end, chosen by
' ADConnectionManager.BackEndDatabase, and either the Schedule or the TempScheduleInfo store,
' chosen by a flag. The tree helpers keep TreeView check boxes consistent: child setters push a
' check state down and return how many nodes changed, while parent setters recompute an ancestor's
' state from whether all its direct children are checked. Other helpers copy the selected node and
' the parent form's settings into the shared GObj_DataHandler or a collector object, and the last
' functions validate file and server names.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Data.Common
Imports System.Data.SqlClient
Imports NTFSManagerCommon
Imports ReportScheduling.StartupHelpers
Imports Pelvera.NTFSManager.DynamicAccessControl

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Replaces the stored scan option for a domain by first deleting matching rows and then
    ''' inserting one new row, so repeated calls with the same domain, report and task leave a
    ''' single row. When strReport or strTaskName is empty, the delete is not narrowed by that
    ''' column, so every row for the domain goes, and the new row leaves that column unset. Errors
    ''' are logged and execution resumes at CleanUp.
    ''' </summary>
    Public Sub SetDomainScanOption(ByRef strDomainName As String, ByRef iScanOption As Short, Optional ByVal strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False)

        On Error GoTo ErrHandler

        Dim ADORS As Object
        Dim ADOCN As Object

        Dim blnDBOpen As Boolean
        Dim sSQLStr As String
        Dim blnADODBOpen As Boolean
        Dim strCurrentDbName As String
        Dim strTableName As String
        Dim _baseTableResName As String = String.Empty

        ' The MDB back end uses the bare table name and a database file name. Other back ends wrap
        ' the table in brackets with a prefix from GetTableResName and use SingleSQLDbName.
        ' blnFromSchedule selects the TempScheduleInfo store instead of Schedule.
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            If blnFromSchedule Then
                strTableName = "tblDomainScanOption"
                strCurrentDbName = GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strTableName = "tblDomainScanOption"
                strCurrentDbName = GObj_DataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule Then
                _baseTableResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                strTableName = "[" + _baseTableResName + "tblDomainScanOption]"
                strCurrentDbName = GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                _baseTableResName = GObj_DataHandler.GetTableResName("Schedule")
                strTableName = "[" + _baseTableResName + "tblDomainScanOption]"
                strCurrentDbName = GObj_DataHandler.SingleSQLDbName("Schedule")
            End If
        End If

        ' The filter always has the domain, and is narrowed by report and task only when those
        ' arguments are non-empty.
        sSQLStr = "Delete from " + strTableName + " where [Domain Name] = " + Quotes(strDomainName)

        If Not ISEmpty(strReport) Then
            sSQLStr = sSQLStr + " And [Report Name] = " + Quotes(strReport)
        End If

        If Not ISEmpty(strTaskName) Then
            sSQLStr = sSQLStr + " And [TaskName] = " + Quotes(strTaskName)
        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            ADOCN = CreateObject("ADODB.Connection")
            blnDBOpen = OpenConnection(ADOCN, strCurrentDbName)

            If blnDBOpen = True Then
                ADORS = CreateObject("ADODB.Recordset")
                ' The where 1=2 condition returns no rows. The recordset is opened only to get the
                ' table's columns so AddNew can build a new row, and the optimistic lock lets
                ' Update write it.
                blnADODBOpen = OpenRecordSet(ADORS, "Select * from " + strTableName & " where 1=2", ADOCN, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
            End If
        Else
            blnDBOpen = OpenDBConnectionEx(ADOCN, strCurrentDbName)
            If blnDBOpen = True Then
                blnADODBOpen = OpenRecordsetEx(ADOCN, ADORS, "Select * from " + strTableName & " where 1=2")
            End If
        End If

        If blnDBOpen = True Then
            ' The delete runs whenever the connection opened, even if the recordset did not; in
            ' that case no replacement row is inserted.
            ADOCN.Execute(sSQLStr, , mGlob.adExecuteNoRecords)
            If blnADODBOpen Then
                ADORS.AddNew()
                ADORS("Domain Name") = strDomainName
                ADORS("Scan Option") = iScanOption
                If Not ISEmpty(strReport) Then
                    ADORS("Report Name") = strReport
                End If

                If Not ISEmpty(strTaskName) Then
                    ADORS("TaskName") = strTaskName
                End If

                ADORS.Update()

                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    Call CloseRecordset(ADORS, True)
                Else
                    Call CloseRecordsetEx(ADORS)
                End If
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                Call CloseConnection(ADOCN)
            Else
                Call CloseDBConnectionEx(ADOCN)
            End If
        End If

' Reached both after normal completion and, through Resume, after an error, so the close helpers
' run on whatever objects were opened.
CleanUp:
        Call CloseRecordset(ADORS, True)
        Call CloseConnection(ADOCN)
        Exit Sub
ErrHandler:
        Call mGlob.WriteToLog(Err().Number, Err().Description, "mGlob", "SetDomainScanOption")
        Resume CleanUp
    End Sub

    'Purpose            : Get the domain scan option from the Database
    'Input              : Domain name
    'Output             : Scan option

    Public Function GetDomainScanOption(ByRef strDomainName As String, Optional ByRef strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False) As Short

        ' Returns 0 when no row matches, when the connection or recordset fails to open, or when
        ' an error occurs; otherwise it returns the Scan Option of the first row read. Table and
        ' database are chosen the same way as in SetDomainScanOption.
        On Error GoTo ErrHandler

        Dim ADORS As Object
        Dim ADOCN As Object

        Dim blnDBOpen As Boolean
        Dim strSqlStr As String
        Dim blnADORSOpen As Boolean
        Dim strTableName As String, strCurrentDbName As String
        Dim _baseTableResName As String = String.Empty

        GetDomainScanOption = 0

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            If blnFromSchedule Then
                strTableName = "tblDomainScanOption"
                strCurrentDbName = GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strTableName = "tblDomainScanOption"
                strCurrentDbName = GObj_DataHandler.DbName("Schedule")
            End If
        Else
            If blnFromSchedule Then
                _baseTableResName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                strTableName = "[" + _baseTableResName + "tblDomainScanOption]"
                strCurrentDbName = GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                _baseTableResName = GObj_DataHandler.GetTableResName("Schedule")
                strTableName = "[" + _baseTableResName + "tblDomainScanOption]"
                strCurrentDbName = GObj_DataHandler.SingleSQLDbName("Schedule")
            End If
        End If

        ' With an empty strTaskName or strReport, the filter matches any task or report for the
        ' domain, so the result comes from whichever matching row the database returns first.
        strSqlStr = " where [Domain Name] = " + Quotes(strDomainName)
        If Not ISEmpty(strTaskName) Then
            strSqlStr = strSqlStr + " And [TaskName] = " + Quotes(strTaskName)
        End If

        If Not ISEmpty(strReport) Then
            strSqlStr = strSqlStr + " And [Report Name] = " + Quotes(strReport)
        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            ADOCN = CreateObject("ADODB.Connection")
            blnDBOpen = OpenConnection(ADOCN, strCurrentDbName)

            If blnDBOpen = True Then
                ADORS = CreateObject("ADODB.Recordset")
                ' Read-only and forward-only, since only the first row is read.
                blnADORSOpen = OpenRecordSet(ADORS, "Select * from " + strTableName & strSqlStr, ADOCN, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            End If
        Else
            blnDBOpen = OpenDBConnectionEx(ADOCN, strCurrentDbName)
            If blnDBOpen = True Then
                blnADORSOpen = OpenRecordsetEx(ADOCN, ADORS, "Select * from " + strTableName & strSqlStr)
            End If
        End If

        If blnDBOpen = True Then
            If blnADORSOpen Then
                If Not ADORS.EOF Then
                    GetDomainScanOption = ADORS("Scan Option").Value
                End If

                If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    Call CloseRecordset(ADORS, True)
                Else
                    Call CloseRecordsetEx(ADORS)
                End If
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                Call CloseConnection(ADOCN)
            Else
                Call CloseDBConnectionEx(ADOCN)
            End If
        End If

' Closing here uses the helpers for the active back end, as in the normal path.
CleanUp:
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            Call CloseRecordset(ADORS, True)
        Else
            Call CloseRecordsetEx(ADORS)
        End If
        If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
            Call CloseConnection(ADOCN)
        Else
            Call CloseDBConnectionEx(ADOCN)
        End If
        Exit Function
ErrHandler:
        Call mGlob.WriteToLog(Err().Number, Err().Description, "mGlob", "GetDomainScanOption")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Counts the direct children of ANode whose Checked is True. The loop reads the first child
    ''' before testing for Nothing, so ANode must have at least one child. Example: children
    ''' checked, unchecked, checked give 2.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As System.Windows.Forms.TreeNode) As Short
        Dim LNod_Child As System.Windows.Forms.TreeNode

        GetChildSelCount = 0
        LNod_Child = ANode.FirstNode

        Do
            If LNod_Child.Checked = True Then
                GetChildSelCount = GetChildSelCount + 1
            End If
            LNod_Child = LNod_Child.NextNode
        Loop Until LNod_Child Is Nothing
    End Function

    ''' <summary>
    ''' Sets every direct child to the truth value of blnCheck and returns how many children
    ''' actually changed state. Example: three children with one already checked and blnCheck True
    ''' return 2. Grandchildren are not touched, setting Checked raises the TreeView's check events
    ''' for each child, and a node with no children returns 0.
    ''' </summary>
    Public Function SetChildNodesCheckBox(ByRef ANode As System.Windows.Forms.TreeNode, ByRef blnCheck As Object) As Short
        Dim LNod_Child As System.Windows.Forms.TreeNode
        Dim blnCheckSelected As Boolean

        SetChildNodesCheckBox = 0
        LNod_Child = ANode.FirstNode

        Do Until LNod_Child Is Nothing
            blnCheckSelected = LNod_Child.Checked <> IIf(blnCheck, True, False)
            If blnCheckSelected Then
                SetChildNodesCheckBox = SetChildNodesCheckBox + 1
            End If

            LNod_Child.Checked = IIf(blnCheck, True, False)
            LNod_Child = LNod_Child.NextNode
        Loop

    End Function

    ''' <summary>
    ''' Pushes blnCheck down three levels below ANode (children, their children and theirs) and
    ''' returns the number of nodes whose state changed. Nodes deeper than that are left as they
    ''' are.
    ''' </summary>
    Public Function SetChildNodes(ByRef ANode As System.Windows.Forms.TreeNode, ByRef blnCheck As Boolean) As Short

        Dim LNod_Child As System.Windows.Forms.TreeNode
        Dim LNod_SubChild As System.Windows.Forms.TreeNode
        Dim LNod_SubSubChild As System.Windows.Forms.TreeNode
        Dim blnCheckSelected As Boolean

        SetChildNodes = 0
        LNod_Child = ANode.FirstNode

        Do Until LNod_Child Is Nothing
            If (LNod_Child.GetNodeCount(False) > 0) Then
                If (LNod_Child.Checked Or Not LNod_Child.Checked) Then
                    blnCheckSelected = LNod_Child.Checked <> IIf(blnCheck, True, False)
                    If blnCheckSelected Then
                        SetChildNodes = SetChildNodes + 1
                    End If
                    LNod_Child.Checked = IIf(blnCheck, True, False)
                End If

                LNod_SubChild = LNod_Child.FirstNode

                Do Until LNod_SubChild Is Nothing
                    If (LNod_SubChild.Checked Or Not LNod_SubChild.Checked) Then
                        blnCheckSelected = LNod_SubChild.Checked <> IIf(blnCheck, True, False)
                        If blnCheckSelected Then
                            SetChildNodes = SetChildNodes + 1
                        End If
                        LNod_SubChild.Checked = IIf(blnCheck, True, False)
                    End If

                    If (LNod_SubChild.GetNodeCount(False) > 0) Then
                        LNod_SubSubChild = LNod_SubChild.FirstNode

                        Do Until LNod_SubSubChild Is Nothing
                            If (LNod_SubSubChild.Checked Or Not LNod_SubSubChild.Checked) Then
                                blnCheckSelected = LNod_SubSubChild.Checked <> IIf(blnCheck, True, False)
                                If blnCheckSelected Then
                                    SetChildNodes = SetChildNodes + 1
                                End If
                                LNod_SubSubChild.Checked = IIf(blnCheck, True, False)
                            End If
                            LNod_SubSubChild = LNod_SubSubChild.NextNode
                        Loop
                    Else
                        ' A sub-child without children was already set above, so this pass finds
                        ' its state unchanged and adds nothing to the count.
                        If (LNod_SubChild.Checked Or Not LNod_SubChild.Checked) Then
                            blnCheckSelected = LNod_SubChild.Checked <> IIf(blnCheck, True, False)
                            If blnCheckSelected Then
                                SetChildNodes = SetChildNodes + 1
                            End If
                            LNod_SubChild.Checked = IIf(blnCheck, True, False)
                        End If
                    End If

                    LNod_SubChild = LNod_SubChild.NextNode
                Loop

            Else
                If (LNod_Child.Checked Or Not LNod_Child.Checked) Then
                    blnCheckSelected = LNod_Child.Checked <> IIf(blnCheck, True, False)
                    If blnCheckSelected Then
                        SetChildNodes = SetChildNodes + 1
                    End If
                    LNod_Child.Checked = IIf(blnCheck, True, False)
                End If
            End If

            LNod_Child = LNod_Child.NextNode
        Loop

    End Function

    ''' <summary>
    ''' Walks from ANode's parent up to the root, checking each ancestor exactly when all its direct
    ''' children are checked. Going bottom-up means each level sees the state just set on the level
    ''' below. Every ancestor has at least one child, which GetChildSelCount needs.
    ''' </summary>
    Public Sub SetParentNode(ByRef ANode As System.Windows.Forms.TreeNode)
        Dim LNod_Child As System.Windows.Forms.TreeNode

        If ANode.Parent Is Nothing Then
            Exit Sub
        End If

        If ANode.Checked And Not ANode.Checked Then
            Exit Sub
        End If

        LNod_Child = ANode.Parent

        Do While Not (LNod_Child Is Nothing)
            If LNod_Child.GetNodeCount(False) = GetChildSelCount(LNod_Child) Then
                LNod_Child.Checked = True
            Else
                LNod_Child.Checked = False
            End If

            LNod_Child = LNod_Child.Parent
        Loop

    End Sub

    ''' <summary>
    ''' Updates only ANode's immediate parent, checking it when all of its direct children are
    ''' checked and unchecking it otherwise. A root node is left alone.
    ''' </summary>
    Public Sub SetParentNodeCheckBox(ByRef ANode As System.Windows.Forms.TreeNode)

        If ANode.Parent Is Nothing Then
            Exit Sub

        End If

        If ANode.Parent.GetNodeCount(False) = GetChildSelCountForCheckedTree(ANode.Parent) Then
            ANode.Parent.Checked = True

        Else
            ANode.Parent.Checked = False

        End If

    End Sub

    ''' <summary>
    ''' Counts checked direct children in the same way as GetChildSelCount and has the same need for
    ''' at least one child.
    ''' </summary>
    Public Function GetChildSelCountForCheckedTree(ByRef ANode As System.Windows.Forms.TreeNode) As Short

        Dim LNod_Child As System.Windows.Forms.TreeNode

        GetChildSelCountForCheckedTree = 0
        LNod_Child = ANode.FirstNode

        Do

            If LNod_Child.Checked Then
                GetChildSelCountForCheckedTree = GetChildSelCountForCheckedTree + 1

            End If

            LNod_Child = LNod_Child.NextNode
        Loop Until LNod_Child Is Nothing
    End Function


    ''' <summary>
    ''' Copies display and enumeration settings from the parent form held by GObj_DataHandler onto
    ''' the collector through late-bound property sets. Only "Resources" and "Registrys" copy
    ''' anything; any other resource name leaves the collector unchanged, and errors are logged
    ''' without being raised.
    ''' </summary>
    Public Sub SetResourceProperties(ByRef LObj_Collector As Object, ByRef AStr_Resource As String)
        On Error GoTo ErrHandler
        Select Case AStr_Resource
            Case "Resources"
                LObj_Collector.ListOfShares = GObj_DataHandler.ParentForm.ListOfShares
                LObj_Collector.ListOption = GObj_DataHandler.ParentForm.ListOption
                LObj_Collector.ListWhat = GObj_DataHandler.ParentForm.ListWhat
                LObj_Collector.Enumerate = GObj_DataHandler.ParentForm.Enumerate
                LObj_Collector.SubFolderLevel = GObj_DataHandler.ParentForm.SubFolderLevel
                LObj_Collector.HideIdenticalPermissions = GObj_DataHandler.ParentForm.HideIdenticalPermissions

            Case "Registrys"
                LObj_Collector.RegDisplayType = GObj_DataHandler.ParentForm.DisplayType
        End Select
        Exit Sub
ErrHandler:
        'Writes the error description into the error log
        Call mGlob.WriteToLog(Err().Number, Err().Description, "mGlob", "SetResourceProperties")
    End Sub

    ''' <summary>
    ''' Sets GStr_Domain and GStr_Host on GObj_DataHandler from the tree's selected node; how node
    ''' text, name and parent are read depends on the resource kind. Errors, including a missing
    ''' selected node, are logged rather than raised, and any value written before the error stays.
    ''' </summary>
    Public Sub SetDomain_Host(ByRef ATree As System.Windows.Forms.TreeView, ByRef AStr_Resource As String)
        On Error GoTo ErrHandler
        Dim LTree As System.Windows.Forms.TreeView

        If ATree Is Nothing Then
            Exit Sub
        End If

        LTree = ATree

        If AStr_Resource = "Registrys" Then
            ' For registry trees the node text is taken as the domain by default, and the branches
            ' below may replace it.
            GObj_DataHandler.GStr_Domain = LTree.SelectedNode.Text
            GObj_DataHandler.GStr_Host = ""

            If LTree.SelectedNode.Name = "" And LTree.SelectedNode.ImageKey = "computers" Then
                GObj_DataHandler.GStr_Domain = LTree.SelectedNode.Text
                GObj_DataHandler.GStr_Host = ""

            ElseIf LTree.SelectedNode.ImageKey = "greencomputer" Then

                ' The host is the text after the first backslash, or the whole text when there is
                ' none; for example, DOM\HOST gives HOST.
                GObj_DataHandler.GStr_Host = IIf(InStr(LTree.SelectedNode.Text, "\") = 0, LTree.SelectedNode.Text, Mid(LTree.SelectedNode.Text, InStr(LTree.SelectedNode.Text, "\") + 1))
                ' The domain is read from the node Name, starting at its second character and
                ' stopping before its first backslash. Example: Name XDOM\HOST has its backslash
                ' at 5, so Mid(Name, 2, 3) gives DOM.
                GObj_DataHandler.GStr_Domain = Mid(LTree.SelectedNode.Name, 2, InStr(LTree.SelectedNode.Name, "\") - 2)
            End If

        ElseIf AStr_Resource = "Domains" Or AStr_Resource = "EnvironmentInfos" Then
            GObj_DataHandler.GStr_Domain = LTree.SelectedNode.Text
            GObj_DataHandler.GStr_Host = ""

        ElseIf AStr_Resource = "Policies" Then
            ' Policy nodes sit under their domain node, so the parent text is the domain and the
            ' selected text is the host.
            GObj_DataHandler.GStr_Domain = LTree.SelectedNode.Parent.Text
            GObj_DataHandler.GStr_Host = LTree.SelectedNode.Text

        ElseIf AStr_Resource = "Users" Then
            ' A Users node without a parent leaves both values as they were.
            If LTree.SelectedNode.Parent Is Nothing = False Then
                GObj_DataHandler.GStr_Domain = LTree.SelectedNode.Parent.Text
                GObj_DataHandler.GStr_Host = LTree.SelectedNode.Text
            End If
        Else
            ' Any other resource is host-only: the host is parsed from the text as above and the
            ' domain is cleared.
            GObj_DataHandler.GStr_Host = IIf(InStr(LTree.SelectedNode.Text, "\") = 0, LTree.SelectedNode.Text, Mid(LTree.SelectedNode.Text, InStr(LTree.SelectedNode.Text, "\") + 1))
            GObj_DataHandler.GStr_Domain = ""
        End If
        LTree = Nothing

        Exit Sub
ErrHandler:
        'Writes the error description into the error log
        Call mGlob.WriteToLog(Err().Number, Err().Description, "mGlob", "SetDomain_Host")
    End Sub

    ''' <summary>
    ''' Counts occurrences by searching again from one past the last match position. The counter
    ''' also increments on the final failed search, hence the subtraction. Example: a\b\c searched
    ''' for \ finds 2 and 4, then 0, giving 3 - 1 = 2. Overlapping matches are counted, so aa occurs
    ''' twice in aaa.
    ''' </summary>
    Public Function Occurs(ByVal AStr_Source As String, ByVal AStr_Search As String) As Short
        Dim LInt_NoOfOccurs As Short
        Dim LInt_LoopPos As Short

        LInt_NoOfOccurs = 0
        LInt_LoopPos = 0

        Do
            LInt_LoopPos = InStr(LInt_LoopPos + 1, AStr_Source, AStr_Search)
            LInt_NoOfOccurs = LInt_NoOfOccurs + 1

        Loop While LInt_LoopPos <> 0

        Occurs = LInt_NoOfOccurs - 1

    End Function


    'Purpose    : To check wheather filename contains \ / : * ? " < > |
    'Input      : File name
    'Output     : if valid returns true

    Public Function IsValidFileName(ByRef strFileName As String) As Boolean
        ' An empty name is rejected before the character tests. Each test relies on a nonzero
        ' InStr position converting to True.
        IsValidFileName = False

        If Len(strFileName) = 0 Then
            Exit Function
        End If

        If InStr(strFileName, "\") Then
            Exit Function
        End If

        If InStr(strFileName, "/") Then
            Exit Function
        End If

        If InStr(strFileName, ":") Then
            Exit Function
        End If

        If InStr(strFileName, "*") Then
            Exit Function
        End If

        If InStr(strFileName, "?") Then
            Exit Function
        End If

        If InStr(strFileName, Chr(34)) Then
            Exit Function
        End If

        If InStr(strFileName, "<") Then
            Exit Function
        End If

        If InStr(strFileName, ">") Then
            Exit Function
        End If

        If InStr(strFileName, "|") Then
            Exit Function
        End If

        IsValidFileName = True
    End Function

    Public Function IsValidServerName(ByVal AStr_ServerName As String) As Boolean
        Dim LInt_Backslash As Short
        Dim LInt_Backslashwd As Short
        Dim LInt_Pos As Short

        IsValidServerName = False

        ' After trimming, the function rejects empty names, more than two backslashes, any forward
        ' slash, or a name whose first backslash is its last character. Example: \\server passes,
        ' with two backslashes and the first at 1 of 8, while server\ fails because its only
        ' backslash is at position 7 of 7.
        AStr_ServerName = Trim(AStr_ServerName)

        If Len(AStr_ServerName) = 0 Then
            Exit Function
        End If


        LInt_Backslash = Occurs((AStr_ServerName), "\")
        LInt_Backslashwd = Occurs((AStr_ServerName), "/")
        If LInt_Backslash > 2 Or LInt_Backslashwd > 0 Then
            Exit Function
        End If

        ' With no backslash, InStr gives 0, which never equals the nonzero length, so names
        ' without backslashes pass this test.
        LInt_Pos = InStr(AStr_ServerName, "\")
        If LInt_Pos = Len(AStr_ServerName) Then
            Exit Function
        End If

        IsValidServerName = True

        Exit Function

    End Function

End Module
End Namespace
