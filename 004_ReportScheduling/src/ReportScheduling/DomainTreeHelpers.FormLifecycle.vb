' Helpers that child windows of the main form call as they activate, unload and retitle, with each
' window passed as a late-bound Object. FormActivate points the shared data handler at the window
' and refreshes its enterprise tree only when the tree has changed since that window last drew it.
' The unload routines reset main-form flags and maintain the shared GI_ActiveWindows counter.
' SetCaption builds the window title from the data handler's resource and the selected tab.
' GetTipSetting and SetTipSetting read and write one ShowTips flag, using either an MDB through
' ADODB or the Ex database helpers, depending on the back end.
Namespace ReportScheduling
    Partial Module DomainTreeHelpers


        ''' <summary>
        ''' The resource tests below read StartupHelpers.GObj_DataHandler only after SetDataHandler
        ''' and SetStatus have run for this form and resource.
        ''' </summary>
        Public Sub FormActivate(ByRef AFrm As Object, ByRef AStr_Resource As String)

            Dim strReportDate = String.Empty
            Dim strReportStatus = String.Empty

            Dim bln_ReturnResults As Boolean

            ''Expects only computers in return set back from the List
            ''form calls. Host is expected in return recordset from other forms

            Dim Frm As Object
            Dim U As Object
            U = AFrm
            ''
            'Keep window status in sync with tree and report date
            ''
            SetDataHandler(AFrm, AStr_Resource)
            SetStatus()

            ' Only "Domains" and "EnvironmentInfos" pass True as the second argument of
            ' FillTreeWithDomainsEX; every other resource passes False.
            If StartupHelpers.GObj_DataHandler.GStr_Resource = "Domains" Or StartupHelpers.GObj_DataHandler.GStr_Resource = "EnvironmentInfos" Then
                bln_ReturnResults = True
            Else
                bln_ReturnResults = False
            End If

            ' Forms opened for "Reports" never refresh their tree here.
            If AStr_Resource <> "Reports" Then

                ' The form keeps its own copy of the shared TreeLastRefreshed value. Storing it
                ' after the fill means the next activation skips the refill until
                ' TreeLastRefreshed changes.
                If U.GDt_TreeLastRefresh <> TreeLastRefreshed Then
                    Frm = U
                    FillTreeWithDomainsEX(Frm.tvwEnterprise, bln_ReturnResults, True, "computers", False)

                    U.GDt_TreeLastRefresh = TreeLastRefreshed
                    ' For "Domains" and "Resources", the report date and status come from the
                    ' form's AFrm member. Other resources pass the two empty strings declared at
                    ' the top.
                    If StartupHelpers.GObj_DataHandler.GStr_Resource = "Domains" Or StartupHelpers.GObj_DataHandler.GStr_Resource = "Resources" Then
                        NodeClicked(AFrm, True, U.AFrm.ReportDate, U.afrm.ReportStatus, True)
                    Else
                        NodeClicked(AFrm, True, strReportDate, strReportStatus, True)
                    End If
                End If

                ' This releases only the local alias; the form itself is untouched.
                U = Nothing
            End If

        End Sub


        ''' <summary>
        ''' The count is checked before it is decremented, so a value of 1 means the closing window
        ''' is the last one. For example, 1 disables MnuViewTree and leaves 0, while 3 leaves the
        ''' menu on and drops to 2.
        ''' </summary>
        Public Sub FormUnLoad()


            MainForm.SetCancelled(False)
            MainForm.SetFiltered(False)
            MainForm.SetCustomized(False)
            If GI_ActiveWindows = 1 Then
                MainForm.MnuViewTree.Enabled = False
            End If
            GI_ActiveWindows = GI_ActiveWindows - 1
            MainForm.SetDataAvailable(False)

        End Sub

        ''' <summary>
        ''' This matches FormUnLoad except for the final call, which clears the report viewer's
        ''' data-available flag instead.
        ''' </summary>
        Public Sub FormUnLoadforViewReport()


            MainForm.SetCancelled(False)
            MainForm.SetFiltered(False)
            MainForm.SetCustomized(False)
            If GI_ActiveWindows = 1 Then
                MainForm.MnuViewTree.Enabled = False
            End If
            GI_ActiveWindows = GI_ActiveWindows - 1
            MainForm.SetDataAvailableforReportViewer(False)

        End Sub

        Public Sub SetCaption(ByRef AFrm As Object, Optional ByRef ABForced As Boolean = False)
            With AFrm
                ' Selecting the first tab when none is selected lets the Selectedtab.Text reads
                ' below work.
                If .tabMode.Selectedtab Is Nothing Then
                    .tabMode.SelectedTab = .tabMode.tabpages(0)
                End If

                ' The three resources in this test have their last character dropped in the title.
                ' For example, "SystemInfos" with tab text "General" gives "SystemInfo - General",
                ' and "Registrys" gives "Registry - …". "Users" and "Resources" get fixed
                ' prefixes, and any other resource name is used as it stands.
                If StartupHelpers.GObj_DataHandler.GStr_Resource <> "SystemInfos" And StartupHelpers.GObj_DataHandler.GStr_Resource <> "Registrys" And StartupHelpers.GObj_DataHandler.GStr_Resource <> "EnvironmentInfos" Then
                    If StartupHelpers.GObj_DataHandler.GStr_Resource = "Users" Then
                        AFrm.Text = "Users and Groups - " & Trim(AFrm.tabMode.Selectedtab.Text)
                    ElseIf StartupHelpers.GObj_DataHandler.GStr_Resource = "Resources" Then
                        AFrm.Text = "Shares and Resources - " & Trim(AFrm.tabMode.Selectedtab.Text)
                    Else
                        AFrm.Text = StartupHelpers.GObj_DataHandler.GStr_Resource & " - " & Trim(AFrm.tabMode.Selectedtab.Text)
                    End If
                Else
                    If StartupHelpers.GObj_DataHandler.GStr_Resource = "SystemInfos" Then
                        AFrm.Text = Left(StartupHelpers.GObj_DataHandler.GStr_Resource, Len(StartupHelpers.GObj_DataHandler.GStr_Resource) - 1) & " - " & Trim(AFrm.tabMode.Selectedtab.Text)
                    Else
                        ' When ABForced is set for "Registrys" or "EnvironmentInfos", the tab's
                        ' own text is blanked, so the title ends in " - ".
                        If ABForced = True Then
                            AFrm.tabMode.Selectedtab.Text = ""
                        End If

                        AFrm.Text = Left(StartupHelpers.GObj_DataHandler.GStr_Resource, Len(StartupHelpers.GObj_DataHandler.GStr_Resource) - 1) & " - " & Trim(AFrm.tabMode.Selectedtab.Text)
                    End If
                End If

                ' ReportHeaderName is taken before the domain or host suffix is added, so it holds
                ' only the resource and tab part.
                .ReportHeaderName = AFrm.text

                ' The suffix is added only when a tree node is selected. SetDomain_Host runs
                ' first, before GStr_Domain and GStr_Host are read.
                If AFrm.tvwEnterprise.SelectedNode Is Nothing = False Then

                    SetDomain_Host(.tvwEnterprise, StartupHelpers.GObj_DataHandler.GStr_Resource)

                    ' frmRegistry prefers the host and falls back to the domain. Every other form
                    ' prefers the domain and falls back to the host.
                    If AFrm.Name <> "frmRegistry" Then
                        .Text = .Text & " (" & IIf(Len(StartupHelpers.GObj_DataHandler.GStr_Domain) <> 0, StartupHelpers.GObj_DataHandler.GStr_Domain, StartupHelpers.GObj_DataHandler.GStr_Host) & ")"
                    Else
                        .Text = .Text & " (" & IIf(Len(StartupHelpers.GObj_DataHandler.GStr_Host) <> 0, StartupHelpers.GObj_DataHandler.GStr_Host, StartupHelpers.GObj_DataHandler.GStr_Domain) & ")"
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' cbSize must hold the structure's size before the SHAppBarMessage call. The function
        ''' returns True and writes TaskBarHeight only when the call returns 1, for example Top 1040
        ''' and Bottom 1080 give 40. Any other return, or an error, yields False and leaves
        ''' TaskBarHeight as it was.
        ''' </summary>
        Public Function GetTaskBarHeight(ByRef TaskBarHeight As Integer) As Boolean
            Dim abd As AppBarData
            On Error GoTo Err_Proc
            Dim lngReturn As Long
            abd.cbSize = Len(abd)
            lngReturn = SHAppBarMessage(mGlob.ABM_GETTASKBARPOS, abd)
            If lngReturn = 1 Then
                GetTaskBarHeight = True
                TaskBarHeight = abd.Bounds.Bottom - abd.Bounds.Top
                Exit Function
            End If
' A return other than 1 falls through to this label as well.
Err_Proc:
            GetTaskBarHeight = False
        End Function

        ' Code added for the SaveSearch Tips functionality

        Public Function GetTipSetting() As Boolean


            ' The first row of tblTipSetting gives True only when ShowTips is "Y". Any other
            ' value, a failed open or an error gives False.
            On Error GoTo Err_OpenDB

            Dim objCon As Object
            Dim objRs As Object

            objCon = Nothing
            objRs = Nothing

            ' The MDB back end creates its ADODB objects here and uses DbName. Other back ends use
            ' the Ex helpers with SingleSQLDbName and a table-name prefix from GetTableResName.
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objCon = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")

                If OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("Filter")) Then

                    If OpenRecordSet(objRs, "Select * from [tblTipSetting]", objCon, CursorType.adOpenDynamic, LockType.adLockPessimistic) Then
                        GetTipSetting = CBool(IIf(objRs("ShowTips").Value = "Y", True, False))

                        CloseRecordset(objRs, True)
                    End If

                    CloseConnection(objCon)
                End If
            Else
                If OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) = True Then
                    If OpenRecordsetEx(objCon, objRs, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Filter") & "tblTipSetting]") = True Then
                        GetTipSetting = CBool(IIf(objRs("ShowTips").Value = "Y", True, False))
                        CloseRecordsetEx(objRs)
                    End If

                    CloseDBConnectionEx(objCon)
                End If

            End If
' This cleanup runs after a normal finish and again after Resume from the error handler. The close
' helpers are chosen by the same back-end test.
Err_Proc:
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseRecordset(objRs, True)
            Else
                CloseRecordsetEx(objRs)
            End If

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(objCon)
            Else
                CloseDBConnectionEx(objCon)
            End If
            Exit Function

' An error returns False and then resumes into the shared cleanup.
Err_OpenDB:
            GetTipSetting = False
            Resume Err_Proc

        End Function

        ''' <summary>
        ''' The update has no WHERE clause, so it writes 'Y' or 'N' into ShowTips on every row of
        ''' tblTipSetting. No recordset is opened.
        ''' </summary>
        Public Sub SetTipSetting(ByRef blnTipSetting As Boolean)
            On Error GoTo Err_OpenDB

            Dim objCon As Object
            Dim objRs As Object

            objCon = Nothing
            objRs = Nothing

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                objCon = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")

                If OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("Filter")) Then
                    objCon.Execute("Update [tblTipSetting] set ShowTips = '" & IIf(blnTipSetting = True, "Y", "N") & "'", , mGlob.adExecuteNoRecords)
                    CloseConnection(objCon)
                End If

            Else

                If OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) = True Then
                    objCon.Execute("Update [" & StartupHelpers.GObj_DataHandler.GetTableResName("Filter") & "tblTipSetting] set ShowTips = '" & IIf(blnTipSetting = True, "Y", "N") & "'", , mGlob.adExecuteNoRecords)
                    CloseDBConnectionEx(objCon)
                End If

            End If


Err_Proc:
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseRecordset(objRs, True)
            Else
                CloseRecordsetEx(objRs)
            End If

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(objCon)
            Else
                CloseDBConnectionEx(objCon)
            End If
            Exit Sub

Err_OpenDB:
            ' Errors are logged with their number and description under "mGlob" and
            ' "SetTipSetting", and the method then resumes into the cleanup.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetTipSetting")
            Resume Err_Proc


        End Sub

    End Module
End Namespace
