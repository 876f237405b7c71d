' Builds the Central Access Policy report from what the user entered on this form, and backs the
' form's buttons with an enable rule and help balloon tips. The report handler copies every listed
' item, the chosen policy text and both checkbox states into a PermissionManagerinfo. It hands
' that object to a new PermissionAnalyser and calls Collect with "CAPReport". Only after Collect
' returns does it open a frmManagerReport and fill its grid. checkwindows reads a computer's
' operating system details over WMI and shows them in message boxes.
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports System.Management
Namespace NTFSMANAGER
Partial Public Class frmApplyCAP
    Inherits Form



    Function checkwindows(ByVal computername As String) As Boolean
        ' Connects to the WMI root\cimv2 namespace on the named computer; Connect throws if the
        ' machine cannot be reached or access is refused, and nothing here catches it. Each
        ' Win32_OperatingSystem instance found shows five properties in turn, and the function
        ' returns False whatever the query finds.
        Dim objScope As ManagementScope = New ManagementScope("\\" + computername + "\root\cimv2")
        objScope.Connect()
        Dim objQuery As ObjectQuery _
            = New ObjectQuery("SELECT * FROM Win32_OperatingSystem")
        Dim searchOSName As ManagementObjectSearcher = New _
            ManagementObjectSearcher(objScope, objQuery)
        Dim queryCollection As ManagementObjectCollection = searchOSName.Get()
        Dim m As ManagementObject
        For Each m In queryCollection
            MsgBox(m("csname"))
            MsgBox(m("WindowsDirectory"))
            MsgBox(m("Caption"))
            MsgBox(m("Version"))
            MsgBox(m("Manufacturer"))
        Next m
        Return False
    End Function




    Private Sub OnGenerateReportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Dim rptforcap As frmManagerReport = Nothing
        Dim clsanalyser As PermissionAnalyser = Nothing
        Dim objPermissionInfo As PermissionManagerinfo = Nothing
        clsanalyser = Nothing
        objPermissionInfo = Nothing
        Dim templist As New List(Of String)
        clsanalyser = New PermissionAnalyser
        objPermissionInfo = New PermissionManagerinfo
        ' Every item in the list is copied, checked or not.
        For i As Integer = 0 To ItemListView.Items.Count - 1
            templist.Add(ItemListView.Items(i).Text)
        Next
        objPermissionInfo.SharedFolderList = templist
        ' The chosen policy's text, as PrepareFolderPermissionsReport reads it; empty when no policy
        ' is chosen.
        objPermissionInfo.PolicyName = TypeComboBox.Text

        ' IIf yields an Object holding True or False, which is converted to the Boolean flags.
        objPermissionInfo.ApplySubDirs = IIf(EnableCheckBox.CheckState = CheckState.Checked, True, False)
        objPermissionInfo.ApplySubFiles = IIf(OptionCheckBox.CheckState = CheckState.Checked, True, False)
        clsanalyser.BRSelectionInfoObject = objPermissionInfo
        ' The selection object is attached before Collect runs, and the report form is created
        ' only after Collect returns.
        clsanalyser.Collect("CAPReport")
        clsanalyser = Nothing

        rptforcap = New frmManagerReport
        rptforcap.FillCAPDataReportonGrid()
        rptforcap.Text = "Central Access Policies Manager Report"
        rptforcap.Show()
        rptforcap.BringToFront()

    End Sub

    Private Sub OnShareItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ItemListView.ItemChecked
        Dim x = e.Item
        ' Or does not short-circuit, so the helper is called on every check change even when the
        ' list already has items.
        NextButton.Enabled = ItemListView.Items.Count > 0 Or DomainTreeHelpers.IsAnySharedFolderSelectedInListview(ItemListView)
    End Sub

    Private Sub OnExportButtonHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
        ShowBalloonTip("This command will show and export the central access policies applied on the selected share(s)/folder(s).", RefreshButton, "Export Current Central Access Policies", ToolTipIcon.Info)
    End Sub

    Private Sub OnChangeButtonHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadButton.Click
        ShowBalloonTip("This option allows the user with appropriate permissions to view and select available central access policies that can be applied to the selected share(s)/folder(s)." _
        & vbCrLf & "Note: You must be a member of the selected shares' domain and connected to the shares from a domain-authenticated session to view Central Access Policy information.", ReloadButton, "Change", ToolTipIcon.Info)
    End Sub

End Class
End Namespace
