Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6.Support
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports ReportScheduling.DomainTreeHelpers
Imports ReportScheduling.StartupHelpers

Namespace ReportScheduling
Partial Friend Class HostSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Keeps the body of HostSelectionForm_Activated to a single run. Load sets it to False and the
    ''' first Activated event sets it to True. InitCtlLocks moves focus only once this is True.
    ''' </summary>
    Dim GBFormActivated As Boolean
    ''' <summary>
    ''' Load sets this to True when GStrSrcTaskName is a name other than "ExportPlus" or
    ''' "PrintPlus". While it is True, several steps are skipped: the network server collection in
    ''' Activated, the host lookup in GStrValidateComputer, the second insert in the
    ''' SaveComputerListForDomain methods, and use of the default ChooseComputersForm instance.
    ''' </summary>
    Dim GbFormLoading As Boolean
    ''' <summary>
    ''' Selection option 0, 1 or 2, matching optScanOption0, optScanOption1 and optScanOption2. Load
    ''' sets it from GetDomainScanOption, or forces 2. optScanOption_CheckedChanged changes it. OK
    ''' and Cancel copy it to the active MDI child, and OK also stores it through
    ''' SetDomainScanOption.
    ''' </summary>
    Dim IGShwSelectionOption As Short
    ''' <summary>
    ''' Load resets this to False and only cmdCancel_Click sets it to True. It is public so the code
    ''' holding the form can check it after the dialog closes.
    ''' </summary>
    Public GB_IsCancelled As Boolean
    ''' <summary>
    ''' An empty value means the form was opened from the main window's tree. In that case the
    ''' domain comes from the selected tree node and results are written to the active MDI child. A
    ''' non-empty value is used as the report profile name and as the TaskName filter when the host
    ''' list is loaded.
    ''' </summary>
    Public GStrSrcTaskName As String
    ''' <summary>
    ''' When GStrSrcTaskName is empty, Load overwrites this with the selected tree node's text.
    ''' Otherwise it must be set before the form loads.
    ''' </summary>
    Public GStrDomain As String
    Private Const MODULE_NAME As String = "NTFSMANAGER-Main-frmSelectHosts"
    ''' <summary>
    ''' The host input option. It is read in Load from GetReportHostInputOption, switched by the
    ''' option buttons (scan profile for option 2, network for the others), and saved in
    ''' cmdOK_Click.
    ''' </summary>
    Private GInputOption As NTFSManagerCommon.ReportHostInputOptionEnum
    ''' <summary>
    ''' Passed to GetReportHostInputOption in Load and later to LoadSelectedScanProfile in
    ''' Activated, so the scan profiles combo can preselect it.
    ''' </summary>
    Private GStrScanProfileName As String
    Private GExpProfileType As NTFSManagerCommon.ScanProfileTypeEnum
    Private GStrReportHostInputOption As String = String.Empty
    Private GStrReportProfileName As String


    ''' <summary>
    ''' Edits only the selected profile. Entries whose item data is -1 are excluded, the same rule
    ''' that cmdOK_Click and optScanOption_1_CheckedChanged2 apply.
    ''' </summary>
    Private Sub cmdEditProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditProfile.Click
        Dim LStrProfileName As String
        Dim LStrEditedProfileName As String

        LStrProfileName = ""
        LStrEditedProfileName = ""

        If cboScanProfiles.Items.Count > 0 Then
            If cboScanProfiles.SelectedIndex >= 0 Then
                If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                    LStrProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                    InvokeScanProfileDialog(cboScanProfiles, LStrProfileName, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionEditExisting, LStrEditedProfileName, 1)
                End If
            End If
        End If

        ' Focus returns to the Edit button after the profile dialog, but only if the button is
        ' still enabled and visible.
        If cmdEditProfile.Enabled And cmdEditProfile.Visible Then cmdEditProfile.Focus()

    End Sub

    ''' <summary>
    ''' Unlike Edit, this opens the profile dialog even when nothing valid is selected. The selected
    ''' profile name, or an empty string, is passed as the starting profile.
    ''' </summary>
    Private Sub cmdNewProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
        Dim LStrProfileName As String
        Dim LStrNewProfileName As String

        LStrProfileName = ""
        LStrNewProfileName = ""

        If cboScanProfiles.Items.Count > 0 Then
            If cboScanProfiles.SelectedIndex >= 0 Then
                If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                    LStrProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                End If
            End If
        End If

        InvokeScanProfileDialog(cboScanProfiles, LStrProfileName, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionCreateNew, LStrNewProfileName, 1)

    End Sub

    ''' <summary>
    ''' Recomputes whether OK can be pressed. Options 0 and 1 always enable OK, even when the
    ''' favourites list is empty; that case is caught later in cmdOK_Click. Option 2 enables OK and
    ''' Edit only when the selected profile's item data is not -1. If option 2 is checked and no
    ''' profile is selected, both buttons keep their current state.
    ''' </summary>
    Private Sub optScanOption_1_CheckedChanged2()

        If optScanOption0.Checked = True Then
            cmdOK.Enabled = True
        ElseIf optScanOption1.Checked = True Then
            cmdOK.Enabled = True
        ElseIf optScanOption2.Checked = True Then
            If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex >= 0 Then
                If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1 Then
                    cmdOK.Enabled = False
                    cmdEditProfile.Enabled = False
                Else
                    cmdOK.Enabled = True
                    cmdEditProfile.Enabled = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs InitCtlLocks first and then sets each listed control directly to the flag. With False,
    ''' every option button, OK, Browse and the profile controls are disabled whatever option is
    ''' checked. Activated uses it this way when no computers were found.
    ''' </summary>
    Private Sub SetLocksOnCtls(ByRef B_Lock As Boolean)

        InitCtlLocks(B_Lock)
        lblNote.Enabled = B_Lock
        optScanOption0.Enabled = B_Lock
        optScanOption1.Enabled = B_Lock
        optScanOption2.Enabled = B_Lock
        cmdOK.Enabled = B_Lock
        cmdBrowse.Enabled = B_Lock
        cboScanProfiles.Enabled = B_Lock
        cmdNewProfile.Enabled = B_Lock
        cmdEditProfile.Enabled = B_Lock

    End Sub


    ''' <summary>
    ''' Access back end. Writes every favourites entry for the domain into
    ''' tblDomainSummaryHostsList, both in the info file and in the main database. Both tables are
    ''' first passed to Zap with a domain filter. The info file's filter also requires TaskName to
    ''' be null, so rows stored for named tasks there are kept.
    ''' </summary>
    Private Sub SaveComputerListForDomain(ByVal StrDomainName As String)
        On Error GoTo LOCAL_ERR
        Dim I_Idx As Integer, B_Done As Boolean, Rs As Object, Cn As Object, Cn1 As Object
        Dim StrHostName As String
        Cn1 = Nothing : Cn = Nothing : Rs = Nothing : B_Done = False
        Dim B_CloseRS As Boolean
        Dim StrSrcTable As String, StrWhere As String

        StrSrcTable = "tblDomainSummaryHostsList"
        ' LCase is applied to the quoted name so it matches the lcase() applied to the column. For
        ' example, domain "Corp" compares lcase([Domain Name]) with 'corp'.
        StrWhere = "lcase([Domain Name]) = " & LCase(Quotes(GStrDomain))

        ' delete any existing records for this domain, if any
        ' there may be some records were inserted by the SaveComputer()
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Zap(StrSrcTable, GObj_DataHandler.DbName("."), StrWhere)
        End If

        ' The TaskName condition is appended only after the first Zap call. The main database is
        ' therefore filtered by domain alone, and the info file by domain and a null TaskName.
        StrWhere = StrWhere & " And TaskName is null"

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            Zap(StrSrcTable, CurrentPath("NTFSManagerInfo.src", True), StrWhere)
        End If

        Cn1 = CreateObject("ADODB.Connection")
        If OpenConnection(Cn1, CurrentPath("NTFSManagerInfo.src", True)) Then

            Cn = CreateObject("ADODB.Connection")
            If OpenConnection(Cn, GObj_DataHandler.DbName(".")) Then

                Rs = CreateObject("ADODB.Recordset")

                ' "WHERE 1=2" returns no rows but carries the table's columns. This lets AddNew
                ' insert new records without reading any existing ones.
                If OpenRecordSet(Rs, "SELECT * FROM " & StrSrcTable & " WHERE 1=2", Cn1, CursorType.adOpenDynamic, LockType.adLockPessimistic) Then

                    For I_Idx = 0 To lstFavourites.Items.Count - 1
                        Rs.AddNew()
                        Rs("Domain Name").Value = StrDomainName
                        ' Keeps only the text after the first backslash. "CORP\SRV01" gives
                        ' "SRV01". A name without a backslash makes InStr return 0, so Mid starts
                        ' at 1 and the whole name is kept.
                        StrHostName = Mid(GetItemString(lstFavourites, I_Idx), (InStr(GetItemString(lstFavourites, I_Idx), "\") + 1))
                        Rs("Host Name").Value = StrHostName
                        Rs.Update()

                        ' While GbFormLoading is True, only the info file receives the hosts. The
                        ' main database insert is skipped.
                        If Not GbFormLoading Then
                            If Cn.state Then
                                Cn.Execute("Insert into tblDomainSummaryHostsList ([Domain Name],[Host Name]) values (" & Quotes(StrDomainName) & "," & Quotes(StrHostName) & ")", , mGlob.adExecuteNoRecords)
                            End If
                        End If
                    Next I_Idx

                    B_CloseRS = True : CloseRecordset(Rs, B_CloseRS)
                End If

                CloseConnection(Cn)
            End If

            CloseConnection(Cn1)
        End If

' Reached both by falling through after success and through Resume from LOCAL_ERR. The close calls
' here cover whatever was still open when an error occurred.
LOCAL_EXIT:
        B_CloseRS = True : CloseRecordset(Rs, B_CloseRS)
        CloseConnection(Cn1)
        CloseConnection(Cn)
        Exit Sub

LOCAL_ERR:
        ' The error is logged under this method's name and is not raised again. cmdOK_Click
        ' therefore carries on and closes the form.
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveComputerListForDomain")
        Resume LOCAL_EXIT

    End Sub

    ''' <summary>
    ''' SQL back end, following the same steps as SaveComputerListForDomain. The recordset writes
    ''' into [InfotblDomainSummaryHostsList] on the connection opened with the per-computer database
    ''' name. The Execute insert writes into the prefixed tblDomainSummaryHostsList on the database
    ''' named by SingleSQLDbName.
    ''' </summary>
    Private Sub SaveComputerListForDomainSQL(ByVal StrDomainName As String)
        On Error GoTo LOCAL_ERR
        Dim I_Idx As Integer, B_Done As Boolean
        Dim Rs As Object, Cn As Object, Cn1 As Object
        Dim StrHostName As String
        Cn1 = Nothing : Cn = Nothing : Rs = Nothing : B_Done = False
        Dim StrSrcTable As String, StrWhere As String
        Dim StrResTblName As String

        StrResTblName = String.Empty

        ' LOWER is the SQL form of the lcase() used in the Access queries. The name on the right
        ' is already lower-cased, so the match ignores case.
        StrWhere = "LOWER([Domain Name]) = " & LCase(Quotes(GStrDomain))

        StrSrcTable = "[InfotblDomainSummaryHostsList]"
        ' The prefix is placed inside the brackets. A prefix P gives the table
        ' "[PtblDomainSummaryHostsList]".
        StrResTblName = GObj_DataHandler.GetTableResName(".")
        ' delete any existing records for this domain, if any
        ' there may be some records were inserted by the SaveComputer()

        ZapSQLTable("[" & StrResTblName & "tblDomainSummaryHostsList]", "NTFSSecurityManager-" & My.Computer.Name, StrWhere)
        StrWhere = StrWhere & " And TaskName is null"

        ' The first clear runs unconditionally. This second one, filtered by a null TaskName, runs
        ' only when the back end is SQL.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ZapSQLTable(StrSrcTable, GObj_DataHandler.SingleSQLDbName("."), StrWhere)
        End If

        If OpenDBConnectionEx(Cn1, "NTFSSecurityManager-" & My.Computer.Name) Then

            If OpenDBConnectionEx(Cn, GObj_DataHandler.SingleSQLDbName(".")) Then

                If OpenRecordsetEx(Cn1, Rs, "SELECT * FROM " & StrSrcTable & " WHERE 1=2") Then

                    For I_Idx = 0 To lstFavourites.Items.Count - 1
                        Rs.AddNew()
                        Rs("Domain Name").Value = StrDomainName
                        StrHostName = Mid(GetItemString(lstFavourites, I_Idx), (InStr(GetItemString(lstFavourites, I_Idx), "\") + 1))
                        Rs("Host Name").Value = StrHostName
                        Rs.Update()

                        If Not GbFormLoading Then
                            If Cn.state Then
                                Cn.Execute("Insert into [" & StrResTblName & "tblDomainSummaryHostsList] ([Domain Name],[Host Name]) values (" & Quotes(StrDomainName) & "," & Quotes(StrHostName) & ")", , mGlob.adExecuteNoRecords)
                            End If
                        End If
                    Next I_Idx

                    CloseRecordsetEx(Rs)
                End If

                CloseDBConnectionEx(Cn)
            End If

            CloseDBConnectionEx(Cn1)
        End If

LOCAL_EXIT:
        CloseRecordsetEx(Rs)
        CloseDBConnectionEx(Cn1)
        CloseDBConnectionEx(Cn)
        Exit Sub

LOCAL_ERR:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveComputerListForDomainSQL")
        Resume LOCAL_EXIT

    End Sub

    ''' <summary>
    ''' Choosing another profile can turn a -1 entry into a valid one or the reverse, so OK and Edit
    ''' are re-evaluated.
    ''' </summary>
    Private Sub cboScanProfiles_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged

        optScanOption_1_CheckedChanged2()

    End Sub


    Private Sub txtComputer_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtComputer.KeyPress
        ' Each typed character is upper-cased and written back, so the box always shows capitals.
        ' Enter (13) adds the current name to the list.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        KeyAscii = Asc(UCase(Chr(KeyAscii)))
        If KeyAscii = 13 Then cmdAdd_Click(cmdAdd, New System.EventArgs())

        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True

    End Sub

    Private Sub txtComputer_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComputer.TextChanged

        ' This enables Add for any non-blank text. InitCtlLocks additionally requires option 1 to
        ' be checked.
        cmdAdd.Enabled = Len(Trim(txtComputer.Text)) > 0

    End Sub

    ''' <summary>
    ''' On Error Resume Next lets a click with no selection (index -1) skip the failing RemoveAt
    ''' while the remaining lines still run. After a removal, the selection moves to the same
    ''' position, clamped to the new end. For example, removing index 2 from three items leaves two
    ''' items with index 1 selected.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        On Error Resume Next
        Dim I_Idx As Short

        I_Idx = lstFavourites.SelectedIndex
        lstFavourites.Items.RemoveAt(I_Idx)
        lstFavourites.Refresh()
        If lstFavourites.Items.Count = 0 Then
            cmdRemove.Enabled = False
        Else
            If I_Idx > lstFavourites.Items.Count - 1 Then I_Idx = lstFavourites.Items.Count - 1
            lstFavourites.SelectedIndex = I_Idx
            lstFavourites.SetSelected(I_Idx, True)
        End If

        cmdRemove.Enabled = lstFavourites.Items.Count > 0

        ' The list contents changed, so the OK state is recomputed.
        optScanOption_1_CheckedChanged2()

    End Sub

    ''' <summary>
    ''' Runs once per form instance. It reloads the host list and the saved profiles, then may
    ''' collect the domain's computers. Collection happens only when GbFormLoading is False, option
    ''' 0 or 1 is selected, and no computers are stored yet for the domain. If none are found, the
    ''' controls are locked, the tree node is marked as an error, and the saved profile is not
    ''' preselected.
    ''' </summary>
    Private Sub HostSelectionForm_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo LOCAL_ERR
        Dim LObjCn As Object
        Dim LObjRs As Object
        Dim l_objARKInfo As Object
        Dim LStrSQL As String
        Dim LIRecordCount As Integer

        LStrSQL = String.Empty
        LObjCn = Nothing
        LObjRs = Nothing

        ' GBFormActivated means this event has just been invoked once
        'This is logic is a fix against the following event sequence
        'activate  resize   activate
        If Not GBFormActivated Then

            GBFormActivated = True

            ' Repaints the form and pumps messages so the dialog is drawn before the wait cursor
            ' and the potentially long collection.
            Me.Refresh()

            System.Windows.Forms.Application.DoEvents()

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                FillListBox()
            Else
                FillListBoxSQL()
            End If

            LoadSavedProfiles(cboScanProfiles)

            Call optScanOption_1_CheckedChanged2()
            InitCtlLocks(True)

            My.Forms.MainForm.MessageLabel.Text = "Collecting server-list for '" & GStrDomain & "' Domain...     "

            ' Freezes drawing of the main window during collection. LOCAL_EXIT always releases it
            ' with LockWindowUpdate(0), including on errors.
            LockWindowUpdate(My.Forms.MainForm.Handle.ToInt32())

            Dim LBResult As Boolean
            LBResult = True

            If Not GbFormLoading Then


                If IGShwSelectionOption = 0 Or IGShwSelectionOption = 1 Then

                    ' Empty for Access, which gives "[tblServers]". "MainDB" for SQL, which gives
                    ' "[MainDBtblServers]".
                    Dim LStrSourceTable As Object
                    LStrSourceTable = String.Empty

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        LStrSourceTable = "MainDB"
                    End If

                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then


                        LStrSQL = "Select * from [" & LStrSourceTable & "tblServers] where [Domain Name] =" & Quotes(GStrDomain)

                        ' HasData is given the list file path for Access or the per-computer
                        ' database name for SQL. The network is queried only when no stored rows
                        ' exist for this domain.
                        If Not HasData(LStrSQL, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then
                            ' get the servers for this domain from the network

                            l_objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")
                            l_objARKInfo.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                                l_objARKInfo.IsMDB = True
                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                l_objARKInfo.IsMDB = False
                                ' For SQL, an empty recordset of the servers table is handed to
                                ' the ARKInfo object through rsSQLConnct. If it cannot be opened,
                                ' the method jumps straight to cleanup.
                                If Not GetSQLRecordSet(LObjCn, LObjRs, "NTFSSecurityManager-" & My.Computer.Name, _
                                            "Select * from [" & LStrSourceTable & "tblServers]" & " where 1=2") Then GoTo LOCAL_EXIT

                                l_objARKInfo.rsSQLConnct = LObjRs
                            End If
                            ' The list file path is passed in both modes. The returned count
                            ' decides whether the no-servers branch runs.
                            LIRecordCount = l_objARKInfo.GetComputersInDomain(GStrDomain, CurrentPath("NTFSManagerMain.lst", True))


                            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                                CloseRecordsetEx(LObjRs)
                                CloseDBConnectionEx(LObjCn)
                            End If

                            l_objARKInfo = Nothing

                            ' A count of zero sets LBResult to False, which stops the profile from
                            ' being preselected below.
                            If LIRecordCount = 0 Then
                                System.Windows.Forms.Cursor.Current = Cursors.Default
                                SetLocksOnCtls(False)
                                UpdateDomainTreeNodeToComputerError()
                                LBResult = False
                                My.Forms.MainForm.MessageLabel.Text = ""
                                MsgBox("No servers/workstations found in " & Quotes(GStrDomain), MsgBoxStyle.Information, "NTFS Security Manager")

                            End If
                        End If

                    ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then

                        ' In Active Directory mode, option 0 clears the favourites list before
                        ' computers are looked up.
                        If IGShwSelectionOption = 0 Then
                            lstFavourites.Items.Clear()
                        End If

                        LStrSQL = "Select * from [" & LStrSourceTable & "tblADServers] where [Domain Name] =" & Quotes(GStrDomain)

                        If Not HasData(LStrSQL, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                                        CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then
                            Dim LDicComputerNames As Dictionary(Of String, String)
                            Dim LObjTreeNode As System.Windows.Forms.TreeNode
                            LDicComputerNames = New Dictionary(Of String, String)
                            ' The dictionary is filled, then saved, and the computer count is
                            ' taken from its size.
                            ADConnectionManager.StoredADComputersForDomain(GStrDomain, LDicComputerNames)
                            ADConnectionManager.SaveADComputerListToDB(GStrDomain, LDicComputerNames)
                            LIRecordCount = LDicComputerNames.Count

                            l_objARKInfo = Nothing


                            If LIRecordCount = 0 Then

                                System.Windows.Forms.Cursor.Current = Cursors.Default
                                SetLocksOnCtls(False)
                                UpdateDomainTreeNodeToComputerError()
                                LBResult = False
                                My.Forms.MainForm.MessageLabel.Text = ""
                                MsgBox("No servers/workstations found in " & Quotes(GStrDomain), MsgBoxStyle.Information, "NTFS Security Manager")

                                LObjTreeNode = Nothing

                                ' UpdateDomainTreeNodeToComputerError has already set ImageKey.
                                ' This also sets SelectedImageKey so the node shows the error
                                ' image while it is selected.
                                If GStrSrcTaskName = "" Then
                                    LObjTreeNode = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode
                                End If

                                If LObjTreeNode IsNot Nothing Then
                                    LObjTreeNode.ImageKey = "domainerror"
                                    LObjTreeNode.SelectedImageKey = "domainerror"
                                End If

                            End If
                        End If

                    End If

                End If

            End If
            ' Cleared on every path through the first-activation block, whether collection ran or
            ' not.
            My.Forms.MainForm.MessageLabel.Text = ""

            System.Windows.Forms.Application.DoEvents()

            If LBResult = True Then

                Call LoadSelectedScanProfile(GStrScanProfileName, cboScanProfiles)

            End If

        End If

' Reached after normal completion, after the GoTo when the SQL recordset fails to open, and from
' LOCAL_ERR. Resume Next lets every cleanup step run even if an earlier one raises.
LOCAL_EXIT:
        On Error Resume Next
        CloseRecordsetEx(LObjRs)
        CloseDBConnectionEx(LObjCn)
        l_objARKInfo = Nothing
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub

LOCAL_ERR:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Form_Activate")
        Resume LOCAL_EXIT

    End Sub
    ''' <summary>
    ''' Works out the domain, the report profile name, the input option and the selection option,
    ''' fills the host list, and then checks the matching option button. GbFormLoading is set before
    ''' any of the calls that read it.
    ''' </summary>
    Private Sub HostSelectionForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim l_Image As Bitmap

        ' When opened from the tree, the MDI child is marked as cancelled from the start. Only
        ' cmdOK_Click sets it back to False.
        If GStrSrcTaskName = "" Then CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True
        GB_IsCancelled = False

        GBFormActivated = False
        cmdAdd.Enabled = False

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor ' show the hourglass cursor

        l_Image = My.Forms.MainForm.ImgToolBar.Images("domains")
        Me.Icon = Drawing.Icon.FromHandle(l_Image.GetHicon())
        My.Forms.MainForm.MessageLabel.Text = ""

        ' An empty task name, "ExportPlus" and "PrintPlus" run in normal mode. Any other task name
        ' runs with GbFormLoading True.
        If GStrSrcTaskName = "" Or GStrSrcTaskName = "ExportPlus" Or GStrSrcTaskName = "PrintPlus" Then
            GbFormLoading = False
        Else
            GbFormLoading = True
        End If

        If GStrSrcTaskName = "" Then GStrDomain = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode.Text

        Me.Text = "Scan option for '" & GStrDomain & "'"

        If ISEmpty(GStrSrcTaskName) Then
            ' From the tree, the report profile name is the trimmed caption of the MDI child's
            ' selected tab.
            GStrReportProfileName = Trim(CObj(My.Forms.MainForm.ActiveMdiChild).tabMode.SelectedTab.Text)
            GStrReportHostInputOption = Trim(CObj(My.Forms.MainForm.ActiveMdiChild).Text)
        Else
            GStrReportProfileName = GStrSrcTaskName
        End If

        GInputOption = GetReportHostInputOption(GStrReportProfileName, Nothing, False, GStrScanProfileName, GExpProfileType)

        ' The stored per-domain scan option applies only when hosts come from the network. Any
        ' other input option forces option 2, the scan profile choice.
        If GInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            IGShwSelectionOption = GetDomainScanOption(GStrDomain, GStrReportProfileName, "", False)
        Else
            IGShwSelectionOption = 2
        End If

        ' OK starts disabled. Checking an option button below raises optScanOption_CheckedChanged,
        ' which re-evaluates OK through optScanOption_1_CheckedChanged2.
        cmdOK.Enabled = False
        InitCtlLocks(True)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            FillListBox()
        Else
            FillListBoxSQL()
        End If

        ' A value outside 0 to 2 leaves every option button as it was.
        If IGShwSelectionOption = 0 Then
            optScanOption0.Checked = True
        ElseIf IGShwSelectionOption = 1 Then
            optScanOption1.Checked = True
        ElseIf IGShwSelectionOption = 2 Then
            optScanOption2.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Has an effect only when the form was opened from the tree. It marks the selected domain node
    ''' with the "domainerror" image. If the node has children, its first child's text and image are
    ''' replaced to report that no computers were found.
    ''' </summary>
    Private Sub UpdateDomainTreeNodeToComputerError()

        Dim LObjTreeNode As System.Windows.Forms.TreeNode

        LObjTreeNode = Nothing

        If GStrSrcTaskName = "" Then
            LObjTreeNode = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode
        End If

        If LObjTreeNode Is Nothing Then Exit Sub

        LObjTreeNode.ImageKey = "domainerror"

        If LObjTreeNode.GetNodeCount(False) > 0 Then
            LObjTreeNode.FirstNode.Text = "No Servers/Workstations found"
            LObjTreeNode.FirstNode.ImageKey = "computererror"
        End If

    End Sub


    ''' <summary>
    ''' Each control is enabled only if B_Lock is True and its own option is checked. For example,
    ''' with option 1 checked and an empty list, Remove stays disabled. Add also needs non-blank
    ''' text. Focus moves to the active option's input only after the first activation.
    ''' </summary>
    Private Sub InitCtlLocks(Optional ByVal B_Lock As Boolean = True)
        lblNote.Enabled = B_Lock And optScanOption0.Checked
        lblCaption.Enabled = B_Lock And optScanOption1.Checked
        txtComputer.Enabled = B_Lock And optScanOption1.Checked
        lstFavourites.Enabled = B_Lock And optScanOption1.Checked
        cmdRemove.Enabled = B_Lock And optScanOption1.Checked And lstFavourites.Items.Count > 0
        cmdBrowse.Enabled = B_Lock And optScanOption1.Checked
        cmdAdd.Enabled = B_Lock And optScanOption1.Checked And Len(Trim(txtComputer.Text)) > 0
        cboScanProfiles.Enabled = B_Lock And optScanOption2.Checked
        cmdNewProfile.Enabled = B_Lock And optScanOption2.Checked
        cmdEditProfile.Enabled = B_Lock And optScanOption2.Checked

        If GBFormActivated Then
            If optScanOption1.Checked Then
                If txtComputer.Enabled Then
                    txtComputer.Focus()
                End If
            ElseIf optScanOption2.Checked Then
                If cboScanProfiles.Enabled Then
                    cboScanProfiles.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancel is read and written back unchanged, so this handler never stops the close. Only a
    ''' close reason of None marks the tree's MDI child as cancelled.
    ''' </summary>
    Private Sub HostSelectionForm_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason


        If UnloadMode = System.Windows.Forms.CloseReason.None Then
            If GStrSrcTaskName = "" Then CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True
        End If

        eventArgs.Cancel = Cancel

    End Sub
    ''' <summary>
    ''' Only the button that became checked is handled; the unchecked event is ignored. The button's
    ''' TabIndex picks the option: 1 gives 0, 3 gives 1, and 10 gives 2. TabIndex 10 also switches
    ''' the input option to the scan profile, and every other TabIndex switches it to the network.
    ''' </summary>
    Private Sub optScanOption_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optScanOption2.CheckedChanged, optScanOption0.CheckedChanged, optScanOption1.CheckedChanged
        Dim LStrTabIndex As Short

        Dim bolOption As Boolean = (eventSender.Checked)

        If bolOption = True Then

            LStrTabIndex = eventSender.TabIndex

            If LStrTabIndex = 1 Then
                IGShwSelectionOption = 0
            ElseIf LStrTabIndex = 3 Then
                IGShwSelectionOption = 1
            ElseIf LStrTabIndex = 10 Then
                IGShwSelectionOption = 2
            End If

            If LStrTabIndex = 10 Then
                GInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile
            Else
                GInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork
            End If

            Call InitCtlLocks(True)

            optScanOption_1_CheckedChanged2()

        End If


    End Sub

    ''' <summary>
    ''' Acts only while OK is hidden. Enter pressed in the computer box with non-blank text adds
    ''' that computer. Any exception is swallowed.
    ''' </summary>
    Private Sub HostSelectionForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try

            ' Check if the OK Button is not visible
            ' Call the add function if the focus remains in the
            ' Combobox or on the OK Button(in this case the listbox will be selected)
            If cmdOK.Visible = False Then
                If eventArgs.KeyCode = System.Windows.Forms.Keys.Enter Then
                    If txtComputer.Focused Then
                        If Len(Trim(txtComputer.Text)) <> 0 Then
                            cmdAdd_Click(cmdAdd, New System.EventArgs())
                        End If
                    End If
                End If
            End If

        Catch ex As Exception


        End Try

    End Sub


    ''' <summary>
    ''' The text is selected before validation, so a rejected name stays highlighted for retyping.
    ''' On Error Resume Next absorbs the SetSelected(-1) call when the list is empty.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        On Error Resume Next

        txtComputer.SelectionStart = 0
        txtComputer.SelectionLength = Len(txtComputer.Text)

        Dim l_strComputerName As String
        l_strComputerName = UCase(Trim(txtComputer.Text))

        ' The upper-cased, trimmed name is checked first. The list only ever receives names that
        ' pass GStrValidateComputer.
        If GStrValidateComputer(l_strComputerName) Then
            lstFavourites.Items.Add(l_strComputerName)
            txtComputer.Text = ""
        End If

        txtComputer.Focus()
        lstFavourites.SelectedIndex = lstFavourites.Items.Count - 1
        lstFavourites.SetSelected(lstFavourites.Items.Count - 1, True)

        cmdRemove.Enabled = lstFavourites.Items.Count > 0

        optScanOption_1_CheckedChanged2()


    End Sub

    ''' <summary>
    ''' Returns False after showing a message in three cases: the name contains "\" or "/", the name
    ''' is already in the list, or the name is not stored for the domain. The third check is made
    ''' only when GbFormLoading is False. For example, "CORP\SRV01" is rejected. The result is
    ''' assigned once, at LOCAL_EXIT.
    ''' </summary>
    Private Function GStrValidateComputer(ByRef GStrHostName As String) As Boolean
        Dim GB_ReturnCode As Boolean
        Dim LStrServerList As String
        GB_ReturnCode = False

        If InStr(GStrHostName, "\") <> 0 Or InStr(GStrHostName, "/") <> 0 Then
            MsgBox("Please enter computer name excluding the DOMAIN name", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            GoTo LOCAL_EXIT
        ElseIf IsItemPresentInList(lstFavourites, GStrHostName, Nothing) = True Then
            MsgBox(Quotes(txtComputer.Text) & " already added to the list of server(s)", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            GoTo LOCAL_EXIT
        End If

        If Not GbFormLoading Then

            ' Follows the same table naming as Activated: empty for Access, and "MainDB" prepended
            ' for SQL.
            LStrServerList = String.Empty

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                LStrServerList = "MainDB"
            End If

            If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                If HasData("Select * from [" & LStrServerList & "tblServers] where [Domain Name] = " & Quotes(GStrDomain) & " And [Host Name] = " & Quotes(GStrHostName), _
                            IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then
                    MsgBox("The specified host was not found in the '" & GStrDomain & "' domain", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    GoTo LOCAL_EXIT
                End If
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.ActiveDirectory Then
                If HasData("Select * from [" & LStrServerList & "tblADServers] where [Domain Name] = " & Quotes(GStrDomain) & " And [Host Name] = " & Quotes(GStrHostName), _
                            IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then
                    MsgBox("The specified host was not found in the '" & GStrDomain & "' domain", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    GoTo LOCAL_EXIT
                End If
            End If
        End If
        GB_ReturnCode = True

LOCAL_EXIT:
        GStrValidateComputer = GB_ReturnCode
    End Function

    ''' <summary>
    ''' In normal mode, the default ChooseComputersForm instance is shown with GBUnloadNow False and
    ''' is then released, so the next access creates a fresh one. In task mode, a separate new
    ''' instance is shown with GBUnloadNow True. Afterwards, the OK and control states are
    ''' recomputed.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowse.Click

        Dim FrmChooseHosts As New ChooseComputersForm()
        If Not GbFormLoading Then

            My.Forms.ChooseComputersForm.GBUnloadNow = False
            My.Forms.ChooseComputersForm.GStr_SrcFrmName = Me.Name
            My.Forms.ChooseComputersForm.GStrDomainName = GStrDomain
            My.Forms.ChooseComputersForm.ShowDialog()
            My.Forms.ChooseComputersForm = Nothing

        Else
            FrmChooseHosts.GBUnloadNow = True
            FrmChooseHosts.GStr_SrcFrmName = Me.Name
            FrmChooseHosts.GStrDomainName = GStrDomain
            FrmChooseHosts.ShowDialog()
            FrmChooseHosts = Nothing
        End If

        optScanOption_1_CheckedChanged2()
        InitCtlLocks(True)

    End Sub

    ''' <summary>
    ''' For the tree caller, the current selection option and the cancelled flag are written to the
    ''' MDI child before the form closes.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        If GStrSrcTaskName = "" Then
            CObj(My.Forms.MainForm.ActiveMdiChild).ScanOption = IGShwSelectionOption
            CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True
        End If
        GB_IsCancelled = True
        Me.Close()

    End Sub
    ''' <summary>
    ''' Clears the list and reloads it from tblDomainSummaryHostsList in the info file. Rows for the
    ''' tree, "ExportPlus" and "PrintPlus" are those with a null TaskName. For any other task,
    ''' TaskName must match case-insensitively.
    ''' </summary>
    Private Sub FillListBox()

        Dim Rs As Object
        Dim Cn As Object
        Dim StrSQL As String
        Dim StrTable As String

        StrSQL = ""
        StrTable = ""

        lstFavourites.Items.Clear()

        StrTable = "tblDomainSummaryHostsList"
        StrSQL = "Select * from " & StrTable & " where lcase([Domain Name]) = " & LCase(Quotes(GStrDomain))

        Select Case GStrSrcTaskName
            Case "", "ExportPlus", "PrintPlus"
                StrSQL = StrSQL & " And TaskName is null"
            Case Else
                StrSQL = StrSQL & " And lcase(TaskName) = " & LCase(Quotes(GStrSrcTaskName))
        End Select

        Cn = CreateObject("ADODB.Connection")

        If OpenConnection(Cn, CurrentPath("NTFSManagerInfo.src", True)) Then
            Rs = CreateObject("ADODB.Recordset")
            If OpenRecordSet(Rs, StrSQL, Cn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then

                While Not Rs.EOF
                    ' The recordset is forward-only and read-only, so each row is read once, in
                    ' order.
                    lstFavourites.Items.Add(Rs("Host Name").Value)
                    Rs.MoveNext()
                End While

                CloseRecordset(Rs, True)
            End If
            CloseConnection(Cn)
        End If

    End Sub

    ''' <summary>
    ''' When focus is in the computer box with text, OK only adds that host and returns, leaving the
    ''' dialog open. Network input then requires at least one host for option 1 and stores the scan
    ''' option. Profile input checks the profile's type and stores its computer list, stopping on
    ''' failure. Finally the input option and the domain host list are saved, the MDI child is
    ''' updated, and the form closes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim LExpProfileType As NTFSManagerCommon.ScanProfileTypeEnum
        On Error GoTo LOCAL_ERR

        Dim Ln_Ctl As System.Windows.Forms.Control

        Dim LStrScanProfileName As String
        Dim LStrCtlFocusName As String
        Dim LBSaveResult As Boolean
        Dim LBShowCheckComputerMsg As Boolean

        LStrScanProfileName = ""
        LStrCtlFocusName = ""
        LBSaveResult = False
        LBShowCheckComputerMsg = True

        Ln_Ctl = Me.ActiveControl

        If Ln_Ctl IsNot Nothing Then
            LStrCtlFocusName = LCase(Ln_Ctl.Name)
        End If

        If LStrCtlFocusName = "txtcomputer" Then
            If Len(Trim(txtComputer.Text)) <> 0 Then
                cmdAdd_Click(cmdAdd, New System.EventArgs())
                LBShowCheckComputerMsg = False
            End If
        End If

        If LBShowCheckComputerMsg = False Then
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor ' show the hourglass cursor

        My.Forms.MainForm.MessageLabel.Text = "Preparing server-list ..."

        If GInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

            If IGShwSelectionOption = 1 Then

                If lstFavourites.Items.Count <= 0 Then
                    System.Windows.Forms.MessageBox.Show("Select at least one server.", "NTFS Security Manager", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    Exit Sub
                End If

            End If

            ' Stores the chosen option for the domain, passing "" and False as the remaining
            ' arguments.
            SetDomainScanOption(GStrDomain, IGShwSelectionOption, GStrReportProfileName, "", False)

        ElseIf GInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

            ' If no valid profile is selected, LStrScanProfileName stays empty and the method
            ' carries on to the saving steps below.
            If cboScanProfiles.Items.Count > 0 Then
                If cboScanProfiles.SelectedIndex > -1 Then
                    If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then

                        LStrScanProfileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                        If Not (GetScanProfileType(LStrScanProfileName, LExpProfileType)) Then
                            My.Forms.MainForm.MessageLabel.Text = Nothing
                            System.Windows.Forms.Cursor.Current = Cursors.Default
                            MsgBox("Unable to retrive profile type for " & Quotes(LStrScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                            Exit Sub
                        End If


                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                            LBSaveResult = SaveComputerListForScanProfile(GObj_DataHandler.DbName("."), LStrScanProfileName, GStrDomain)

                        Else

                            LBSaveResult = SaveComputerListForScanProfileSQL(GObj_DataHandler.SingleSQLDbName("."), LStrScanProfileName, GStrDomain, GObj_DataHandler.GetTableResName("."))

                        End If

                        ' False keeps the dialog open with focus on the profile combo so another
                        ' profile can be chosen.
                        If LBSaveResult = False Then
                            My.Forms.MainForm.MessageLabel.Text = Nothing
                            System.Windows.Forms.Cursor.Current = Cursors.Default
                            MsgBox("No computers were found in the " & Quotes(GStrDomain) & " domain for the " & Quotes(LStrScanProfileName) & " profile.", MsgBoxStyle.Exclamation, "NTFS Security Manager")

                            If cboScanProfiles.Enabled Then cboScanProfiles.Focus()
                            Exit Sub
                        End If

                    End If
                End If
            End If

        End If

        ' For network input, the profile name is empty and LExpProfileType still holds its default
        ' value.
        Call SaveReportHostInputOption(GStrReportProfileName, Nothing, False, GInputOption, LStrScanProfileName, LExpProfileType)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            SaveComputerListForDomain(GStrDomain)
        Else
            SaveComputerListForDomainSQL(GStrDomain)
        End If

        If GStrSrcTaskName = "" Then
            CObj(My.Forms.MainForm.ActiveMdiChild).ScanOption = IGShwSelectionOption
            CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = False
            CObj(My.Forms.MainForm.ActiveMdiChild).ScanProfileName = LStrScanProfileName
        End If
        ' Closing falls through to PLGBL_EXIT_PROC, which resets the cursor and clears the status
        ' message.
        Me.Close()

PLGBL_EXIT_PROC:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        My.Forms.MainForm.MessageLabel.Text = Nothing
        Exit Sub

LOCAL_ERR:
        Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdOK_Click")
        Resume PLGBL_EXIT_PROC
    End Sub

    ''' <summary>
    ''' SQL counterpart of FillListBox. It reads [InfotblDomainSummaryHostsList] on the per-computer
    ''' database, using LOWER for the case-insensitive domain and task matches.
    ''' </summary>
    Private Sub FillListBoxSQL()

        Dim Rs As Object
        Dim Cn As Object
        Dim StrSQL As String
        Dim StrTable As String

        Rs = Nothing
        Cn = Nothing
        StrSQL = ""
        StrTable = ""

        lstFavourites.Items.Clear()

        StrTable = "[InfotblDomainSummaryHostsList]"
        StrSQL = "Select * from " & StrTable & " where LOWER([Domain Name]) = " & LCase(Quotes(GStrDomain))

        Select Case GStrSrcTaskName
            Case "", "ExportPlus", "PrintPlus"
                StrSQL = StrSQL & " And TaskName is null"
            Case Else
                StrSQL = StrSQL & " And LOWER(TaskName) = " & LCase(Quotes(GStrSrcTaskName))
        End Select

        If OpenDBConnectionEx(Cn, "NTFSSecurityManager-" & My.Computer.Name) Then

            If OpenRecordsetEx(Cn, Rs, StrSQL) Then

                While Not Rs.EOF
                    lstFavourites.Items.Add(Rs("Host Name").Value)
                    Rs.MoveNext()
                End While

                CloseRecordsetEx(Rs)
            End If
            CloseDBConnectionEx(Cn)
        End If
    End Sub

    ''' <summary>
    ''' Shows the profile tip, passing the profile combo both as the source of the profile and as
    ''' the control the tip is anchored to.
    ''' </summary>
    Private Sub InfoButton_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles InfoButton.Click
        Call ShowTipForComputerProfile(InfoToolTip, cboScanProfiles, cboScanProfiles)
    End Sub


End Class
End Namespace
