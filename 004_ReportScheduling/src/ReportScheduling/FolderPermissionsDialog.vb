' Lets the user pick which network shares of the host selected in the main window's active MDI
' child are scanned for folder or file permissions, and with which options. On first activation
' FillTreeWithShares loads the host's shares into tvwShares, asking a COM helper to gather them
' first when the Resources database holds none. ToggleSharesControls then enables the inputs only
' when that tree has nodes. The checked state of each share node lives in its ImageKey, toggled by
' mouse or keyboard handlers and read back by cmdOK_Click. OK writes the chosen shares and options
' into properties of the active MDI child, and every close path leaves its IsCancelled flag and
' host node icon in a defined state.
Namespace ReportScheduling
Friend Class FolderPermissionsDialog
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Guards frmFolder_Activated so the share tree is filled once; Load clears it and the first
	''' activation sets it.
	''' </summary>
	Private mbInLoad As Boolean
	''' <summary>
	''' True after an arrow key press in tvwShares; while set, tvwShares_NodeMouseClick does not
	''' toggle the node, so moving the selection with arrows does not flip checkmarks.
	''' </summary>
	Private mbKeyNav As Boolean
	Private mbFormLoadComplete As Boolean
    ''' <summary>
    ''' Selects the caption, icon and hide-label text in Load, and whether OK asks for confirmation
    ''' before including files whose permissions match their parent.
    ''' </summary>
    Private mObjectType As NTFSManagerCommon.ObjectTypeEnum

	''' <summary>
	''' Passed to the error log by FillTreeWithShares to identify where a failure happened.
	''' </summary>
	Const ModuleName As String = "frmFolder"


    Public Property DomainName() As String
        Get
            Return mDomainName
        End Get
        Set(ByVal value As String)
            mDomainName = value
        End Set
    End Property
    ''' <summary>
    ''' Handed to ADConnectionManager.GetUserNamePasswordForDomain to find the credentials used when
    ''' shares must be gathered from the host.
    ''' </summary>
    Private mDomainName As String = String.Empty
    Public Property objectType() As NTFSManagerCommon.ObjectTypeEnum
        Get
            Return mObjectType
        End Get
        Set(ByVal value As NTFSManagerCommon.ObjectTypeEnum)
            mObjectType = value
        End Set
    End Property
    Const c_FILES As String = "Files and Permissions"
    Const c_FOLDERS As String = "Folders and Permissions"


	''' <summary>
	''' Keeps the traversal controls consistent with the include box: traversal and its label follow
	''' the include state, and the level spinner follows the traversal box. Load calls this directly
	''' so the initial layout matches the default check states.
	''' </summary>
	Private Sub chkInclude_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkinclude.CheckStateChanged
		chkTraverse.Enabled = CBool(chkinclude.CheckState)
		lblLevel.Enabled = CBool(chkinclude.CheckState)
		Me.LevelUpDown.Enabled = chkTraverse.Enabled And CBool(chkTraverse.CheckState)
        Me.LevelUpDown.Enabled = CBool(chkTraverse.CheckState)

        ' The spinner gets the window background when enabled and the control (greyed) background
        ' when disabled, so its look matches its state.
        Me.LevelUpDown.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(LevelUpDown.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))

	End Sub

	''' <summary>
	''' Enables the level spinner only while traversal is checked and moves focus to it so the user
	''' can type a depth at once.
	''' </summary>
	Private Sub chkTraverse_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkTraverse.CheckStateChanged
        Me.LevelUpDown.Enabled = chkTraverse.Enabled And CBool(chkTraverse.CheckState)
        Me.LevelUpDown.Enabled = CBool(chkTraverse.CheckState)
        Me.LevelUpDown.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(LevelUpDown.Enabled, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
        If LevelUpDown.Enabled Then LevelUpDown.Focus()
		
	End Sub


	
	''' <summary>
	''' Restores the host node in the main tree to the green computer icon whether or not any shares
	''' were loaded, then marks the MDI child as cancelled so it does not act on the dialog's
	''' options.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' The active MDI child is late bound through CObj, so its tvwEnterprise, IsCancelled and
        ' option properties are resolved at run time.
        Dim oNode As System.Windows.Forms.TreeNode = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode

        If tvwShares.Nodes.Count = 0 Then
            If Not oNode Is Nothing Then
                oNode.ImageKey = "computererror"
                oNode.SelectedImageKey = "computererror"
                oNode.ImageKey = "greencomputer"
                oNode.SelectedImageKey = "greencomputersel"
            End If
        Else
            If Not oNode Is Nothing Then
                oNode.ImageKey = "greencomputer"
                oNode.SelectedImageKey = "greencomputersel"
            End If
        End If

        CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True
        mbFormLoadComplete = True

        Me.Close()
    End Sub

    ''' <summary>
    ''' Validates the options, then packs the selected shares into a pipe-separated list and writes
    ''' it with the list option, sub-folder level and flags to the active MDI child. Any failed
    ''' check shows a message and returns with the dialog still open. The loops start at
    ''' tvwShares.Nodes.Item(0), so they rely on the tree having at least one node; OK is enabled
    ''' only in that case by ToggleSharesControls.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim oNode As System.Windows.Forms.TreeNode
        Dim strSelectedShares As String = ""
        Dim iIndex As Short
        Dim strListOption As String
        Dim iFileType As Short
        Dim iSubFolderLevel As Short
        Dim sMsg As Short

        ' With the "selected shares" option on, at least one node must carry the checked image;
        ' iIndex moves from -1 to 0 on the first checked node found.
        If optSelectShare1.Checked Then
            iIndex = -1
            oNode = tvwShares.Nodes.Item(0)

            ' To check whether at least one in the shares is selected
            Do
                If oNode.ImageKey = "checkednew" Then
                    iIndex = iIndex + 1
                    Exit Do
                End If

                oNode = oNode.NextNode

            Loop While Not oNode Is Nothing

            If iIndex = -1 Then
                MsgBox("Please select at least one share.", MsgBoxStyle.Information, "NTFS Security Manager")
                Exit Sub
            End If

        End If

        ' At least one of the two object-type boxes must be checked.
        If chkFileObj1.CheckState = System.Windows.Forms.CheckState.Unchecked And chkFileObj2.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox("Please select Folders or Files to enumerate.", MsgBoxStyle.Information, "NTFS Security Manager")
            Exit Sub
        End If

        ' A traversal depth of zero or less is rejected whenever traversal is checked.
        If CBool(chkTraverse.CheckState) Then
            If LevelUpDown.Value <= 0 Then
                MsgBox("Please specify a valid sub-folder level.", MsgBoxStyle.Information, "NTFS Security Manager")
                Exit Sub
            End If
        End If

        ' Including objects that match their parent's permissions is confirmed only for the files
        ' type; the prompt defaults to No, and answering No keeps the dialog open.
        If chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            If mObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then
                sMsg = MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." + vbCrLf + vbCrLf + "Do you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "NTFS Security Manager")

                If sMsg = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
        End If

        ' With the "all shares" option every node is taken, otherwise only nodes showing the
        ' checked image. Each node adds its Text (share name) and Name (share path, the node key),
        ' each followed by a pipe.
        oNode = tvwShares.Nodes.Item(0)

        Do
            If Not optSelectShare0.Checked Then
                If oNode.ImageKey = "checkednew" Then
                    strSelectedShares = strSelectedShares & oNode.Text & "|" & oNode.Name & "|"
                End If
            Else
                strSelectedShares = strSelectedShares & oNode.Text & "|" & oNode.Name & "|"
            End If

            oNode = oNode.NextNode
        Loop Until oNode Is Nothing


        ' Drops the final separator; for shares Data at D:\Data and Logs at E:\Logs the list
        ' becomes "Data|D:\Data|Logs|E:\Logs". When no node qualifies the list stays empty.
        If Strings.Right(strSelectedShares, 1) = "|" Then
            strSelectedShares = Mid(strSelectedShares, 1, Len(strSelectedShares) - 1)
        End If

        strListOption = IIf(Optlist0.Checked, "Contents", "Permissions")

        ' The first box adds 1 and the second adds 2; Mod 3 maps both checked (3) to 0, so the
        ' result is 1 or 2 for a single box and 0 for both.
        If chkFileObj1.CheckState = System.Windows.Forms.CheckState.Checked Then iFileType = iFileType + 1
        If chkFileObj2.CheckState = System.Windows.Forms.CheckState.Checked Then iFileType = iFileType + 2

        iFileType = iFileType Mod 3
        ' The level is used only when both include and traversal are checked; for example include
        ' and traversal checked with the spinner at 3 gives 3, while an unchecked traversal gives
        ' 0.
        If CBool(chkinclude.CheckState) Then
            If CBool(chkTraverse.CheckState) Then
                iSubFolderLevel = LevelUpDown.Value
            Else
                iSubFolderLevel = 0
            End If
        Else
            iSubFolderLevel = 0
        End If
        CObj(My.Forms.MainForm.ActiveMdiChild).ListOfShares = strSelectedShares
        CObj(My.Forms.MainForm.ActiveMdiChild).ListOption = strListOption
        CObj(My.Forms.MainForm.ActiveMdiChild).SubFolderLevel = iSubFolderLevel
        ' Enumerate and HideIdenticalPermissions are true only for a fully Checked state, not
        ' Indeterminate.
        CObj(My.Forms.MainForm.ActiveMdiChild).Enumerate = (chkinclude.CheckState = System.Windows.Forms.CheckState.Checked)
        CObj(My.Forms.MainForm.ActiveMdiChild).HideIdenticalPermissions = (chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked)

        ' Returns the host node in the main tree to the green computer icon after a successful
        ' choice.
        oNode = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise.SelectedNode

        If Not oNode Is Nothing Then
            oNode.ImageKey = "greencomputer"
            oNode.SelectedImageKey = "greencomputersel"
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Activated fires on each return to the form, so mbInLoad limits the share lookup to the first
    ''' activation after Load. The form is refreshed first so it is painted before the possibly slow
    ''' share lookup runs.
    ''' </summary>
    Private Sub frmFolder_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If mbInLoad Then Exit Sub
        mbInLoad = True

        'TO take care of form activation after form load
        Me.Refresh()

        FillTreeWithShares(Me.tvwShares)
        ' Disables the inputs and OK when the host has no shares, so OK never runs against an
        ' empty tree.
        ToggleSharesControls(Me.tvwShares.Nodes.Count > 0)
    End Sub

    ''' <summary>
    ''' Sets up captions and icon by object type, then the defaults: all shares, depth 1, hide
    ''' identical permissions checked, permissions listing and the first object-type box checked.
    ''' IsCancelled is set True at the start and False after setup, and mbInLoad is cleared so the
    ''' next activation fills the tree.
    ''' </summary>
    Private Sub frmFolder_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True

        If mObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFiles Then

            Me.Text = c_FILES
            Me.lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"
            Dim bmpSL As Bitmap = CType(My.Forms.MainForm.ImageList16x16Bmp.Images("files"), System.Drawing.Bitmap)
            ' The form icon is made from the 16x16 bitmap in the main form's image list through
            ' its icon handle.
            Me.Icon = System.Drawing.Icon.FromHandle(bmpSL.GetHicon())
        ElseIf mObjectType = NTFSManagerCommon.ObjectTypeEnum.ObjectTypeFolders Then

            Me.Text = c_FOLDERS
            Me.lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"
            Dim bmpSL As Bitmap = CType(My.Forms.MainForm.ImageList16x16Bmp.Images("folders"), System.Drawing.Bitmap)
            Me.Icon = System.Drawing.Icon.FromHandle(bmpSL.GetHicon())
        End If

        chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked

        mbFormLoadComplete = False
        mbInLoad = False
        CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = False
        ' The tree's check images come from the main form's image list, which must contain the
        ' "checkednew" and "uncheckednew" keys.
        tvwShares.ImageList = My.Forms.MainForm.img16by16

        Me.optSelectShare0.Checked = True
        Me.LevelUpDown.Value = 1
        ' Runs the include handler once so the traversal controls start in the state implied by
        ' the include box.
        Me.chkInclude_CheckStateChanged(Me.chkinclude, New System.EventArgs())
        Optlist1.Checked = True
        chkFileObj1.CheckState = System.Windows.Forms.CheckState.Checked
    End Sub
	
	''' <summary>
	''' Enables or disables the share-selection inputs and OK together. When disabling it also greys
	''' the traversal, level and hide-identical controls; when enabling it leaves those to the
	''' check-state handlers, which decide their state from the boxes.
	''' </summary>
	Private Sub ToggleSharesControls(Optional ByVal bStatus As Boolean = True)
		'Utility function to toggle values
        optSelectShare0.Enabled = bStatus
        optSelectShare1.Enabled = bStatus
        Optlist0.Enabled = bStatus
        Optlist1.Enabled = bStatus
        chkFileObj1.Enabled = bStatus
        chkFileObj2.Enabled = bStatus
        cmdOK.Enabled = bStatus
        chkinclude.Enabled = bStatus

        If Not bStatus Then
            chkTraverse.Enabled = bStatus
            LevelUpDown.Enabled = bStatus
            LevelUpDown.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(bStatus, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
            LevelUpDown.Enabled = bStatus
            lblLevel.Enabled = bStatus
            chkHideIdenticalPermissions.Enabled = bStatus
            lblHideIdenticalPerm.Enabled = bStatus
        End If

    End Sub
	
	''' <summary>
	''' A close with CloseReason.None marks the MDI child as cancelled; the Cancel value is read and
	''' written back unchanged, so closing is never blocked here.
	''' </summary>
	Private Sub frmFolder_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If UnloadMode = System.Windows.Forms.CloseReason.None Then
            CObj(My.Forms.MainForm.ActiveMdiChild).IsCancelled = True
        End If
		eventArgs.Cancel = Cancel
	End Sub

    ''' <summary>
    ''' Clicking the label toggles the hide-identical box, letting the long label act as the box's
    ''' caption.
    ''' </summary>
    Private Sub lblHideIdenticalPerm_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblHideIdenticalPerm.Click
        If chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked Then
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Unchecked
        Else
            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
        End If
    End Sub

    ''' <summary>
    ''' The radio button whose TabIndex is 1 enables the share tree for individual picks; any other
    ''' selected option disables it. Checked and TabIndex are read late bound from the sender.
    ''' </summary>
    Private Sub optSelectShare_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSelectShare0.CheckedChanged, optSelectShare1.CheckedChanged
        If eventSender.Checked Then
            Dim Index As Short = eventSender.TabIndex
            tvwShares.Enabled = (Index = 1)
        End If
    End Sub

    ''' <summary>
    ''' Fills ctlTree with the shares recorded in the Resources database for the selected host,
    ''' first asking the NTFSManagerSupport.ARKInfo COM object to gather them when no rows exist for
    ''' that host. The form is disabled and its window redraw locked for the duration; the Finally
    ''' block undoes both, including on the early Exit Sub paths and on errors, which are logged
    ''' rather than raised.
    ''' </summary>
    Private Sub FillTreeWithShares(ByRef ctlTree As System.Windows.Forms.TreeView)

        Dim objConnection As Object = Nothing
        Dim rsHostShares As Object = Nothing
        Dim oNode As System.Windows.Forms.TreeNode
        Dim sHostName As String
        Dim rs As Object

        Dim oComputer As Object

        Dim rsSQLConnct As Object = Nothing
        Dim rsShares As Object = Nothing
        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing

        sHostName = ""

        Me.Enabled = False
        mGlob.LockWindowUpdate(Me.Handle.ToInt32())

        Dim strSQLcheckComp As String = String.Empty
        Dim strUserName As String, strPassword As String

        Try
            rs = CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Uses only the text after the first backslash as the host name, so "DOMAIN\HOST"
            ' becomes "HOST"; text without a backslash is used as is.
            sHostName = IIf(InStr(rs.SelectedNode.Text, "\") = 0, rs.SelectedNode.Text, Mid(rs.SelectedNode.Text, InStr(rs.SelectedNode.Text, "\") + 1))
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' The existence check compares the upper-cased host column with "\\" plus the
                ' upper-cased host, using UCase for the MDB backend and UPPER for SQL Server.
                strSQLcheckComp = "Select * from tblShares Where UCase([Host Name])=" & mGlob.Quotes("\\" & UCase(sHostName))
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSQLcheckComp = "Select * from [ResourcetblShares] Where UPPER([Host Name])=" & mGlob.Quotes("\\" & UCase(sHostName))
            End If

            ' The shares are gathered only when the check query returns no rows; the database name
            ' is picked per backend.
            If Not mGlob.HasData(strSQLcheckComp, CStr(IIf(NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Resources"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Resources")))) Then
                ctlTree.Nodes.Clear()

                oComputer = CreateObject("NTFSManagerSupport.ARKInfo")
                oComputer.bstrInteractive = StartupHelpers.GObj_DataHandler.GStr_Interactive
                oComputer.WindowHWND = Me.Handle.ToInt32()
                oComputer.ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    oComputer.IsMDB = True
                ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    oComputer.IsMDB = False
                    ' The "where 1=2" queries return no rows, so these recordsets carry only the
                    ' table structure of the shares, status and error tables; they are handed to
                    ' the COM object, and a failure to open any of them ends the method.
                    If Not DomainTreeHelpers.GetSQLRecordSet(rsSQLConnct, rsShares, "NTFSSecurityManager" & "-" & My.Computer.Name, "Select * from [ResourcetblShares] where 1=2") Then
                        Exit Sub
                    End If

                    If Not DomainTreeHelpers.GetSQLRecordSet(rsSQLConnct, rsStatus, "NTFSSecurityManager" & "-" & My.Computer.Name, "Select * from [ResourcetblStatus] where 1=2") Then
                        Exit Sub
                    End If

                    If Not DomainTreeHelpers.GetSQLRecordSet(rsSQLConnct, rsErrorInfo, "NTFSSecurityManager" & "-" & My.Computer.Name, "Select * from [ResourcetblError] where 1=2") Then
                        Exit Sub
                    End If

                    oComputer.rsSQLConnct = rsShares
                    oComputer.rsStatus = rsStatus
                    oComputer.rsErrorInfo = rsErrorInfo

                End If

                strUserName = String.Empty : strPassword = String.Empty

                ' Credentials are looked up by DomainName and passed, with the host and database
                ' name, to GetSharesInComputer.
                NTFSManagerCommon.ADConnectionManager.GetUserNamePasswordForDomain(DomainName, strUserName, strPassword)

                oComputer.GetSharesInComputer(sHostName, strUserName, strPassword, StartupHelpers.GObj_DataHandler.DbName("Resources"))

                ' The SQL recordsets and their connection are closed only after
                ' GetSharesInComputer has returned, since the COM object holds them until then.
                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    mGlob.CloseRecordsetEx(rsShares)
                    mGlob.CloseRecordsetEx(rsStatus)
                    mGlob.CloseRecordsetEx(rsErrorInfo)
                    mGlob.CloseDBConnectionEx(rsSQLConnct)
                End If
                oComputer = Nothing
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                Me.BringToFront()
            End If
            rs = Nothing
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' The share rows are read again, whether or not they were just gathered, ordered by
            ' share name so the tree lists them alphabetically.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                rsHostShares = CreateObject("ADODB.Recordset")
                mGlob.OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Resources"))
                mGlob.OpenRecordSet(rsHostShares, "Select * from tblShares where [Host Name] = " & mGlob.Quotes("\\" & sHostName) & " order by [Shares Name]", objConnection, DomainTreeHelpers.CursorType.adOpenDynamic, DomainTreeHelpers.LockType.adLockPessimistic)

            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                If mGlob.OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Resources")) Then
                    mGlob.OpenRecordsetEx(objConnection, rsHostShares, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Resources") & "tblShares] where [Host Name] = " & mGlob.Quotes("\\" & sHostName) & " order by [Shares Name]")
                End If

            End If

            ' Each row becomes an unchecked node whose key is the trimmed share path and whose
            ' text is the share name; cmdOK_Click later reads both back.
            tvwShares.Nodes.Clear()
            Do While Not rsHostShares.EOF
                oNode = tvwShares.Nodes.Add(Trim(rsHostShares("Shares Path").Value), rsHostShares("Shares Name").Value, "uncheckednew", "uncheckednew")
                rsHostShares.movenext()
            Loop

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(rsHostShares, True)
                mGlob.CloseConnection(objConnection)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                mGlob.CloseRecordsetEx(rsHostShares)
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description are logged with this module and method name.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, ModuleName, "FillTreeWithShares")
        Finally
            mGlob.LockWindowUpdate(0)

            Me.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Sets mbKeyNav for the four arrow keys (virtual key codes 0x25 to 0x28) and clears it for any
    ''' other key, so later mouse clicks on nodes are ignored until a non-arrow key is pressed.
    ''' </summary>
    Private Sub tvwShares_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwShares.KeyDown

        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Const VBKeyLeft As Short = &H25S, VBKeyUp As Short = &H26S, VBKeyRight As Short = &H27S, VBKeyDown As Short = &H28S


        Select Case KeyCode
            Case VBKeyLeft, VBKeyUp, VBKeyRight, VBKeyDown
                mbKeyNav = True
            Case Else
                mbKeyNav = False
        End Select

    End Sub
    ''' <summary>
    ''' Enter (13) or space (32) clears mbKeyNav and toggles the selected node through the click
    ''' handler; the key is then replaced with character 0 and marked handled so the tree does not
    ''' process it further.
    ''' </summary>
    Private Sub tvwShares_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwShares.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        'set spacebar to enter and toggle checkmark
        If KeyAscii = 13 Or KeyAscii = 32 Then

            KeyAscii = 0


            mbKeyNav = False
            tvwShares_NodeMouseClick(tvwShares, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwShares.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))

        End If

        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub

    ''' <summary>
    ''' Flips a node between the unchecked and checked images, keeping ImageKey and SelectedImageKey
    ''' equal so the mark does not change when the node is selected. Nodes with any other image key
    ''' are left unchanged.
    ''' </summary>
    Private Sub tvwShares_NodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwShares.NodeMouseClick

        Dim oNode As System.Windows.Forms.TreeNode = eventArgs.Node

        If mbKeyNav Then
            Exit Sub
        End If

        If oNode.ImageKey = "uncheckednew" Then
            oNode.ImageKey = "checkednew"
            oNode.SelectedImageKey = "checkednew"
        ElseIf oNode.ImageKey = "checkednew" Then
            oNode.ImageKey = "uncheckednew"
            oNode.SelectedImageKey = "uncheckednew"
        End If

    End Sub

End Class
End Namespace
