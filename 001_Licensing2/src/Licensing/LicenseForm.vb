Imports System.IO
Imports System.Security.Permissions
Imports System.Windows.Forms.VisualStyles
Imports Licensing2

Namespace Licensing
Partial Public Class LicenseForm
    Private licenseAgreementTextFull As String = ""
    Private programTitleShort As String = ""
    Private programTitleLong As String = ""
    Private programCopyright As String = ""
    Private customerName As String = ""
    Private customerCode As String = ""
    Private licenseCount As Short
    Private licenseType As String = ""
    Private licenseStartDate As String = ""
    Private licenseMaintenanceDate As String = ""
    Private productCode As String = ""
    Private applicationName As String = ""
    Private qualityServicesName As String = ""
    Private applicationDataPath As String = ""
    Private entitlementID As String = ""
    Private licenseAgreementPath As String = ""
    Private licenseFilePath As String = ""
    Private installPath As String = ""
    Private backupPath As String = ""
    Private licManager As LicenseManager
    Private ChangeFolderName As LicenseManager.AppDataMigrateHandler
    Private baseProgramDataPath As String = ""
    Private lMakeVisible As Boolean = False
    Private strAppDataFolderName As String = ""
    ''' <summary>
    ''' InitializeComponent must run first because the controls it creates are set below. The fields
    ''' are assigned before LoadLicenseInfo because that method reads installPath and
    ''' baseProgramDataPath.
    ''' </summary>
    Public Sub New(ByVal manager As LicenseManager, ByVal loadAtStartup As Boolean, ByVal productLogo As Object, ByVal programFilesPath As String, ByVal programDataPath As String, ByVal userDataPath As String, ByVal appDataFolderName As String, ByVal showFolderTip As Boolean, ByVal migrateHandler As LicenseManager.AppDataMigrateHandler, ByVal activatedHandler As LicenseManager.LicenseActivatedHandler)
        InitializeComponent()
        licManager = manager
        installPath = programFilesPath
        baseProgramDataPath = programDataPath
        strAppDataFolderName = appDataFolderName
        lMakeVisible = showFolderTip
        ChangeFolderName = migrateHandler
        PictureBox1.Image = productLogo
        LoadLicenseInfo()
    End Sub
    ' Drops the licence values held for the display, so the next read starts from nothing.
    Private Sub CleanUp()
        licenseAgreementTextFull = ""
        customerName = ""
        customerCode = ""
        licenseCount = 0
        licenseType = ""
        licenseStartDate = ""
        licenseMaintenanceDate = ""
        entitlementID = ""
    End Sub
    Public Sub LoadLicenseInfo()
        Try
            Dim tmpLicenseType As String
            tmpLicenseType = ""
            ' tmpLicenseType is the only argument held in a variable, and its value after the call
            ' becomes the suffix of the window title.
            LicenseInfo.RetrieveAppTitleStrings(LicenseInfo.ProductId, _
                                                     "", _
                                                     "", _
                                                     "", _
                                                     "", _
                                                     0, _
                                                     tmpLicenseType, _
                                                     "", _
                                                     "")
            Me.Text = StringTable.GetTitlePrefix() & tmpLicenseType
            lblProductBanner.Text = LicenseInfo.Title & programTitleShort & StringTable.GetBannerSeparator() & LicenseInfo.CustomerCode
            lblCopyRight.Text = LicenseInfo.Copyright & StringTable.GetCopyrightSuffix()
            ProgramFilesBox.Text = installPath
            ProgramDataTextBox.Text = baseProgramDataPath
        Catch ex As Exception
        Finally
            ' CleanUp runs whether or not the labels were filled, and exceptions are swallowed. A
            ' failure partway leaves the earlier labels with their new text and the later ones
            ' with their old text.
            CleanUp()
        End Try
    End Sub
    Private Sub cmdLicenseAgreement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLicenseAgreement.Click
        Dim LicenseAgreementScreen As New ContentForm
        LicenseAgreementScreen.SetTitleAndPath()
        LicenseAgreementScreen.ShowDialog(Me)
    End Sub
    Private Sub cmdRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        Dim intResult As DialogResult
        Dim license As New RegisterForm
        license = New RegisterForm
        intResult = license.ShowDialog()
        license.Close()
        ' Only an OK result clears the held values and notifies the manager's listeners.
        ' Cancelling leaves both untouched.
        If intResult = DialogResult.OK Then
            CleanUp()
            licManager.RaiseStateChanged()
        End If
    End Sub
    Private Sub cmdUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpgrade.Click
        ' The upgrade target is whatever the button's Tag holds, handed straight to Process.Start.
        System.Diagnostics.Process.Start(cmdUpgrade.Tag)
    End Sub
    Private Sub cmdChangeAppDataFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdChangeAppDataFolder.Click
        Dim newAppDataFolderName As String
        ' The browser opens at the folder currently shown, so accepting without changing it is
        ' caught by the comparison below.
        AppDataFolderBrowserDialog.SelectedPath = ProgramDataTextBox.Text
        If AppDataFolderBrowserDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The comparison ignores case, so picking the same folder with different casing does
            ' nothing.
            If Not String.Equals(ProgramDataTextBox.Text, AppDataFolderBrowserDialog.SelectedPath, StringComparison.InvariantCultureIgnoreCase) Then
                ' A path that already ends with the separator and folder name is kept as it is.
                ' Otherwise the folder name is appended, so picking C:\Data with folder name AppX
                ' gives C:\Data\AppX.
                If AppDataFolderBrowserDialog.SelectedPath.EndsWith(StringTable.GetDirectorySeparator() & strAppDataFolderName, StringComparison.InvariantCultureIgnoreCase) = True Then
                    newAppDataFolderName = AppDataFolderBrowserDialog.SelectedPath
                Else
                    newAppDataFolderName = Path.Combine(AppDataFolderBrowserDialog.SelectedPath, strAppDataFolderName)
                End If
                ProgramDataTextBox.Text = newAppDataFolderName
                If ChangeFolderName IsNot Nothing Then
                    Try
                        ' The migration delegate gets the old base path first and the new one
                        ' second.
                        ChangeFolderName(baseProgramDataPath, newAppDataFolderName)
                    Catch ex As Exception
                    Finally
                        ' Because this sits in Finally, the base path moves to the new folder even
                        ' if migration throws. A later change then passes this folder as the old
                        ' path.
                        baseProgramDataPath = newAppDataFolderName
                    End Try
                End If
            End If
        End If
    End Sub
    Private Sub LicenseForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The balloon appears only when the constructor's showFolderTip was True, and it stays for
        ' 3000 milliseconds.
        If Me.lMakeVisible = True Then
            Me.AppDataChangeFolderBaloonTip.SetToolTip(Me.cmdChangeAppDataFolder, "Click here to change the AppData folder name used to store your licenses, Backups, etc.")
            Me.AppDataChangeFolderBaloonTip.Show("Click here to change the AppData folder name used to store your licenses, Backups, etc.", Me.cmdChangeAppDataFolder, 3000)
        End If
    End Sub
End Class
End Namespace
