' Sets up a single-instance Windows Forms application whose main form is MainForm, prepares
' settings at startup and saves connection details at shutdown. Startup runs in a fixed order: DLL
' check, splash screen, creating the Export and Settings folders, creating or updating
' DatabaseDetails.xml, then copying the backend, authentication mode, enumeration mode and
' last-logon filter into ADConnectionManager. After that come the evaluation, the MDAC check,
' logging, Initialize and reading ConnectionDetails.xml. Shutdown writes that same file, which the
' next startup reads. An exception anywhere in startup is logged and ends the process.
Imports System.IO
Imports NTFSManagerCommon
Imports ReportScheduling
Namespace My


    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' When the application is already running, a second launch raises StartupNextInstance
            ' in the running instance instead of opening another copy.
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            ' The application ends when MainForm closes, and the Shutdown handler then runs.
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.MainForm
        End Sub

        Private Sub MyApplication_Shutdown(sender As Object, e As _
        System.EventArgs) Handles Me.Shutdown
            ' Write the connection settings.

            Dim ConnName As String = ""


            ConnName = Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml")

            ' Saves the current connection to the same path that startup reads at the end of its
            ' sequence, so the connection carries over between runs.
            StartupHelpers.WriteExistingConnection(ConnName)

        End Sub

        Private Sub MyApplication_Startup(sender As Object, e As _
        Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

            Dim ConnName As String = ""

            Dim lblnMultiUserAccess As Boolean
            Dim lDefaultBackEndDatabase As String




            Dim oEvaluation As New Licensing2.LicenseManager

            Try

                If CheckRequiredDlls() = False Then
                    End
                End If


                Err.Clear()

                If Err.Number > 0 Or oEvaluation Is Nothing Then
                    MsgBox("Unable to create evaluation component.", MsgBoxStyle.Critical, "NTFS Security Manager")
                    End
                End If


                ' The splash screen is shown before the folder and settings work so it stays
                ' visible while loading.
                Forms.frmSplash.Show()

                ' Both folders are created before anything reads or writes them, because
                ' DatabaseDetails.xml and ConnectionDetails.xml live in Settings.
                If Directory.Exists(CurrentPath("Export", True)) = False Then
                    MkDir(CurrentPath("Export", True))
                End If

                If Directory.Exists(CurrentPath("Settings", True)) = False Then
                    MkDir(CurrentPath("Settings", True))
                End If

                '*******************************************************************

                'Load database settings
                '************************************************************************
                'if database details is not there then create them
                'and mark this as the first time load
                '***********************************************************************

                If File.Exists(Path.Combine(CurrentPath("Settings", True), "DatabaseDetails.xml")) = False Then

                    ' A missing settings file is created with defaults (MDB backend, multi-user
                    ' off, empty server and user name, and the current ADConnectionManager filter
                    ' values), and the run is flagged as a first-time load.
                    CheckandCreateDatabaseSettings(Path.Combine(CurrentPath("Settings", True), "DatabaseDetails.xml"), "MDB", False, "", "", NTFSManagerCommon.ADConnectionManager.EnumerationMode, NTFSManagerCommon.ADConnectionManager.LastlogonFilterDate, NTFSManagerCommon.ADConnectionManager.IncludeLastlogonFilterDate)

                    IsFirstTimeLoad = True

                End If

                ' Runs on every start, including right after creation above, with the same default
                ' values.
                CheckandUpdateDatabaseSettings(Path.Combine(CurrentPath("Settings", True), "DatabaseDetails.xml"), "MDB", False, "", "", NTFSManagerCommon.ADConnectionManager.EnumerationMode, NTFSManagerCommon.ADConnectionManager.LastlogonFilterDate, NTFSManagerCommon.ADConnectionManager.IncludeLastlogonFilterDate)


                lblnMultiUserAccess = False

                ' FindDatabase receives the multi-user flag, which starts as False, together with
                ' the SQL server name and user name, and returns the backend name.
                lDefaultBackEndDatabase = FindDatabase(Path.Combine(CurrentPath("Settings", True), "DatabaseDetails.xml"), lblnMultiUserAccess, NTFSManagerCommon.ADConnectionManager.SQLServerName, NTFSManagerCommon.ADConnectionManager.SQLServerUserName)


                'Set the database to be used
                '**************************
                'Set backend databse based on the value in databasedetails.xml
                '*************************************************************
                If lDefaultBackEndDatabase = "MDB" Then
                    ' Only the exact value "MDB" selects the MDB backend. Any other value,
                    ' including an empty string, falls to SQL.
                    NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                Else
                    NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
                End If

                '*****************************************************************
                'for sql authentication the user name is read from Databasedetails.xml
                'and the password from the saved profile
                '*****************************************************************
                If lblnMultiUserAccess = False Then
                    ' With multi-user access off, SQL authentication is used and the password
                    ' comes from the saved profile keyed by the SQL user name. Otherwise Windows
                    ' authentication is used.
                    NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                    NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(NTFSManagerCommon.ADConnectionManager.SQLServerUserName)
                Else
                    NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    If lblnMultiUserAccess = False Then

                        ' For a SQL backend using SQL authentication, an empty server name, user
                        ' name or password marks a first-time load. For example, a profile with no
                        ' saved password triggers it.
                        If String.IsNullOrEmpty(NTFSManagerCommon.ADConnectionManager.SQLServerName) Or String.IsNullOrEmpty(NTFSManagerCommon.ADConnectionManager.SQLServerUserName) Or String.IsNullOrEmpty(NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword) Then
                            IsFirstTimeLoad = True
                        End If

                    End If

                End If

                Dim lEnumerationMode As Integer
                ' The local variable is seeded with the current value before FindEnumMode runs,
                ' and the result is written back afterwards.
                lEnumerationMode = NTFSManagerCommon.ADConnectionManager.EnumerationMode
                FindEnumMode(Path.Combine(CurrentPath("Settings", True), "DatabaseDetails.xml"), lEnumerationMode)
                NTFSManagerCommon.ADConnectionManager.EnumerationMode = lEnumerationMode

                Dim lLastlogonFilterDate As Integer
                Dim lIncludeLastlogonFilterDate As Boolean

                ' The same seed-and-write-back pattern is used for the last-logon filter date and
                ' its include flag.
                lLastlogonFilterDate = NTFSManagerCommon.ADConnectionManager.LastlogonFilterDate
                lIncludeLastlogonFilterDate = NTFSManagerCommon.ADConnectionManager.IncludeLastlogonFilterDate

                FindLastlogonFilterDate(Path.Combine(CurrentPath("Settings", True), "DatabaseDetails.xml"), lLastlogonFilterDate, lIncludeLastlogonFilterDate)
                NTFSManagerCommon.ADConnectionManager.IncludeLastlogonFilterDate = lIncludeLastlogonFilterDate
                NTFSManagerCommon.ADConnectionManager.LastlogonFilterDate = lLastlogonFilterDate

                CheckEval(False)


                Forms.frmSplash.Close()
                Forms.frmSplash.Show()

                CheckMDAC()

                WriteToLog(0, "", "", "")

                Initialize()


                ConnName = Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml")

                StartupHelpers.ReadExistingConnection(ConnName)

                ' Setting this one day before now makes the tree read as a day old. For example, a
                ' start at 10:00 gives 10:00 on the previous day.
                TreeLastRefreshed = DateAdd(DateInterval.Day, -1, Now)

                Forms.frmSplash.Close()

                ' Clearing the default instance means a later use of My.Forms.frmSplash creates a
                ' fresh form.
                Forms.frmSplash = Nothing

            Catch ex As Exception
                ' Inside the Catch block the Err object holds the exception's number and
                ' description, which are logged before the process ends.
                WriteToLog(Err.Number, Err.Description, "Main Startup", "Application startup Event")
                End
            End Try


        End Sub


        ''' <summary>
        ''' Left empty, so a second launch does nothing beyond the framework's default handling.
        ''' </summary>
        Private Sub MyApplication_StartupNextInstance(sender As Object, e As _
        Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) _
        Handles Me.StartupNextInstance

        End Sub

        ''' <summary>
        ''' Left empty, so unhandled exceptions get no application-specific handling.
        ''' </summary>
        Private Sub MyApplication_UnhandledException(sender As Object, e As _
        Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) _
        Handles Me.UnhandledException

        End Sub
    End Class
End Namespace
