' Presents a modal dialog where the user builds a list of user and group accounts for a replace
' operation and chooses how far that operation reaches into subfolders and files. Accounts reach
' the list view in three ways: typed names, nodes checked in a browse dialog's tree, or saved
' profiles, and each path checks whether the list already holds the name before adding it. The
' search-pattern and folder-level dialogs write their choices back into fields that are exposed as
' public properties, along with the permission lists and selection dictionaries, for the caller to
' read. The Replace button closes with OK only when the list has rows, and then fills the scope
' settings from the check boxes and from which buttons are enabled.
Imports Pelvera.Windows.Application
Imports NTFSManagerCommon
Imports Microsoft.VisualBasic.Compatibility

Namespace NTFSMANAGER
Public Class frmAccountSelectionforReplace
#Region "Declarations"
    ''' <summary>
    ''' Module tag passed to WriteToLog by every catch block in this class, so log entries can be
    ''' traced back to this form.
    ''' </summary>
    Const C_MODULE As String = "NTFSMANAGER-Main-frmAccountSelectionforReplace"
    Const C_DOMAIN_SELECTION_HINT As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"

    Public Const REPORT_ID As String = "Report255"

    Private intCountryIndex As Short
    Private intDomainIndex As Short
    Private blnCountrySelected As Boolean
    Private blnDomainSelected As Boolean
    Private intServerIndex As Short
    Private intUserIndex As Short
    Private intGroupIndex As Short
    Private intShareIndex As Short
    Private intFolderIndex As Short
    Private intProfileIndex As Short
    Private intAccountIndex As Short
    Private blnServersLoaded As Boolean
    Private blnUsersLoaded As Boolean
    Private blnGroupsLoaded As Boolean
    Private blnSharesLoaded As Boolean
    Private intSelectedCount As Integer

    Const C_SHARES As String = "shares"
    Const C_DC As String = "dc"
    Const Selected As Short = 1
    Const C_SERVER_SELECTION_HINT As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    Const C_FOLDER_PATH_HINT As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."
#End Region

#Region " Windows Form Designer generated code "
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    Private colSelectedItems As Collection
    Private strSelectedServer As String
    Private enmObjectType As NTFSManagerCommon.ObjectTypeEnum
    Private blnIsCancelled As Boolean
    Private strReportName As String
    Private WithEvents mobjProcessingDialog As ReportScheduling.ProgressDialogController
    Private strSelectedDomain As String
    Private strSelectedUser As String
    Private strSelectedGroup As String
    Private blninputfromActionpane As Boolean
    Private blnIsModified As Boolean
    Private blnReportGenerated As Boolean = False
    Private blnIsSearchLoaded As Boolean = False
    Private blnIsEditMode As Boolean = False
    ''' <summary>
    ''' Backing lists for the permission properties below. They start empty, and the getters return
    ''' these same instances, so a caller that adds to a returned list changes the form's own copy.
    ''' </summary>
    Private ApplyPermLst As New List(Of String)
    Private objBasicPermList As New List(Of String)
    Private objAdvPermList As New List(Of String)
    Private objCommonPermList As New List(Of String)
    Private objDirectoryInformationUserDomianList As New Dictionary(Of Integer, String)
    Private blnIsUser As Boolean = False
    Private blnIsLocalGroup As Boolean = False
    Private blnIsGlobalGroup As Boolean = False
    Private strTempReportName As String = String.Empty
    Private strstatusbarmsg As String
    ''' <summary>
    ''' objselecteddc, objSelectedwk and CountryDomain back SelectedDC, SelectedWk and
    ''' SelectedServerUserEnumMode. Assigning through one of those setters replaces the whole
    ''' dictionary rather than merging into it.
    ''' </summary>
    Private objselecteddc As New Dictionary(Of String, String)
    Private objSelectedwk As New Dictionary(Of String, String)
    Private CountryDomain As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Shown as the folder path in both option dialogs. This class only reads it, so the path box
    ''' shows whatever was last assigned through SharePath.
    ''' </summary>
    Private SharePathname As String = String.Empty
    ''' <summary>
    ''' Scope settings filled from the check boxes when Replace is pressed and from the two option
    ''' dialogs. ShareSubfolderLevel is the depth N used by whichever of the on, up-to or after
    ''' level flags is set.
    ''' </summary>
    Private ShareWithSubDirs As Boolean = False
    Private blnApplySubfiles As Boolean = False
    Private blnApplyLeafNodes As Boolean = False
    Private SearchStartpattern As String = String.Empty
    Private SearchEndpattern As String = String.Empty
    Private blnIncludeLevels As Boolean = False
    Private blnApplyonNlevel As Boolean = False
    Private blnApplyUptoNlevel As Boolean = False
    Private blnApplyafterNlevel As Boolean = False
    Private ShareSubfolderLevel As Integer = 0

