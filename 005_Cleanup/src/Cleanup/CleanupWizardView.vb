' Runs the cleanup step of an uninstall wizard. Start disables the wizard buttons, shows progress
' and runs DoCleanup on a worker thread. DoCleanup reads database settings from an XML file into
' the shared connection manager, then deletes the scheduled tasks listed in a local Jet database
' and drops the per-computer SQL Server database. It also deletes stored domain credentials for
' saved profiles and, when both of those steps succeed, removes data files and folders. Status
' text travels through the ProcessStatusUpdate event and is marshalled onto the UI thread, and the
' wizard host is told to finish from DoCleanup's Finally block. The SQL helpers build connection
' strings from the authentication mode, server, user and password in the shared connection
' manager, so GetDatabaseInfo has to fill those values before any of them runs.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports Pelvera.Windows.Application.Logging
Imports Pelvera.Windows.Application.Schedule
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Application


Namespace Cleanup
Partial Class CleanupWizardView
    Inherits FormView
    Implements IWizardViewTransition, IProcessStatusUpdatable

    ''' <summary>
    ''' Backing flags for the Supports properties. Start clears all three; within this class only
    ''' canFinish is set back to True, in DoCleanup's Finally block.
    ''' </summary>
    Dim canCancel As Boolean = True
    Dim canFinish As Boolean = True
    Dim canGoBack As Boolean = True
    ''' <summary>
    ''' Holds the CleanupScheduleTasks and CleanupWorkerFiles flags that gate task deletion and file
    ''' deletion.
    ''' </summary>
    Dim cleanupOptions As NTFSManagerTaskCleaner.CleanupSettings
    ''' <summary>
    ''' Receives Finish through FinishHost once DoCleanup ends, whether or not cleanup succeeded.
    ''' </summary>
    Dim wizardHost As Wizard.IFinishable

    ''' <summary>
    ''' Settings and host are stored before InitializeComponent, so they are set before any
    ''' designer-driven code runs.
    ''' </summary>
    Friend Sub New(ByVal title As String, ByVal settings As NTFSManagerTaskCleaner.CleanupSettings, ByVal host As Wizard.IFinishable)
        MyBase.New(title)

        Me.cleanupOptions = settings
        Me.wizardHost = host

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region " View Transition "
    ''' <summary>
    ''' Reports True until Start clears canCancel; after that, Cancel stays unavailable for the life
    ''' of the view.
    ''' </summary>
    Public ReadOnly Property SupportsCancel() As Boolean Implements IWizardViewTransition.SupportsCancel
        Get
            Return Me.canCancel
        End Get
    End Property
    Public ReadOnly Property SupportsFinish() As Boolean Implements IWizardViewTransition.SupportsFinish
        Get
            Return Me.canFinish
        End Get
    End Property
    Public ReadOnly Property SupportsBack() As Boolean Implements IWizardViewTransition.SupportsBack
        Get
            Return Me.canGoBack
        End Get
    End Property
    ''' <summary>
    ''' Always False: this is a last page, and only Finish leaves it.
    ''' </summary>
    Public ReadOnly Property SupportsNext() As Boolean Implements IWizardViewTransition.SupportsNext
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Moving back never triggers validation of this page.
    ''' </summary>
    Public ReadOnly Property ValidateOnBack() As Boolean Implements IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Start Uninstall "

    ''' <summary>
    ''' Switches the page into its running state and hands the work to a worker thread. Any
    ''' exception thrown while preparing or starting the thread is shown to the user instead of
    ''' being logged.
    ''' </summary>
    Public Sub Start()
        Try
            Me.CleanupProgress.Visible = True
            Me.canCancel = False
            Me.canFinish = False
            Me.canGoBack = False
            ' The flags are cleared before SendInvalidateRequest is called, so anything the
            ' navigator reads from the Supports properties during that call already reflects the
            ' running state.
            Me.Navigator.SendInvalidateRequest(Me)
            Me.Refresh()
            ' The thread is a foreground thread by default, so the process stays alive until
            ' DoCleanup returns. Because DoCleanup runs off the UI thread, its status updates and
            ' FinishHost have to marshal back to the UI with Invoke.
            Dim thread As New Threading.Thread(AddressOf DoCleanup)
            thread.Start()
        Catch ex As Exception
            ' The inner exception's message, if there is one, is appended after a blank line. For
            ' example, "Outer" with inner "Inner" shows "Outer", a blank line, then "Inner".
            Dim desc As String = String.Empty
            If Not ex.InnerException Is Nothing Then
                desc = vbNewLine + vbNewLine + ex.InnerException.Message
            End If
            MessageBox.Show(ex.Message + desc, "NTFS Security Manager Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Worker-thread entry point. Nothing else runs unless GetDatabaseInfo succeeds, because the
    ''' SQL helpers depend on the connection settings it stores.
    ''' </summary>
    Public Sub DoCleanup()
        Try

            Dim blnret As Boolean  'keep track of success and absence of any errors returned from the processing
            '---start by extracting the database details from Settings\DatabaseDetails.xml-----
            blnret = Me.GetDatabaseInfo()
            ' When the XML settings file is missing or unreadable, every cleanup step is skipped,
            ' but the Finally block still finishes the host.
            If blnret = True Then


                '-----CleanScheduled Task----------
                Dim successTask As Boolean

                ' Scheduled tasks are handled before files because CleanScheduledTasks reads the
                ' task list from the .src database that CleanTaskEntries later deletes.
                successTask = Me.CleanScheduledTasks()
                Dim successCals As Boolean

                ' Profile cleanup runs even when task cleanup returned False; the two results are
                ' only combined afterwards.
                successCals = Me.CleanStoredUserProfiles()


                '---begin the cleaning process
                If successTask Then


                    ' File deletion needs both earlier steps to succeed, and CleanTaskEntries also
                    ' checks CleanupWorkerFiles itself.
                    If successCals Then
                        Me.CleanTaskEntries()
                    End If
                End If

            End If

        Catch ex As Exception
            ' Only unexpected exceptions reach this handler; the step methods log their own
            ' failures and report them through their return values.
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "DoCleanup", New Object() {"Could not complete the cleanup process", ex.Message})
        Finally
            ' canFinish is set before FinishHost, so the Finish button is reported as available
            ' when the host finishes.
            Me.canFinish = True
            Me.FinishHost()
        End Try
    End Sub

    ''' <summary>
    ''' Same task cleanup as CleanScheduledTasks, but the task list comes from a table in the
    ''' per-computer SQL Server database. It returns False if any row's deletion throws or if an
    ''' outer exception occurs. It returns True when the connection cannot be opened or when neither
    ''' option is set, since nothing is attempted then.
    ''' </summary>
    Public Function CleanScheduledTasksSQL() As Boolean

        Dim success As Boolean = True
        Dim DBFileProcess As String
        Dim datatableTask As DataTable = Nothing
        Dim datarowTask As DataRow = Nothing
        Dim taskprogramname As String = String.Empty
        Dim TaskAdapter As SqlDataAdapter = Nothing
        Dim TaskDataSet As DataSet = Nothing
        Dim sqlConn As SqlConnection = Nothing

        ' The catalog name is a fixed prefix, a hyphen and the computer name; on computer WS01 it
        ' ends in "-WS01".
        DBFileProcess = "NTFSSecurityManager" + "-" + UninstallWizard.AppServices.Computer.Name

        Try
            ' The connection is opened before the options are tested, so it is opened, and later
            ' closed, even when neither option is set. Either option alone enables task deletion.
            If Me.OpenSQLConnection(sqlConn, DBFileProcess) AndAlso (Me.cleanupOptions.CleanupScheduleTasks = True Or Me.cleanupOptions.CleanupWorkerFiles = True) Then
                OnProcessStatusUpdate("Cleaning up scheduled tasks...")
                '----load the taskn make the iterations in it---\
                TaskAdapter = New SqlDataAdapter("Select * From [InfotblScheduleMain]", sqlConn)
                TaskDataSet = New DataSet
                TaskAdapter.Fill(TaskDataSet, "ResultTable")
                ' The scheduler object is created only when the table has rows.
                If TaskDataSet.Tables("ResultTable").Rows.Count > 0 Then
                    datatableTask = TaskDataSet.Tables("ResultTable")
                    ' Late-bound COM object: ScheduleHandle and DeleteTask are resolved at run
                    ' time, so a missing COM registration throws here, is caught by the outer
                    ' handler, and makes the method return False.
                    Dim mySchedObj As Object = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
                    mySchedObj.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

                    For Each datarowTask In datatableTask.Rows
                        ' The per-row Try lets one failing task be logged without stopping the
                        ' rest of the list.
                        Try

                            taskprogramname = datarowTask("TaskName").ToString()
                            ' Rows are skipped when the name is empty, when the task does not
                            ' exist, or when it is currently running. A running task is left in
                            ' place and does not set success to False.
                            If Not String.IsNullOrEmpty(taskprogramname) AndAlso Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(taskprogramname, False) AndAlso _
                                    Not Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskRunning(taskprogramname) Then
                                OnProcessStatusUpdate(String.Format("Deleting scheduled task '{0}'", taskprogramname))
                                '-----delete the AT Scheduled Job----
                                mySchedObj.DeleteTask(taskprogramname)
                            End If


                        Catch ex As Exception
                            success = False
                            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", New Object() {taskprogramname, ex.Message})
                        End Try
                    Next
                End If
            End If
            ' Closing here and again in Finally is harmless, because CloseSQLConnection acts only
            ' on an open connection.
            CloseSQLConnection(sqlConn)
        Catch ex As Exception
            success = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", ex.Message)

        Finally
            If datatableTask IsNot Nothing Then
                datatableTask.Dispose()
            End If
            datatableTask = Nothing
            TaskDataSet = Nothing
            TaskAdapter = Nothing

            CloseSQLConnection(sqlConn)
        End Try
        Return success
    End Function


    ''' <summary>
    ''' Deletes the Domain-type stored credential for each saved profile name. A failure on one
    ''' profile is logged and sets the result to False, but the loop goes on. An exception from
    ''' GetProfiles itself also returns False. An empty profile list returns True.
    ''' </summary>
    Public Function CleanStoredUserProfiles() As Boolean
        Dim CredentialReturnCode As Boolean = True
        Dim profileNamesArray As List(Of String) = New List(Of String)
        Try
            OnProcessStatusUpdate("Deleting stored user profiles...")
            ' The initial empty list is replaced by whatever GetProfiles returns.
            profileNamesArray = NTFSManagerCommon.ProfileManagment.GetProfiles()
            For Each profileName As String In profileNamesArray
                Try
                    OnProcessStatusUpdate(String.Format("Deleting stored user profile {0}'", profileName))
                    ' The existence check means profiles without a stored credential are passed
                    ' over silently rather than treated as errors.
                    If Pelvera.Windows.Management.StoredCredential.Exists(profileName, Pelvera.Windows.Management.StoredCredentialType.[Domain]) Then
                        Pelvera.Windows.Management.StoredCredential.Delete(profileName, Pelvera.Windows.Management.StoredCredentialType.[Domain])
                    End If
                Catch iex As Exception
                    ' The error is logged with the profile name so the failing entry can be
                    ' identified.
                    CredentialReturnCode = False
                    ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanStoredUserProfiles", New Object() {profileName, iex.Message})
                End Try
            Next
        Catch ex As Exception
            CredentialReturnCode = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanStoredUserProfiles", ex.Message)
        Finally
            profileNamesArray = Nothing
        End Try
        Return CredentialReturnCode
    End Function

    ''' <summary>
    ''' Deletes worker and data files, but only when CleanupWorkerFiles is set. Everything runs
    ''' inside a single Try, so the first exception stops all remaining deletions and is only
    ''' logged; as a Sub, it gives DoCleanup no success flag.
    ''' </summary>
    Public Sub CleanTaskEntries()
        If Me.cleanupOptions.CleanupWorkerFiles = True Then 'allow the clean only of the worker files are selected to be deleted
            Try
                OnProcessStatusUpdate("Deleting Report settings information...")
                Dim strFolderPath As String
                Dim strMDBFilePath As String
                Dim mFILE As String
                Dim strWorkerDatFile As String
                Dim strWorkerLogFile As String
                Dim strWorkerProductInfoFile As String

                ' Base folder for data files, read from configuration; both specific file paths
                ' below are built from it.
                strFolderPath = NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration()

                ' Delete the schedule information file and the NTFSSecurityManagerErrorLog file
                strMDBFilePath = strFolderPath + "\NTFSManagerInfo.src"
                ' This is the Jet database that CleanScheduledTasks reads, which is why task
                ' cleanup has to run before this method.
                If IO.File.Exists(strMDBFilePath) Then
                    IO.File.Delete(strMDBFilePath)
                End If
                ' The error log file in the same folder is removed next, using the same existence
                ' check, so a missing file is not an error.
                strMDBFilePath = strFolderPath + "\NTFSSecurityManagerErrorLog.Log"
                If IO.File.Exists(strMDBFilePath) Then
                    IO.File.Delete(strMDBFilePath)
                End If

                ' The extension passes delete matching top-level files in a fixed order, and the
                ' "*" pass that follows removes whatever top-level files remain.
                If IO.Directory.Exists(strFolderPath) Then
                    For Each strMDBFilePath In IO.Directory.GetFiles(strFolderPath, "*.mdb")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(strFolderPath, "*.ark")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(strFolderPath, "*.src")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(strFolderPath, "*.lst")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(strFolderPath, "*.dat")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(strFolderPath, "*.csv")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    ' GetFiles lists only the top level here; files in subfolders are handled by
                    ' the directory passes below.
                    For Each mFILE In IO.Directory.GetFiles(strFolderPath, "*")
                        IO.File.Delete(mFILE)
                    Next
                    ' The full list of subdirectories at every depth is taken before anything is
                    ' deleted. For each one, its descendants' files and folders are removed first,
                    ' then its own files, then the folder itself.
                    For Each strMDBFilePath In IO.Directory.GetDirectories(strFolderPath, "*", SearchOption.AllDirectories)
                        ' Needed because the list was captured up front: deleting a parent
                        ' recursively already removes the deeper entries still waiting in the
                        ' list. Without this check, a later Delete on a vanished path would throw
                        ' and abort the method.
                        If IO.Directory.Exists(strMDBFilePath) Then
                            For Each strWorkerProductInfoFile In IO.Directory.GetDirectories(strMDBFilePath, "*", SearchOption.AllDirectories)
                                If IO.Directory.Exists(strWorkerProductInfoFile) Then
                                    For Each strWorkerLogFile In IO.Directory.GetFiles(strWorkerProductInfoFile, "*")
                                        IO.File.Delete(strWorkerLogFile)
                                    Next

                                    ' Recursive delete; its files were removed just before, so
                                    ' this mainly clears any nested folders.
                                    IO.Directory.Delete(strWorkerProductInfoFile, True)
                                End If
                            Next

                            For Each strWorkerDatFile In IO.Directory.GetFiles(strMDBFilePath, "*")
                                IO.File.Delete(strWorkerDatFile)
                            Next

                            IO.Directory.Delete(strMDBFilePath, True)
                        End If
                    Next

                    ' Second sweep over any subdirectories that are left, with the same existence
                    ' check for entries already removed with their parents.
                    For Each mFILE In IO.Directory.GetDirectories(strFolderPath, "*", SearchOption.AllDirectories)
                        If IO.Directory.Exists(mFILE) Then
                            IO.Directory.Delete(mFILE, True)
                        End If
                    Next
                End If

                ' The same sequence is repeated for the common application-data folder.
                If IO.Directory.Exists(NTFSManagerCommon.mGlob.CommonAppDataPath) Then

                    For Each strMDBFilePath In IO.Directory.GetFiles(NTFSManagerCommon.mGlob.CommonAppDataPath, "*.mdb")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(NTFSManagerCommon.mGlob.CommonAppDataPath, "*.ark")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(NTFSManagerCommon.mGlob.CommonAppDataPath, "*.src")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(NTFSManagerCommon.mGlob.CommonAppDataPath, "*.lst")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(NTFSManagerCommon.mGlob.CommonAppDataPath, "*.dat")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each strMDBFilePath In IO.Directory.GetFiles(NTFSManagerCommon.mGlob.CommonAppDataPath, "*.csv")
                        IO.File.Delete(strMDBFilePath)
                    Next

                    For Each mFILE In IO.Directory.GetFiles(NTFSManagerCommon.mGlob.CommonAppDataPath, "*")
                        IO.File.Delete(mFILE)
                    Next

                    ' The existence check is needed here too, since deleting a listed folder
                    ' recursively removes its listed children.
                    For Each strMDBFilePath In IO.Directory.GetDirectories(NTFSManagerCommon.mGlob.CommonAppDataPath, "*", SearchOption.AllDirectories)

                        If IO.Directory.Exists(strMDBFilePath) Then
                            IO.Directory.Delete(strMDBFilePath, True)
                        End If
                    Next

                End If

                ' Non-recursive delete: it throws if the folder still has content. That exception
                ' is caught below, which also skips removing strFolderPath.
                If IO.Directory.Exists(NTFSManagerCommon.mGlob.CommonAppDataPath) Then
                    IO.Directory.Delete(NTFSManagerCommon.mGlob.CommonAppDataPath)

                End If

                ' Also non-recursive, so the folder is removed only when the passes above emptied
                ' it.
                If IO.Directory.Exists(strFolderPath) Then
                    IO.Directory.Delete(strFolderPath)
                End If
            Catch ex As Exception
                ' Only the message is logged, so it is not recorded which file or folder stopped
                ' the deletion.
                ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanTaskEntries", ex.Message)
            Finally
                ' Runs whether or not deletion succeeded; the current directory changes to the
                ' desktop only if that folder exists.
                If IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)) Then Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Reads task names from tblScheduleMain in the Jet .src database and deletes each one through
    ''' the scheduler COM object, following the same per-row rules as CleanScheduledTasksSQL. It
    ''' then drops the per-computer SQL Server database. When the .src file cannot be opened,
    ''' nothing is done, the SQL database is not dropped, and the method returns True.
    ''' </summary>
    Public Function CleanScheduledTasks() As Boolean
        Dim success As Boolean = True
        Dim sDBSourceMain As String
        Dim DBConnScheduleMain As OleDbConnection = Nothing
        Dim datatableTask As DataTable = Nothing
        Dim datarowTask As DataRow = Nothing
        Dim taskprogramname As String = String.Empty
        Dim TaskAdapter As OleDbDataAdapter = Nothing
        Dim TaskDataSet As DataSet = Nothing

        ' For a configured folder C:\Data, the source becomes C:\Data\NTFSManagerInfo.src.
        sDBSourceMain = NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration() + "\" + "NTFSManagerInfo.src"

        Try

            ' Either option enables this block; an open failure is not logged, because
            ' OpenOLEDBConnection swallows it.
            If Me.OpenOLEDBConnection(DBConnScheduleMain, sDBSourceMain) AndAlso (Me.cleanupOptions.CleanupScheduleTasks = True Or Me.cleanupOptions.CleanupWorkerFiles = True) Then
                OnProcessStatusUpdate("Cleaning up scheduled tasks...")

                '----load the taskn make the iterations in it---\
                TaskAdapter = New OleDbDataAdapter("Select * From tblScheduleMain", DBConnScheduleMain)
                TaskDataSet = New DataSet
                TaskAdapter.Fill(TaskDataSet, "ResultTable")
                ' An empty table skips the COM object entirely but still falls through to the SQL
                ' database drop.
                If TaskDataSet.Tables("ResultTable").Rows.Count > 0 Then
                    datatableTask = TaskDataSet.Tables("ResultTable")
                    Dim mySchedObj As Object = CreateObject("NTFSSecAudScheduleMgr.JobScheduler")
                    mySchedObj.ScheduleHandle = "NTFSSecAudScheduleMgrLIB_1286"

                    For Each datarowTask In datatableTask.Rows
                        Try

                            taskprogramname = datarowTask("TaskName").ToString()
                            If Not String.IsNullOrEmpty(taskprogramname) AndAlso Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskExists(taskprogramname, False) AndAlso _
                                    Not Pelvera.Windows.Application.Schedule.ScheduleTaskSettings.IsTaskRunning(taskprogramname) Then
                                OnProcessStatusUpdate(String.Format("Deleting scheduled task '{0}'", taskprogramname))
                                '-----delete the AT Scheduled Job----
                                mySchedObj.DeleteTask(taskprogramname)
                            End If


                        Catch ex As Exception
                            success = False
                            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", New Object() {taskprogramname, ex.Message})
                        End Try
                    Next
                End If
                ' The SQL database is dropped only after the Jet task list has been processed.
                ' Errors inside CleanSQlRelatedDetails are logged there and do not change success.
                Me.CleanSQlRelatedDetails()


            End If
        Catch ex As Exception
            success = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanScheduledTasks", ex.Message)

        Finally
            ' After a failed open, the connection object exists but is Closed, so the state check
            ' avoids closing it a second time.
            If DBConnScheduleMain IsNot Nothing AndAlso DBConnScheduleMain.State <> ConnectionState.Closed Then
                DBConnScheduleMain.Close()
                DBConnScheduleMain = Nothing
            End If

            If datatableTask IsNot Nothing Then
                datatableTask.Dispose()
            End If
            datatableTask = Nothing
            TaskDataSet = Nothing
            TaskAdapter = Nothing
        End Try
        Return success
    End Function



    ''' <summary>
    ''' Returns True when sys.databases has a row with the given name. blnResult starts as Nothing,
    ''' which for Boolean is False, so a failed connection or query returns False. The connection's
    ''' catalog is the database being checked, so if it cannot be opened the result is also False.
    ''' </summary>
    Public Function CheckSQLExistence(ByVal SQLDBName As String) As Boolean
        Dim sqlconnection As New SqlConnection
        Dim SQLCnn As String = String.Empty
        Dim objcmd As SqlCommand = Nothing
        Dim res As Integer = 0
        ' Nothing assigned to a Boolean is False.
        Dim blnResult As Boolean = Nothing

        Try


            SQLCnn = "Select count(*) from sys.databases where name= @name"


            ' The name is passed as a parameter rather than concatenated into the query text.
            If Me.OpenSQLConnection(sqlconnection, SQLDBName) Then
                objcmd = New SqlCommand(SQLCnn, sqlconnection)
                objcmd.Parameters.AddWithValue("@name", SQLDBName)
                res = CInt(objcmd.ExecuteScalar())
                If res > 0 Then
                    blnResult = True
                Else
                    blnResult = False
                End If

            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanSQLExistence", ex.Message)
        Finally
            Me.CloseSQLConnection(sqlconnection)
            sqlconnection = Nothing
            objcmd = Nothing
            sqlconnection = Nothing
        End Try
        Return blnResult

    End Function

    ''' <summary>
    ''' Checks for the per-computer database through a master connection before deleting it, so a
    ''' missing database is skipped without error. Errors are logged here and not returned.
    ''' </summary>
    Public Sub CleanSQlRelatedDetails()
        Try


            Dim DBFileProcess As String = "NTFSSecurityManager"


            ' The name is the fixed prefix, a hyphen and the computer name, the same catalog that
            ' CleanScheduledTasksSQL connects to.
            If Me.DoesDatabaseExist(DBFileProcess + "-" + UninstallWizard.AppServices.Computer.Name) = True Then
                Me.DeleteDataBase(DBFileProcess + "-" + UninstallWizard.AppServices.Computer.Name)

            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanSQLDetails", ex.Message)
        End Try
    End Sub

#End Region

#Region " IProcessStatusUpdatable Members "

    ''' <summary>
    ''' A WithEvents reference to the form itself lets the Handles clause below receive the form's
    ''' own ProcessStatusUpdate event.
    ''' </summary>
    Private WithEvents updatableObject As IProcessStatusUpdatable = Me
    Public Event ProcessStatusUpdate(ByVal sender As Object, ByVal pse As ProcessStatusUpdateEventArgs) Implements IProcessStatusUpdatable.ProcessStatusUpdate

    ''' <summary>
    ''' Both overloads raise the event synchronously on the calling thread, which is the worker
    ''' thread during cleanup.
    ''' </summary>
    Public Sub OnProcessStatusUpdate(ByVal statusText As String) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
        RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusUpdateEventArgs(statusText))
    End Sub
    Public Sub OnProcessStatusUpdate(ByVal statusText As String, ByVal percentageCompleted As Integer) Implements IProcessStatusUpdatable.OnProcessStatusUpdate
        RaiseEvent ProcessStatusUpdate(Me, New ProcessStatusUpdateEventArgs(statusText, percentageCompleted))
    End Sub

#End Region

    ''' <summary>
    ''' Updates the status label and progress bar.
    ''' </summary>
    Private Sub updatableObject_ProcessStatusUpdate(ByVal sender As Object, ByVal pse As ProcessStatusUpdateEventArgs) Handles updatableObject.ProcessStatusUpdate
        ' Called from the worker thread, this re-invokes itself on the UI thread with the same
        ' arguments and returns, so controls are touched only on the UI thread. Invoke blocks the
        ' worker until the update is done.
        If Me.InvokeRequired Then
            Me.Invoke(New StatusUpdateCallback(AddressOf updatableObject_ProcessStatusUpdate), sender, pse)
            Return
        End If
        Me.CleanupProcessLabel.Text = pse.StatusText
        Me.CleanupProcessLabel.Refresh()
        ' PercentageCompleted must lie within the progress bar's Minimum to Maximum range, or
        ' setting Value throws.
        Me.CleanupProgress.Value = pse.PercentageCompleted
    End Sub
    ''' <summary>
    ''' Signature matches the handler so it can be passed to Invoke.
    ''' </summary>
    Private Delegate Sub StatusUpdateCallback(ByVal sender As Object, ByVal pse As ProcessStatusUpdateEventArgs)
    ''' <summary>
    ''' Marshals the host's Finish call onto the UI thread. Invoke waits, so the worker thread ends
    ''' only after Finish returns.
    ''' </summary>
    Private Sub FinishHost()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf FinishHost))
        Else
            Me.wizardHost.Finish()
        End If
    End Sub
    Private Function xmllocation() As Boolean
        Dim DBConnXML As OleDbConnection = Nothing
        Dim adapterxmlresult As OleDbDataAdapter = Nothing
        Dim DBFilePath As String
        Dim xmlDataSet As DataSet = Nothing
        Dim xmldatatable As DataTable

        DBFilePath = NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration()
        Me.OpenOLEDBConnection(DBConnXML, DBFilePath)
        adapterxmlresult = New OleDbDataAdapter("Select * From tblScheduleMain", DBConnXML)
        xmlDataSet = New DataSet
        adapterxmlresult.Fill(xmlDataSet, "ResultTable")
        If xmlDataSet.Tables("ResultTable").Rows.Count > 0 Then
            xmldatatable = xmlDataSet.Tables("ResultTable")
        End If


    End Function

    ''' <summary>
    ''' Opens a Jet 4.0 OLE DB connection to the given file and returns False on any exception
    ''' without logging it. The ByRef connection is assigned even when Open fails, so callers have
    ''' to check its State before closing. The Jet 4.0 provider is available only to 32-bit
    ''' processes.
    ''' </summary>
    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean
        Dim OLEDBConStatus As Boolean = False
        Try
            ' The data source is concatenated as-is, so a path containing a semicolon would split
            ' the connection string.
            dbConnection = New System.Data.OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " + DataSource)
            dbConnection.Open()
            OLEDBConStatus = True
        Catch ex As Exception
            OLEDBConStatus = False
        End Try
        Return OLEDBConStatus
    End Function


    ''' <summary>
    ''' Loads backend type, authentication mode, server and user name into the shared connection
    ''' manager, and for SQL authentication also the password from the profile store. It returns
    ''' True once those values are set, even if FindDatabase found no row. It returns False when the
    ''' settings file is missing or an exception occurs.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1804", MessageId:="FindFileInDirectory")> _
    Public Function GetDatabaseInfo() As Boolean
        Dim IsSuccess As Boolean = False
        Dim DBFileProcess As String = String.Empty
        DBFileProcess = IO.Path.Combine(NTFSManagerCommon.mGlob.CommonUserDataPath, "Settings")
        DBFileProcess = IO.Path.Combine(DBFileProcess, "DatabaseDetails.xml")
        Try
            ' Dir returns an empty string when nothing matches, so a length of 0 means the XML
            ' file under CommonUserDataPath\Settings was not found.
            If Len(Dir(DBFileProcess, FileAttribute.Normal)) = 0 Then
                ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "FindDatabase", New Object() {"Error", "Could not find the Schedule database information(XML)."})
                ' Nothing converted to the Boolean return value is False.
                Return Nothing
            Else
                Dim IsWindows As Boolean = False
                ' The file actually read is resolved through CurrentPath("Settings", True). Server
                ' and user name are written straight into the connection manager through the ByRef
                ' arguments.
                Dim DatabaseType As String = FindDatabase(IO.Path.Combine(NTFSManagerCommon.mGlob.CurrentPath("Settings", True), "DatabaseDetails.xml"), IsWindows, NTFSManagerCommon.ADConnectionManager.SQLServerName, NTFSManagerCommon.ADConnectionManager.SQLServerUserName)
                ' Only the exact string "MDB" selects the Jet backend; any other value, including
                ' an empty result, selects SQL.
                If DatabaseType = "MDB" Then
                    NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB
                Else
                    NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL
                End If
                IsSuccess = True
                ' IsWindows stays False when FindDatabase found no row, so SQL authentication is
                ' chosen in that case.
                If IsWindows = True Then
                    NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = NTFSManagerCommon.mGlob.AuthenticationMode.WindowsAuthentication
                Else
                    NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = NTFSManagerCommon.mGlob.AuthenticationMode.SQLAuthentication
                    ' The password comes from the saved profile whose name matches the SQL user
                    ' name.
                    NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword = NTFSManagerCommon.ProfileManagment.GetPasswordForProfile(NTFSManagerCommon.ADConnectionManager.SQLServerUserName)
                End If

            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "GetDatabaseInfo", New Object() {"Error in finding GetDatabaseInfo", ex.Message})
        End Try

        Return IsSuccess
    End Function

