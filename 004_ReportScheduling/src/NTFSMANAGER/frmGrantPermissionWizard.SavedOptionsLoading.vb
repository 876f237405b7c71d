Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports Pelvera.Windows.Application.UI

Imports NTFSManagerCommon

Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Class Variables"

#End Region


    ''' <summary>
    ''' Sub would select the inherited and ObjectOnly Permission table depending upon the applyto field in database
    ''' </summary>
    ''' <param name="ReportName">string values determines the permission</param>
    Public Sub InitializeApplyontoSelection(ByVal ReportName As String)
        ''This procedure used to Initialize given permission to apply rule. (Inherited and object Only Permission) defaultly Apply to option is (Inherited and object Only Permission)based on Report Name.
        Dim mblnApplyAllFolders As Boolean

        Dim strApplyonto As String = String.Empty
        Dim mstrItem As String
        ReportScheduling.DomainTreeHelpers.GetSelectedApplyontooptionforGrant(ReportName, strApplyonto, mblnApplyAllFolders)
        ' The comparison ignores case, but the combo gets the item's own spelling. If nothing
        ' matches, the combo text is left as it was.
        For Each mstrItem In _cboPermissionLevel.Items
            Dim mIsItem As Boolean = String.Equals(mstrItem, strApplyonto, StringComparison.InvariantCultureIgnoreCase)
            If mIsItem Then
                _cboPermissionLevel.Text = mstrItem
            End If
        Next

        ' The subfolder flag is applied even when no permission level matched.
        _chkApplyToSubfolders.Checked = mblnApplyAllFolders
    End Sub

    ''' <summary>
    ''' Sub would initialize the Permissions apply rules
    ''' </summary>
    ''' <param name="ReportName">string value determines the permission rules</param>
    Public Sub InitializePermissionApplyRules(ByVal ReportName As String)
        ''This Procedure Initialize the Various Permission rules defined to grant a permission for a user.
        Dim mblnMembers As Boolean
        Dim mblnOU As Boolean
        Dim mblnContainersorOu As Boolean

        Dim mblnColumns As Boolean
        Dim mblnLocalGroups As Boolean
        Dim mblnGlobalGroups As Boolean
        Dim mblnReplacePermissions As Boolean
        Dim mblnCreateGroups As Boolean

        ' The argument order follows the callee's parameter order, not the order of the
        ' declarations above, and the rules are read back from these variables. Swapping any two
        ' arguments silently swaps two rules on screen.
        ReportScheduling.DomainTreeHelpers.GetSelectedApplyRules(ReportName, mblnContainersorOu, mblnColumns, mblnOU, mblnLocalGroups, mblnReplacePermissions, mblnGlobalGroups, mblnMembers, mblnCreateGroups)
        If mblnContainersorOu Then
            _optReadOnly.Checked = True
            _optDeny.Checked = True
            AllowRadioButton.Enabled = True
            DenyRadioButton2.Enabled = True
        Else
            _optReadOnly.Checked = False
        End If
        _optReadOnly.Checked = mblnContainersorOu
        _chkInheritPermissions.Checked = mblnColumns
        InheritCheckBox.Checked = mblnCreateGroups
        If mblnReplacePermissions Then
            ReplaceCheckBox.CheckState = CheckState.Checked
            _optFullControl.Checked = mblnReplacePermissions
        End If

        ' These controls are only ever enabled or checked here, never disabled or cleared.
        ' Controls set by an earlier call keep their state.
        If mblnOU Or mblnLocalGroups Then
            _optDeny.Checked = True
            AllowRadioButton.Enabled = True
            DenyRadioButton2.Enabled = True

            ' When both flags are set, mblnOU wins and AllowRadioButton is chosen.
            If mblnOU Then
                AllowRadioButton.Checked = True
            Else
                DenyRadioButton2.Checked = True
            End If
        End If

        If mblnGlobalGroups Or mblnMembers Then
            ReplaceCheckBox.CheckState = CheckState.Checked
            ThisFolderRadioButton.Enabled = True
            InheritRadioButton.Enabled = True

            _optReadWrite.Checked = True
            ' When both flags are set, mblnGlobalGroups wins and ThisFolderRadioButton is chosen.
            If mblnGlobalGroups Then
                ThisFolderRadioButton.Checked = True
            Else
                InheritRadioButton.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sub shows the report name and description on the screen
    ''' </summary>
    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)

        Try
            _txtAccountFilter.Text = ReportName ' Sub would Initializes report name and Description to the screen being viewed
            ' The stored task name is shown read-only so that it cannot be edited while the task
            ' is loaded.
            _txtAccountFilter.ReadOnly = True
            ' The description is shown in _txtAccountName.
            _txtAccountName.Text = ReportDescription
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "IntializeReportInfo")
        End Try
    End Sub

    ''' <summary>
    ''' Sub would set the checkbox property to true for permission specified in database 
    ''' </summary>
    ''<param name="trvItems">container for permissions </param>
    ''<param name="ItemToSelect">string value represents the individual permission in the list </param>
    Public Sub SelectPermissions(ByRef trvItems As TreeView, ByVal ItemToSelect As String)
        Try
            Dim mclxNode As TreeNode
            ' The loop stops at the first matching root node. A match found inside a subtree does
            ' not stop it, so later roots are still searched and several nodes with the same text
            ' can end up checked.
            For Each mclxNode In trvItems.Nodes
                Dim mblnData As Boolean = String.Equals(mclxNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase)
                If mblnData Then
                    ' Nodes are only ever checked here, never unchecked. Text is compared ignoring
                    ' case.
                    mclxNode.Checked = True
                    Exit For
                Else
                    SelectSubNodePermissions(mclxNode, ItemToSelect)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SelectPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Sub would set the checkbox property to true for permission specified in database 
    ''' </summary>
    ''<param name="SubNode">Treeview node represents permission in the list </param>
    ''<param name="ItemToSelect">string value represents the individual permission in the list </param>
    Public Sub SelectSubNodePermissions(ByRef SubNode As TreeNode, ByVal ItemToSelect As String)
        Try
            ' When this node is already checked and matches, its children are not walked.
            If SubNode.Checked Then
                Dim mblnNode As Boolean = String.Equals(SubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase)
                If mblnNode Then
                    SubNode.Checked = True
                    Exit Sub
                End If
            End If
            If SubNode.Nodes.Count > 0 Then
                Dim mclxSubNode As TreeNode
                For Each mclxSubNode In SubNode.Nodes
                    Dim mblnSub As Boolean = String.Equals(mclxSubNode.Text, ItemToSelect, StringComparison.InvariantCultureIgnoreCase)
                    If mblnSub Then
                        mclxSubNode.Checked = True
                        Exit For
                    Else
                        SelectSubNodePermissions(mclxSubNode, ItemToSelect)
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SelectSubNodePermissions")
        End Try

    End Sub

    Private Function IsValidSearchReport(ByVal strtaskname As String) As Boolean
        Dim mobjConnection As Object
        Dim mobjRs As Object
        Dim mresult As Boolean
        Dim mconflag As Boolean
        Dim malreadyexists As Boolean
        Dim strTableResName As String = String.Empty
        Try
            mobjConnection = Nothing
            mobjRs = Nothing
            mconflag = False
            mresult = False
            malreadyexists = False

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mobjConnection = CreateObject("ADODB.Connection")
                mconflag = mGlob.OpenConnection(mobjConnection, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Permission Manager"))

                If mconflag Then

                    mobjRs = CreateObject("ADODB.Recordset")

                    mobjRs = ExecuteTaskNameCountQuery(mobjConnection, "Select count(*) as FldCount from [tblGrantSearchReports] where [TaskName]=?", strtaskname)
                    If mobjRs.state Then
                        ' Returns True only when the count is zero, that is when no stored task
                        ' has this name. A nonzero count, a failed connection or any error leaves
                        ' the result False.
                        If mobjRs("FldCount").Value = 0 Then
                            malreadyexists = True
                        ElseIf mobjRs("FldCount").Value > 0 Then
                            malreadyexists = False
                        End If
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(mobjRs, True)
                Else
                    mGlob.CloseRecordsetEx(mobjRs)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseConnection(mobjConnection)
                Else
                    mGlob.CloseDBConnectionEx(mobjConnection)
                End If
            Else
                mconflag = mGlob.OpenDBConnectionEx(mobjConnection, ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                strTableResName = ReportScheduling.StartupHelpers.GObj_DataHandler.GetTableResName("Permission Manager")
                If mconflag Then
                    mobjRs = CreateObject("ADODB.Recordset")
                    ' The table name is the resource prefix plus tblGrantSearchReports. Only the
                    ' prefix varies, and the task name is still passed as a parameter.
                    mobjRs = ExecuteTaskNameCountQuery(mobjConnection, "Select count(*) as FldCount from [" & strTableResName & "tblGrantSearchReports] where [TaskName]=?", strtaskname)
                    If mobjRs.state Then
                        If mobjRs("FldCount").Value = 0 Then
                            malreadyexists = True
                        ElseIf mobjRs("FldCount").Value > 0 Then
                            malreadyexists = False
                        End If
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.CloseRecordset(mobjRs, True)
                Else
                    mGlob.CloseRecordsetEx(mobjRs)
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.CloseConnection(mobjConnection)
                Else
                    mGlob.CloseDBConnectionEx(mobjConnection)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "IsValidSearchReport")
            ' The Access close helpers release the objects on either back end.
            mGlob.CloseRecordset(mobjRs, True)
            mGlob.CloseConnection(mobjConnection)
        End Try
        Return malreadyexists
    End Function

    ''' <summary>
    ''' Runs the count query with the task name passed as a parameter
    ''' </summary>
    Private Function ExecuteTaskNameCountQuery(ByVal connection As Object, ByVal sql As String, ByVal taskName As String) As Object
        Dim command As Object = CreateObject("ADODB.Command")
        command.ActiveConnection = connection
        command.CommandText = sql
        ' The task name goes in as a parameter and is never spliced into the SQL. `taskName & ""`
        ' turns Nothing into an empty string. The size is at least 1, so an empty name still gets
        ' a nonzero parameter length.
        command.Parameters.Append(command.CreateParameter("TaskName", 202, 1, Math.Max(1, Len(taskName)), taskName & ""))
        Return command.Execute()
    End Function

    Private Sub CollectAllUserAndGroupAccounts(ByVal strDomain As String, ByVal dbname As String)
        Try


            ' These values are set on the shared data handler before enumeration, and they stay
            ' set for any later user of that handler.
            ReportScheduling.StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
            ReportScheduling.StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            'Create an instance of the enumerator class and call the method which will collect the user/group
            Dim ObjEnumeration As New NTFSManagerAnalyser.Enumerator
            ObjEnumeration.GObj_DataHandler = ReportScheduling.StartupHelpers.GObj_DataHandler
            ObjEnumeration.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
            ObjEnumeration.PermissionsReportFolderNameWindowHandle = Handle.ToInt32
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The enumerator tables are checked for the current backend before any accounts
                ' are collected.
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ReportScheduling.StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If


            Dim strdomainuser As String = String.Empty
            Dim strdomainpassword As String = String.Empty
            ' Credentials are looked up per database name and passed straight on to the
            ' enumeration.
            ADConnectionManager.GetUserNamePasswordForDomain(dbname, strdomainuser, strdomainpassword)

            ObjEnumeration.CollectUsersAndGroups(strDomain, dbname, strdomainuser, strdomainpassword, False)
            ObjEnumeration = Nothing
        Catch ex As Exception
            ' Failures are logged and not rethrown, so the caller cannot tell an empty collection
            ' from a failed one.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Sub would load the all DC/Wks collected from the enumeration in UsersAndGroups table to the grid control
    ''' </summary>
    ''<param name="objgrdview">Grid Control </param>
    ''<param name="strServerName">string denotes the Server name in the Enumerator table</param>
    ''<param name="strDBName">Database Name values for SQL and Access DB</param>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next

        Dim mDataAdapter As OleDbDataAdapter
        Dim ADOConnectionObject As OleDbConnection
        Dim sqlconnectionobject As SqlConnection

        Dim mdataset As DataSet
        Dim mSQLDataAdapter As SqlDataAdapter

        Dim strSQLResultset As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            strSQLResultset = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = ?"
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' strDBName is placed into the query as a database identifier. The SQL connection
                ' below opens with an empty database name, so the table must be reached by this
                ' three-part name.
                strSQLResultset = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = @ServerName"
            End If
        End If

        ADOConnectionObject = Nothing
        mDataAdapter = Nothing
        sqlconnectionobject = Nothing

        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If (ReportScheduling.DomainTreeHelpers.OpenOLEDBConnection(ADOConnectionObject, strDBName)) Then
                mDataAdapter = New OleDb.OleDbDataAdapter(strSQLResultset, ADOConnectionObject)
                ' The ServerName column is matched with a leading double backslash: "SRV01" is
                ' looked up as "\\SRV01". OleDb binds ? placeholders by position, so the parameter
                ' name here is ignored.
                mDataAdapter.SelectCommand.Parameters.AddWithValue("ServerName", "\\" & strServerName)
                mdataset = New DataSet
                mDataAdapter.Fill(mdataset, "ResultTable")

                objgrdview.DataSource = mdataset.Tables("ResultTable")
            End If
            ' This close runs even when the open failed, so it is called with whatever the open
            ' call left in the variable.
            ReportScheduling.DomainTreeHelpers.CloseOLEDBConnection(ADOConnectionObject)
        Else
            ''For SQLDB loading DC Accounts
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If mGlob.OpenSQLConnection(sqlconnectionobject, "") Then
                    mSQLDataAdapter = New SqlDataAdapter(strSQLResultset, sqlconnectionobject)
                    mSQLDataAdapter.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)
                    mdataset = New DataSet
                    mSQLDataAdapter.Fill(mdataset, "ResultTable")

                    objgrdview.DataSource = mdataset.Tables("ResultTable")
                    mSQLDataAdapter = Nothing
                End If
                mGlob.CloseSQLConnection(sqlconnectionobject, False)
            End If
        End If

    End Sub


    Private Sub HandleProcessCancel(ByVal sender As System.Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        ' This only records the request. Nothing here interrupts the step already running.
        _cancelRequested = True
    End Sub

    Private Sub HandleProcessStart(ByVal sender As System.Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        ' Cancelling is turned off and a marquee is shown, since no item count is known up front.
        objStatusUpdater.CanCancel = False

        objStatusUpdater.MarqueeStyle = True
        Dim mintKey As String
        Dim mstrServer As String

        Try
            ' These case strings must match the process names used when the process is started.
            ' Any other name does nothing.
            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()


                Case "AddAllDCAccounts"
                    For Each mintKey In SelectedDC.Keys
                        ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both
                        ' called on every pass, whichever backend is in use.
                        AddDCAllAccountsListToListView(mintKey, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Enumerator"), ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))

                    Next

                    For Each mstrServer In SelectedWk.Keys
                        AddAllWksAccountsListToListView(mstrServer, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, ReportScheduling.StartupHelpers.GObj_DataHandler.DbName("Enumerator"), ReportScheduling.StartupHelpers.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next


            End Select


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "objStatusUpdater_ProcessStart")
        End Try
    End Sub

    ''' <summary>
    ''' Add all the selected folder path and Apply to Paths to the grid control
    ''' </summary>
    Public Sub AddAllItems()
        Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddAllItems")
        End Try
    End Sub


