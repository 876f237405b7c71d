' When OK is clicked, the handler checks the user's host choice and then stores it for the reports
' listed in tvwApplyToReports. The save route depends on the report kind and on _hostInputOption.
' The checks run in a fixed order: a checked-node test for network input, then the
' evaluation-build domain test, then seeding the apply-to list when it is empty, then a second
' checked-node test followed by PopulateSelectedNodes, and finally the save branch. Domain reports
' and other non-permission reports either save schedule entries or apply a scan profile through
' the MDB or SQL path, while permission reports first expand a scan profile into
' "D<domain>\<computer>" host strings. Each failed test shows a message and exits before Me.Close,
' so the form stays open.
Imports System.Data.OleDb
Imports DynamicAccessControlModule
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Devices
Imports System.Drawing.Printing
Imports NTFSMANAGER
Imports System.Timers

Namespace ReportScheduling
Partial Class EnterpriseForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' _hostInputOption picks the host source: network input uses the checked nodes of
    ''' tvwEnterprise, and scan-profile input uses the entry selected in cboScanProfiles. The
    ''' checked-node tests run only for network input.
    ''' </summary>
    Private Sub OnOkClick(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click

        ' Passed to GetScanProfileType and then on to the apply and save calls; each branch uses
        ' it only after that call has returned True.
        Dim objprofiletype As NTFSManagerCommon.ScanProfileTypeEnum
        Dim strReportName, strComputer, strDomain As String
        Dim strDomainList As List(Of String)
        ' These Object variables are walked with UBound and indexed late-bound, so after the
        ' profile lookups they must hold arrays or Nothing, and each use is guarded by IsNothing.
        Dim objOBJCOL, objOBJCOLL, strDomainsList, strComputerList As Object
        Dim lngLoop, lngLoop_CBOBJCOLL As Integer
        Dim strReportNames As String
        Dim lngInnerLoop As Integer
        Dim strDomainArray As List(Of String)
        Dim objCBOBJCOL, objCBOBJCOLL, strTempDomainsList, strTempComputerList As Object
        Dim lngLoop_List, lngLoop_CBOBJCOLL_List As Integer
        Dim strTempReportNames As String
        Dim lngInnerLoop_List As Integer


        ' Network input needs at least one checked node. The message text depends on whether the
        ' report lets domains be selected, and the handler returns without saving.
        If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

            If Not HasCheckedNode() Then

                If (gobjReportInfo.AllowDomainSelection) Then
                    MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Else
                    MsgBox("Select a server", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                End If
                Exit Sub
            End If

        End If




        ' The domain restriction is checked only when GB_FullVersion is False. Non-permission
        ' reports validate the whole tree selection, while permission reports that do not allow
        ' domain selection check only the currently selected node.
        If NTFSManagerCommon.mGlob.GB_FullVersion = False Then
            If Not gobjReportInfo.IsPermissionsReport Then
                If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                    If Not EnumerateAndValidateHostSelection(tvwEnterprise, False) Then
                        DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If


                ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                    ' Three nested guards apply: the combo has items, one is selected, and its
                    ' item data is not -1. If any guard fails, the profile test is skipped and the
                    ' flow continues rather than blocking.
                    If (Me.cboScanProfiles.Items.Count > 0) Then
                        If (Me.cboScanProfiles.SelectedIndex > -1) Then
                            If Not (Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex) = -1) Then

                                strReportName = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex)
                                If Not DomainTreeHelpers.IsValidScanProfileDomainList(strReportName) Then

                                    DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                    If Not gobjReportInfo.AllowDomainSelection Then
                        ' When no node is selected, IsValidHostSelection is not called and
                        ' validation passes for this case.
                        If Not Me.tvwEnterprise.SelectedNode Is Nothing Then
                            If Not DomainTreeHelpers.IsValidHostSelection(Me.tvwEnterprise.SelectedNode) Then

                                DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                                Exit Sub
                            End If
                        End If

                    Else

                        ' Permission reports that allow domain selection use the same whole-tree
                        ' check as non-permission reports.
                        If Not EnumerateAndValidateHostSelection(tvwEnterprise, False) Then
                            DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                            Exit Sub
                        End If
                    End If



                ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                    If (Me.cboScanProfiles.Items.Count > 0) Then
                        If (Me.cboScanProfiles.SelectedIndex > -1) Then
                            If Not (Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex) = -1) Then

                                strReportName = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex)
                                If Not DomainTreeHelpers.IsValidScanProfileDomainList(strReportName) Then

                                    DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                End If
            End If


        End If

        ' When no report was placed in the apply-to list, the current report is added so the save
        ' steps below always have at least one node to work on.
        If (Me.tvwApplyToReports.Nodes.Count = 0) Then
            If (InStr(gobjReportInfo.ReportName, "|") <> 0) Then
                ' Mid is 1-based and InStr finds the first "|". For "CORP|SRV01", InStr gives 5,
                ' so the domain part is Mid(...,1,4) = "CORP" and the computer part is Mid(...,6)
                ' = "SRV01". Any later "|" stays in the computer part.
                strDomain = Mid(gobjReportInfo.ReportName, 1, InStr(gobjReportInfo.ReportName, "|") - 1)
                strComputer = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
                ' Nodes.Add(key, text) makes the computer part the node's Name and the domain part
                ' its displayed Text.
                Me.tvwApplyToReports.Nodes.Add(strComputer, strDomain)
            Else
                ' A name without "|" is added through Nodes.Add(text), so it becomes the displayed
                ' text only.
                Me.tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName)
            End If
        End If

        ' PopulateSelectedNodes runs only after the checked-node test passes here, with the
        ' report's IsStandardReport flag passed on.
        If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

            If Not HasCheckedNode() Then

                If (gobjReportInfo.AllowDomainSelection) Then
                    MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                Else
                    MsgBox("Select a server", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                End If
                Exit Sub
            End If
            Call PopulateSelectedNodes(Me.tvwEnterprise, gobjReportInfo.IsStandardReport)
        End If

        ' Domain reports come first. Because IsDomainReport is True here, CheckDomainTrustNodes
        ' reaches its result assignment and can return True.
        If gobjReportInfo.IsDomainReport Then
            If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If Not CheckDomainTrustNodes(Me.tvwApplyToReports, gobjReportInfo.IsDomainReport) Then Exit Sub

                ' No profile is involved on the network path, so an empty profile name and
                ' spTypeUnknown are passed.
                SaveScheduleEntries(Me.tvwApplyToReports, Me.tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown)
            ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then


                ' Every report in the apply-to list must pass AllNodesSupportProfile before the
                ' profile is resolved or applied.
                If Not AllNodesSupportProfile(Me.tvwApplyToReports, gobjReportInfo.IsDomainReport) Then Exit Sub

                If (Me.cboScanProfiles.Items.Count > 0) Then

                    If (Me.cboScanProfiles.SelectedIndex > -1) Then
                        If Not (Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex) = -1) Then

                            strReportName = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex)

                            ' If the profile type cannot be read, the whole OK action stops with a
                            ' message and nothing is applied.
                            If Not DomainTreeHelpers.GetScanProfileType(strReportName, objprofiletype) Then
                                MsgBox("Unable to retrive profile type for " & mGlob.Quotes(strReportName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Sub
                            End If

                            ' The connection's back end picks the apply routine. If it is neither
                            ' MDB nor SQL, nothing is applied, but the form still closes.
                            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                                ApplyProfileToReports(Me.tvwApplyToReports, _hostInputOption, strReportName, objprofiletype)
                            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                                ApplyScanProfileToReportsSql(Me.tvwApplyToReports, _hostInputOption, strReportName, objprofiletype)
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf Not gobjReportInfo.IsPermissionsReport Then      ''non domain report

            If _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                SaveScheduleEntriesFallback(Me.tvwApplyToReports, Me.tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown)
            ElseIf _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                If (Me.cboScanProfiles.Items.Count > 0) Then
                    If (Me.cboScanProfiles.SelectedIndex > -1) Then
                        If Not (Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex) = -1) Then

                            strReportName = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex)

                            If Not DomainTreeHelpers.GetScanProfileType(strReportName, objprofiletype) Then
                                MsgBox("Unable to retrive profile type for " & mGlob.Quotes(strReportName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                Exit Sub
                            End If


                            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                                ApplyProfileToReports(Me.tvwApplyToReports, _hostInputOption, strReportName, objprofiletype)
                            ElseIf (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                                ApplyScanProfileToReportsSql(Me.tvwApplyToReports, _hostInputOption, strReportName, objprofiletype)
                            End If

                        End If
                    End If
                End If
            End If

        Else        '' FOR permission based reports 

            ' When OperationMode is False, hosts are saved per report in tvwApplyToReports. When
            ' it is True, they are saved under a single report name, further down.
            If Not gobjReportInfo.OperationMode Then

                If _hostInputOption <> NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                    ' Every option other than scan-profile input takes this path, including
                    ' network input.
                    Call SaveHostsForObjectEnum(Me.tvwApplyToReports, Me.tvwSelected, gobjReportInfo.EnumObjectType)
                Else

                    If (Me.cboScanProfiles.Items.Count > 0) Then
                        If (Me.cboScanProfiles.SelectedIndex > -1) Then
                            If Not (Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex) = -1) Then


                                strReportName = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex)

                                If Not DomainTreeHelpers.GetScanProfileType(strReportName, objprofiletype) Then
                                    MsgBox("Unable to retrive profile type for " & mGlob.Quotes(strReportName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    Exit Sub
                                End If


                                ' The list and the late-bound outputs are reset before the
                                ' lookups, so the IsNothing tests reflect only this profile's
                                ' results.
                                strDomainList = New List(Of String)
                                objOBJCOLL = Nothing
                                objOBJCOL = Nothing
                                strDomainsList = Nothing
                                strComputerList = Nothing
                                If GetDomainListForScanProfile(strReportName, strDomainsList, strComputerList) Then
                                    If Not IsNothing(strDomainsList) Then


                                        ' For each domain the profile names, its computers are
                                        ' fetched and combined into "D" & domain & "\" & computer.
                                        ' For example, domain "CORP" with computer "SRV01" gives
                                        ' "DCORP\SRV01". The Contains test keeps each pair only
                                        ' once, even if the lookups return it again.
                                        For lngLoop = 0 To UBound(strDomainsList)


                                            If GetComputerListForScanProfile(strReportName, strDomainsList(lngLoop), objOBJCOLL, objOBJCOL) Then
                                                If Not IsNothing(objOBJCOLL) Then
                                                    For lngLoop_CBOBJCOLL = 0 To UBound(objOBJCOLL)

                                                        If Not strDomainList.Contains("D" & strDomainsList(lngLoop) & "\" & objOBJCOLL(lngLoop_CBOBJCOLL)) Then

                                                            strDomainList.Add("D" & strDomainsList(lngLoop) & "\" & objOBJCOLL(lngLoop_CBOBJCOLL))

                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                ' If the profile yields no hosts, SaveEnumeratedHosts is skipped,
                                ' but the profile choice is still recorded for each report below.
                                If (strDomainList.Count > 0) Then

                                    Call SaveEnumeratedHosts(Me.tvwApplyToReports, gobjReportInfo.EnumObjectType, strDomainList)

                                End If

                                If gobjReportInfo.IsPermissionsReport Then
                                    strReportNames = String.Empty
                                    ' The profile option is stored once per apply-to node, keyed
                                    ' by the node's Name, with Nothing passed as the second
                                    ' argument.
                                    For lngInnerLoop = 0 To Me.tvwApplyToReports.Nodes.Count - 1
                                        strReportNames = tvwApplyToReports.Nodes(lngInnerLoop).Name

                                        DomainTreeHelpers.SaveReportHostInputOption(strReportNames, Nothing, True, _hostInputOption, strReportName, objprofiletype)
                                    Next
                                End If
                            End If
                        End If
                    End If

                End If


            Else

                ' Search reports save under TempReportName and all other reports under ReportName,
                ' in both the host-list and profile paths.
                If Not _hostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                    ''Here pass the tmp report name.
                    If gobjReportInfo.IsSearchReport Then
                        Call SaveReportHostList(Me.tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.TempReportName)

                    Else
                        Call SaveReportHostList(Me.tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.ReportName)

                    End If

                Else

                    If (Me.cboScanProfiles.Items.Count > 0) Then
                        If (Me.cboScanProfiles.SelectedIndex > -1) Then
                            If Not (Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex) = -1) Then

                                strReportName = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(Me.cboScanProfiles, Me.cboScanProfiles.SelectedIndex)

                                If Not DomainTreeHelpers.GetScanProfileType(strReportName, objprofiletype) Then
                                    MsgBox("Unable to retrive profile type for " & mGlob.Quotes(strReportName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                                    Exit Sub
                                End If


                                ' This repeats the profile expansion above with separate
                                ' variables, but the result goes to SaveHostNames under one report
                                ' name instead of per apply-to node.
                                strDomainArray = New List(Of String)
                                objCBOBJCOLL = Nothing
                                strTempDomainsList = Nothing
                                strTempComputerList = Nothing
                                objCBOBJCOL = Nothing

                                If GetDomainListForScanProfile(strReportName, strTempDomainsList, strTempComputerList) Then

                                    If Not IsNothing(strTempDomainsList) Then


                                        For lngLoop_List = 0 To UBound(strTempDomainsList)


                                            If GetComputerListForScanProfile(strReportName, strTempDomainsList(lngLoop_List), objCBOBJCOLL, objCBOBJCOL) Then

                                                If Not IsNothing(objCBOBJCOLL) Then

                                                    For lngLoop_CBOBJCOLL_List = 0 To UBound(objCBOBJCOLL)

                                                        If Not strDomainArray.Contains("D" & strTempDomainsList(lngLoop_List) & "\" & objCBOBJCOLL(lngLoop_CBOBJCOLL_List)) Then
                                                            strDomainArray.Add("D" & strTempDomainsList(lngLoop_List) & "\" & objCBOBJCOLL(lngLoop_CBOBJCOLL_List))

                                                        End If

                                                    Next

                                                End If

                                            End If

                                        Next

                                    End If
                                End If


                                ' With no expanded hosts, SaveHostNames is skipped and only the
                                ' input option is saved below.
                                If (strDomainArray.Count > 0) Then
                                    If gobjReportInfo.IsSearchReport Then
                                        Call SaveHostNames(gobjReportInfo.EnumObjectType, strDomainArray, gobjReportInfo.TempReportName)
                                    Else
                                        Call SaveHostNames(gobjReportInfo.EnumObjectType, strDomainArray, gobjReportInfo.ReportName)

                                    End If
                                End If

                                If gobjReportInfo.IsPermissionsReport Then
                                    strTempReportNames = String.Empty
                                    For lngInnerLoop_List = 0 To Me.tvwApplyToReports.Nodes.Count - 1
                                        strTempReportNames = tvwApplyToReports.Nodes(lngInnerLoop_List).Name
                                    Next

                                    ' The option is saved once for the current report, together
                                    ' with its current step and search-report flags, and
                                    ' TempReportName is passed alongside.
                                    DomainTreeHelpers.SavePermissionReportHostInputOption(gobjReportInfo.ReportName, _hostInputOption, strReportName, objprofiletype, gobjReportInfo.Currentstep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)

                                End If


                            End If
                        End If
                    End If
                End If

            End If

        End If

        ' This line is reached only when no check exited early; every Exit Sub above leaves the
        ' form open for the user to correct the choice.
        Me.Close()

    End Sub


    ''' <summary>
    ''' Returns False when the list holds a "Domains-Trust" node while some host is selected but no
    ''' domain node is, which stops the caller from saving. When isDomainReport is False it exits
    ''' before assigning a result, so it returns False. targetTree is late-bound and must expose
    ''' Nodes with Text; the Short counter limits it to 32767 nodes.
    ''' </summary>
    Private Function CheckDomainTrustNodes(ByRef targetTree As Object, ByRef isDomainReport As Boolean) As Boolean


        Dim intLoop As Short
        Dim lblnValidInput As Boolean

        ' The result starts as True, so a list without a "Domains-Trust" node passes the check.
        lblnValidInput = True
        If isDomainReport Then

            For intLoop = 0 To targetTree.Nodes.Count - 1

                ' The loop does not stop at a match, so every node with this text shows the
                ' message again.
                If targetTree.Nodes(intLoop).Text = "Domains-Trust" Then
                    ' Since = binds tighter than And, this reads as _anySelected And
                    ' (_domainNodeSelected = False): some host is selected but no domain node is.
                    If _anySelected And _domainNodeSelected = False Then


                        MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information, "NTFS Security Manager")
                        lblnValidInput = False
                    End If
                End If
            Next
        Else
            Exit Function
        End If

        ' This is the function's only assignment of the result, reached only when isDomainReport
        ' is True.
        CheckDomainTrustNodes = lblnValidInput

    End Function

End Class
End Namespace