#Region "Check Scheduled results"

    ''' <summary>
    ''' Reads the XML into a DataSet and takes values from the first row of the "Database Details"
    ''' table that passes the filter on DATABASE. It returns the DATABASE value and sets the three
    ''' ByRef outputs from that row. When the file or rows are missing, it returns an empty string
    ''' and leaves the outputs unchanged.
    ''' </summary>
    Public Function FindDatabase(ByVal FilePath As String, ByRef blnIsWindows As Boolean, ByRef strSQLServerName As String, ByRef strSQlServerUserName As String) As String
        Dim strDatabase As String = String.Empty
        Dim pUserSet As New DataSet("DATABASEPROFILE")
        Dim pRowUser As DataRow()
        Dim pRow As DataRow

        Try
            If IO.File.Exists(FilePath) Then
                pUserSet.ReadXml(FilePath)
                If pUserSet.Tables.Count > 0 Then
                    ' If the XML has tables but none named "Database Details", Tables returns
                    ' Nothing and Select throws; the exception is logged and an empty string is
                    ' returned.
                    pRowUser = pUserSet.Tables("Database Details").Select("[DATABASE]<>" + Pelvera.Windows.Application.Text.StringFormat.Quotes(""))
                    For Each pRow In pRowUser
                        strDatabase = pRow.Item("DATABASE").ToString
                        ' CBool accepts "True"/"False" or numeric text. Anything else throws after
                        ' strDatabase is already set, so the caller gets the database type while
                        ' the remaining outputs stay unchanged.
                        blnIsWindows = CBool(pRow.Item("Iswindows").ToString())
                        strSQLServerName = pRow.Item("SQLServerName").ToString()
                        strSQlServerUserName = pRow.Item("SQLServerUserName").ToString()
                        ' Exit For keeps only the first matching row.
                        Exit For
                    Next

                End If
            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "FindDatabase", New Object() {"Error in finding database file", ex.Message})
        Finally
            pUserSet = Nothing
        End Try
        Return strDatabase

    End Function

    ''' <summary>
    ''' Opens a SQL Server connection to the given catalog, master by default, using the shared
    ''' authentication settings. The caller's variable is replaced with a new connection, and any
    ''' object passed in is not closed here. Failures are logged and return False.
    ''' </summary>
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean

        Dim blnConnection As Boolean = False
        Dim StrODBCString As String = String.Empty
        Try

            ' SQL authentication puts the user ID and password into the connection string; Windows
            ' authentication uses SSPI instead.
            If NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = NTFSManagerCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                StrODBCString = "Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserName & ";Password=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword
            ElseIf NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = NTFSManagerCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                StrODBCString = "Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
            End If
            ' If the auth mode is neither value, the connection string stays empty, and Open
            ' throws, which returns False.
            objConnectionObject = New SqlClient.SqlConnection(StrODBCString)
            objConnectionObject.Open()
            blnConnection = True
        Catch ex As Exception
            ' The message comes from the VB Err object, which the Catch block populates for this
            ' exception.
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "OpenSQLConnection", New Object() {"Error", Err.Description})
            blnConnection = False 'Error; Set the flag and then Exit 
        Finally

        End Try
        Return blnConnection

    End Function


    ''' <summary>
    ''' Closes the connection only when it is Open, and returns True only in that case. Calling it
    ''' on Nothing or on an already closed connection does nothing and returns False.
    ''' </summary>
    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlClient.SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean
        Dim blnReturnValue As Boolean = False
        Try
            If objConnectionObject IsNot Nothing Then
                If objConnectionObject.State = ConnectionState.Open Then
                    objConnectionObject.Close()
                    blnReturnValue = True
                End If
            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CloseSQLConnection", New Object() {"Error", Err.Description})
            blnReturnValue = False
        Finally
            ' SetNothing clears the caller's variable through ByRef; by default the reference is
            ' kept.
            If SetNothing = True Then
                objConnectionObject = Nothing
            End If
        End Try
        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Uses late-bound connection and recordset objects from DatabaseAccess.Database. For each
    ''' sys.databases row named exactly the fixed prefix, it drops the database with that name plus
    ''' a hyphen and the computer name. The result is set by assigning to the function name, so it
    ''' stays False when the recordset does not open.
    ''' </summary>
    Public Function DropTaskSQLDatabase(ByVal strDatabase As String) As Boolean
        Dim objCon As Object = Nothing
        Dim objDBResults As Object = Nothing
        Dim SQLCmd As String = String.Empty
        Dim DBFileProcess As String

        Try
            If DatabaseAccess.Database.OpenDBConnectionEx(objCon, strDatabase) Then

                DBFileProcess = "NTFSSecurityManager"
                ' The name is concatenated inside quotes; it is the fixed literal above, not
                ' outside input.
                SQLCmd = "Select * from sys.databases where name= '" + DBFileProcess + "'"
                If DatabaseAccess.Database.OpenRecordsetEx(objCon, objDBResults, SQLCmd) Then
                    Do While Not objDBResults.Eof()

                        ' For a row named with the prefix on computer WS01, this drops the
                        ' database named prefix-WS01, switching to master first because a session
                        ' cannot drop the database it is using.
                        Dim sqlcmds As String = "Use Master Drop database [" & objDBResults("name").Value & "-" & UninstallWizard.AppServices.Computer.Name & "]"
                        objCon.Execute(sqlcmds)
                        objDBResults.MoveNext()
                    Loop
                    ' True is set only after every row was processed without an exception.
                    DropTaskSQLDatabase = True
                End If
                DatabaseAccess.Database.CloseRecordsetEx(objDBResults)

            End If
            DatabaseAccess.Database.CloseDBConnectionEx(objCon)

        Catch ex As Exception
            DropTaskSQLDatabase = False
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "DropTaskSQLDatabase", ex.Message)
            DatabaseAccess.Database.CloseDBConnectionEx(objCon)
        End Try


    End Function
    ''' <summary>
    ''' Runs the SQL-table task cleanup first, then drops each listed per-computer database that
    ''' exists, over a connection to master. Errors are logged, and the connection is closed in
    ''' Finally.
    ''' </summary>
    Public Sub CleanSQlRelatedDetailsTest()
        Dim ObjSQLConn As New SqlClient.SqlConnection
        Try

            Me.CleanScheduledTasksSQL()

            If Me.OpenSQLConnection(ObjSQLConn, "Master") Then
                Dim SQLCMDName As String = String.Empty
                ' The array has one name; each entry becomes the name, a hyphen and the computer
                ' name.
                Dim DatabaseNames() As String = {"NTFSMANAGER"}
                Dim strDatabaseName As String
                For Each strDatabaseName In DatabaseNames
                    If Me.CheckSQLExistence(strDatabaseName + "-" + UninstallWizard.AppServices.Computer.Name) Then
                        SQLCMDName = "Use Master Drop database [" & strDatabaseName + "-" + UninstallWizard.AppServices.Computer.Name + "]"
                        Dim objSQLcmd As New SqlClient.SqlCommand(SQLCMDName, ObjSQLConn)
                        objSQLcmd.ExecuteNonQuery()
                        objSQLcmd.Dispose()
                    End If
                Next

            End If

        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "CleanSQLDetails", ex.Message)
        Finally
            Me.CloseSQLConnection(ObjSQLConn)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes whatever connection the caller passed, then opens a new one with
    ''' MultipleActiveResultSets enabled. It returns False without logging when the server name is
    ''' empty, when the auth mode is neither value, or when Open throws.
    ''' </summary>
    Public Shared Function NewOpenSQLConnection(ByVal databaseName As String, ByRef SQLCn As SqlClient.SqlConnection, Optional ByVal callingFunction As String = "") As Boolean

        Dim retValue As Boolean = False

        ' The old connection is disposed before the replacement is created, so the caller's
        ' previous object cannot be reused after this call.
        If SQLCn IsNot Nothing Then
            SQLCn.Dispose()
        End If

        Try

            ' An empty server name leaves SQLCn as the disposed object passed in, or Nothing, and
            ' returns False.
            If String.IsNullOrEmpty(NTFSManagerCommon.ADConnectionManager.SQLServerName) = False Then
                If NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = NTFSManagerCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                    SQLCn = New SqlClient.SqlConnection("Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";Initial catalog=" & databaseName & ";MultipleActiveResultSets= TRUE;uid=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserName & ";pwd=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword)
                    SQLCn.Open()
                    retValue = True
                ElseIf NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = NTFSManagerCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                    SQLCn = New SqlClient.SqlConnection("Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";Initial catalog=" & databaseName & ";MultipleActiveResultSets= TRUE;Integrated Security=True")
                    SQLCn.Open()
                    retValue = True
                End If
            End If

        Catch ex As Exception

            retValue = False

        Finally
            ' Setting the result in Finally returns retValue on every path through the Try.
            NewOpenSQLConnection = retValue
        End Try

    End Function

    ''' <summary>
    ''' Closes and disposes only an Open connection and then clears the caller's variable. A closed
    ''' but non-Nothing connection is left as it is.
    ''' </summary>
    Public Shared Sub NewCloseSQLCOnnection(ByRef objSQLcon As SqlClient.SqlConnection)
        If objSQLcon IsNot Nothing Then
            If objSQLcon.State = ConnectionState.Open Then
                objSQLcon.Close()
                objSQLcon.Dispose()
                objSQLcon = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Check database exists or not
    ''' </summary>
    Public Shared Function DoesDatabaseExist(ByVal databaseName As String) As Boolean

        ' Connects to master, looks up the name in sys.databases, and compares the result
        ' case-insensitively: a query for ABC-WS01 that returns abc-ws01 counts as existing. Any
        ' failure returns False.
        Dim retValue As Boolean = False
        Dim SQLCmd As SqlClient.SqlCommand
        Dim objDBConnection As SqlClient.SqlConnection = Nothing
        Dim strDBFromServer As String = String.Empty

        Try
            '---create a connection string to the Master SQL Server Database---

            If NewOpenSQLConnection("master", objDBConnection, "DoesDatabaseExist-OpenCn") Then

                If objDBConnection IsNot Nothing Then
                    If objDBConnection.State = ConnectionState.Open Then
                        SQLCmd = New SqlCommand("SELECT name from SYS.DATABASES WHERE name=@name", objDBConnection)
                        SQLCmd.Parameters.AddWithValue("@name", databaseName)
                        ' ExecuteScalar returns Nothing when no row matches; CStr keeps that as
                        ' Nothing, so the IsNullOrEmpty check below yields False.
                        strDBFromServer = CStr(SQLCmd.ExecuteScalar())
                        SQLCmd.Dispose()
                        ' The comparison ignores case, so a server returning the name in different
                        ' casing still counts as a match.
                        If Not String.IsNullOrEmpty(strDBFromServer) AndAlso String.Compare(strDBFromServer, databaseName, True) = 0 Then
                            retValue = True
                        End If
                    End If
                    Call NewCloseSQLCOnnection(objDBConnection)
                End If

            End If

        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "DoesDatabaseExist", ex.Message)
        Finally
            DoesDatabaseExist = retValue
        End Try

    End Function
    ''' <summary>
    ''' Connects to the target database itself, moves the session to master with USE (a database
    ''' cannot be dropped while the session is using it), forces single-user mode to disconnect
    ''' other sessions, then drops it. It returns True only when the DROP statement runs without an
    ''' exception.
    ''' </summary>
    Public Shared Function DeleteDataBase(ByVal databaseName As String) As Boolean
        Dim SQLCmd As New SqlClient.SqlCommand
        Dim returnvalue As Boolean = False
        Dim objDBConnection As SqlClient.SqlConnection = Nothing

        Try
            '---create a connection string to the Master SQL Server Database---
            If NewOpenSQLConnection(databaseName, objDBConnection) Then

                ' A failed open leaves returnvalue False and skips both statements.
                If objDBConnection IsNot Nothing AndAlso objDBConnection.State = ConnectionState.Open Then
                    SQLCmd.Connection = objDBConnection
                    Try
                        ' Closing brackets are doubled so the name cannot end the bracketed
                        ' identifier early: a]b becomes [a]]b]. Errors here are ignored so that
                        ' the DROP is still attempted.
                        SQLCmd.CommandText = "USE master ALTER DATABASE [" & Replace(databaseName, "]", "]]") & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE"
                        SQLCmd.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try
                    ' If the DROP fails, for example because other sessions are still connected,
                    ' the exception is logged and False is returned.
                    SQLCmd.CommandText = "Use master Drop Database [" & Replace(databaseName, "]", "]]") & "]"
                    SQLCmd.ExecuteNonQuery()
                    returnvalue = True

                End If

            End If

        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("TaskCleaner.Startup", "DeleteDataBase", ex.Message)
        Finally
            SQLCmd = Nothing
            Call NewCloseSQLCOnnection(objDBConnection)

        End Try
        ' The connection has already been closed in Finally by the time the result is assigned.
        DeleteDataBase = returnvalue
    End Function

#End Region
End Class
End Namespace
