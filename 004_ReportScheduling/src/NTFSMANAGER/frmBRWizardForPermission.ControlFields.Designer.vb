Namespace NTFSMANAGER
Partial Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    Friend WithEvents MainLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UserPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents SharePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents frUserListServerSelection As System.Windows.Forms.Panel
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Public WithEvents tvwSelected As System.Windows.Forms.TreeView
    Public WithEvents lblUserSelection As System.Windows.Forms.Label
    Public WithEvents frShareListServerSelection As System.Windows.Forms.Panel
    Public WithEvents tvwSharedFolderListServers As System.Windows.Forms.TreeView
    Public WithEvents lblShareSelection As System.Windows.Forms.Label
    Public WithEvents frSelectAccounts As System.Windows.Forms.Panel
    Public WithEvents cmdRemoveAccntFromList As System.Windows.Forms.Button
    Public WithEvents cmdAddAccntToList As System.Windows.Forms.Button
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents Frame12 As System.Windows.Forms.GroupBox
    Public WithEvents cmdShowAccounts As System.Windows.Forms.Button
    Public WithEvents chkUser As System.Windows.Forms.CheckBox
    Public WithEvents chkLocalGroup As System.Windows.Forms.CheckBox
    Public WithEvents chkGlobalGroup As System.Windows.Forms.CheckBox
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents frFolders As System.Windows.Forms.Panel
    Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
    Public WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
    Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
    Public WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents cmdAddFolder As System.Windows.Forms.Button
    Public WithEvents lvwFolders As System.Windows.Forms.ListView
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents fraReportSelection As System.Windows.Forms.Panel
    Public WithEvents tvwBuiltinReport As System.Windows.Forms.TreeView
    Friend WithEvents AddServerButton As System.Windows.Forms.Button
    Public WithEvents lvwAccountsList As System.Windows.Forms.ListView
    Friend WithEvents UserRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents GroupRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BrowseFoldersButton As System.Windows.Forms.Button
    Friend WithEvents ReportButton As System.Windows.Forms.Button
    Friend WithEvents ServerComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents ShowPermissionsButton As System.Windows.Forms.Button
    Friend WithEvents FileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PermissionLabel As System.Windows.Forms.Label
    Friend WithEvents HideInheritedCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend Shadows WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents ReportComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ServerRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents StatusMessageLabel As System.Windows.Forms.Label
End Class
End Namespace
