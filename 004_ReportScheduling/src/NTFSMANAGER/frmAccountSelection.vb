Imports Pelvera.Windows.Application.UI
Imports System.Drawing
Imports NTFSMANAGER.NTFSManagerCommon
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.NTFSManager.DomainScanner
Imports Pelvera.NTFSManager.Common.UserManagement

Namespace NTFSMANAGER
''' <summary>
''' Form to select the user and group accounts for granting permissions
''' </summary>
''' <remarks></remarks>
Public Class frmAccountSelection
    'ID for using the hlp file
    Public Const REPORT_ID As String = "Report255"

    Private mblnFromAllDomains As Boolean = False
    Private mintUdims As Short
    Private mintnodefrom As Short
    Private mblnUserSelected As Boolean
    Private mblnIsNodeSelected As Boolean

    Private mintcnt As Short
    Private mintSelectedIndex As Short
    Private mintprevselected As Short
    Private mintnodeto As Short
    Private mintNode As Short
    Private mintchildCnt As Short
    Private mintParentNode As Short
    Private mblnIsChecked As Boolean
    Private blTrue As Boolean
    Private mblnserver As Boolean
    Private blncommon As Boolean

    Private mintDirLevel As Integer

    ''' <summary>
    ''' SearchType name of the particular folder in which the report has to be generated
    ''' </summary>
    ''' <remarks></remarks>
    Private strCollection As String

    'Module name which is used in case of any error occurs to specify the exact module name
    Private Const conModuleName As String = "NTFSMANAGER-Main-frmAccountSelection"

    Private Const conAllDomainsNote As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"

    ''' <summary>
    ''' Constant values for Search Type
    ''' </summary>
    ''' <remarks></remarks>
    Private Const conSearchTypeShare As String = "shares"
    Private Const conSearchTypeDC As String = "dc"

    ''' <summary>
    ''' Level value for Server
    ''' </summary>
    ''' <remarks></remarks>
    Private Const SERVER_LEVEL As Short = 1

    ''' <summary>
    ''' Title For Dialog
    ''' </summary>
    ''' <remarks></remarks>
    Private Const conTitle As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    Private WithEvents objStatusUpdater As ProcessStatusUpdater = New ProcessStatusUpdater(False)
    Private colChildrenNames As Microsoft.VisualBasic.Collection
    Private strMultiSelectedDomain As String
    Private objReportType As NTFSManagerCommon.ObjectTypeEnum
    ''' <summary>
    ''' Dialog Status
    ''' </summary>
    ''' <remarks>Process Running Status</remarks>
    Dim blnIsDialogOpened As Boolean
    Private strSearchName As String
    Private WithEvents mobjProcessingDialog As ReportScheduling.ProgressDialogController
    ''' <summary>
    ''' Share Folder tree View
    ''' </summary>
    ''' <remarks></remarks>
    Private strShareNode As String
    ''' <summary>
    ''' generating SearchName
    ''' </summary>
    ''' <remarks></remarks>
    Private strGeneratedSearchName As String
    Private strDialogTitle As String

    Private mblnIsInputFromActionPane As Boolean
    Private blnIsEnable As Boolean
    Private objmanagerselectionInfo As PermissionManagerinfo
    Private objFilterInfo As New SearchInfo
    Public Property Modifysharename As String
    Public Property IsLoadfromModify As Boolean
    Private m_strSearchName As String = String.Empty
    Private blnChanged As Boolean = False

    Private Const conShareFolderNote As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."

    Public Enum UserEnumMode
        Server = 0
        ComputerProfile = 1
        UserGroupProfile = 2
    End Enum

    ''' <summary>
    ''' Collection to hold apply list
    ''' </summary>
    ''' <remarks></remarks>
    Private _ApplyPermissionList As New List(Of String)
    Private _BasicPermissions As New List(Of String)
    Private _CommonPermissions As New List(Of String)
    Private _AdvancedPermissions As New List(Of String)
    Private _IsSearchLoaded As Boolean = False
    Private blnFoldersAdded As Boolean = False

    Private mblnIsSearchUser As Boolean = False
    Private mblnSearchLocalGroup As Boolean = False
    Private mblnSearchGlobalGroup As Boolean = False
    Private _TempReportName As String = String.Empty
    Private SelectedDcList As New Dictionary(Of String, String)
    Private SelectedWKList As New Dictionary(Of String, String)
    Private mdctSelectedServerUserEnumMode As New Dictionary(Of Integer, String)

