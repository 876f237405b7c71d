' Handles the OK button of a form where the user picks domains, servers and shares, or a saved
' scan profile, as the hosts for one or more reports. The click handler checks that a host is
' selected and makes sure the apply-to tree holds at least the current report. It then branches on
' the kind of report (domain, normal or permissions) and on whether hosts come from the network
' tree or from a scan profile. Each branch saves host selections or applies the profile through
' the MDB or SQL routine that matches the back-end database. ValidateTrustNodes is a helper for
' domain reports, and all paths share gobjReportInfo, _hostInputOption and the form's tree views.
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.Common.SearchInfo
Imports System.DirectoryServices
Imports Pelvera.Windows.Application
Imports Microsoft.VisualBasic.Compatibility
Namespace ShareSelection
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The dialog is closed with an OK result only when every step below gets through. Each early
    ''' Exit Sub, and the Catch block, leaves the form open so the user can change the selection and
    ''' click again.
    ''' </summary>
    Private Sub OnOkClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            'Check whether a domain/server has been selected
            Dim SelectedProfileType As NTFSManagerCommon.mVariables.ScanProfileTypeEnum
            Dim SelectedProfileName As String
            ' In network mode a checked server is required before anything else runs. The message
            ' is the same whichever way the domain-selection flag is set.
            If _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If HasCheckedServer() = False Then
                    If gobjReportInfo.AllowDomainSelection = True Then
                        MsgBox("Select Shares ", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Else
                        MsgBox("Select Shares", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    End If
                    Exit Sub
                End If
            End If

            If NTFSManagerCommon.mGlob.GB_FullVersion = False Then
                If gobjReportInfo.IsPermissionsReport = False Then
                    If _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ElseIf _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        ' This guard recurs throughout the method. It needs at least one profile
                        ' in the list and a selected entry, and it rejects an entry whose item
                        ' data is -1. AndAlso short-circuits, so GetItemData is never called with
                        ' index -1.
                        If (cboScanProfiles.Items.Count > 0) AndAlso (cboScanProfiles.SelectedIndex > -1) AndAlso (Compatibility.VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1) Then
                            SelectedProfileName = Compatibility.VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                        End If
                    End If
                Else
                    If _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                        If gobjReportInfo.AllowDomainSelection Then
                        Else
                            If tvwEnterprise.SelectedNode IsNot Nothing Then
                            End If
                        End If

                    ElseIf _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        If (cboScanProfiles.Items.Count > 0) AndAlso (cboScanProfiles.SelectedIndex > -1) AndAlso (Compatibility.VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1) Then
                            SelectedProfileName = Compatibility.VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                        End If
                    End If
                End If
            End If

            ' An empty apply-to tree would give the loops and Rebuild calls below no report to
            ' work on, so the current report is added as the only node.
            If tvwApplyToReports.Nodes.Count = 0 Then
                ' A name such as "Audits|Weekly" is split at the first "|". InStr gives 7, so
                ' Mid(…, 1, 6) is "Audits" (the folder) and Mid(…, 8) is "Weekly" (the report).
                ' The node is then added with key "Weekly" and text "Audits".
                If InStr(gobjReportInfo.ReportName, "|") <> 0 Then
                    Dim _ReportFolderName As String = Mid(gobjReportInfo.ReportName, 1, InStr(gobjReportInfo.ReportName, "|") - 1)
                    Dim _ReportName As String = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
                    ' The two-argument Add sets the node's Name to the report name and its Text to
                    ' the folder. Later loops read Name as the report to save against.
                    tvwApplyToReports.Nodes.Add(_ReportName, _ReportFolderName)
                Else
                    ' With no "|", only the node's Text is set, because the single-argument
                    ' overload gives the node no key.
                    tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName)
                End If
            End If

            ' This second network-mode check uses wording that depends on whether the report
            ' allows domain selection.
            If _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If HasCheckedServer() = False Then
                    If gobjReportInfo.AllowDomainSelection = True Then
                        MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Else
                        MsgBox("Select a server", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    End If
                    Exit Sub
                End If

                ' This runs only after the check above has passed, and only in network mode.
                Call FillSelectedNodes(tvwEnterprise, gobjReportInfo.IsStandardReport)

            End If


            If gobjReportInfo.IsDomainReport = True Then
                If _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                    ' For domain reports taken from the network, a failed trust check stops here.
                    ' That check shows its own message first.
                    If ValidateTrustNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport) = False Then Exit Sub
                    Call RebuildApplyToSchedules(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", Nothing)

                ElseIf _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                    ' In scan-profile mode the checked report nodes are validated instead of the
                    ' trust nodes.
                    If ValidateCheckedNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport) = False Then Exit Sub

                    If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 AndAlso Compatibility.VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then

                        SelectedProfileName = Compatibility.VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                        ' GetScanProfileType fills SelectedProfileType from the profile name. If
                        ' it fails, the user is told and nothing is applied.
                        If GetScanProfileType(SelectedProfileName, SelectedProfileType) = False Then
                            MsgBox("Unable to retrive profile type for " & NTFSManagerCommon.mGlob.Quotes(SelectedProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Exit Sub
                        End If
                        ' The profile is applied by the routine that matches the configured back
                        ' end. If the back end is neither MDB nor SQL, nothing is applied, but the
                        ' dialog still closes with OK.
                        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                            Call ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, SelectedProfileName, SelectedProfileType)
                        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                            Call ApplyScanProfileToSelectedReportsSql(tvwApplyToReports, _hostInputOption, SelectedProfileName, SelectedProfileType)
                        End If
                    End If
                End If
            Else 'NORMAL REPORTS
                ' Normal reports that are not permission reports follow the same pattern as domain
                ' reports. The difference is that they rebuild enterprise schedules in network
                ' mode and skip both validation steps.
                If gobjReportInfo.IsPermissionsReport = False Then
                    If _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                        Call RebuildEnterpriseSchedules(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", Nothing)

                    ElseIf _hostInputOption = NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                        If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 AndAlso Compatibility.VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then

                            SelectedProfileName = Compatibility.VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                            If GetScanProfileType(SelectedProfileName, SelectedProfileType) = False Then
                                MsgBox("Unable to retrive profile type for " & NTFSManagerCommon.mGlob.Quotes(SelectedProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Sub
                            End If
                            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                                Call ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, SelectedProfileName, SelectedProfileType)
                            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                                Call ApplyScanProfileToSelectedReportsSql(tvwApplyToReports, _hostInputOption, SelectedProfileName, SelectedProfileType)
                            End If
                        End If
                    End If
                Else 'Permission (security) report
                    ' Permission reports split on OperationMode. When it is False, hosts are
                    ' written through the apply-to tree and a host input option is saved for each
                    ' report node. When it is True, hosts are saved against a single report name.
                    If gobjReportInfo.OperationMode = False Then
                        If _hostInputOption <> NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                            ' In network mode the tree selections are saved directly, keyed by the
                            ' report's enumeration object type.
                            Call SaveHostSelections(tvwApplyToReports, tvwSelected, gobjReportInfo.EnumObjectType)

                        ElseIf cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 AndAlso Compatibility.VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then

                            SelectedProfileName = Compatibility.VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                            If GetScanProfileType(SelectedProfileName, SelectedProfileType) = False Then
                                MsgBox("Unable to retrive profile type for " & NTFSManagerCommon.mGlob.Quotes(SelectedProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Sub
                            End If
                            Dim SelectedList As New List(Of String)
                            Dim ListOfDomains As Object = Nothing
                            Dim ListOfComputers As Object = Nothing
                            Dim ListOfSharesOrPaths As Object = Nothing
                            Dim ListOfNodes As Object = Nothing
                            Dim k As Integer
                            Dim j As Integer
                            ' The profile's hosts are flattened into a deduplicated list of "D" +
                            ' domain + "\" + computer. For example, domain CORP and computer FS01
                            ' give "DCORP\FS01". The lists arrive as Object arrays filled by
                            ' reference and are walked from 0 to UBound.
                            If GetDomainListForScanProfile(SelectedProfileName, ListOfDomains, ListOfSharesOrPaths) Then
                                If Not IsNothing(ListOfDomains) Then
                                    For k = 0 To UBound(ListOfDomains)
                                        ' ListOfComputers is refilled on each domain pass. Only
                                        ' the computers of the domain at index k are added on that
                                        ' pass.
                                        If GetComputerListForScanProfile(SelectedProfileName, ListOfDomains(k), ListOfComputers, ListOfNodes) Then
                                            If Not IsNothing(ListOfComputers) Then
                                                For j = 0 To UBound(ListOfComputers)
                                                    ' Contains keeps each domain/computer pair once,
                                                    ' even when a profile lists the same computer under
                                                    ' a domain more than once.
                                                    If SelectedList.Contains("D" & ListOfDomains(k) & "\" & ListOfComputers(j)) = False Then
                                                        SelectedList.Add("D" & ListOfDomains(k) & "\" & ListOfComputers(j))
                                                    End If
                                                Next j
                                            End If
                                        End If
                                    Next k
                                End If
                            End If
                            ' If the profile gives no domains or computers, no hosts are written.
                            ' The host input option is still saved below.
                            If SelectedList.Count > 0 Then
                                Call WriteEnumHostsFromList(tvwApplyToReports, gobjReportInfo.EnumObjectType, SelectedList)
                            End If

                            'Security Reports
                            If gobjReportInfo.IsPermissionsReport = True Then
                                Dim ParentReportName As String = String.Empty
                                Dim j1 As Integer
                                ' Each report node in the apply-to tree gets the scan-profile
                                ' input option, stored under the node's Name. That Name is the key
                                ' set when the node was added.
                                For j1 = 0 To tvwApplyToReports.Nodes.Count - 1
                                    ParentReportName = tvwApplyToReports.Nodes.Item(j1).Name
                                    Call SaveReportHostInputOption(ParentReportName, Nothing, True, _hostInputOption, SelectedProfileName, SelectedProfileType)
                                Next
                            End If
                        End If
                    Else
                        If _hostInputOption <> NTFSManagerCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                            ' Search reports store their hosts under TempReportName, and all other
                            ' reports use ReportName. The same rule applies in the profile branch
                            ' below.
                            If gobjReportInfo.IsSearchReport Then
                                Call AddServersForPermissionsReports(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.TempReportName)
                            Else
                                Call AddServersForPermissionsReports(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.ReportName)
                            End If

                        ElseIf cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex > -1 AndAlso Compatibility.VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then

                            SelectedProfileName = Compatibility.VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                            If GetScanProfileType(SelectedProfileName, SelectedProfileType) = False Then
                                MsgBox("Unable to retrive profile type for " & NTFSManagerCommon.mGlob.Quotes(SelectedProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Sub
                            End If
                            Dim SelectedList As New List(Of String)
                            Dim ListOfDomains As Object = Nothing
                            Dim ListOfComputers As Object = Nothing
                            Dim ListOfSharesOrPaths As Object = Nothing
                            Dim ListOfNodes As Object = Nothing
                            Dim k As Integer
                            Dim j As Integer
                            ' This builds the same deduplicated "D" + domain + "\" + computer list
                            ' as the OperationMode False branch.
                            If GetDomainListForScanProfile(SelectedProfileName, ListOfDomains, ListOfSharesOrPaths) Then
                                If Not IsNothing(ListOfDomains) Then
                                    For k = 0 To UBound(ListOfDomains)
                                        If GetComputerListForScanProfile(SelectedProfileName, ListOfDomains(k), ListOfComputers, ListOfNodes) Then
                                            If Not IsNothing(ListOfComputers) Then
                                                For j = 0 To UBound(ListOfComputers)
                                                    If SelectedList.Contains("D" & ListOfDomains(k) & "\" & ListOfComputers(j)) = False Then
                                                        SelectedList.Add("D" & ListOfDomains(k) & "\" & ListOfComputers(j))
                                                    End If
                                                Next j
                                            End If
                                        End If
                                    Next k
                                End If
                            End If
                            If SelectedList.Count > 0 Then
                                If gobjReportInfo.IsSearchReport Then
                                    ' Hosts are saved for the enumeration object type under the
                                    ' temporary name for search reports, and under the report name
                                    ' otherwise.
                                    Call SaveHostsForEnumType(gobjReportInfo.EnumObjectType, SelectedList, gobjReportInfo.TempReportName)
                                Else
                                    Call SaveHostsForEnumType(gobjReportInfo.EnumObjectType, SelectedList, gobjReportInfo.ReportName)
                                End If
                            End If

                            If gobjReportInfo.IsPermissionsReport = True Then
                                Dim ParentReportName As String = String.Empty
                                Dim i As Integer
                                For i = 0 To tvwApplyToReports.Nodes.Count - 1
                                    ParentReportName = tvwApplyToReports.Nodes.Item(i).Name
                                Next
                                ' The profile choice is saved once, for the current report. It is
                                ' saved together with the current step and the search-report
                                ' flags, so the temporary name can be used when needed.
                                Call SavePermissionReportHostInputOption(gobjReportInfo.ReportName, _hostInputOption, SelectedProfileName, SelectedProfileType, gobjReportInfo.Currentstep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached only when no branch has exited. Setting DialogResult before Close lets the
            ' caller see that the selection was accepted.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' Any exception is logged with the Err number and description, and nothing is shown to
            ' the user. The form stays open because the Close call is skipped.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "cmdOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when any report node titled "Domains-Trust" is in the list while hosts, but no
    ''' domain, are selected. A message is shown once for each such node. When IsDomainReport is
    ''' False it exits before Result is assigned, so the function returns Boolean's default of
    ''' False. The only caller passes True.
    ''' </summary>
    Private Function ValidateTrustNodes(ByRef o_tvwApplyToReports As Object, ByRef IsDomainReport As Boolean) As Boolean
        Dim Result As Boolean = True
        Dim i As Short
        If IsDomainReport = False Then
            Exit Function
        End If
        For i = 0 To o_tvwApplyToReports.Nodes.Count - 1
            ' And is not short-circuit here, but both operands are plain flags, so the whole
            ' condition holds only when a host is selected and no domain is.
            If o_tvwApplyToReports.Nodes(i).Text = "Domains-Trust" AndAlso (_hasSelectedHost And Not _hasSelectedDomain) Then
                MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information, "NTFS Security Manager")
                Result = False
            End If
        Next
        ' Result starts True and is only ever set to False, so one matching node is enough to fail
        ' the check.
        ValidateTrustNodes = Result
    End Function
End Class
End Namespace
