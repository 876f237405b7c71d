' Restores a saved power-search task from its report database into the wizard form. Each loader
' opens a connection to the "Power Search" database. For an Access (MDB) back end it uses ADODB
' and bare table names; for SQL it uses one database whose table names carry a prefix from
' GetTableResName. It then runs a query filtered by task name, reads the rows forward-only, and
' closes the recordset and connection with the helper that matches the same back end.
' LoadSharedFolders fills both the caller's ListView and its keyed collection of
' SharedFolderOptions, and passes folders already present to UpdateFolderListItem, so list rows
' and collection entries stay matched by lower-cased folder path. The other members check whether
' a report name is free, run user and group enumeration for a domain, bind a server's accounts
' into a grid, and record a cancel request.
Imports Pelvera.Windows.Application.UI
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form


#Region " Declarations "

#End Region

#Region " Private Functions "

    ''########################################################################
    ''Function Name          : LoadSharedFolders
    ''Function Returns       : None
    ''Argument Passed        : Current ListView, TaskName, Shared Folder Properties Collection
    ''Description            : Loads the task's shared folders to the ListView
    ''Function Calls         : UpdateFolderListItem
    ''########################################################################
    Private Sub LoadSharedFolders(ByRef currentListview As System.Windows.Forms.ListView, ByRef strTaskName As String, ByRef objSharedFoldersCollection As Collection)

        ' Errors never stop this procedure. The loop relies on Err.Number after the collection
        ' lookup to tell a missing folder from a known one, and this also ensures that painting
        ' and the cursor are restored at the end even if a step fails.
        On Error Resume Next

        Dim blnEOF As Boolean
        Dim blnFlag As Boolean
        Dim intLevel As Short
        Dim objRECONNreport As Object
        Dim objConnection As Object
        Dim blnRes As Boolean
        Dim objListViewItem As System.Windows.Forms.ListViewItem
        Dim strFolderPath As String
        Dim blnHandleError As Boolean
        Dim objSharedFoldersList As SharedFolderOptions

        Dim strSQL As String

        ' Stays empty for MDB, so table names are used as they are; for SQL it becomes the prefix
        ' in front of every table name in the query.
        Dim strprofiletbl As String = String.Empty

        objConnection = Nothing
        objRECONNreport = Nothing
        blnRes = False
        blnFlag = False

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Suspends painting of the list while rows are added; LockWindowUpdate(0) at the end of
        ' the method is the matching release.
        LockWindowUpdate(currentListview.Handle.ToInt32())

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' Only the MDB path creates the connection object here; on the SQL path
            ' OpenDBConnectionEx receives Nothing by reference and supplies the connection itself.
            objConnection = CreateObject("ADODB.Connection")
            blnRes = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            blnRes = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strprofiletbl = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")

        End If

        ' Built after the back-end branch because the table prefix is only known then.
        strSQL = "Select * from [" & strprofiletbl & "tblSharedFoldersList] where [TaskName] = " & Quotes(strTaskName)

        If blnRes Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRECONNreport = CreateObject("ADODB.Recordset")
                blnFlag = OpenRecordSet(objRECONNreport, strSQL, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnFlag = OpenRecordsetEx(objConnection, objRECONNreport, strSQL)
            End If

            If blnFlag Then

                blnEOF = objRECONNreport.EOF

                While Not objRECONNreport.EOF

                    ' Kept in its stored case for display; every lookup below uses the lower-cased
                    ' form as the key.
                    strFolderPath = objRECONNreport("Folder Path").Value
                    ' Clears any earlier error so that Err.Number after the next line reflects
                    ' only whether the collection holds this path.
                    Err.Clear()

                    ' A missing key raises an error, so the assignment is skipped and Err.Number
                    ' becomes nonzero, which selects the Else branch that creates the entry.
                    objSharedFoldersList = objSharedFoldersCollection.Item(LCase(strFolderPath))

                    ' Known folder: the row's settings overwrite the existing options object, and
                    ' the list row is refreshed through UpdateFolderListItem.
                    If Err.Number = 0 Then
                        objSharedFoldersList.IncludeSubFolders = objRECONNreport("Include subFolders").Value
                        objSharedFoldersList.SubFolderLevel = objRECONNreport("Folder Level").Value

                        ' The ListView lookup returns Nothing when no row has this key, and
                        ' UpdateFolderListItem then does nothing. The field values are converted
                        ' to the Boolean and Short parameters.
                        Call UpdateFolderListItem(currentListview.Items.Item(LCase(strFolderPath)), strFolderPath, objRECONNreport("Include subfolders").Value, objRECONNreport("Folder Level").Value, objSharedFoldersCollection)
                    Else

                        objSharedFoldersList = New SharedFolderOptions

                        ' The key is the lower-cased path, so later lookups with LCase find this
                        ' row; the text keeps the stored case for display.
                        objListViewItem = currentListview.Items.Add(LCase(strFolderPath), strFolderPath, "")

                        blnHandleError = objRECONNreport("Include subFolders").Value
                        objSharedFoldersList.IncludeSubFolders = blnHandleError

                        intLevel = objRECONNreport("Folder Level").Value

                        objSharedFoldersList.SharedFolderName = objRECONNreport("Folder Path").Value

                        ' A new item holds only its own text as sub-item 0, so on first load the
                        ' Insert branch adds column 1, which shows "True" or "False".
                        If objListViewItem.SubItems.Count > 1 Then
                            objListViewItem.SubItems(1).Text = blnHandleError
                        Else
                            objListViewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(blnHandleError)))
                        End If

                        If blnHandleError Then

                            ' Level mapping: a level of 3 shows "3" and stores 3; 0 means
                            ' unlimited, shows "All" and stores 0; a negative level matches
                            ' neither branch, so column 2 is not added and SubFolderLevel is not
                            ' assigned.
                            If intLevel > 0 Then


                                If objListViewItem.SubItems.Count > 2 Then
                                    objListViewItem.SubItems.Item(2).Text = intLevel
                                Else
                                    objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(intLevel)))
                                End If


                                objSharedFoldersList.SubFolderLevel = intLevel

                            ElseIf intLevel = 0 Then

                                If objListViewItem.SubItems.Count > 2 Then
                                    objListViewItem.SubItems.Item(2).Text = "All"
                                Else
                                    objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If

                                objSharedFoldersList.SubFolderLevel = 0

                            End If

                        Else

                            ' With subfolders excluded the level column reads "Not Applicable",
                            ' and SubFolderLevel is left unassigned.
                            If objListViewItem.SubItems.Count > 2 Then
                                objListViewItem.SubItems.Item(2).Text = "Not Applicable"
                            Else
                                objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                            End If

                        End If


                        ' The key is the path in its stored case, while lookups use LCase; VB
                        ' Collection keys compare without regard to case, so both match the same
                        ' entry.
                        objSharedFoldersCollection.Add(objSharedFoldersList, objSharedFoldersList.SharedFolderName)
                    End If
                    ' Drops any error raised inside either branch so it cannot affect the next
                    ' row's lookup test.
                    Err.Clear()

                    ' Every folder saved for the task ends up checked, whether it was already
                    ' listed or just added.
                    currentListview.Items.Item(LCase(strFolderPath)).Checked = True
                    objRECONNreport.MoveNext()
                End While

                ' Closes with the helper that matches the back end that opened the recordset;
                ' mixing them would pass an object of the wrong kind.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRECONNreport, True)
                Else
                    CloseRecordsetEx(objRECONNreport)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If

        End If

        ' Reached even after failures because of Resume Next, so the ListView always starts
        ' painting again.
        LockWindowUpdate(0)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


    End Sub

    ''########################################################################
    ''Function Name          : LoadHostProfileForEnum
    ''Function Returns       : None
    ''Argument Passed        : Host Option, Task Name, Object Type, Profile Name
    ''Description            : Loads the host option and profile or host name of the task
    ''Function Calls         :
    ''########################################################################
    Private Sub LoadHostProfileForEnum(ByRef intHostoption As Integer, strTaskName As String, strObjectType As String, ByRef strProfileName As String)

        Dim blnEOF As Boolean
        Dim blnFlag As Boolean
        Dim objHostsList As Object
        Dim objConnection As Object
        Dim strSQL As String

        Dim blnRes As Boolean

        Dim strprofiletbl As String = String.Empty

        objConnection = Nothing
        objHostsList = Nothing

        blnRes = False
        blnFlag = False

        ' Failures go to the Catch block, which logs, resets the cursor and closes whatever was
        ' opened.
        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnRes = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                blnRes = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strprofiletbl = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")

            End If

            ' Filters on both task name and enumeration object type, so a task can hold separate
            ' host settings per object type.
            strSQL = "Select distinct * from [" & strprofiletbl & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " And [Enum Object Type] = " & Quotes(strObjectType)

            If blnRes Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objHostsList = CreateObject("ADODB.Recordset")
                    blnFlag = OpenRecordSet(objHostsList, strSQL, objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    blnFlag = OpenRecordsetEx(objConnection, objHostsList, strSQL)
                End If


                If blnFlag Then

                    blnEOF = objHostsList.EOF

                    ' Each row overwrites both ByRef outputs, so the caller receives the values
                    ' from the last row read. With no rows, both keep the values the caller passed
                    ' in.
                    While Not objHostsList.EOF

                        ' A null HostOption counts as 0, which sends the code to the host-name
                        ' branch below.
                        If Not IsDBNull(objHostsList("HostOption").Value) Then
                            intHostoption = objHostsList("HostOption").Value
                        Else
                            intHostoption = 0
                        End If

                        ' A positive option means a profile was chosen and its name is returned.
                        ' Zero or less returns the single host name instead. Both come back
                        ' through strProfileName.
                        If intHostoption > 0 Then

                            If Not IsDBNull(objHostsList("ProfileName").Value) Then
                                strProfileName = objHostsList("ProfileName").Value
                            Else
                                strProfileName = ""
                            End If

                        Else


                            If Not IsDBNull(objHostsList("Host Name").Value) Then
                                strProfileName = objHostsList("Host Name").Value
                            Else
                                strProfileName = ""
                            End If


                        End If
                        objHostsList.MoveNext()
                    End While

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objHostsList, True)
                    Else
                        CloseRecordsetEx(objHostsList)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If


            LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            ' Entries are logged under the label LoadSelectedProfileForObjectEnum, so search logs
            ' by that name.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "LoadSelectedProfileForObjectEnum")
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' Hands both the connection and the recordset to the shared cleanup routine, since the
            ' failure may have happened before either was closed.
            mGlob.CloseReportDbObjects(objConnection, objHostsList)
        End Try

    End Sub

    ''########################################################################
    ''Function Name          : UpdateFolderListItem
    ''Function Returns       : None
    ''Argument Passed        : ByRef objListViewItem As System.Windows.Forms.ListViewitem, Folder Name, IncludeSubfolder option
    '                           SubFolder Levels, Shared Folder Collection
    ''Description            : Shows the subfolder settings of a folder in its ListView item
    ''Function Calls         :
    ''########################################################################
    Private Sub UpdateFolderListItem(ByRef objListViewItem As System.Windows.Forms.ListViewItem, ByRef strFolderName As String, ByRef blnIncludeSubFolders As Boolean, ByRef intSubfolderLevel As Short, ByRef objSharedFoldersCollection As Collection)

        Dim objSharedFoldersList As SharedFolderOptions

        ' Nothing means the caller's key lookup found no list row; the collection is then left
        ' untouched.
        If Not objListViewItem Is Nothing Then

            ' No error handler here, so a path missing from the collection raises an error back to
            ' the caller.
            objSharedFoldersList = objSharedFoldersCollection.Item(LCase(strFolderName))

            ' Same column layout as LoadSharedFolders: column 1 holds the include flag and column
            ' 2 holds the level text.
            If objListViewItem.SubItems.Count > 1 Then
                objListViewItem.SubItems.Item(1).Text = blnIncludeSubFolders
            Else
                objListViewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(blnIncludeSubFolders)))
            End If

            If blnIncludeSubFolders Then

                ' A positive level is shown and stored as is; 0 shows "All" and stores 0. A
                ' negative level leaves column 2 and SubFolderLevel as they were.
                If intSubfolderLevel > 0 Then


                    If objListViewItem.SubItems.Count > 2 Then
                        objListViewItem.SubItems.Item(2).Text = intSubfolderLevel
                    Else
                        objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(intSubfolderLevel)))
                    End If


                    objSharedFoldersList.SubFolderLevel = intSubfolderLevel

                ElseIf intSubfolderLevel = 0 Then

                    If objListViewItem.SubItems.Count > 2 Then
                        objListViewItem.SubItems.Item(2).Text = "All"
                    Else
                        objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If

                    objSharedFoldersList.SubFolderLevel = 0

                End If

            Else

                If objListViewItem.SubItems.Count > 2 Then
                    objListViewItem.SubItems.Item(2).Text = "Not Applicable"
                Else
                    objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "Not Applicable"))
                End If

            End If

            ' Set on every path, while the level is kept unchanged when subfolders are excluded.
            objSharedFoldersList.IncludeSubFolders = blnIncludeSubFolders

        End If

    End Sub


