' Holds a user-listing mode enumeration and shows an informational tip about granting permissions
' on non-inherited subfolders and files.
Namespace NTFSMANAGER
Partial Public Class frmGrantPermissionWizard
    Inherits Form

#Region "Enumerations"
	''' <summary>
	''' The values are set explicitly, so the integers 0, 1 and 2 convert to Server, ComputerProfile
	''' and UserGroupProfile.
	''' </summary>
	Enum UserEnumMode
		Server = 0
		ComputerProfile = 1
		UserGroupProfile = 2
	End Enum
#End Region

#Region "Methods"
    ''' <summary>
    ''' Runs on BrowseFolderButton.Click; the tip anchors to InheritCheckBox, the option it explains.
    ''' </summary>
    Private Sub ShowInheritanceTooltip(ByVal e As System.Object, ByVal m As System.EventArgs) Handles BrowseFolderButton.Click
        ' The explanation and the note are joined with vbNewLine so that the note starts on its
        ' own line in the tip.
        ShowToolTip("This option will grant permissions on subfolders and files that do not have inheritance set (non-inherited folders and files) with respect to the above options." + vbNewLine + "Note: If this option is checked, the subfolders and files must have the applicable rights for the owner or the currently logged on user to perform this operation.", InheritCheckBox, "Assignment Rule", ToolTipIcon.Info)
    End Sub
#End Region

End Class
End Namespace
