Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.Windows.Application.UI
Namespace ReportScheduling
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
	Inherits System.Windows.Forms.Form

		'Form overrides dispose to clean up the component list.
		<System.Diagnostics.DebuggerNonUserCode()> _
		Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
			If Disposing Then
				If Not _components Is Nothing Then
					_components.Dispose()
				End If
			End If
			MyBase.Dispose(Disposing)
		End Sub
		'Required by the Windows Form Designer
		Private _components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents Picture2 As System.Windows.Forms.Panel
	Public WithEvents ImgToolBar As System.Windows.Forms.ImageList
	Public WithEvents WarnLabel As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents filterStatus As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents custom As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents MessageLabel As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents ProgressLabel As System.Windows.Forms.ToolStripStatusLabel
	Public WithEvents SbrMain As System.Windows.Forms.StatusStrip
	Public WithEvents customize As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _TbrMain_Button15_ButtonMenu2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents filter As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _TbrMain_Button15_ButtonMenu4 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents preview As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _TbrMain_Button15_ButtonMenu6 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents export As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents exportplus As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents printplus As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _TbrMain_Button15_ButtonMenu10 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents schedule As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents compare As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents customreport As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _TbrMain_Button15_ButtonMenu14 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents favorites As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents tools As System.Windows.Forms.ToolStripDropDownButton
	Public WithEvents _TbrMain_Button16 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents print As System.Windows.Forms.ToolStripButton
	Public WithEvents _TbrMain_Button18 As System.Windows.Forms.ToolStripSeparator
	Public Shadows WithEvents HelpButton As System.Windows.Forms.ToolStripButton
	Public WithEvents TbrMain As System.Windows.Forms.ToolStrip
	Public WithEvents ImageList16x16Bmp As System.Windows.Forms.ImageList
	Public WithEvents ImageList64x64 As System.Windows.Forms.ImageList
	Public WithEvents img13by13 As System.Windows.Forms.ImageList
	Public WithEvents img16by16 As System.Windows.Forms.ImageList
	Public WithEvents ImgEvent As System.Windows.Forms.ImageList
	Public WithEvents Picture1 As System.Windows.Forms.PictureBox
	Public CdlgPrint As System.Windows.Forms.PrintDialog
	Public WithEvents ImgPolicy As System.Windows.Forms.ImageList
	Public WithEvents MnuReportRefresh As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuReportPrint As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuReportSep1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuReportExit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuFile As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuNewDomains As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuNewResources As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuNewReports As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuReport As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuToolCustomize As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuToolSep1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuToolFilter As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuToolSep2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuToolExport As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuToolSep3 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuToolScanProfiles As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuToolS As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuViewTree As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuViewToolbar As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuView As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuWindowTileHoriz As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuWindowTileVert As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuWindowCascade As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuWindowArrange As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuWindow As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuHelpContents As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuHelpSep1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuHelpTips As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuHelpSep2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuHelpSep3 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public WithEvents hlpHelpProvider As System.Windows.Forms.HelpProvider
	Public WithEvents dlgOpenFileDialog As System.Windows.Forms.OpenFileDialog
    Public WithEvents mnuContextMenu As System.Windows.Forms.ContextMenuStrip
	Public WithEvents MnuPopupRefresh As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupSep1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuPopupPreview As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupCustomize As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupFilter As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupSep3 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuPopupExportP As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupPrintP As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupSep4 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuPopupPowerExport As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupCompare As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupSep5 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuPopupFav As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MnuPopupSep2 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents MnuPopupExport As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents img As System.Windows.Forms.ImageList
	Friend WithEvents sbrPanel As System.Windows.Forms.Panel
    Friend WithEvents pbDown As System.Windows.Forms.PictureBox
    Friend WithEvents pbUP As System.Windows.Forms.PictureBox
    Friend WithEvents fraStandardAction As System.Windows.Forms.Panel
    Friend WithEvents pbHideOFF As System.Windows.Forms.PictureBox
    Friend WithEvents fraActionTitle As System.Windows.Forms.Panel
    Friend WithEvents pbClose As System.Windows.Forms.PictureBox
    Friend WithEvents pbAutoHide As System.Windows.Forms.PictureBox
    Friend WithEvents lblActionTitle As System.Windows.Forms.Label
    Friend WithEvents pbHideON As System.Windows.Forms.PictureBox
    Friend WithEvents tbAction As System.Windows.Forms.ToolStrip
    Friend WithEvents tlpShowActionFrame As System.Windows.Forms.ToolStripButton
    Friend WithEvents FileSystemWatcher1 As System.IO.FileSystemWatcher
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImgListTvw As System.Windows.Forms.ImageList
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents fraActionOpenButton As System.Windows.Forms.Panel
    Friend WithEvents CMenuForActonPane As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnuActionOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuActionAutoHide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuActionClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBuiltinPermission As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBuiltinResource As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScanProfileManager111 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents ARKHIVE As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ARKHiveBuiltinreportsMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ARKHiveStandardReportsMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ARKHIVEPermissionMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ARKHIVEResourcesMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ARKHIVEUsergroupsMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ARKHIVEDomainsMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ArchiveSchedulesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CompareToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HistoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigurationSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ScanProfileManager As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents iml16by16BMPbackup As System.Windows.Forms.ImageList
    Friend WithEvents tsmnuShowWizard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigurationWizardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SharesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SharesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RevokePermissions As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ModifyPermissions As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GrantPermissions As System.Windows.Forms.ToolStripButton
    Friend WithEvents SavedTemplates As System.Windows.Forms.ToolStripButton
    Public WithEvents MnuHelpReadMe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyPermissions As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PowerSearch As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents NewSearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SavedSearchesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DAC As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ApplyCAPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RevokeCAPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PermissionChangesHistory As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents PermissionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CentralPolicyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Public WithEvents mnuActionPane As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents fraActionPane As System.Windows.Forms.Panel
    Public WithEvents TvwActionStandard As System.Windows.Forms.TreeView
    Public WithEvents tmrAction As System.Windows.Forms.Timer
    Public WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter

    Public Const MODULE_NAME As String = "NTFSManager-MDIArk"
    Friend WithEvents objStatusUpdater As ProcessStatusUpdater
    Private _isActivated As Boolean
    Private _isRefreshing As Boolean
    Private _isFiltered As Boolean
    Private _isAutoHide As Boolean
    Private _isActionPaneVisible As Boolean
    Private _foundNodes() As System.Windows.Forms.TreeNode
    Private _currentFilter As String
    Private _isAutoHidden As Boolean
    Private _findIndex As Integer
End Class

End Namespace