#End Region

#Region " Public Functions "

    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        ' Puts the report name into the pattern box and makes it read-only so the name cannot be
        ' edited; the description goes into the filter box.
        Try

            Me._txtSearchPattern.Text = ReportName
            Me._txtSearchPattern.ReadOnly = True

            Me._txtSearchFilter.Text = ReportDescription

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "IntializeReportInfo")
        End Try
    End Sub

    ''########################################################################
    ''Function Name          : HasSearchReport
    ''Function Returns       : Boolean
    ''Argument Passed        : ReportName
    ''Description            : True when no search report has this name yet
    ''Function Calls         :
    ''########################################################################
    Private Function HasSearchReport(ReportName As String) As Boolean

        Dim objConnection, objRECONNReport As Object
        Dim strSQL As String
        Dim blnRes, blnFlag As Boolean

        Dim strprofiletbl As String = String.Empty

        objConnection = Nothing
        objRECONNReport = Nothing

        blnRes = False
        blnFlag = False

        ' Defaults to False, so a failed connection or an error reports the name as already taken.
        HasSearchReport = False

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnRes = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                blnRes = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strprofiletbl = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")

            End If

            If blnRes Then

                objRECONNReport = CreateObject("ADODB.Recordset")
                ' Execute returns its own recordset and replaces the one created above; the SQL is
                ' the same on both back ends apart from the table prefix.
                objRECONNReport = objConnection.Execute("Select count(*) as FldCount from [" & strprofiletbl & "tblSearchReports] where [TaskName]=" & Quotes(ReportName))

                ' A nonzero state means the recordset opened; otherwise the function result stays
                ' False.
                If objRECONNReport.state Then
                    ' For example, two saved reports with this TaskName give FldCount 2 and return
                    ' False; only a count of 0 returns True.
                    If objRECONNReport("FldCount").Value = 0 Then
                        HasSearchReport = True
                    ElseIf objRECONNReport("FldCount").Value > 0 Then
                        HasSearchReport = False
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(objRECONNReport, True)
                Else
                    CloseRecordsetEx(objRECONNReport)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If

        Catch ex As Exception
            ' Logged under the label IsValidSearchReport.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "IsValidSearchReport")
            ' Closes only the connection, since the recordset may never have been created.
            mGlob.CloseReportDbObjects(objConnection, Nothing, True, False)
        End Try

    End Function

    Private Sub CollectUsersAndGroupsForDomain(strTaskName As String, strDomainName As String)

        Dim strDomainAdmin As String
        Dim strPwd As String
        Dim objADEnumerator As NTFSManagerAnalyser.Enumerator

        Try

            ' These settings on the shared data handler are not restored afterwards, so they
            ' remain in effect for later callers.
            StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
            StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objADEnumerator = New NTFSManagerAnalyser.Enumerator

            ' The enumerator shares the application's data handler and connection manager rather
            ' than building its own.
            objADEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
            objADEnumerator.ConnectionMGRObject = NTFSManagerCommon.gobjConnectionMGR
            objADEnumerator.PermissionsReportFolderNameWindowHandle = Handle.ToInt32

            ' Makes sure the Enumerator database or tables exist before any collection writes to
            ' them.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            strDomainAdmin = String.Empty
            strPwd = String.Empty
            ' The domain's stored account and password come back through the two ByRef strings,
            ' which start out empty.
            ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strDomainAdmin, strPwd)

            objADEnumerator.CollectUsersAndGroups(strTaskName, strDomainName, strDomainAdmin, strPwd, False)

            objADEnumerator = Nothing

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectAllUserAndGroupAccounts")
        End Try


    End Sub

    ''############################################################################################
    ''Function Name       : LoadDCAllAccountsListToListView
    ''Function Returns    : None
    ''Argument Passed     : ref DataGridView, ServerName, DBName
    ''Description         : Loads all user and group accounts of the server to the grid
    ''Function Calls      : None
    ''############################################################################################
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        ' Any failure skips the rest of the statement and moves on. The grid, cleared below, then
        ' stays unbound instead of showing old data.
        On Error Resume Next
        Dim objOleDBAdapter As System.Data.OleDb.OleDbDataAdapter
        Dim objOleConn As OleDb.OleDbConnection
        Dim objSQLConn As SqlClient.SqlConnection
        Dim objDS As DataSet

        Dim objSQLAdapter As SqlClient.SqlDataAdapter

        Dim strSql As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The MDB query uses a positional "?" parameter. The SQL query names its parameter and
            ' puts strDBName inside brackets with each "]" doubled, so "a]b" becomes "[a]]b]".
            strSql = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = ?"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            strSql = "Select [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = @ServerName"
        End If

        objOleConn = Nothing
        objOleDBAdapter = Nothing

        objSQLConn = Nothing

        ' Cleared before loading so that a failed query leaves an empty grid.
        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

            If OpenOLEDBConnection(objOleConn, strDBName) Then
                objOleDBAdapter = New OleDb.OleDbDataAdapter(strSql, objOleConn)
                ' The ServerName column is compared against the UNC form, so "SRV01" is matched as
                ' "\\SRV01".
                objOleDBAdapter.SelectCommand.Parameters.AddWithValue("?", "\\" & strServerName)
                objDS = New DataSet
                objOleDBAdapter.Fill(objDS, "ResultTable")
                ' The grid binds directly to the filled table, so its columns follow the three
                ' selected fields.
                objgrdview.DataSource = objDS.Tables("ResultTable")
            End If

            ' Called whether or not the open succeeded.
            CloseOLEDBConnection(objOleConn)


        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

            ' An empty database argument is passed; the target database is chosen through the
            ' three-part table name in the query.
            If OpenSQLConnection(objSQLConn, "") Then

                objSQLAdapter = New SqlClient.SqlDataAdapter(strSql, objSQLConn)
                objSQLAdapter.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)

                objDS = New DataSet
                objSQLAdapter.Fill(objDS, "ResultTable")
                objgrdview.DataSource = objDS.Tables("ResultTable")

                objSQLAdapter = Nothing

            End If

            ' Closes the connection on the SQL path whether or not it opened.
            CloseSQLConnection(objSQLConn, False)
        End If

    End Sub

#End Region

#Region " Events "

    Private Sub OnProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        ' Only sets the flag; nothing in this handler stops running work directly.
        Me._cancelRequested = True
    End Sub

#End Region

End Class
End Namespace