#Region "Methods used ,while selecting "

#Region "CollectSelectedShares1"

    ''' <summary>
    ''' Sub would collects Shared folders from the Treeview
    ''' </summary>
    ''<param name="trvShareFolder">TreeView which shows the list of shares</param>
    ''<param name="blnIsCanelled">Boolean value to check whether to proceed further</param>
    ''<param name="blnCollect">Boolean value to check whether to proceed further</param>
    Public Sub CollectSelectedShares1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Try
            Dim mtvNode As TreeNode
            Dim mobjShare As ReportScheduling.SharedFolderOptions
            Dim strSharedFolderName As String = String.Empty
            Dim strCaption As String = String.Empty

            Dim mblnSubFolders As Boolean = False
            Dim mintSubFolderLevel As Integer = 0

            For Each mtvNode In trvShareFolder.Nodes
                If Not mtvNode Is Nothing Then
                    strCaption = mtvNode.Tag

                    ''Check whether the Caption has the SharedFolderName and whether to Collect .
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strCaption) AndAlso strCaption.StartsWith("*$^&@") Then

                        mobjShare = New ReportScheduling.SharedFolderOptions ''Creates an instance of Share Object
                        mobjShare.SharedFolderName = mtvNode.Text ''Set the shared folder name

                        mblnSubFolders = mobjShare.IncludeSubFolders ''Stores the Include SubFolder Flag
                        mintSubFolderLevel = mobjShare.SubFolderLevel ''Stores the Subfolder Level Of Traversal

                        ''Add the Share Object in the GBL Collection
                        If Not _sharedFolders.Contains(LCase(mtvNode.Text)) Then _sharedFolders.Add(mobjShare, LCase(mtvNode.Text))

                        mobjShare = Nothing
                    End If
                End If
                ''Check whether the Node is checked .If checked insert the Node in the Main List View
                If mtvNode.Checked Then
                    strSharedFolderName = mtvNode.Tag
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strSharedFolderName) Then
                            If strSharedFolderName.StartsWith("*$^&@") Then
                                ' A checked share node needs a grandparent, whose text is passed
                                ' along. At a root node Parent is Nothing, and the error handler
                                ' then ends the whole walk.
                                AddSharedFolderToListviewWithLimit(lvwFolders, mtvNode.Text, mtvNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If

                ''Search the Node recursively
                SearchSharesSubNodes(mtvNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Sub would search for the Shares recursively 
    ''' </summary>
    ''<param name="trvShareFolder">TreeView which shows the list of shares</param>
    ''<param name="blnIsCancelled">Boolean value to check whether proceed further</param>
    ''<param name="blnCollect">Boolean value to check whether to proceed further</param> 
    Public Sub SearchSharesSubNodes1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Try
            Dim mtvNode As TreeNode
            Dim mobjShare As ReportScheduling.SharedFolderOptions

            Dim strSharedFolderName As String = String.Empty
            Dim strCaption As String = String.Empty

            Dim mblnSubFolders As Boolean = False
            Dim mintSubFolderLevel As Integer = 0

            If Not PresentNode Is Nothing Then

                strCaption = PresentNode.Tag


                ''Check whether the Caption has the SharedFolderName and whether to Collect .
                If blnCollect AndAlso Not String.IsNullOrEmpty(strCaption) AndAlso strCaption.StartsWith("*$^&@") Then

                    mobjShare = New ReportScheduling.SharedFolderOptions ''Creates an instance of Share Object
                    mobjShare.SharedFolderName = PresentNode.Text  ''Set the shared folder name

                    mblnSubFolders = mobjShare.IncludeSubFolders   ''Stores the Include SubFolder Flag
                    mintSubFolderLevel = mobjShare.SubFolderLevel  ''Stores the Subfolder Level Of Traversal

                    ''Add the Share Object in the GBL Collection
                    If Not _sharedFolders.Contains(LCase(PresentNode.Text)) Then _sharedFolders.Add(mobjShare, LCase(PresentNode.Text))

                    mobjShare = Nothing
                End If
            End If

            ''Check whether the Node is checked .If checked insert the Node in the Main List View
            If PresentNode.Checked Then

                strSharedFolderName = PresentNode.Tag
            End If

            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strSharedFolderName) Then
                    If strSharedFolderName.StartsWith("*$^&@") Then
                        AddSharedFolderToListviewWithLimit(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)

                    End If
                End If
            End If

            If PresentNode.Nodes.Count > 0 Then ''Checks whether the Node has sub node
                For Each mtvNode In PresentNode.Nodes ''Loop for collecting all the nodes . Starts recursion
                    If Not mtvNode Is Nothing Then
                        strCaption = String.Empty
                        strCaption = mtvNode.Tag

                        ''Check whether the Caption has the SharedFolderName and whether to Collect .
                        If blnCollect AndAlso Not String.IsNullOrEmpty(strCaption) AndAlso strCaption.StartsWith("*$^&@") Then

                            mobjShare = New ReportScheduling.SharedFolderOptions ''Creates an instance of Share Object
                            mobjShare.SharedFolderName = mtvNode.Text  ''Set the shared folder name

                            mblnSubFolders = mobjShare.IncludeSubFolders  ''Stores the Include SubFolder Flag
                            mintSubFolderLevel = mobjShare.SubFolderLevel  ''Stores the Subfolder Level Of Traversal

                            ''Add the Share Object in the GBL Collection
                            If Not _sharedFolders.Contains(LCase(mtvNode.Text)) Then _sharedFolders.Add(mobjShare, LCase(mtvNode.Text))

                            mobjShare = Nothing
                        End If

                        ' Reset for each child, so that an unchecked child does not reuse the tag
                        ' of the previous checked one.
                        strSharedFolderName = String.Empty
                        ''Check whether the Node is checked .If checked insert the Node in the Main List View
                        If mtvNode.Checked Then

                            strSharedFolderName = mtvNode.Tag

                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strSharedFolderName) Then
                                    If strSharedFolderName.StartsWith("*$^&@") Then

                                        AddSharedFolderToListviewWithLimit(lvwFolders, mtvNode.Text, mtvNode.Parent.Parent.Text)

                                    End If
                                End If
                            End If

                        End If
                    End If
                    ''Search the Node recursively
                    SearchSharesSubNodes(mtvNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Sub would add the Shared Folder name into the Listview
    ''' </summary>
    ''<param name="lvwFolders">ListView</param>
    ''<param name="strShareName">strShareName string value represents the share name to add</param>
    ''<param name="strtype">string value represents the Share type</param>
    Private Sub AddCollectedSharedFolderToListView(ByRef lvwFolders As ListView, ByRef strShareName As String, ByVal strtype As String)
        Dim mblnSubFolders As Boolean
        Dim mintSubFolderLevel As Short
        Dim lstItem As ListViewItem

        Try
            If Not lvwFolders Is Nothing Then
                'Clears the Error Buffer
                Err.Clear()

                ' The key is the lowercased share name. Items(key) returns Nothing when it is
                ' absent, so a share already listed is left untouched.
                lstItem = lvwFolders.Items(LCase(strShareName))

                If lstItem Is Nothing Then
                    ' The third argument of Items.Add is the image key, so strtype selects the
                    ' item's image.
                    lstItem = lvwFolders.Items.Add(LCase(strShareName), strShareName, strtype)

                    Err.Clear()

                    'Stores the Include SubFolder Flag
                    'Stores the Subfolder Level Of Traversal
                    Dim mobjObject As New ReportScheduling.SharedFolderOptions


                    mobjObject.SharedFolderName = strShareName

                    mblnSubFolders = mobjObject.IncludeSubFolders
                    mintSubFolderLevel = mobjObject.SubFolderLevel
                    mobjObject = Nothing


                    ' Add the Selected Share Informationto the Listview
                    If lstItem.SubItems.Count > 1 Then
                        lstItem.SubItems(0).Text = CStr(mblnSubFolders)
                    Else
                        lstItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(mblnSubFolders)))
                    End If

                    ' A level of 0 is shown as "All". Any other level is shown as its number, for
                    ' example 3 as "3".
                    If mintSubFolderLevel = 0 Then
                        If lstItem.SubItems.Count > 2 Then
                            lstItem.SubItems(1).Text = "All"
                        Else
                            lstItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If lstItem.SubItems.Count > 2 Then
                            lstItem.SubItems(1).Text = CStr(mintSubFolderLevel)
                        Else
                            lstItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(mintSubFolderLevel)))
                        End If
                    End If
                    ' New entries start checked.
                    lstItem.Checked = True

                End If


            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
#End Region

    Private Sub OnLoadLocalAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cmdSelectAll.Click
        Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdLoadLocalAccounts_Click")
        End Try
    End Sub

    Private Sub OnLoadDomainAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub


#End Region

End Class
End Namespace
