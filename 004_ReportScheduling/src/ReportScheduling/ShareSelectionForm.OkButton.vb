' Handles the OK click of the share-selection dialog and turns the user's host choice into saved
' report inputs. The click handler first requires a checked server when hosts come from the
' network. It then makes sure tvwApplyToReports holds at least the current report and branches on
' whether gobjReportInfo describes a domain report, another non-permissions report or a
' permissions report. Each branch either saves the tree selection or, for a scan-profile source,
' resolves the profile's type and passes it to the matching save routine. CheckDomainTrustNodes
' gates the domain-report network path. Every early exit leaves the form open, and any path that
' runs to the end sets DialogResult to OK and closes it.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSMANAGER
Imports NTFSManagerCommon
Imports System.Data.SqlClient
Imports Microsoft.Win32

Namespace ReportScheduling
    Partial Friend Class ShareSelectionForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Validation exits return without closing, so the user can correct the selection. The
        ''' shared state read here is _hostInputOption, gobjReportInfo, the form's trees and the
        ''' scan-profile combo.
        ''' </summary>
        Private Sub OnOkClicked(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
            Try
                ' Holds the selected scan profile's text. It is filled only when the combo has a
                ' real entry selected, so on other paths it stays Nothing.
                Dim lstrProfileName As String
                ' Filled ByRef by DomainTreeHelpers.GetScanProfileType before any profile is
                ' applied, and stays at its default value until that call succeeds.
                Dim lobjProfileType As NTFSManagerCommon.ScanProfileTypeEnum

                '--
                If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ' With network input, at least one checked server is required before anything
                    ' else runs. Otherwise a warning is shown and the form stays open.
                    If Not HasCheckedServer() Then
                        '--
                        If gobjReportInfo.AllowDomainSelection Then
                            MsgBox("Select Shares ", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                            '--
                        Else
                            MsgBox("Select Shares", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                        End If
                        '--
                        Exit Sub
                    End If
                End If
                '--
                If Not (mGlob.GB_FullVersion) Then
                    ' When GB_FullVersion is False, this block only reads the selected profile
                    ' name for the scan-profile source. No save happens here, and the actual work
                    ' follows in the branches further down.
                    If Not gobjReportInfo.IsPermissionsReport Then
                        If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                        ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                            If cboScanProfiles.Items.Count > 0 Then
                                If cboScanProfiles.SelectedIndex > -1 Then
                                    ' An entry whose item data is -1 is not treated as a profile,
                                    ' so its text is not taken.
                                    If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                        lstrProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        '--
                        If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                            '--
                            If Not gobjReportInfo.AllowDomainSelection Then
                                If Not tvwEnterprise.SelectedNode Is Nothing Then
                                End If
                            Else
                            End If
                        ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                            If cboScanProfiles.Items.Count > 0 Then
                                If cboScanProfiles.SelectedIndex > -1 Then
                                    If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                        lstrProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Every save below walks the report list, so when the tree is empty the current
                ' report is added as its only node.
                If Me.tvwApplyToReports.Nodes.Count = 0 Then
                    If InStr(gobjReportInfo.ReportName, "|") <> 0 Then
                        ' ReportName may have the form prefix|name. For "Audit|Weekly", InStr
                        ' finds the bar at 6, so Mid(…,1,5) gives the prefix "Audit" and Mid(…,7)
                        ' gives "Weekly".
                        Dim lstrprefix As String = Mid(gobjReportInfo.ReportName, 1, (InStr(gobjReportInfo.ReportName, "|") - 1))
                        Dim lstrReportName As String = Mid(gobjReportInfo.ReportName, (InStr(gobjReportInfo.ReportName, "|") + 1))
                        ' Nodes.Add(key, text) stores the report name as the node's Name, which
                        ' the per-report saves later read back. The prefix is shown as the node's
                        ' text.
                        tvwApplyToReports.Nodes.Add(lstrReportName, lstrprefix)
                    Else
                        ' Without a bar, the whole report name is used as the node's text.
                        tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName)
                    End If
                End If

                If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ' This second check for a checked server uses a message that mentions a domain
                    ' when AllowDomainSelection is set. Once it passes, PopulateSelectedTree runs
                    ' on tvwEnterprise with the standard-report flag, and the network saves below
                    ' take tvwSelected.
                    If Not HasCheckedServer() Then
                        If gobjReportInfo.AllowDomainSelection Then
                            MsgBox("Select a domain/server", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                        Else
                            MsgBox("Select a server", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                        End If
                        Exit Sub
                    End If
                    '--
                    Call PopulateSelectedTree(tvwEnterprise, gobjReportInfo.IsStandardReport)
                End If

                ' For domain reports, network input must pass CheckDomainTrustNodes and is then
                ' saved from tvwApplyToReports and tvwSelected. Scan-profile input must pass
                ' CanApplyScanProfileToNodes before the profile is resolved and applied.
                If gobjReportInfo.IsDomainReport Then

                    If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                        ' A False result, including the Domains-Trust warning case, stops here and
                        ' leaves the form open.
                        If Not (CheckDomainTrustNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport)) Then
                            Exit Sub
                        End If
                        '--
                        Call SaveReportHostInputs(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown)
                    ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        ' This check runs before the combo is read, so a profile that cannot be
                        ' applied to the listed report nodes ends the click with no message from
                        ' this method.
                        If Not (CanApplyScanProfileToNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport)) Then
                            Exit Sub
                        End If

                        If cboScanProfiles.Items.Count > 0 Then
                            If cboScanProfiles.SelectedIndex > -1 Then
                                If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    lstrProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    '--
                                    If Not (DomainTreeHelpers.GetScanProfileType(lstrProfileName, lobjProfileType)) Then
                                        ' Without a known profile type the apply routines are not
                                        ' called, so the user is told and the form stays open.
                                        MsgBox("Unable to retrive profile type for " & mGlob.Quotes(lstrProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                                        Exit Sub
                                    End If
                                    '--
                                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                        ' The back end selects the MDB or SQL variant of the apply
                                        ' routine. If BackEndDatabase is neither, nothing is
                                        ' applied, but the dialog still closes with OK.
                                        Call ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, lstrProfileName, lobjProfileType)
                                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                        Call ApplyScanProfileToSelectedReportsSql(tvwApplyToReports, _hostInputOption, lstrProfileName, lobjProfileType)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Non-permissions reports save host inputs from the trees or apply a profile,
                    ' as in the domain branch. Permissions reports store enumerated host objects
                    ' instead.
                    If Not (gobjReportInfo.IsPermissionsReport) Then
                        If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                            ' Unlike the domain branch, network input here is saved with
                            ' SaveReportHostInputsFromTree and has no trust-node check.
                            Call SaveReportHostInputsFromTree(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown)
                        ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                            If cboScanProfiles.Items.Count > 0 Then
                                If cboScanProfiles.SelectedIndex > -1 Then
                                    If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                        lstrProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                        '--
                                        If Not (DomainTreeHelpers.GetScanProfileType(lstrProfileName, lobjProfileType)) Then
                                            MsgBox("Unable to retrive profile type for " & mGlob.Quotes(lstrProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                                            Exit Sub
                                        End If
                                        '--
                                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                            Call ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, lstrProfileName, lobjProfileType)
                                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                            Call ApplyScanProfileToSelectedReportsSql(tvwApplyToReports, _hostInputOption, lstrProfileName, lobjProfileType)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' OperationMode selects how permissions-report hosts are stored. When it
                        ' is False they go through the report nodes in tvwApplyToReports; when it
                        ' is True they are written under a single report name.
                        If Not gobjReportInfo.OperationMode Then
                            '--
                            If _hostInputOption <> NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                                '--
                                Call SaveHostObjectEnum(tvwApplyToReports, tvwSelected, gobjReportInfo.EnumObjectType)
                            Else
                                ' The profile is expanded into its domain and computer lists, so
                                ' the hosts are stored as individual objects rather than as a
                                ' profile reference.
                                If cboScanProfiles.Items.Count > 0 Then
                                    If cboScanProfiles.SelectedIndex > -1 Then
                                        If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                            lstrProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                            '--
                                            If Not (DomainTreeHelpers.GetScanProfileType(lstrProfileName, lobjProfileType)) Then
                                                MsgBox("Unable to retrive profile type for " & mGlob.Quotes(lstrProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                                                Exit Sub
                                            End If
                                            '--
                                            Dim lobjObjectList As New List(Of String)

                                            ' GetDomainListForScanProfile and
                                            ' GetComputerListForScanProfile fill the lobjSQL and
                                            ' lobjAccess arrays ByRef. Only the lobjSQL arrays are
                                            ' read below.
                                            Dim lobjAccessDomains As Object = Nothing
                                            Dim lobjAccessComputers As Object = Nothing
                                            Dim lobjSQLDomains As Object = Nothing
                                            Dim lobjSQLComputers As Object = Nothing
                                            ' A False return or a Nothing array skips the
                                            ' expansion and leaves the host list empty.
                                            If GetDomainListForScanProfile(lstrProfileName, lobjSQLDomains, lobjAccessDomains) Then
                                                If Not IsNothing(lobjSQLDomains) Then
                                                    ' UBound covers the whole zero-based array. The
                                                    ' computer list is fetched again for each domain and
                                                    ' overwrites lobjSQLComputers each time.
                                                    For lintCounter As Integer = 0 To UBound(lobjSQLDomains)
                                                        If GetComputerListForScanProfile(lstrProfileName, lobjSQLDomains(lintCounter), lobjSQLComputers, lobjAccessComputers) Then
                                                            If Not IsNothing(lobjSQLComputers) Then
                                                                For lintSubCounter As Integer = 0 To UBound(lobjSQLComputers)
                                                                    ' Each host key is "D" plus the domain, a backslash
                                                                    ' and the computer, so domain CORP with computer
                                                                    ' FS01 gives "DCORP\FS01". Contains drops a pair
                                                                    ' that was already added.
                                                                    If Not (lobjObjectList.Contains("D" & lobjSQLDomains(lintCounter) & "\" & lobjSQLComputers(lintSubCounter))) Then
                                                                        lobjObjectList.Add("D" & lobjSQLDomains(lintCounter) & "\" & lobjSQLComputers(lintSubCounter))
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            End If

                                            ' With no hosts found, SaveTempScheduleHosts is not
                                            ' called, but the host-input option is still saved
                                            ' below.
                                            If lobjObjectList.Count > 0 Then
                                                Call SaveTempScheduleHosts(tvwApplyToReports, gobjReportInfo.EnumObjectType, lobjObjectList)
                                            End If

                                            If gobjReportInfo.IsPermissionsReport Then
                                                Dim lstrReportName As String = String.Empty
                                                ' The host-input option is saved under each report
                                                ' listed in tvwApplyToReports. A node added without
                                                ' a key has an empty Name.
                                                For lintCounter1 As Integer = 0 To tvwApplyToReports.Nodes.Count - 1
                                                    lstrReportName = tvwApplyToReports.Nodes.Item(lintCounter1).Name
                                                    ' Each node's Name is passed with True, and every
                                                    ' listed report gets the same input option, profile
                                                    ' name and profile type.
                                                    Call DomainTreeHelpers.SaveReportHostInputOption(lstrReportName, Nothing, True, _hostInputOption, lstrProfileName, lobjProfileType)
                                                Next
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' With OperationMode True, only the scan-profile source is handled.
                            ' Other sources save nothing here and still close the dialog with OK.
                            If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                                If cboScanProfiles.Items.Count > 0 Then
                                    If cboScanProfiles.SelectedIndex > -1 Then
                                        If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                            lstrProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                            '--
                                            If Not (DomainTreeHelpers.GetScanProfileType(lstrProfileName, lobjProfileType)) Then
                                                MsgBox("Unable to retrive profile type for " & mGlob.Quotes(lstrProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                                                Exit Sub
                                            End If
                                            '--
                                            Dim lobjObjectList As New List(Of String)

                                            Dim lobjAccessDomains As Object = Nothing
                                            Dim lobjAccessComputers As Object = Nothing
                                            Dim lobjSQLDomains As Object = Nothing
                                            Dim lobjSQLComputers As Object = Nothing
                                            ' This is the same expansion as the OperationMode
                                            ' False path and produces de-duplicated D
                                            ' domain\computer keys.
                                            If GetDomainListForScanProfile(lstrProfileName, lobjSQLDomains, lobjAccessDomains) Then
                                                If Not IsNothing(lobjSQLDomains) Then
                                                    For lintCounter As Integer = 0 To UBound(lobjSQLDomains)
                                                        If GetComputerListForScanProfile(lstrProfileName, lobjSQLDomains(lintCounter), lobjSQLComputers, lobjAccessComputers) Then
                                                            If Not IsNothing(lobjSQLComputers) Then
                                                                For lintSubCounter As Integer = 0 To UBound(lobjSQLComputers)
                                                                    If Not (lobjObjectList.Contains("D" & lobjSQLDomains(lintCounter) & "\" & lobjSQLComputers(lintSubCounter))) Then
                                                                        lobjObjectList.Add("D" & lobjSQLDomains(lintCounter) & "\" & lobjSQLComputers(lintSubCounter))
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            End If

                                            If lobjObjectList.Count > 0 Then
                                                ' Search reports store the hosts under
                                                ' TempReportName; other reports store them under
                                                ' ReportName.
                                                If gobjReportInfo.IsSearchReport Then
                                                    Call PersistEnumObjectHosts(gobjReportInfo.EnumObjectType, lobjObjectList, gobjReportInfo.TempReportName)
                                                Else
                                                    Call PersistEnumObjectHosts(gobjReportInfo.EnumObjectType, lobjObjectList, gobjReportInfo.ReportName)
                                                End If
                                            End If


                                            If gobjReportInfo.IsPermissionsReport Then
                                                Dim lstrReportName As String = String.Empty
                                                For lintCounter1 As Integer = 0 To tvwApplyToReports.Nodes.Count - 1
                                                    lstrReportName = tvwApplyToReports.Nodes.Item(lintCounter1).Name
                                                Next

                                                ' The option is saved once under ReportName,
                                                ' together with Currentstep, IsSearchReport and
                                                ' TempReportName. The OperationMode False path saves
                                                ' it once per report node instead.
                                                Call DomainTreeHelpers.SavePermissionReportHostInputOption(gobjReportInfo.ReportName, _hostInputOption, lstrProfileName, lobjProfileType, gobjReportInfo.Currentstep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)

                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If
                ' Reached only when no validation exit fired. This includes the case where no
                ' profile was selected and nothing was saved.
                Me.DialogResult = Windows.Forms.DialogResult.OK

                Me.Close()
            Catch ex As Exception
                ' Any exception is logged through mGlob.WriteToLog with the VB Err number and
                ' description. The form is neither closed nor given a DialogResult, so it stays
                ' open.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmEnterpriseWithShare", "CmdOk_click")
            End Try
        End Sub

        ''' <summary>
        ''' Shows a warning and returns False when a top-level node's text is "Domains-Trust",
        ''' _hasSelectedHostNode is set and _domainTrustWarningShown is False. targetTree is typed
        ''' Object, so its Nodes collection is resolved late-bound at run time.
        ''' </summary>
        Private Function CheckDomainTrustNodes(ByRef targetTree As Object, ByRef isDomainReport As Boolean) As Boolean
            Dim lblnValidInput As Boolean
            Dim i As Short
            '-- Default
            lblnValidInput = True
            '--
            If isDomainReport Then
                '--
                For i = 0 To targetTree.Nodes.Count - 1
                    ' Only top-level nodes are checked, matched on the text "Domains-Trust". The
                    ' loop continues after a match, so each such node shows the message again.
                    If targetTree.Nodes(i).Text = "Domains-Trust" Then
                        '--
                        If _hasSelectedHostNode Then
                            If Not (_domainTrustWarningShown) Then
                                '--
                                MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "NTFS Security Manager")
                                ' Only a warning being shown makes the result False. While
                                ' _domainTrustWarningShown is True, the same selection passes.
                                lblnValidInput = False
                            End If
                        End If
                        '--
                    End If
                Next
                '--
                CheckDomainTrustNodes = lblnValidInput
            Else
                '--
            End If
        End Function

    End Class
End Namespace
