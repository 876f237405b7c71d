' Runs the uninstall wizard as a single-instance Windows Forms application whose main form is the
' cleanup wizard form. Startup prepares the environment and creates the error-log writer. It
' cancels launch if the writer cannot be created or if a process with the managed application's
' name is running. UI-thread and unhandled exceptions are shown in a message box and written to
' the active log writer when one exists. After the main form closes, Shutdown checks
' UninstallRequested; if it is set, Shutdown starts Windows Installer and then removes the error
' log, the settings folder when empty, and the desktop shortcut.
Imports Pelvera.Windows.Application.Logging
Imports System.Windows
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports DatabaseAccess

Namespace UninstallWizard

    Friend Class UninstallWizardApplication
        Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        ''' <summary>
        ''' Read only in the Shutdown handler. It is Friend, so other code in the assembly, such as
        ''' the wizard form, can set it before the main form closes.
        ''' </summary>
        Friend UninstallRequested As Boolean = False
        ''' <summary>
        ''' Kept in a field so Shutdown can close this writer before deleting its log file.
        ''' </summary>
        Private dwErrorLogWriter As IErrorLogWriter

        ''' <summary>
        ''' The main entry point for the application.
        ''' </summary>
        <STAThread()> _
        Friend Shared Sub Main(ByVal Args() As String)
            Try
                ' This has to run before any window is created, which is why it comes before the
                ' application is started below.
                System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(UseCompatibleTextRendering)
            Finally
            End Try
            AppServices.Application.Run(Args)
        End Sub

        ''' <summary>
        ''' Is called when the application is about to exit.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub UninstallWizardApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            ' Shutdown is raised after the main form closes (see ShutdownStyle in New), so
            ' uninstalling begins only once the wizard window is gone.
            If UninstallRequested = True Then

                ' Process.Start does not wait for MsiExec to finish, so the file removal below
                ' starts at once; /qr asks the installer for a reduced user interface.
                Try
                    ' Invoke Windows Installer to uninstall NTFS Security Manager application
                    Process.Start("MsiExec.exe", _
                                  "/uninstall {F569C63C-676E-403A-8D96-D51AEA4AC630} /qr")

                    ' The log lives in the configured application data folder; the writer is
                    ' closed before the file is deleted so that nothing further targets that file.
                    If File.Exists(NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration() & _
                    "\NTFSSecurityManagerErrorLog.txt") Then

                        ' close the Error Log text file
                        ErrorLog.CloseErrorLogWriter(dwErrorLogWriter)
                        ' delete Error log file
                        File.Delete(NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration() & "\NTFSSecurityManagerErrorLog.txt")
                    End If
                    If Directory.Exists(NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration()) Then
                        ' create Directory Information object
                        Dim directoryInfo As New DirectoryInfo(NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration())
                        ' Get subfolders of the Application Data folder
                        Dim directories() As DirectoryInfo = directoryInfo.GetDirectories
                        ' Get files present in the Application Data folder
                        Dim files() As FileInfo = directoryInfo.GetFiles

                        ' The folder is removed only when it has no files or subfolders, because a
                        ' non-recursive Directory.Delete throws on a non-empty folder; for
                        ' example, a folder still holding one settings file is left in place.
                        If directories.Length = 0 And files.Length = 0 Then
                            ' delete Application Data folder containing application settings
                            Directory.Delete(NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration())
                        End If
                    End If
                    ' The path joins the desktop folder with the shortcut file name constant from
                    ' the DatabaseAccess module.
                    If File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" _
                               & PRODUCT_VERSION_SHORTCUT) Then

                        ' delete the shortcut from the desktop
                        File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & _
                                       PRODUCT_VERSION_SHORTCUT)

                    End If

                Catch ex As Exception
                    ' Reached when starting the installer or any file or folder deletion fails.
                    ' The user is told to uninstall by hand, and the Add/Remove programs applet is
                    ' opened.
                    MessageBox.Show("NTFS Security Manager Uninstall Wizard is unable to invoke Windows Installer program to remove NTFS Security Manager application" & vbCrLf & vbCrLf & _
                                    ex.Message & "Please uninstall NTFS Security Manager application manually using 'Add/Remove programs' applet available in the Control Panel", "NTFS Security Manager Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' A failure to open the applet is swallowed so that shutdown still completes.
                    Try
                        Process.Start("control.exe", "appwiz.cpl")
                    Catch
                    End Try
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Loads application specific configuration sections prior to displaying the main form of the application
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Make the initial environment folder as Desktop (where there is one)
            If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)) Then Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

            ' Handle Thread Exception event
            AddHandler System.Windows.Forms.Application.ThreadException, AddressOf OnThreadException

            ' this value must be set to false for streaming applications, otherwise application performance could be choppy. 
            Control.CheckForIllegalCrossThreadCalls = False

            System.Windows.Forms.Application.EnableVisualStyles()

            ' load the configuration details from the configuration file
            LoadAssemblyInformation()

            ' Setting e.Cancel ends the application before OnCreateMainForm runs, so the wizard
            ' never appears without a log writer.
            If CreateErrorLogWriter() = False Then
                e.Cancel = True
                Exit Sub
            End If

            ' A True result blocks the wizard; EnsureApplicationInstanceRunning also returns True
            ' when enumerating processes throws, so any doubt ends in refusing to continue.
            If EnsureApplicationInstanceRunning() = True Then
                MessageBox.Show("Uninstall Wizard is unable to proceed as NTFS Security Manager application is running currently. Close all NTFS Security Manager application instances and try again.", "NTFS Security Manager Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Cancel = True
                Exit Sub
            End If

        End Sub

        Private Sub LoadAssemblyInformation()
            Dim oAssemblyFVI As FileVersionInfo = Nothing

            Try
                ' Get the FileVersionInfo for the executable associated with this
                ' assembly
                oAssemblyFVI = FileVersionInfo.GetVersionInfo(System.Windows.Forms.Application.ExecutablePath)

            Catch excep As Exception
                oAssemblyFVI = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Returns False instead of throwing so Startup can cancel cleanly. The log path is the
        ''' same configured folder that Shutdown later cleans up.
        ''' </summary>
        Private Function CreateErrorLogWriter() As Boolean
            Dim blnReturnValue As Boolean = False

            Try
                ' Create log file writer
                dwErrorLogWriter = ErrorLog.CreateErrorLogWriter(LogFileType.MakeDefaultErrorLogWriter)

                ' Set the properties
                dwErrorLogWriter.ProductName = "NTFSSecurityManager"
                dwErrorLogWriter.ProductLongName = "NTFS Security Manager"
                dwErrorLogWriter.ProductVersion = PRODUCT_VERSION_NUMBER
                dwErrorLogWriter.ErrorLogPath = NTFSManagerCommon.mGlob.RetrieveDataFromConfiguration()

                blnReturnValue = True
            Catch ex As Exception
                blnReturnValue = False
            End Try

            Return blnReturnValue
        End Function


        ''' <summary>
        ''' Matches processes by name without extension; any match returns True at once.
        ''' </summary>
        Public Function EnsureApplicationInstanceRunning() As Boolean

            Dim blnApplicationInstanceDetected As Boolean = False

            Dim instances() As Process = Nothing

            Try
                instances = Process.GetProcessesByName("NTFSSecurityManager")
                If (Not instances Is Nothing) AndAlso (instances.Length > 0) Then
                    blnApplicationInstanceDetected = True
                    Return blnApplicationInstanceDetected
                End If

                instances = Nothing
                If (Not instances Is Nothing) AndAlso (instances.Length > 0) Then
                    blnApplicationInstanceDetected = True
                End If
            Catch exInvalidOperationException As InvalidOperationException
                ' Any exception, whether InvalidOperationException or another kind, also yields
                ' True after the message is logged through ErrorLog.ActiveErrorLogWriter.
                blnApplicationInstanceDetected = True
                ' log and error
                ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "EnsureApplicationInstanceRunning", _
                                                         exInvalidOperationException.Message)
            Catch ex As Exception
                blnApplicationInstanceDetected = True
                ' log and error
                ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "EnsureApplicationInstanceRunning", _
                                                         ex.Message)
            End Try

            Return blnApplicationInstanceDetected
        End Function
        ''' <summary>
        ''' Handles the Critical Exception due to UI Exception
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub OnThreadException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
            ' The handler is attached in Startup; the outer Catch stops a failing message box or
            ' logger from raising a new exception inside exception handling.
            Try
                Dim dwException As Exception = e.Exception

                MessageBox.Show("The following error occurred: " & vbCrLf & vbCrLf & dwException.Message, "NTFS Security Manager Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                ' The writer can be missing because this handler is attached before
                ' CreateErrorLogWriter runs in Startup.
                If ErrorLog.ActiveErrorLogWriter IsNot Nothing Then
                    ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "OnThreadException", dwException)
                End If
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Handles the Critical Exception due to Non UI Exception
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' Follows the same pattern as OnThreadException for exceptions raised through the
            ' application framework, but logs under a different method name.
            Try
                Dim dwException As Exception = e.Exception

                MessageBox.Show("An unhandled exception occurred: " & vbCrLf & vbCrLf & dwException.Message, "NTFS Security Manager Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                If ErrorLog.ActiveErrorLogWriter IsNot Nothing Then
                    ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "OnUnhandledException", dwException)
                End If

            Catch ex As Exception

            End Try
        End Sub

        Public Sub New()
            MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' With single-instance mode, a second launch passes its arguments to the running
            ' wizard instead of starting another copy.
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            ' Ties application exit, and therefore the Shutdown handler, to the closing of the
            ' main form.
            Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            ' The framework calls this only after Startup finishes without being cancelled.
            Me.MainForm = My.Forms.CleanupUninstallWizard
        End Sub
    End Class
End Namespace
