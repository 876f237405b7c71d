Namespace NTFSMANAGER
Partial Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents StepOnePage As System.Windows.Forms.TabPage
    Friend WithEvents StepTwoPage As System.Windows.Forms.TabPage
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents SourcePermissionsList As System.Windows.Forms.ListView
    Friend WithEvents SourceNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents BrowseButton2 As System.Windows.Forms.Button
    Friend WithEvents TargetPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TargetPathLabel As System.Windows.Forms.Label
    Friend WithEvents SelectAllButton As System.Windows.Forms.Button
    Friend WithEvents TargetPermissionsList As System.Windows.Forms.ListView
    Friend WithEvents TargetNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents FilterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FilterLabel As System.Windows.Forms.Label
    Friend WithEvents StepThreePage As System.Windows.Forms.TabPage
    Friend WithEvents ResultsList As System.Windows.Forms.ListView
    Friend WithEvents ResultsNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ResultsStatusColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ResultsDetailColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ResultsSizeColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ResultsOwnerColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents StepFourPage As System.Windows.Forms.TabPage
    Friend WithEvents ConfirmLabel As System.Windows.Forms.Label
    Friend WithEvents InheritPermissionsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReplaceExistingCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CopyAllRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CopySelectedRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SummaryLabel As System.Windows.Forms.Label
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents FinishButton As System.Windows.Forms.Button
    Friend WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents StepFivePage As System.Windows.Forms.TabPage
    Friend WithEvents ResultTabs As System.Windows.Forms.TabControl
    Friend WithEvents ProgressPage As System.Windows.Forms.TabPage
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents SummaryPage As System.Windows.Forms.TabPage
    Private WithEvents lblDescription As System.Windows.Forms.Label
    Private WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents PreviousButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel2 As System.Windows.Forms.Label
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    Friend WithEvents RetryButton As System.Windows.Forms.Button
    Friend WithEvents ViewLogButton As System.Windows.Forms.Button
    Friend WithEvents NotesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CommentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Friend WithEvents ConfirmPage As System.Windows.Forms.TabPage
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents SelectAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SourceDriveComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TargetDriveComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents ImportButton As System.Windows.Forms.Button
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton2 As System.Windows.Forms.Button
End Class
End Namespace