#End Region

#Region "Control Events"
    Private blnProfilesLoaded As Boolean = False
    Dim strDelimeterChar As String

    ''' <summary>
    ''' Depth handed to and read back from the folder-levels dialog. cmdOK_Click resets it to 0 when
    ''' that dialog's button is disabled.
    ''' </summary>
    Public Property Subfolderlevel() As Integer
        Get
            Return ShareSubfolderLevel
        End Get
        Set(ByVal Value As Integer)
            ShareSubfolderLevel = Value
        End Set
    End Property
    Public Property IncludeLevels() As Boolean
        Get
            Return blnIncludeLevels
        End Get
        Set(ByVal Value As Boolean)
            blnIncludeLevels = Value
        End Set
    End Property
    Public Property ApplyonNlevel() As Boolean
        Get
            Return blnApplyonNlevel
        End Get
        Set(ByVal Value As Boolean)
            blnApplyonNlevel = Value
        End Set
    End Property

    Public Property ApplyUptoNlevel() As Boolean
        Get
            Return blnApplyUptoNlevel
        End Get
        Set(ByVal Value As Boolean)
            blnApplyUptoNlevel = Value
        End Set
    End Property

    Public Property ApplyafterNlevel() As Boolean
        Get
            Return blnApplyafterNlevel
        End Get
        Set(ByVal Value As Boolean)
            blnApplyafterNlevel = Value
        End Set
    End Property

    Public Property SharePath() As String
        Get
            Return SharePathname
        End Get
        Set(ByVal Value As String)
            SharePathname = Value
        End Set
    End Property

    Public Property SearchStartString() As String
        Get
            Return SearchStartpattern
        End Get
        Set(ByVal Value As String)
            SearchStartpattern = Value
        End Set
    End Property

    Public Property SearchEndString() As String
        Get
            Return SearchEndpattern
        End Get
        Set(ByVal Value As String)
            SearchEndpattern = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes the state of IncludeFilesCheckBox at the moment Replace is pressed.
    ''' </summary>
    Public Property ApplySubFiles() As Boolean
        Get
            Return blnApplySubfiles
        End Get
        Set(ByVal Value As Boolean)
            blnApplySubfiles = Value
        End Set
    End Property

    Public Property ApplyLeafNodes() As Boolean
        Get
            Return blnApplyLeafNodes
        End Get
        Set(ByVal Value As Boolean)
            blnApplyLeafNodes = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by ShareWithSubDirs. cmdOK_Click copies the replace-descendants check box into it.
    ''' </summary>
    Public Property ApplySubDirs() As Boolean
        Get
            Return ShareWithSubDirs
        End Get
        Set(ByVal Value As Boolean)
            ShareWithSubDirs = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of the share being modified
    ''' </summary>
    Public Property Modifysharename() As String
        Get
            Return _Modifysharename
        End Get
        Set(ByVal value As String)
            _Modifysharename = value
        End Set
    End Property
#Region "Declaration"
    Private _Modifysharename As String
#End Region

    ''' <summary>
    ''' Gets or sets whether values are being loaded from share form
    ''' </summary>
    Public Property IsLoadfromModify() As Boolean
        Get
            Return _IsLoadfromModify
        End Get
        Set(ByVal value As Boolean)
            _IsLoadfromModify = value
        End Set
    End Property
#Region "Declaration"
    Private _IsLoadfromModify As Boolean