#Region " Public Properties "
   
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            ' The getter hands out the form's own dictionary, so a caller's changes show up here;
            ' the setter replaces it outright.
            Return SelectedDcList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            SelectedDcList = value
        End Set
    End Property

    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            ' As above, callers share this dictionary instance rather than a copy.
            Return SelectedWKList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            SelectedWKList = value
        End Set
    End Property

    Public Property SelectedServerUserEnumMode() As Dictionary(Of Integer, String)
        Get
            ' As above, callers share this dictionary instance rather than a copy.
            Return mdctSelectedServerUserEnumMode
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            mdctSelectedServerUserEnumMode = value
        End Set
    End Property

    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return mdctSelectedUserEnumMode
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            mdctSelectedUserEnumMode = value
        End Set
    End Property

    ''' <summary>
    ''' Field initialisers run before the constructor body whatever their position, so declaring
    ''' this after its property does no harm.
    ''' </summary>
    Private mdctSelectedUserEnumMode As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Determines whether user accounts are selected or not in the form
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsUser() As Boolean
        Get
            Return mblnIsSearchUser
        End Get
        Set(ByVal value As Boolean)
            mblnIsSearchUser = value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the local groups are selected or not in the form
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsLocalGroup() As Boolean
        Get
            Return mblnSearchLocalGroup
        End Get
        Set(ByVal value As Boolean)
            mblnSearchLocalGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the global groups are selected or not in the form
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsGlobalGroup() As Boolean
        Get
            Return mblnSearchGlobalGroup
        End Get
        Set(ByVal value As Boolean)
            mblnSearchGlobalGroup = value
        End Set
    End Property
    ''' <summary>
    ''' Get Or Set the list Containing the selected permissions from Details sheet.
    ''' </summary>
    ''' <value>List containing the selected permissions by the from the Details sheet.</value>
    ''' <returns>List containing the selected permissions by the from the Details sheet.</returns>
    ''' <remarks></remarks>
    Public Property ApplyPermissionList() As List(Of String)
        Get
            ' The list itself is returned, so callers that add to it change the form's list.
            Return _ApplyPermissionList
        End Get
        Set(ByVal value As List(Of String))
            _ApplyPermissionList = value
        End Set
    End Property

    ''' <summary>
    ''' Get Or Set the list containing the selected permission from Basic Permissions in Change Permissions window. 
    ''' </summary>
    ''' <value>List containing the the selected permissions from Basic Permissions in Change Permissions window.</value>
    ''' <returns>List containing the the selected permissions from Basic Permissions in Change Permissions window.</returns>
    ''' <remarks></remarks>
    Public Property BasicPermissions() As List(Of String)
        Get
            Return _BasicPermissions
        End Get
        Set(ByVal value As List(Of String))
            _BasicPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' Get Or Set the list containing the selected permissions from Common Permissions in Change Permissions window.
    ''' </summary>
    ''' <value>List containing the selected permissions from Common Permissions in Change Permissions window.</value>
    ''' <returns>List containing the selected permissions from Common Permissions in Change Permissions window.</returns>
    ''' <remarks></remarks>
    Public Property CommonPermissions() As List(Of String)
        Get
            Return _CommonPermissions
        End Get
        Set(ByVal value As List(Of String))
            _CommonPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' Get Or Set the list containing the selected permission from Advanced Permissions in Change Permissions window.
    ''' </summary>
    ''' <value>List containing the selected permission from Advanced Permissions in Change Permissions window.</value>
    ''' <returns>List containing the selected permission from Advanced Permissions in Change Permissions window.</returns>
    ''' <remarks></remarks>
    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return _AdvancedPermissions
        End Get
        Set(ByVal value As List(Of String))
            _AdvancedPermissions = value
        End Set
    End Property


    Public Property SearchReportName() As String
        Get
            Return m_strSearchName
        End Get
        Set(ByVal value As String)
            m_strSearchName = value
        End Set
    End Property
    Public Property IsSearchLoaded() As Boolean
        Get
            Return _IsSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            _IsSearchLoaded = value
        End Set
    End Property

    Public Property TempReportName() As String
        Get
            Return _TempReportName
        End Get
        Set(ByVal value As String)
            _TempReportName = value
        End Set
    End Property

    Public WriteOnly Property ManagerSelectionInfoObject() As NTFSManagerCommon.PermissionManagerinfo
        Set(ByVal Value As PermissionManagerinfo)
            objmanagerselectionInfo = Value
        End Set
    End Property

    Public Property IsInputFromActionPane() As Boolean
        Get
            Return mblnIsInputFromActionPane
        End Get
        Set(ByVal value As Boolean)
            mblnIsInputFromActionPane = value
        End Set
    End Property

    Dim blnIsInputFromProgram As Boolean

    ''' <summary>
    ''' Declared without a type, this property is Object. A value set here is converted to Boolean
    ''' and throws InvalidCastException if it cannot be.
    ''' </summary>
    Public Property IsInputFromProgram
        Get
            Return blnIsInputFromProgram
        End Get
        Set(ByVal value)
            blnIsInputFromProgram = value
        End Set
    End Property

    Dim strStatusbarmsg As String
    Public Property Statusbarmsg() As String
        Get
            Return strStatusbarmsg
        End Get
        Set(ByVal value As String)
            strStatusbarmsg = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Close the Account selection form in case of clicking the x button in the title bar
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub frmAccountSelection_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'reset the flag true
        IsInputAlreadyGiven = False
        Return
    End Sub

    ''' <summary>
    ''' Loading the form and the saved account profiles
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub frmAccountSelection_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim strErrMsg As String = String.Empty
        Try
            'check the Database whether it is Access or Sql 
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                'Check the DB tables.
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            'set the listview properties
            InitializeSelectedAccountsListview()

            'Initializing the ComboBox
            LoadSavedAccountProfiles(SavedProfilesComboBox)

            ' Builds a default name from the current date and time. Colons in the time text are
            ' replaced by dots, so a culture time text such as 2:07:09 PM becomes 2.07.09 PM.
            TempReportName = Support.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")

        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception. A failure at
            ' any step is only logged and skips the steps after it, and the form still opens.
            WriteToLog(Err.Number, Err.Description, conModuleName, "frmAccountSelection_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Initializes the Selected Accounts listview
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeSelectedAccountsListview()
        ' With Sorting set to Ascending, rows added later are placed in order of their text rather
        ' than appended at the end.
        lvwSelectedAccounts.Sorting = System.Windows.Forms.SortOrder.Ascending
        lvwSelectedAccounts.Sort()
        lvwSelectedAccounts.HideSelection = False
        ' This overrides the designer's LabelEdit = True, because Load runs after
        ' InitializeComponent.
        lvwSelectedAccounts.LabelEdit = False
        lvwSelectedAccounts.FullRowSelect = True
        lvwSelectedAccounts.View = View.Details
        ' The columns must be added before the width lines below index them.
        lvwSelectedAccounts.Columns.Add("Account Name")
        lvwSelectedAccounts.Columns.Add("Account Type")

        'Changing the width for the First Column
        lvwSelectedAccounts.Columns.Item(0).Width = TwipsToPixelsX(PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.6)

        lvwSelectedAccounts.Columns(1).Width = TwipsToPixelsX(PixelsToTwipsX(lvwSelectedAccounts.Width) * 0.4)
    End Sub

    ''' <summary>
    ''' Specify an account name
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub cmdAdUserAccounts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddUserAccountsButton.Click
        Dim blnvalidName As Boolean
        Dim strUserName As String = String.Empty
        strUserName = Trim(AccountNameTextBox.Text)

        ' Empty or blank input leaves blnvalidName False and ends in the invalid-name warning
        ' below.
        If Not String.IsNullOrEmpty(strUserName) Then
            ' "Everyone" has no Domain\Account form, so it is accepted in any letter case without
            ' calling IsValidAccountName.
            If Not String.Equals("Everyone", strUserName, System.StringComparison.InvariantCultureIgnoreCase) Then
                blnvalidName = IsValidAccountName(strUserName)
            Else
                blnvalidName = True
            End If
        End If

        If blnvalidName = True Then
            If ListItemPresent(lvwSelectedAccounts, strUserName) = False Then
                ' The item key is the lowercased name, while the shown text keeps the case as
                ' typed.
                lvwSelectedAccounts.Items.Add(LCase(strUserName), strUserName, "")
                AccountNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(Quotes(strUserName) & " already exists in the list.", "NTFS Security Manager", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", "NTFS Security Manager", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End If
        ' This runs after every attempt, valid or not, and moves the selection to the first row.
        If lvwSelectedAccounts.Items.Count > 0 Then
            lvwSelectedAccounts.Items(0).Selected = True
        End If
        If AccountNameTextBox.Enabled = True Then
            AccountNameTextBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Shows the tip for entering the account names
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub cmdUserAcctInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UserInfoButton.Click
        ShowTip("Enter user or group account names for which you" & Chr(13) & Chr(10) & "would like to Grant permissions on files/folders. " & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Example. " & Chr(13) & Chr(10) & "For Builtin account, BUILTIN\Administrators" & Chr(13) & Chr(10) & "For domain account, <Domain Name>\<account Name>" & Chr(13) & Chr(10) & "For Local account, <Server Name>\<Account name>", Me.AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
        ShowTip("Enter user or group account names for which you" & Chr(13) & Chr(10) & "would like to Grant permissions on files/folders. " & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Example. " & Chr(13) & Chr(10) & "For Builtin account, BUILTIN\Administrators" & Chr(13) & Chr(10) & "For domain account, <Domain Name>\<account Name>" & Chr(13) & Chr(10) & "For Local account, <Server Name>\<Account name>", Me.AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Specifies the note for the specific lists
    ''' </summary>
    ''' <param name="nMessage"></param>
    ''' <param name="Control"></param>
    ''' <param name="Title"></param>
    ''' <param name="eToolTipIcon"></param>
    ''' <remarks></remarks>
    Private Sub ShowTip(ByVal nMessage As String, ByRef Control As System.Windows.Forms.IWin32Window, Optional ByVal Title As String = "", Optional ByRef eToolTipIcon As System.Windows.Forms.ToolTipIcon = ToolTipIcon.None)
        With HelpToolTip
            .ToolTipTitle = Title
            .ToolTipIcon = eToolTipIcon
            ' With ShowAlways False the tip appears only while this form is active.
            .ShowAlways = False
            .BackColor = Color.AliceBlue
            ' The tip stays up for 15000 ms, that is 15 seconds, unless it is hidden earlier.
            .Show(nMessage, Control, 15000)
        End With
    End Sub


    ''' <summary>
    ''' Opens the load dialog
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub cmdBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BrowseButton.Click
        Dim objDlgresult As DialogResult
        Dim objSelAcDlg As New NTFSManagerDomainScanner.frmAccLoadDlg
        objDlgresult = New DialogResult

        Try
            objDlgresult = objSelAcDlg.ShowDialog
            ' Accounts are collected only when the browse dialog returns OK, and the dialog's
            ' server tree is walked with cancellation off.
            If objDlgresult = DialogResult.OK Then
                CollectSelectedUsers(objSelAcDlg.tvwUserListServers, False, False)
            End If

            'set nothing for the account dialog
            objSelAcDlg.Dispose()
            objSelAcDlg = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "cmdBrowse_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the selected users from the treeview
    ''' </summary>
    ''' <param name="trvShareFolder"></param>
    ''' <param name="blnIsCanelled"></param>
    ''' <remarks></remarks>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim objNode As TreeNode
        Dim blnIsRootChecked As Boolean
        Dim intIgnoreTAG As Integer
        Dim strCurrentDomainOrServer As String = String.Empty
        Dim strPrevDomainOrServer As String = String.Empty
        Dim blnIsUnchecked As Boolean = False
        Dim intCheckedNodes As Integer = 0
        Dim strNode As String

        Try
            'loop through the nodes in Users Tree
            For Each objNode In trvShareFolder.Nodes

                'check root node
                If Not objNode Is Nothing And objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                    strCurrentDomainOrServer = objNode.Tag
                End If

                If objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                    strPrevDomainOrServer = objNode.Tag
                    ' Replace strips every occurrence of the marker in the tag, not only the
                    ' leading one. The trimmed rest becomes the second-column text.
                    strNode = strPrevDomainOrServer.Replace("*$^&@", "").Trim

                    ' An empty tag, or one without the marker prefix, marks a node that is not an
                    ' account and adds nothing. When blnIsCanelled is True nothing is added, but
                    ' the whole tree is still walked.
                    If blnIsCanelled = False And Not String.IsNullOrEmpty(strPrevDomainOrServer) AndAlso strPrevDomainOrServer.StartsWith("*$^&@") Then
                        AddAccountName(objNode.Text, strNode, "")
                    End If

                End If
                ' Recursion runs for every root, checked or not, so checked accounts under an
                ' unchecked domain or server are still collected.
                SearchSharesSubNodesUsers(objNode, blnIsCanelled, blnCollect)
            Next


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the accounts selected from the treeview
    ''' </summary>
    ''' <param name="strAccount"></param>
    ''' <param name="strParentDomainOrServer"></param>
    ''' <param name="strIncomplete"></param>
    ''' <remarks></remarks>
    Private Sub AddAccountName(ByRef strAccount As String, ByRef strParentDomainOrServer As String, ByVal strIncomplete As String)
        Try
            'find duplicate item, if not Add items
            If ListItemPresent(lvwSelectedAccounts, strAccount) = False Then
                AddToListviewAccount(Me.lvwSelectedAccounts, strAccount, strParentDomainOrServer, strIncomplete)
                lvwSelectedAccounts.Items(strAccount).Selected = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the account to the listview
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddToListviewAccount(ByRef objListView As System.Windows.Forms.ListView, ByVal strAccount As String, ByVal strParentDomainOrServer As String, ByVal strIncomplete As String)
        Dim objListItem As ListViewItem
        Dim objListSubItem As ListViewItem.ListViewSubItem

        Try
            'Adding Items
            objListItem = objListView.Items.Add(strAccount, strAccount, "")

            If objListItem.SubItems.Count > 1 Then
                objListItem.SubItems(0).Text = strParentDomainOrServer
                objListItem.SubItems(0).Tag = strIncomplete
            Else
                ' A new ListViewItem holds one subitem, its own text at index 0, so this branch
                ' normally runs. Inserting at index 1 fills the Account Type column, and
                ' strIncomplete travels in that subitem's Tag.
                objListSubItem = New ListViewItem.ListViewSubItem

                objListSubItem.Text = strParentDomainOrServer
                objListSubItem.Tag = strIncomplete

                objListItem.SubItems.Insert(1, objListSubItem)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "AddSelectedRsToListView")
        End Try
    End Sub

    ''' <summary>
    ''' Checks for the sub directories inside shares
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim objNode As TreeNode
        Dim strCurrentDomainOrServer As String = String.Empty
        Dim strPrevDomainOrServer As String = String.Empty
        Dim blnIsUnChecked As Boolean = False
        Dim intCheckedNodes As Integer = 0
        Dim strCurrentGparentNode As String
        Dim strPresentNode As String

        Try

            'check root node
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strCurrentDomainOrServer = PresentNode.Tag
            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strPrevDomainOrServer = PresentNode.Tag
            End If

            strPresentNode = strPrevDomainOrServer.Replace("*$^&@", "").Trim

            If blnIsCancelled = False And Not String.IsNullOrEmpty(strPrevDomainOrServer) AndAlso strPrevDomainOrServer.StartsWith("*$^&@") Then
                ' The grandparent's text is stored as the Tag of the second column, so a marked
                ' account node is expected to sit at least two levels below a root. A node with no
                ' grandparent raises here, and the catch logs it and ends this call.
                AddAccountName(PresentNode.Text, strPresentNode, PresentNode.Parent.Parent.Text)
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each objNode In PresentNode.Nodes
                    'store the parent domain
                    'Making the Node to null before checking
                    If Not objNode Is Nothing Then

                        ' make the previous node reference to empty string, otherwise the previous parent node is carried to next computer node
                        strPrevDomainOrServer = String.Empty

                        strPrevDomainOrServer = objNode.Tag

                        strCurrentGparentNode = String.Empty
                        ' This is the same selection rule as for the root nodes: the "checked1"
                        ' image, a tag other than a server tag, and a tag starting with the marker
                        ' prefix.
                        If objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                            strCurrentGparentNode = objNode.Tag
                            strPresentNode = strCurrentGparentNode.Replace("*$^&@", "").Trim
                            If blnIsCancelled = False And Not String.IsNullOrEmpty(strCurrentGparentNode) AndAlso strCurrentGparentNode.StartsWith("*$^&@") Then
                                AddAccountName(objNode.Text, strPresentNode, objNode.Parent.Parent.Text)

                            End If
                        End If

                    End If

                    ' Every child is tested above and then tested again when this recursive call
                    ' receives it as PresentNode. A checked account therefore reaches
                    ' AddAccountName twice, and the ListItemPresent test there decides whether a
                    ' second row appears.
                    SearchSharesSubNodesUsers(objNode, blnIsCancelled, blnCollect)

                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' remove the item in the listview
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub cmdRemoveAccounts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RemoveAccountsButton.Click
        Dim objItem As ListViewItem
        Dim intIndex As Integer

        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                If lvwSelectedAccounts.SelectedItems.Count > 0 Then
                    For Each objItem In lvwSelectedAccounts.SelectedItems
                        intIndex = objItem.Index
                        RemoveAccount(lvwSelectedAccounts, intIndex)
                    Next
                End If
                'Selecting Last Items
                If lvwSelectedAccounts.Items.Count > 0 Then _
                lvwSelectedAccounts.Items(lvwSelectedAccounts.Items.Count - 1).Selected = True

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "cmdRemoveAccounts.Click")
        End Try
    End Sub

    ''' <summary>
    ''' Specifies the function for removing the account  from lit
    ''' </summary>
    ''' <param name="objListView"></param>
    ''' <param name="intIndex"></param>
    ''' <remarks></remarks>
    Private Sub RemoveAccount(ByRef objListView As System.Windows.Forms.ListView, ByRef intIndex As Integer)
        ' This throws if intIndex is not a current index, so callers pass the Index of an item
        ' that is still in the list.
        objListView.Items.RemoveAt(intIndex)
    End Sub

    ''' <summary>
    ''' Resets the Listview items
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub cmdReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ResetButton.Click
        Try
            If lvwSelectedAccounts.Items.Count > 0 Then
                lvwSelectedAccounts.Items.Clear()
            End If
            ' This must stay identical to the placeholder tested in
            ' cboSavedUserProfiiles_SelectedIndexChanged.
            SavedProfilesComboBox.Text = "--Select a Profile--"
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "cmdReset_Click")
        End Try
    End Sub

    ''' <summary>
    ''' closes the dialog after selecting the accounts
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddButton.Click
        ' The dialog closes with OK only when the list holds at least one account; otherwise it
        ' stays open.
        If AreAccountsSelected() = True Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one user/group account.", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' checks that whether any atleast one account is selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AreAccountsSelected() As Boolean
        If lvwSelectedAccounts.Items.Count > 0 Then
            AreAccountsSelected = True
        Else
            AreAccountsSelected = False
        End If
    End Function

    ''' <summary>
    ''' closes the dialog after selecting the accounts
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        ' CancelButton is declared Shadows, so assigning it in the designer does not set the
        ' form's own CancelButton property. The button's DialogResult and this handler are what
        ' close the dialog.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cboSavedUserProfiiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavedProfilesComboBox.SelectedIndexChanged
        Dim dctAccounts As New Dictionary(Of String, List(Of String))
        Try
            If SavedProfilesComboBox.Items.Count > 0 Then
                ' The placeholder text and an empty selection load nothing. This string has to
                ' match the one cmdReset_Click writes back.
                If SavedProfilesComboBox.Text.ToString <> "--Select a Profile--" And SavedProfilesComboBox.Text.ToString <> "" Then
                    GetSavedUserAccounts(SavedProfilesComboBox.Text, dctAccounts)
                    AddAccountsFromProfile(lvwSelectedAccounts, dctAccounts)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "cboSavedUserProfiiles_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Add the selected items from the list 
    ''' </summary>
    ''' <param name="objListView"></param>
    ''' <param name="dctUserAccounts"></param>
    ''' <remarks></remarks>
    Public Sub AddAccountsFromProfile(ByRef objListView As System.Windows.Forms.ListView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim objListItem As ListViewItem
        Dim strKey As String
        Dim arrUserValues As List(Of String)
        Dim objListSubItem As ListViewItem.ListViewSubItem
        Try
            ' An empty dictionary adds nothing.
            If dctUserAccounts.Keys.Count > 0 Then
                For Each strKey In dctUserAccounts.Keys
                    'declared in the caller's level
                    ' So the List Should Be Initialized for Every Turn
                    arrUserValues = New List(Of String)
                    ' The keys come from the dictionary being enumerated, so the lookup finds an
                    ' entry and replaces arrUserValues with the stored list. Element 0 becomes the
                    ' second-column text and element 1 its Tag; missing elements leave them blank.
                    dctUserAccounts.TryGetValue(strKey, arrUserValues)

                    ' Accounts already listed are skipped, so choosing a profile adds to the
                    ' current list and never replaces it.
                    If ListItemPresent(objListView, strKey) = False Then
                        'Add items
                        objListItem = objListView.Items.Add(strKey, strKey, "")

                        If objListItem.SubItems.Count > 1 Then
                            If arrUserValues.Count > 0 Then
                                objListItem.SubItems(0).Text = arrUserValues(0).ToString
                                If (arrUserValues.Count >= 2) Then
                                    objListItem.SubItems(0).Tag = arrUserValues(1).ToString


                                End If
                            End If
                        Else
                            objListSubItem = New ListViewItem.ListViewSubItem

                            If arrUserValues.Count > 0 Then
                                objListSubItem.Text = arrUserValues(0).ToString
                                If (arrUserValues.Count >= 2) Then
                                    objListSubItem.Tag = arrUserValues(1).ToString

                                End If
                            End If

                            objListItem.SubItems.Insert(1, objListSubItem)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, conModuleName, "AddAccountFromProfile")
        End Try
    End Sub


#Region " Common Events Copied To All The Other Forms "


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfileTipButton.Click
        ShowTipForUserProfile(InfoToolTip, SavedProfilesComboBox, SavedProfilesComboBox)
    End Sub

#End Region

End Class
End Namespace