#End Region

    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return objselecteddc
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            objselecteddc = Value
        End Set
    End Property

    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return objSelectedwk
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            objSelectedwk = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the CountryDomain dictionary, which maps integer keys to strings, whatever
    ''' the property name suggests.
    ''' </summary>
    Public Property SelectedServerUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return CountryDomain
        End Get
        Set(ByVal Value As Dictionary(Of Integer, String))
            CountryDomain = Value
        End Set
    End Property
    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return objDirectoryInformationUserDomianList
        End Get
        Set(ByVal Value As Dictionary(Of Integer, String))
            objDirectoryInformationUserDomianList = Value
        End Set
    End Property

    Public Property IsUser() As Boolean
        Get
            Return blnIsUser
        End Get
        Set(ByVal Value As Boolean)
            blnIsUser = Value
        End Set
    End Property

    Public Property IsLocalGroup() As Boolean
        Get
            Return blnIsLocalGroup
        End Get
        Set(ByVal Value As Boolean)
            blnIsLocalGroup = Value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            Return blnIsGlobalGroup
        End Get
        Set(ByVal Value As Boolean)
            blnIsGlobalGroup = Value
        End Set
    End Property

    Public Property ApplyPermissionList() As List(Of String)
        Get
            Return ApplyPermLst
        End Get
        Set(ByVal Value As List(Of String))
            ApplyPermLst = Value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            Return objBasicPermList
        End Get
        Set(ByVal value As List(Of String))
            objBasicPermList = value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            Return objCommonPermList
        End Get
        Set(ByVal value As List(Of String))
            objCommonPermList = value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return objAdvPermList
        End Get
        Set(ByVal Value As List(Of String))
            objAdvPermList = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by strSearchReportname, which is declared further down and starts out as an empty
    ''' string.
    ''' </summary>
    Public Property SearchReportName() As String
        Get
            Return strSearchReportname
        End Get
        Set(ByVal Value As String)
            strSearchReportname = Value
        End Set
    End Property

    Public Property IsSearchLoaded() As Boolean
        Get
            Return blnIsSearchLoaded
        End Get
        Set(ByVal Value As Boolean)
            blnIsSearchLoaded = Value
        End Set
    End Property

    Public Property TempReportName() As String
        Get
            Return strTempReportName
        End Get
        Set(ByVal Value As String)
            strTempReportName = Value
        End Set
    End Property


    Private objSelectAcct_ManagerInfo As NTFSManagerCommon.PermissionManagerinfo
    ''' <summary>
    ''' Write-only: callers can hand a context object in but cannot read it back through this
    ''' property.
    ''' </summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As NTFSManagerCommon.PermissionManagerinfo
        Set(ByVal objInputCtx As NTFSManagerCommon.PermissionManagerinfo)
            objSelectAcct_ManagerInfo = objInputCtx
        End Set
    End Property


    Public Property IsInputFromActionPane() As Boolean
        Get
            Return blninputfromActionpane
        End Get
        Set(ByVal Value As Boolean)
            blninputfromActionpane = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared without an As clause, so the property is typed Object. The setter converts whatever
    ''' value it receives to the Boolean backing field.
    ''' </summary>
    Public Property IsInputFromProgram
        Get
            Return blnInputFromProgram
        End Get
        Set(ByVal Value)
            blnInputFromProgram = Value
        End Set
    End Property


    Private objSearchInputs As New SearchInfo
    Private blnInputFromProgram As Boolean = False
    Private strSearchReportname As String = String.Empty
    ''' <summary>
    ''' Runs on every close path (Replace, Cancel or the window's close box) and clears the shared
    ''' IsInputAlreadyGiven flag held in mGlob.
    ''' </summary>
    Private Sub frmAccountSelection_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mGlob.IsInputAlreadyGiven = False
    End Sub

    Private Sub frmAccountSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Strcolumn As String = String.Empty
        Try
            ' Runs the table check matching the configured backend, MDB or SQL. Any other backend
            ' value skips the check. An exception at any step is logged, and the later steps in
            ' this handler do not run.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            LoadListViewUserDetails()
            DomainTreeHelpers.LoadSavedAccountProfiles(SavedProfilesComboBox)
            ' Builds a stamp from the date in year-month-day form, a space, then the time-of-day
            ' string with every colon turned into a period, so the resulting name contains no
            ' colons.
            TempReportName = VB6.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "frmAccountSelection_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Called once, from Load. Columns.Add appends, so calling this again would add a second pair
    ''' of columns.
    ''' </summary>
    Private Sub LoadListViewUserDetails()
        ' With an ascending sort set, rows added later are placed in order of their text rather
        ' than appended at the end.
        lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
        lvwSelectedAccounts.Sort()
        lvwSelectedAccounts.HideSelection = False
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = View.Details
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")
        ' Splits the list's width 60/40 between the two columns, converting through twips and
        ' back. For a 300-pixel list this gives about 180 and 120 pixels.
        lvwSelectedAccounts.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6)
        lvwSelectedAccounts.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4)

    End Sub
    'Adds the entered account name to the listview
    Private Sub cmdAdUserAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddToListButton.Click
        Dim objUserDuplicate As Boolean
        Dim strSpecifyAcc As String = String.Empty

        ' The name is trimmed first. A blank result leaves objUserDuplicate False, so blank input
        ' ends in the invalid-name message instead of adding a row.
        strSpecifyAcc = Trim(AccountNameTextBox.Text)
        If Not String.IsNullOrEmpty(strSpecifyAcc) Then
            ' "Everyone", in any letter case, skips the Domain\Account format check and is
            ' accepted. Every other name goes through mGlob.IsValidAccountName, whose True result
            ' means a valid name, whatever the variable's name suggests.
            If Not String.Equals("Everyone", strSpecifyAcc, StringComparison.InvariantCultureIgnoreCase) Then
                objUserDuplicate = mGlob.IsValidAccountName(strSpecifyAcc)
            Else
                objUserDuplicate = True
            End If
        End If

        If objUserDuplicate Then
            If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strSpecifyAcc) Then
                ' The row key is the lower-cased name, while the shown text keeps the typed case;
                ' typing CORP\Admins stores the key corp\admins. Typed names get no second-column
                ' sub-item.
                Me.lvwSelectedAccounts.Items.Add(LCase(strSpecifyAcc), strSpecifyAcc, "")
                AccountNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(mGlob.Quotes(strSpecifyAcc) & " already exists in the list.", "NTFS Security Manager", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Manager", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End If

        ' Selects the first row after every attempt, whether or not a row was added. Because of
        ' the ascending sort, that is the alphabetically first account, not necessarily the one
        ' just entered.
        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items(0).Selected = True
        Else
        End If
        If AccountNameTextBox.Enabled Then AccountNameTextBox.Focus()
    End Sub

    Private Sub cmdUserAcctInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserAcctInfoButton.Click
        ' Shows format examples for builtin, domain and local accounts beside the name box, with
        ' the Info icon and a title.
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & _
        "would like to Grant permissions on files/folders. " & vbCrLf & vbCrLf & _
        "Example. " & vbCrLf & _
        "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
       "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
        "For Local account, <Server Name>\<Account name>", Me.AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub


    ''' <summary>
    ''' The first parameter is the tip's body text and psTitle is its title. The tip stays up for
    ''' 15000 ms (15 seconds) next to U1 and shows only while this form is active, because
    ''' ShowAlways is False.
    ''' </summary>
    Private Sub ShowToolTip(ByVal Title As String, ByRef U1 As IWin32Window, Optional ByVal psTitle As String = "", Optional ByRef psIcon As ToolTipIcon = ToolTipIcon.None)
        With Me.MainToolTip
            .ToolTipTitle = psTitle
            .ToolTipIcon = psIcon
            .ShowAlways = False
            .BackColor = Color.AliceBlue
            .Show(Title, U1, 15000)
        End With
    End Sub

    ''' <summary>
    ''' Opens the account browse dialog modally and collects the checked nodes of its server tree
    ''' only when it returns OK. The first False passed on matters because a True cancelled flag
    ''' blocks every add.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click

        Dim frmAccLoadDlg As New NTFSManagerDomainScanner.frmAccLoadDlg
        Dim result As DialogResult = Nothing

        Try
            result = frmAccLoadDlg.ShowDialog()
            If result = Windows.Forms.DialogResult.OK Then
                CollectSelectedUsers(frmAccLoadDlg.tvwUserListServers, False, False)
            End If

            frmAccLoadDlg.Dispose()
            frmAccLoadDlg = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "cmdBrowse_Click")
        End Try

    End Sub
    'Collects the selected users from the treeview into the listview
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim selectedTreeNode As TreeNode
        Dim strNodeTag As String = String.Empty
        Dim tempParentTextCheck As String = String.Empty
        Dim blnCheckDoubleClick As Boolean = False
        Dim intNumberofClick As Integer = 0
        Dim strDomainName As String
        Dim strServerName As String
        Dim strCombinedDomServrName As String = String.Empty

        Try
            ' Only top-level nodes are tested here; deeper levels are handled by
            ' SearchSharesSubNodesUsers. That method also re-tests each top-level node itself, and
            ' the presence check in AddCollectedUsersToListview stops a node from being added
            ' twice.
            For Each selectedTreeNode In trvShareFolder.Nodes

                'Checks whether the node is checked
                If (Not selectedTreeNode Is Nothing) And selectedTreeNode.ImageKey = "checked1" And Not (selectedTreeNode.Tag = "server" Or selectedTreeNode.Tag = "scanserver") Then
                    strServerName = selectedTreeNode.Tag
                End If

                ' A node counts as a selected account when its image key is checked1 and its tag
                ' is neither server nor scanserver. Only tags starting with the prefix *$^&@ are
                ' added. The prefix is removed and the rest trimmed for the second column, so a
                ' tag "*$^&@ CORP" gives "CORP". Top-level adds carry an empty account type.
                If selectedTreeNode.ImageKey = "checked1" And Not (selectedTreeNode.Tag = "server" Or selectedTreeNode.Tag = "scanserver") Then
                    strNodeTag = selectedTreeNode.Tag
                    strCombinedDomServrName = strNodeTag.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                        AddCollectedUsersToListview(selectedTreeNode.Text, strCombinedDomServrName, "")
                    End If
                End If

                'Searches all children starting with the selected parent node for a selected node 
                SearchSharesSubNodesUsers(selectedTreeNode, blnIsCanelled, blnCollect)

            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "CollectSelectedUsers")
        End Try

    End Sub

    ''' <summary>
    ''' Adds a row keyed and labelled by the node text unless the list already holds that name, then
    ''' selects it by the same key. A name already present is skipped without a message, unlike the
    ''' typed-name path, which warns.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef strUserFolderName As String, ByRef strCombinedServerDomain As String, ByVal strDisplayAccountType As String)
        Try
            If Not DomainTreeHelpers.ListItemPresent(lvwSelectedAccounts, strUserFolderName) Then
                AddSelectedRsToListView(lvwSelectedAccounts, strUserFolderName, strCombinedServerDomain, strDisplayAccountType)
                lvwSelectedAccounts.Items(strUserFolderName).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' A newly added item has one sub-item, its own text, so the Else branch normally runs. It
    ''' inserts a sub-item at index 1 whose text fills the second column and whose Tag carries the
    ''' account type string. The first branch writes sub-item 0, which is the item's own text.
    ''' </summary>
    Private Sub AddSelectedRsToListView(ByRef objListView As ListView, ByVal ResourceName As String, ByVal strCombinedDomainServer As String, ByVal strDisplayAccountType As String)
        Dim CurrentListViewItem As ListViewItem
        Dim objListViewSubItem As ListViewItem.ListViewSubItem
        Try
            CurrentListViewItem = objListView.Items.Add(ResourceName, ResourceName, "")
            If CurrentListViewItem.SubItems.Count > 1 Then
                CurrentListViewItem.SubItems(0).Text = strCombinedDomainServer
                CurrentListViewItem.SubItems(0).Tag = strDisplayAccountType

            Else
                objListViewSubItem = New ListViewItem.ListViewSubItem
                objListViewSubItem.Text = strCombinedDomainServer
                objListViewSubItem.Tag = strDisplayAccountType
                CurrentListViewItem.SubItems.Insert(1, objListViewSubItem)


            End If
        Catch ex As System.Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "AddSelectedRsToListView")
        End Try

    End Sub

    'Searches all children starting with the selected parent node for a selected node 
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim selectedTreeNode As TreeNode
        Dim strNodeTag As String = String.Empty
        Dim tempParentTextCheck As String = String.Empty
        Dim blnCheckDoubleClick As Boolean = False
        Dim intNumberofClick As Integer = 0
        Dim strDomainName As String
        Dim strServerName As String
        Dim strCombinedDomServrName As String = String.Empty

        Try
            'Checks whether the node is checked
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServerName = PresentNode.Tag
            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strNodeTag = PresentNode.Tag
            End If

            ' strNodeTag stays empty unless this node itself is a checked account node, so the add
            ' below fires only for such nodes.
            strDomainName = strNodeTag.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                ' The account type recorded here is the text of the node two levels above this
                ' one.
                AddCollectedUsersToListview(PresentNode.Text, strDomainName, PresentNode.Parent.Parent.Text)
            End If

            'Runs recursively on sub child nodes to check if any child node has check mark
            If PresentNode.Nodes.Count > 0 Then
                ' Each checked child is added here and then tested again by the recursive call,
                ' which applies the same rule to it; the presence check stops the second add. The
                ' recursion covers the whole subtree, depth first.
                For Each selectedTreeNode In PresentNode.Nodes
                    If Not selectedTreeNode Is Nothing Then
                        strNodeTag = String.Empty
                        strNodeTag = selectedTreeNode.Tag
                        strCombinedDomServrName = String.Empty
                        If (selectedTreeNode.ImageKey = "checked1") And Not (selectedTreeNode.Tag = "server" Or selectedTreeNode.Tag = "scanserver") Then

                            strCombinedDomServrName = selectedTreeNode.Tag
                            strDomainName = String.Empty
                            strDomainName = strCombinedDomServrName.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strCombinedDomServrName) AndAlso strCombinedDomServrName.StartsWith("*$^&@") Then
                                AddCollectedUsersToListview(selectedTreeNode.Text, strDomainName, selectedTreeNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    SearchSharesSubNodesUsers(selectedTreeNode, blnIsCancelled, blnCollect)

                Next

            End If
        Catch ex As Exception
            ' Logged under the name SearchSharesSubNodes, which differs from the method's own
            ' name; search the log for that string.
            WriteToLog(Err.Number, Err.Description, C_MODULE, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Removes each selected row, then selects the last remaining row if any are left. With rows
    ''' present but none selected, nothing is removed, but the last row still becomes selected.
    ''' </summary>
    Private Sub cmdRemoveAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveAccountsButton.Click
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                    For Each lvi As ListViewItem In lvwSelectedAccounts.SelectedItems
                        RemoveListViewItem(lvwSelectedAccounts, lvi.Index)
                    Next
                End If
                If (lvwSelectedAccounts.Items.Count > 0) Then
                    lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "cmdRemoveAccounts.Click")
        End Try
    End Sub
    Private Sub RemoveListViewItem(ByRef objListView As ListView, ByRef RemoveIndex As Integer)
        objListView.Items.RemoveAt(RemoveIndex)
    End Sub
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click

        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                lvwSelectedAccounts.Items.Clear()
            End If
            ' The placeholder text is the same string the profile handler refuses to load.
            SavedProfilesComboBox.Text = "--Select a Profile--"
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "cmdReset_Click")
        End Try

    End Sub

    ''' <summary>
    ''' When the list is empty, Replace shows a message and leaves the dialog open. Otherwise
    ''' DialogResult is set to OK and a close is requested. The scope values below are still
    ''' assigned before ShowDialog returns to the caller, because the modal loop resumes only after
    ''' this handler finishes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReplaceButton.Click
        If GetSelectedDomains() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one user/group account.", "NTFS Security Manager", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return
        End If
        If Not ReplaceDescendantsCheckBox.Checked Then
            ApplySubDirs = False
        Else
            If ReplaceDescendantsCheckBox.Checked Then
                ApplySubDirs = True
            End If
        End If
        If Not IncludeFilesCheckBox.Checked Then
            ApplySubFiles = False
        Else
            If IncludeFilesCheckBox.Checked Then
                ApplySubFiles = True
            End If
        End If
        ' A disabled levels button means replace-descendants is unchecked (see
        ' chkReplaceDescendants_CheckedChanged), so the on, up-to and after flags, IncludeLevels
        ' and the depth are cleared. ApplyLeafNodes keeps whatever value the levels dialog set.
        If Not cmdEditFolderLevels.Enabled Then
            Subfolderlevel = 0
            IncludeLevels = False
            ApplyonNlevel = False
            ApplyUptoNlevel = False
            ApplyafterNlevel = False
        End If
        ' In the same way, a disabled pattern button throws away any start or end search pattern.
        If Not SearchPatternButton.Enabled Then
            SearchStartString = String.Empty
            SearchEndString = String.Empty
        End If


    End Sub
    ''' <summary>
    ''' Returns True when at least one account row exists. No domain is examined, whatever the name
    ''' suggests.
    ''' </summary>
    Private Function GetSelectedDomains() As Boolean
        If lvwSelectedAccounts.Items.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' Setting Cancel lets the caller tell this path apart from Replace, which sets OK.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Ignores the placeholder and empty text. For a real profile name, GetSavedUserAccounts fills
    ''' a dictionary from account name to details, and those accounts are added alongside the
    ''' existing rows rather than replacing them.
    ''' </summary>
    Private Sub cboSavedUserProfiiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavedProfilesComboBox.SelectedIndexChanged
        Dim dctAcctUserDomServers As New Dictionary(Of String, List(Of String))
        Try
            If SavedProfilesComboBox.Items.Count > 0 Then
                If SavedProfilesComboBox.Text.ToString <> "--Select a Profile--" And SavedProfilesComboBox.Text.ToString <> "" Then
                    DomainTreeHelpers.GetSavedUserAccounts(SavedProfilesComboBox.Text, dctAcctUserDomServers)
                    AddAccountsFromProfile(lvwSelectedAccounts, dctAcctUserDomServers)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "cboSavedUserProfiiles_SelectedIndexChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Reads each dictionary value by position: element 0 becomes the second-column text, and
    ''' element 1, when present, becomes the sub-item Tag. A one-element list leaves the Tag unset,
    ''' and an empty list leaves the second column blank. Accounts already present in the list are
    ''' skipped.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As ListView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim CurrentListViewItem As ListViewItem
        Dim strAccountName As String
        Dim objList As List(Of String)
        Dim ListViewSubItem As ListViewItem.ListViewSubItem
        Try


            If dctUserAccounts.Keys.Count > 0 Then
                For Each strAccountName In dctUserAccounts.Keys
                    objList = New List(Of String)
                    ' TryGetValue replaces the new list with the stored one. The key comes from
                    ' the same dictionary, so the lookup always finds it.
                    dctUserAccounts.TryGetValue(strAccountName, objList)
                    If Not DomainTreeHelpers.ListItemPresent(objListView, strAccountName) Then
                        CurrentListViewItem = objListView.Items.Add(strAccountName, strAccountName, "")
                        If CurrentListViewItem.SubItems.Count > 1 Then
                            If objList.Count > 0 Then
                                CurrentListViewItem.SubItems(0).Text() = objList(0).ToString
                                If objList.Count >= 2 Then
                                    CurrentListViewItem.SubItems(0).Tag = objList(1).ToString
                                End If
                            End If
                        Else
                            ListViewSubItem = New ListViewItem.ListViewSubItem
                            If objList.Count > 0 Then
                                ListViewSubItem.Text() = objList(0).ToString
                                If objList.Count >= 2 Then
                                    ListViewSubItem.Tag = objList(1).ToString
                                End If
                            End If
                            CurrentListViewItem.SubItems.Insert(1, ListViewSubItem)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "AddAccountFromProfile")
        End Try
    End Sub

    Private Sub ProfileTipButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProfileTipButton.Click
        DomainTreeHelpers.ShowTipForUserProfile(InfoToolTip, SavedProfilesComboBox, SavedProfilesComboBox)
    End Sub

    ''' <summary>
    ''' Enables the pattern and level buttons only while descendants are included. cmdOK_Click reads
    ''' their Enabled state to decide whether to keep the pattern and level settings.
    ''' </summary>
    Private Sub chkReplaceDescendants_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReplaceDescendantsCheckBox.CheckedChanged
        If ReplaceDescendantsCheckBox.Checked Then
            SearchPatternButton.Enabled = True
            cmdEditFolderLevels.Enabled = True
        ElseIf Not ReplaceDescendantsCheckBox.Checked Then
            SearchPatternButton.Enabled = False
            cmdEditFolderLevels.Enabled = False
        End If
    End Sub

    Private Sub btnSearchPattern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchPatternButton.Click
        Dim frmObj As frmFolderSearchOption
        Try
            frmObj = Nothing
            frmObj = New frmFolderSearchOption
            frmObj.txtFolderPath.Text = SharePath
            ' A stored start pattern takes precedence: when both patterns are set, only the start
            ' option is pre-selected and filled.
            If Not String.IsNullOrWhiteSpace(SearchStartString) Then
                frmObj.StartRadioButton.Checked = True
                frmObj.StartTextBox.Enabled = True
                frmObj.StartTextBox.Text = SearchStartString
            ElseIf Not String.IsNullOrWhiteSpace(SearchEndString) Then
                frmObj.EndRadioButton.Checked = True
                frmObj.EndTextBox.Enabled = True
                frmObj.EndTextBox.Text = SearchEndString
            End If
            ' The dialog's result is not inspected; both patterns are copied back from it however
            ' it was closed.
            frmObj.ShowDialog()
            SearchStartString = frmObj.SearchStartString
            SearchEndString = frmObj.SearchEndString
            frmObj.Dispose()
            frmObj = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "btnSearchPattern_Click")
        End Try
    End Sub

    Private Sub cmdEditFolderLevels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditFolderLevels.Click
        Dim FrmFdrOptnLvls As frmFolderOptionLevels
        Try
            FrmFdrOptnLvls = Nothing
            FrmFdrOptnLvls = New frmFolderOptionLevels
            FrmFdrOptnLvls.txtFolderPath.Text = SharePath
            ' Pre-selects at most one option, in the priority order on-level, up-to, after, then
            ' leaf nodes, and passes the shared Subfolderlevel as N to the chosen spinner. With
            ' none of these set, the dialog keeps its own defaults.
            If ApplyonNlevel Then
                FrmFdrOptnLvls.ApplyOnlyOnOption.Checked = True
                FrmFdrOptnLvls.UDApplyOnlyon.Value = Subfolderlevel
            ElseIf ApplyUptoNlevel Then
                FrmFdrOptnLvls.ApplyUptoOption.Checked = True
                FrmFdrOptnLvls.UDApplyUpto.Value = Subfolderlevel
            ElseIf ApplyafterNlevel Then
                FrmFdrOptnLvls.ApplyAfterOption.Checked = True
                FrmFdrOptnLvls.UDApplyafter.Value = Subfolderlevel
            ElseIf ApplyLeafNodes Then
                FrmFdrOptnLvls.ApplyAllLeafNodesOption.Checked = True
            End If
            FrmFdrOptnLvls.ShowDialog()
            ' Every level setting, including IncludeLevels and ApplyLeafNodes, is taken back from
            ' the dialog however it was closed.
            Subfolderlevel = FrmFdrOptnLvls.Subfolderlevel
            IncludeLevels = FrmFdrOptnLvls.IncludeLevels
            ApplyonNlevel = FrmFdrOptnLvls.ApplyonNlevel
            ApplyUptoNlevel = FrmFdrOptnLvls.ApplyUptoNlevel
            ApplyafterNlevel = FrmFdrOptnLvls.ApplyafterNlevel
            ApplyLeafNodes = FrmFdrOptnLvls.ApplyLeafNodes
            FrmFdrOptnLvls.Dispose()
            FrmFdrOptnLvls = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE, "cmdEditFolderLevels_Click")
        End Try
    End Sub

    Public Property Statusbarmsg() As String
        Get
            Return strstatusbarmsg
        End Get
        Set(ByVal value As String)
            strstatusbarmsg = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Integer codes 0 to 2 for the three enumeration modes. The enum is nested in the form, so
    ''' outside code refers to it as frmAccountSelectionforReplace.UserEnumMode.
    ''' </summary>
    Public Enum UserEnumMode As Integer
        Server = 0
        ComputerProfile = 1
        UserGroupProfile = 2
    End Enum
End Class
End Namespace
