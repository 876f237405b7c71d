' Runs permission jobs (grant, copy, revoke, account and inheritance changes, CAP apply and
' revoke, reports) through one PermissionManager kept for the life of this object. Collect shows a
' modal status dialog that is given this object and a task name. A name passed to the public
' StartProcess reaches the ProcessStart handler, which calls one job method. A typical job resets
' its error state, points the manager at the dialog's text controls and window handle, loads
' inputs from objSelectionInfo through a private Get helper, runs manager operations in a
' flag-driven order, then copies status and errors back to objSelectionInfo and closes the dialog.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon
Imports NTFSManagerDataCom
Imports Pelvera.Windows.Application.UI
Imports System.IO
Imports System.Security.AccessControl
Imports System.Windows.Forms

''' <summary>
''' Runs one permission job per call on a single PermissionManager, takes its inputs from
''' objSelectionInfo and writes the outcome to objSelectionInfo.IsErrorFreeStatus and
''' objSelectionInfo.ErrorDescription. This object's own IsErrorFreeStatus is only ever set to True
''' at the start of a job and never gets the result, so callers read objSelectionInfo, not this
''' object.
''' </summary>
Public Class PermissionAnalyser

    ''' <summary>
    ''' The instance created here serves only until BRSelectionInfoObject replaces it. No job
    ''' creates another one, so each status and error list written back lands on whichever instance
    ''' was last passed in.
    ''' </summary>
    Dim objSelectionInfo As New NTFSManagerCommon.PermissionManagerinfo
    ''' <summary>
    ''' One PermissionManager serves every job on this object. This class does not clear properties
    ''' it set for an earlier job. Only Updatepermissions swaps in a fresh instance, and only after
    ''' its work completes without an exception.
    ''' </summary>
    Dim objPermissionManager As New NTFSManagerDataCom.PermissionManager
    ''' <summary>
    ''' Declared WithEvents so the private StartProcess below can handle its ProcessStart event. The
    ''' Get helpers also push a "Collecting data..." status through it.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Every job drives the dialog through this field. Collect assigns a new instance before
    ''' showing the dialog and sets the field to Nothing once the modal dialog returns, so jobs must
    ''' run while Collect's dialog is up.
    ''' </summary>
    Private WithEvents objProcessingDlg As New NTFSManagerDataCom.StatusDialogManager

    ''' <summary>
    ''' GrantRules and the three report jobs fill these three from the dialog's controls before
    ''' handing them to the manager. The other jobs pass the dialog controls to the manager directly
    ''' and leave these properties as they were.
    ''' </summary>
    Public Property PermissionReportFolderTexbox As RichTextBox
    Public Property PermissionReportFolderProcessingTexbox As RichTextBox
    Public Property PermissionReportCurrentProcessingTaskTexbox As RichTextBox

    Dim objbuitinreport As New NTFSManagerDataCom.BuiltinReports
    Property AddwithExistAccPermissions As Boolean
    Property CopyInheritance As Boolean
    Dim strSourceFoldername As String
    Dim strFolderowner As String
    Dim rslt As Boolean
    Dim strpolicyname As String = String.Empty
    Property ResetAllPermissions As Boolean
    Property ResetExistAccPermissions As Boolean
    Property AllowInheritance As Boolean
    Property RemoveInheritance As Boolean
    Dim stbllst As ListView
    Property RemoveChildExplicity As Boolean
    Dim flgApplynow As Boolean
    Property ExactMatchPermissions As Boolean
    Property RemoveAllAccount As Boolean
    Property RemoveSelectedAccount As Boolean
    Property RemoveallPermissionsEntry As Boolean
    Property RemoveselectedPermissionsEntry As Boolean
    Property RemoveAllAccountoption As Boolean
    Property RemoveSelectedAccountoption As Boolean
    Property RemoveoptionAllAccount As Boolean
    Property RemoveoptionselectedAccount As Boolean

    Dim allowpermission As FileSystemRights
    Dim denypermission As FileSystemRights
    Dim shtInheritenceflag As Short
    Dim shtPropagationflag As Short
    Dim flgbasicpermission As Boolean
    Dim FlagSpecialBasicAllowper As Boolean
    Dim FlagSpecialBasicDenyper As Boolean

    Dim intSharedFolderCounter As Integer

    ''' <summary>
    ''' This replaces the PermissionManagerinfo created with the field. Set it before starting a
    ''' job, because every job reads its inputs from objSelectionInfo and writes its result back
    ''' there.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject As PermissionManagerinfo
        Set(ByVal value As PermissionManagerinfo)
            Me.objSelectionInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Copied into the manager's MainWindowHandle near the start of every job, so it must be set
    ''' before Collect is called.
    ''' </summary>
    Public Property PermissionsReportFolderNameWindowHandle As Integer

    ''' <summary>
    ''' Holds a List(Of String), not a number. CopyRules fills it from objSelectionInfo.Count.
    ''' </summary>
    Public Property CheckeditemCount As List(Of String)
    ''' <summary>
    ''' Every job that uses ApplySubDirs or ApplySubFiles reloads them from objSelectionInfo first,
    ''' so a value set on this object from outside is overwritten before it is read.
    ''' </summary>
    Public Property ApplySubDirs As Boolean
    Public Property ApplySubFiles As Boolean
    Public Property ApplyLeafNodes As Boolean
    Public Property RevokeCAP As Boolean
    Public Property RevokeSpecifiedCAP As Boolean
    Public Property SelectedShare As List(Of String)
    Property PolicyName() As String
        Get
            PolicyName = strpolicyname
        End Get
        Set(ByVal Value As String)
            strpolicyname = Value
        End Set
    End Property
    Property SourceFolderName() As String
        Get
            SourceFolderName = strSourceFoldername
        End Get
        Set(ByVal Value As String)
            strSourceFoldername = Value
        End Set
    End Property
    Property SourceFolderOwner() As String
        Get
            SourceFolderOwner = strFolderowner
        End Get
        Set(ByVal Value As String)
            strFolderowner = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled by Getpermissiongrantdetailsforupdation. Updatepermissions compares it with 0, and a
    ''' FileSystemRights value of 0 has no rights bits set.
    ''' </summary>
    Property Allowpermissions As FileSystemRights
        Get
            Allowpermissions = allowpermission
        End Get
        Set(ByVal Value As FileSystemRights)
            allowpermission = Value
        End Set
    End Property
    Property Denypermissions As FileSystemRights
        Get
            Denypermissions = denypermission
        End Get
        Set(ByVal Value As FileSystemRights)
            denypermission = Value
        End Set
    End Property
    Property Inheritenceflag As Short
        Get
            Inheritenceflag = shtInheritenceflag
        End Get
        Set(ByVal Value As Short)
            shtInheritenceflag = Value
        End Set
    End Property
    Property Propagationflag As Short
        Get
            Propagationflag = shtPropagationflag
        End Get
        Set(ByVal Value As Short)
            shtPropagationflag = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses between the basic and the advanced branch in Updatepermissions. It is loaded from
    ''' objSelectionInfo.Basicpermission just before the test.
    ''' </summary>
    Property Basicpermission As Boolean
        Get
            Basicpermission = flgbasicpermission
        End Get
        Set(ByVal Value As Boolean)
            flgbasicpermission = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from objSelectionInfo.SpecialAllowper. In Updatepermissions, a True value adds a
    ''' PersistSpecialAllowpermissions call after the basic allow update.
    ''' </summary>
    Property SpecialBasicAllowper As Boolean
        Get
            SpecialBasicAllowper = FlagSpecialBasicAllowper
        End Get
        Set(ByVal Value As Boolean)
            FlagSpecialBasicAllowper = Value
        End Set
    End Property
    ''' <summary>
    ''' The deny counterpart of SpecialBasicAllowper. In Updatepermissions it also decides whether
    ''' an empty deny set leads to RemoveBasicEmptyDenyRightsAccount.
    ''' </summary>
    Property SpecialBasicDenyper As Boolean
        Get
            SpecialBasicDenyper = FlagSpecialBasicDenyper
        End Get
        Set(ByVal Value As Boolean)
            FlagSpecialBasicDenyper = Value
        End Set
    End Property

    ''' <summary>
    ''' Most jobs set this to True and then hand it to the manager as the starting status, either in
    ''' a Get helper or, for ApplyCAP and RevokeCAPRules, directly.
    ''' </summary>
    Property IsErrorFreeStatus As Boolean
        Get
            IsErrorFreeStatus = flgErrorFreeStatus
        End Get
        Set(ByVal Value As Boolean)
            flgErrorFreeStatus = Value
        End Set
    End Property
    Dim lstErrorDescription As New List(Of String)
    ''' <summary>
    ''' Must not be Nothing, because most jobs call Clear on it before anything else. Its contents
    ''' are handed to the manager as the starting error list.
    ''' </summary>
    Property ErrorDescription As List(Of String)
        Get
            ErrorDescription = lstErrorDescription
        End Get
        Set(ByVal value As List(Of String))
            lstErrorDescription = value
        End Set
    End Property

    'Grant permission
    Dim flgErrorFreeStatus As Boolean
    ''' <summary>
    ''' Reached through StartProcess with "GRANT". Runs up to four stages in a fixed order: one
    ''' share-level write, an optional removal of explicit entries on sub nodes, an optional pass
    ''' over descendants, and at most one inheritance change.
    ''' </summary>
    Public Sub GrantRules()
        Try
            ' Resetting here means GetPermissionGrantDetailfor_searchselectedpath gives the
            ' manager True and an empty list, not the outcome of the previous job.
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()
            ' Each job prepares the dialog the same way: progress bar and cancel button off, a
            ' job-specific title, then a refresh of the three text controls.
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Grant Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            ' These three controls are captured on this object first and then passed to the
            ' manager below.
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl
            ' The flags are copied before the helper runs because the stage selection further down
            ' reads only these properties on Me, not objSelectionInfo.
            Me.ResetAllPermissions = objSelectionInfo.ResetAllPermissions
            Me.AddwithExistAccPermissions = objSelectionInfo.AddwithExistAccPermissions
            Me.ResetExistAccPermissions = objSelectionInfo.ResetExistAccPermissions
            Me.RemoveChildExplicity = objSelectionInfo.RemoveChildExplicity
            Me.IncludeDescendants = objSelectionInfo.IncludeDescendants
            Me.AllowInheritance = objSelectionInfo.AllowInheritance
            Me.CopyInheritance = objSelectionInfo.CopyInheritance
            Me.RemoveInheritance = objSelectionInfo.RemoveInheritance

            objPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' This must run before any manager operation below, since it loads the accounts,
            ' folder list, ACE choices and error state into the manager.
            GetPermissionGrantDetailfor_searchselectedpath()
            'here we are doing eight process
            'First process is reset all permission and applying permission on selected folder path
            If ResetAllPermissions Then
                objPermissionManager.RemoveAllExplicitPermission()
                objPermissionManager.ApplyPermissiontoshare()
                'Second Process is apply permissions to selected folder path
            ElseIf AddwithExistAccPermissions Then
                objPermissionManager.ApplyPermissiontoshare()
                'Third Process is Reset existing permission and applying permission to all folder path
            ElseIf ResetExistAccPermissions Then
                objPermissionManager.ResetExistpermission()
            End If
            'Fourth Process is Remove explicit permission from all sub node
            If RemoveChildExplicity Then
                objPermissionManager.RemoveExplicitPermissionfromSubNode()
            End If
            'Fifth Process is apply permission all sub nodes explicity
            If IncludeDescendants Then
                ' This call gets all three raw share-level flags, not just the one that won the
                ' ElseIf chain above.
                objPermissionManager.ApplyPermissionOnDescendants(AddwithExistAccPermissions, ResetExistAccPermissions, ResetAllPermissions)
            End If
            'Sixth Process is enabling Inheritance on folder or sub nodes
            If AllowInheritance Then
                objPermissionManager.AllowInheritance()
                'Seveth Process is Copy parent inheritance settings to sub nodes
            ElseIf CopyInheritance Then
                objPermissionManager.CopyInheritance()
                'Eith Process is remove inheritance for all selected path
            ElseIf RemoveInheritance Then
                objPermissionManager.RemoveInheritance()
            End If
            ' The result goes to objSelectionInfo, not to this object, which still holds the True
            ' it was given at the start.
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' Err holds the caught exception here. A failure anywhere above skips the normal
            ' copy-back to objSelectionInfo, so the status in objSelectionInfo is marked failed here and the dialog is closed.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "GrantRules")
            objSelectionInfo.IsErrorFreeStatus = False
            If objProcessingDlg IsNot Nothing Then objProcessingDlg.CloseDialog()
        End Try
    End Sub

    'Revoke permission
    Public Sub RevokeRules()
        ' Reached through StartProcess with "REVOKE". Exactly one removal call is chosen, or none
        ' when no flag combination below matches.
        Try
            ' As in GrantRules, this fresh state is what
            ' GetpermissionRevokeDetailfor_searchselectedpath hands to the manager.
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Revoke Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            ' Here the dialog controls go straight to the manager. The three text box properties
            ' on this object keep whatever an earlier job left in them.
            objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' objSelectionInfo.ExactMatch maps onto ExactMatchPermissions. The branch below reads
            ' only these copies.
            Me.ExactMatchPermissions = objSelectionInfo.ExactMatch
            Me.RemoveSelectedAccount = objSelectionInfo.RemoveSelectedAccount
            Me.RemoveAllAccount = objSelectionInfo.RemoveAllAccount
            Me.RemoveallPermissionsEntry = objSelectionInfo.RemoveallPermissionsEntry
            Me.RemoveselectedPermissionsEntry = objSelectionInfo.RemoveselectedPermissionsEntry
            Me.RemoveoptionAllAccount = objSelectionInfo.RemoveoptionAllAccount
            Me.RemoveoptionselectedAccount = objSelectionInfo.RemoveoptionselectedAccount
            Me.ApplySubDirs = objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = objSelectionInfo.ApplySubFiles
            GetpermissionRevokeDetailfor_searchselectedpath()
            'First method is Removing all accounts without permission selection
            If Me.RemoveAllAccount Then
                objPermissionManager.RemoveallAccountswithoutPermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles)
            ElseIf Not Me.ExactMatchPermissions Then
                ' Without exact matching, an account choice is paired with an entry choice. For
                ' example, RemoveoptionselectedAccount with RemoveallPermissionsEntry selects the
                ' third call. The last pair tests RemoveSelectedAccount, not
                ' RemoveoptionselectedAccount. If no pair matches, nothing is removed, but the
                ' status is still copied back.
                If Me.RemoveoptionAllAccount And Me.RemoveallPermissionsEntry Then
                    'First method is Removing all accounts without permission selection
                    objPermissionManager.RemoveallAccountswithoutPermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles)
                ElseIf Me.RemoveoptionAllAccount And Me.RemoveselectedPermissionsEntry Then
                    'second method is Remove all account with selected permissions
                    objPermissionManager.RemoveAllaccountwithselectedPermissions(Me.ApplySubDirs, Me.ApplySubFiles)
                ElseIf Me.RemoveoptionselectedAccount And Me.RemoveallPermissionsEntry Then
                    'third method is Remove selected account without permission selection
                    objPermissionManager.RemoveselectedAccountwithoutpermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles)
                ElseIf Me.RemoveSelectedAccount And Me.RemoveselectedPermissionsEntry Then
                    'fourth method is Remove selected account with option selected permissions
                    objPermissionManager.RemoveSelectedAccountandPermissions(Me.ApplySubDirs, Me.ApplySubFiles)
                End If
            Else
                ' With exact matching, only RemoveoptionselectedAccount is read. When it is False,
                ' the all-accounts exact removal runs whatever RemoveoptionAllAccount holds.
                If Me.RemoveoptionselectedAccount Then
                    'fifth method is Remove selected account with option selected exact permission
                    objPermissionManager.RemoveSelectedAccountwithExactPermission(Me.ApplySubDirs, Me.ApplySubFiles)
                    'sixth method is Remove all account with option selected exact permission
                Else
                    objPermissionManager.RemoveAllAccountwithExactPermission(Me.ApplySubDirs, Me.ApplySubFiles)
                End If
            End If
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' Only the status is forced to False. objSelectionInfo.ErrorDescription keeps whatever
            ' it held before this job.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RevokeRules")
            objSelectionInfo.IsErrorFreeStatus = False
            If objProcessingDlg IsNot Nothing Then objProcessingDlg.CloseDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Marks the manager as doing a grant (IsGrantActive True, IsCopyActive False), the reverse of
    ''' GetPermissionCopyDetailsfor_searchselectedpath. This matters because the manager instance is
    ''' shared between those jobs.
    ''' </summary>
    Private Sub GetPermissionGrantDetailfor_searchselectedpath()
        objPermissionManager.SelectedAccounts = objSelectionInfo.SelectedAccounts
        objPermissionManager.SharedFolderCounter = objSelectionInfo.SharedFolderCounter

        objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList
        ' The grant path sets SelectedAceTypes and SelectedApplyonto. The revoke helper sets
        ' SelectedAceTypelist instead.
        objPermissionManager.SelectedAceTypes = objSelectionInfo.SelectedAceTypes
        objPermissionManager.SelectedApplyonto = objSelectionInfo.SelectedApplyonto
        objPermissionManager.SearchReportName = objSelectionInfo.SearchReportName
        objPermissionManager.ApplyImmediate = objSelectionInfo.ApplyImmediate
        objPermissionManager.ApplyPermissions = objSelectionInfo.ApplyPermissions
        objPermissionManager.IsGrantActive = True
        objPermissionManager.IsCopyActive = False
        ' Both values come from this object, which the calling job has just reset.
        objPermissionManager.ErrorDescription = Me.ErrorDescription
        objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub

    ''' <summary>
    ''' Unlike the grant and copy helpers, this one does not touch IsGrantActive, IsCopyActive or
    ''' ApplyImmediate, so those keep the values an earlier job gave the manager.
    ''' </summary>
    Private Sub GetpermissionRevokeDetailfor_searchselectedpath()
        'getting required object from PermissionManagerinfo class.
        objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objPermissionManager.SelectedAccounts = objSelectionInfo.SelectedAccounts
        objPermissionManager.SharedFolderCounter = objSelectionInfo.SharedFolderCounter
        objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList
        objPermissionManager.SelectedAceTypelist = objSelectionInfo.SelectedAceTypeList
        objPermissionManager.SearchReportName = objSelectionInfo.SearchReportName
        objPermissionManager.ApplyPermissions = objSelectionInfo.ApplyPermissions
        objPermissionManager.ErrorDescription = Me.ErrorDescription
        objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub

    ''' <summary>
    ''' Entry point for callers. The name goes to objStatusUpdater, and the private overload below
    ''' handles its ProcessStart event and picks the job. Exceptions thrown out of that call are
    ''' only logged.
    ''' </summary>
    Public Sub StartProcess(ByVal processname As String)
        Try
            objStatusUpdater.StartProcess(Nothing, processname, Nothing)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "StartProcess")
        End Try
    End Sub


    ''' <summary>
    ''' MarqueeStyle is switched on before any job starts.
    ''' </summary>
    Private Sub StartProcess(ByVal sender As System.Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.MarqueeStyle = True
        ' Names must match exactly. For example, "Collect" runs GrantReport and
        ' "CollectRevokeReport" runs RevokeReport. A name not listed runs nothing.
        Select Case e.ProcessName
            Case "GRANT"
                GrantRules()
            Case "COPY"
                CopyRules()
            Case "REVOKE"
                RevokeRules()
            Case "Collect"
                GrantReport()
            Case "CollectRevokeReport"
                RevokeReport()
            Case "Updatepermissions"
                Updatepermissions()
            Case "RemoveAccounts"
                RemoveAccountforModifier()
            Case "AddAccounts"
                AddAccountintoSharesPermissionlist()
            Case "ReplaceAccounts"
                ReplaceAccountinSharesPermissionlist()
            Case "InheritanceRules"
                ApplyselectedInheritanceoptions()
            Case "ApplyCAP"
                ApplyCAP()
            Case "RevokeCAP"
                RevokeCAPRules()
            Case "CAPReport"
                CAPReport()
        End Select
    End Sub
    ''' <summary>
    ''' The error state is not reset before this report, but it is copied back to objSelectionInfo afterwards.
    ''' </summary>
    Public Sub GrantReport()
        ' This report only reads. It leaves this object's error state untouched and passes none to
        ' the manager, so the manager starts with whatever status the previous job left.
        Try
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl

            objPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList
            ' IncludeDescendants is the only flag this report takes from objSelectionInfo. It is
            ' passed straight to the search call.
            Me.IncludeDescendants = objSelectionInfo.IncludeDescendants
            objPermissionManager.SearchShareSubnodeExplicitpermissions(Me.IncludeDescendants)
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' Only logs. objSelectionInfo keeps its earlier status, and CloseDialog is not reached
            ' on this path.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "GrantReport")
        End Try
    End Sub
    ''' <summary>
    ''' No error state is copied back to objSelectionInfo here, so objSelectionInfo keeps the status from whatever ran before.
    ''' </summary>
    Public Sub CAPReport()
        ' Reached through StartProcess with "CAPReport". Neither this object's error state nor the
        ' manager's is reset before the search.
        Try
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl

            objPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            ' PolicyName is loaded into the manager here, before SearchselectedpathCAP is called.
            objPermissionManager.PolicyName = objSelectionInfo.PolicyName
            Me.RevokeCAP = objSelectionInfo.RevokeCAP
            Me.RevokeSpecifiedCAP = objSelectionInfo.RevokeSpecifiedCAP
            Me.ApplySubDirs = objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = objSelectionInfo.ApplySubFiles
            objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList

            ' ApplySubDirs, ApplySubFiles and RevokeSpecifiedCAP are passed as arguments, while
            ' the folder list and policy name reach the manager through the properties set above.
            objPermissionManager.SearchselectedpathCAP(Me.ApplySubDirs, Me.ApplySubFiles, Me.RevokeSpecifiedCAP)
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' The log entry is tagged "RevokeCAPReport", not "CAPReport", so search the log under
            ' that name.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RevokeCAPReport")
        End Try
    End Sub

    ''' <summary>
    ''' Reached through StartProcess with "CollectRevokeReport". It neither resets nor copies back
    ''' any error state, so objSelectionInfo keeps the status of the previous job.
    ''' </summary>
    Public Sub RevokeReport()
        Try
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl

            objPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            Me.RemoveSelectedAccount = objSelectionInfo.RemoveSelectedAccount
            Me.RemoveAllAccount = objSelectionInfo.RemoveAllAccount
            ' The two *option properties are filled from the same objSelectionInfo values that RevokeRules loads
            ' into the Removeoption* pair.
            Me.RemoveSelectedAccountoption = objSelectionInfo.RemoveoptionselectedAccount
            Me.RemoveAllAccountoption = objSelectionInfo.RemoveoptionAllAccount
            Me.ApplySubDirs = objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = objSelectionInfo.ApplySubFiles
            ' The per-account search needs RemoveSelectedAccount and the option flag to both be
            ' True. Any other mix, for example RemoveSelectedAccount True with the option False,
            ' falls back to the search over paths without an account filter.
            If Me.RemoveSelectedAccount And Me.RemoveSelectedAccountoption Then
                objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList
                objPermissionManager.SelectedAccounts = objSelectionInfo.SelectedAccounts
                objPermissionManager.SearchselectedAccountpathPermissions(Me.ApplySubDirs, Me.ApplySubFiles)
            Else
                objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList
                objPermissionManager.SearchselectedpathPermissions(Me.ApplySubDirs, Me.ApplySubFiles)
            End If
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' Only logs. CloseDialog is not reached on this path.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RevokeReport")
        End Try
    End Sub
    ''' <summary>
    ''' Reached through StartProcess with "Updatepermissions". It edits one account's entry on
    ''' SharedFolder, and on success it replaces the manager with a new instance.
    ''' </summary>
    Public Sub Updatepermissions()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Modify Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' Fills Allowpermissions, Denypermissions, Basicpermission and the two Special flags
            ' on this object, which the branch below reads.
            Getpermissiongrantdetailsforupdation()
            ' Advanced entries go through separate allow and deny update calls. When both rights
            ' sets are 0, the account entry is removed instead.
            If Basicpermission = False Then
                'Advanced account
                If Allowpermissions = 0 And _
                    Denypermissions = 0 Then
                    objPermissionManager.RemoveAdvancedEmptyRightsAccount()
                ElseIf Allowpermissions <> 0 Or _
                    Denypermissions <> 0 Then
                    If Allowpermissions <> 0 Then
                        'GrantRules advanced allow permissions to existing account
                        objPermissionManager.UpdateAdvancedAllowpermissiononAccount()
                    End If
                    If Denypermissions <> 0 Then
                        'GrantRules advanced deny permissions to existing account
                        objPermissionManager.UpdateAdvancedDenypermissiononAccount()
                    End If
                End If
            Else
                'Basic account
                If Allowpermissions = 0 And _
                SpecialBasicAllowper = 0 And _
                Denypermissions = 0 And _
                SpecialBasicDenyper = 0 Then
                    objPermissionManager.RemoveBasicEmptyAllowRightsAccount()
                    objPermissionManager.RemoveBasicEmptyDenyRightsAccount()
                Else
                    ' On the allow side, a rights set of 0 always leads to the empty-allow
                    ' removal, whatever SpecialBasicAllowper holds.
                    If Allowpermissions <> 0 Then
                        If SpecialBasicAllowper = True Then
                            'GrantRules special basic allow permission 
                            objPermissionManager.UpdateBasicAllowpermissiononAccount()
                            objPermissionManager.PersistSpecialAllowpermissions()
                        Else
                            'GrantRules basic allow permission 
                            objPermissionManager.UpdateBasicAllowpermissiononAccount()
                        End If
                    Else
                        'Remove empty permissio from container
                        objPermissionManager.RemoveBasicEmptyAllowRightsAccount()
                    End If
                    ' The deny side is not symmetric. With Denypermissions 0 and
                    ' SpecialBasicDenyper True, no deny call runs at all. With Denypermissions 0
                    ' and SpecialBasicDenyper False, the empty-deny removal runs.
                    If Denypermissions <> 0 Then
                        If SpecialBasicDenyper = True Then
                            'GrantRules special basic deny permission 
                            objPermissionManager.UpdateBasicDenypermissiononAccount()
                            objPermissionManager.PersistSpecialDenypermissions()
                        Else
                            'GrantRules basic deny permission 
                            objPermissionManager.UpdateBasicDenypermissiononAccount()
                        End If
                    ElseIf SpecialBasicDenyper = False Then
                        'Remove empty permissio from container
                        objPermissionManager.RemoveBasicEmptyDenyRightsAccount()
                    End If
                End If
            End If
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
            ' The next job starts on a fresh manager. Each job re-sets the text controls, window
            ' handle and inputs it needs. Other settings made before this point are not carried
            ' over.
            objPermissionManager = New NTFSManagerDataCom.PermissionManager
        Catch ex As Exception
            ' Only logs. The old manager stays in place, and the dialog is not closed on this
            ' path.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "Updatepermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Reached through StartProcess with "RemoveAccounts". A single manager call removes the
    ''' selected accounts from SharedFolder.
    ''' </summary>
    Public Sub RemoveAccountforModifier()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Modify Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' This must run before RemoveSelectedModifierAccountstoRemove, because it loads the
            ' folder, the list index and account index, and the local drive flag.
            GetaccountRemovePermissionDetails()
            objPermissionManager.RemoveSelectedModifierAccountstoRemove()
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' Only logs. objSelectionInfo keeps its earlier status.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RemoveAccountforModifier")
        End Try
    End Sub
    ''' <summary>
    ''' Reached through StartProcess with "AddAccounts". It follows the same pattern as
    ''' RemoveAccountforModifier, but with the account list in place of the indices.
    ''' </summary>
    Public Sub AddAccountintoSharesPermissionlist()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Modify Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' This loads SharedFolder, SelectedAccounts and IslocalDrive before the add call.
            GetaccountAddPermissionDetails()
            objPermissionManager.AddSelectedModifierAccounts()
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' The log tag spells the method name with a lowercase "permissionlist".
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "AddAccountintoSharespermissionlist")
        End Try
    End Sub
    ''' <summary>
    ''' This method has no Try block. An exception leaves the method before the copy-back to objSelectionInfo and
    ''' before CloseDialog.
    ''' </summary>
    Public Sub ReplaceAccountinSharesPermissionlist()
        ' Reached through StartProcess with "ReplaceAccounts".
        Me.IsErrorFreeStatus = True
        Me.ErrorDescription.Clear()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.SetTitle("Replace accounts permissions...")
        objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
        objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
        objProcessingDlg.GetReportTasknameTextControl.Refresh()
        objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
        objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
        objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
        objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
        'Get the permission for replacing account in all shares
        GetreplaceAccountinSharesPermissionlist_Detail()
        ' These flags are read after the helper, and only from objSelectionInfo, because they go
        ' to the replace call as arguments rather than as manager properties.
        Me.ApplySubDirs = objSelectionInfo.ApplySubDirs
        Me.ApplySubFiles = objSelectionInfo.ApplySubFiles
        Me.ApplyLeafNodes = objSelectionInfo.ApplyLeafNodes
        ' SelectedAccountsid is passed here in addition to the SelectedAccounts the helper set on
        ' the manager.
        objPermissionManager.ReplaceSelectedModifierAccounts(objSelectionInfo.SelectedAccountsid, Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
        objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
        objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
        'Close the Status display window
        objProcessingDlg.CloseDialog()
    End Sub
    ''' <summary>
    ''' Reached through StartProcess with "InheritanceRules". Unlike the other modifier jobs, it
    ''' does not reset this object's error state.
    ''' </summary>
    Public Sub ApplyselectedInheritanceoptions()
        Try
            Dim inheritanceoption As Integer = 0
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Modify Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            GetuserInheritanceoptions()
            ' The same value was already handed to the manager as selectedinheritanceoption inside
            ' GetuserInheritanceoptions.
            inheritanceoption = objSelectionInfo.inheritanceoptions
            ' Only 0, 1 and 3 trigger an action. Any other value, 2 included, makes no change, but
            ' the status is still copied back to objSelectionInfo.
            If inheritanceoption = 0 Then
                objPermissionManager.CopyinheritanceforModifier()
                'Copy parent inheritance settings to sub nodes
            ElseIf inheritanceoption = 1 Then
                objPermissionManager.RemoveinheritanceforModifier()
                'Remove inheritance
            ElseIf inheritanceoption = 3 Then
                objPermissionManager.AllowinheritanceforModifier()
                'Enable Inheritance
            End If
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' Only logs. The dialog is not closed on this path.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "ApplyselectedInheritanceoptions")
        End Try
    End Sub
    Private Sub GetuserInheritanceoptions()
        objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        ' The error state here comes from objSelectionInfo, not from this object, and the method above does not
        ' reset it first. Whatever objSelectionInfo held after the previous job is what PermissionManager starts
        ' with.
        objPermissionManager.IsErrorFreeStatus = objSelectionInfo.IsErrorFreeStatus
        objPermissionManager.ErrorDescription = objSelectionInfo.ErrorDescription
        objPermissionManager.SharedFolder = objSelectionInfo.SharedFolder
        objPermissionManager.selectedinheritanceoption = objSelectionInfo.inheritanceoptions
    End Sub
    ''' <summary>
    ''' The error state comes from this object, which RemoveAccountforModifier resets just before
    ''' calling here.
    ''' </summary>
    Private Sub GetaccountRemovePermissionDetails()
        objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objPermissionManager.SharedFolder = objSelectionInfo.SharedFolder
        objPermissionManager.lstSelectedIndex = objSelectionInfo.lstSelectedIndex
        ' Indices, not names, identify what to remove: lstSelectedIndex and SelectedAccountIndex
        ' come straight from objSelectionInfo.
        objPermissionManager.SelectedAccountIndex = objSelectionInfo.SelectedAccountIndex
        objPermissionManager.IslocalDrive = objSelectionInfo.IslocalDrive
        'Error Handling component
        objPermissionManager.ErrorDescription = Me.ErrorDescription
        objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub
    ''' <summary>
    ''' Loads the same folder and local drive flag as the remove helper, plus the accounts to add.
    ''' </summary>
    Private Sub GetaccountAddPermissionDetails()
        objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objPermissionManager.SharedFolder = objSelectionInfo.SharedFolder
        objPermissionManager.SelectedAccounts = objSelectionInfo.SelectedAccounts
        objPermissionManager.IslocalDrive = objSelectionInfo.IslocalDrive
        'Error Handling component 
        objPermissionManager.ErrorDescription = Me.ErrorDescription
        objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub
    ''' <summary>
    ''' Carries the widest set of inputs of the modifier helpers. Besides the indices and the
    ''' account list, it passes the search start and end strings and the folder level controls.
    ''' </summary>
    Private Sub GetreplaceAccountinSharesPermissionlist_Detail()
        'getting required object from PermissionManagerinfo class.
        objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objPermissionManager.lstSelectedIndex = objSelectionInfo.lstSelectedIndex
        objPermissionManager.SelectedAccountIndex = objSelectionInfo.SelectedAccountIndex
        objPermissionManager.SharedFolder = objSelectionInfo.SharedFolder
        objPermissionManager.SelectedAccounts = objSelectionInfo.SelectedAccounts

        objPermissionManager.IslocalDrive = objSelectionInfo.IslocalDrive
        objPermissionManager.SearchStartString = objSelectionInfo.SearchStartString
        objPermissionManager.SearchEndString = objSelectionInfo.SearchEndString
        ' The level settings are copied unchanged. Their meaning and ranges are decided inside the
        ' manager.
        objPermissionManager.Subfolderlevel = objSelectionInfo.Subfolderlevel
        objPermissionManager.IncludeLevels = objSelectionInfo.IncludeLevels
        objPermissionManager.ApplyonNlevel = objSelectionInfo.ApplyonNlevel
        objPermissionManager.ApplyUptoNlevel = objSelectionInfo.ApplyUptoNlevel
        objPermissionManager.ApplyafterNlevel = objSelectionInfo.ApplyafterNlevel
        'Error Handling component 
        objPermissionManager.ErrorDescription = Me.ErrorDescription
        objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub
    ''' <summary>
    ''' Loads the rights values twice: onto this object, for the branch in Updatepermissions, and
    ''' onto the manager, for the update calls themselves.
    ''' </summary>
    Private Sub Getpermissiongrantdetailsforupdation()
        'getting required object from PermissionManagerinfo class.
        objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        ' Allowpermissions and Denypermissions come from objSelectionInfo, so 0 there selects a
        ' removal branch in Updatepermissions.
        Me.Allowpermissions = objSelectionInfo.Allowpermissions
        Me.Denypermissions = objSelectionInfo.Denypermissions
        Me.Basicpermission = objSelectionInfo.Basicpermission
        ' The objSelectionInfo names SpecialAllowper and SpecialDenyper map onto SpecialBasicAllowper and
        ' SpecialBasicDenyper here.
        Me.SpecialBasicAllowper = objSelectionInfo.SpecialAllowper
        Me.SpecialBasicDenyper = objSelectionInfo.SpecialDenyper
        objPermissionManager.Allowpermissions = objSelectionInfo.Allowpermissions
        objPermissionManager.Denypermissions = objSelectionInfo.Denypermissions
        ' The inheritance and propagation flags travel only to the manager. The Short copies on
        ' this object are not refreshed here.
        objPermissionManager.Inheritenceflag = objSelectionInfo.Inheritenceflag
        objPermissionManager.Propagationflag = objSelectionInfo.Propagationflag
        objPermissionManager.SelectedAccountname = objSelectionInfo.SelectedAccountname
        objPermissionManager.SelectedAccountSid = objSelectionInfo.SelectedAccountsid
        objPermissionManager.SharedFolder = objSelectionInfo.SharedFolder
        objPermissionManager.ApplyImmediate = objSelectionInfo.ApplyImmediate
        objPermissionManager.lstSelectedIndex = objSelectionInfo.lstSelectedIndex
        objPermissionManager.SelectedAccounts = objSelectionInfo.SelectedAccounts
        objPermissionManager.IslocalDrive = objSelectionInfo.IslocalDrive
        'Error Handling component
        objPermissionManager.ErrorDescription = Me.ErrorDescription
        objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub
    ''' <summary>
    ''' Reached through StartProcess with "ApplyCAP". The share itself always gets the policy first.
    ''' Sub nodes and sub files follow only when their flags are set.
    ''' </summary>
    Public Sub ApplyCAP()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Apply Central Access Policy...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            ' No Get helper is used here, so the error state and policy inputs are passed to the
            ' manager inline.
            objPermissionManager.ErrorDescription = Me.ErrorDescription
            objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
            objPermissionManager.PolicyName = objSelectionInfo.PolicyName
            ' PolicySid is given to the manager only by this job. RevokeCAPRules passes just the
            ' name.
            objPermissionManager.PolicySid = objSelectionInfo.PolicySid
            objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList
            Me.ApplySubDirs = objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = objSelectionInfo.ApplySubFiles
            objPermissionManager.ApplyCAPtoshare()
            ' Example: ApplySubDirs True and ApplySubFiles False gives ApplyCAPtoshare, then
            ' ApplyingCAPtoSubNode, and no file pass.
            If Me.ApplySubDirs Then
                objPermissionManager.ApplyingCAPtoSubNode()
            End If
            If Me.ApplySubFiles Then
                objPermissionManager.ApplyingCAPtoSubFiles()
            End If
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' Only logs. The dialog is not closed on this path.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "ApplyCAP")
        End Try
    End Sub
    ''' <summary>
    ''' This method has no Try block, unlike most jobs. An exception leaves the method, CloseDialog
    ''' is not reached, and objSelectionInfo is not updated.
    ''' </summary>
    Public Sub RevokeCAPRules()
        ' Reached through StartProcess with "RevokeCAP".
        Me.IsErrorFreeStatus = True
        Me.ErrorDescription.Clear()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.SetTitle("Revoke Central Access Policy...")
        objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
        objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
        objProcessingDlg.GetReportTasknameTextControl.Refresh()
        objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
        objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
        objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
        objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
        objPermissionManager.ErrorDescription = Me.ErrorDescription
        objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
        objPermissionManager.PolicyName = objSelectionInfo.PolicyName
        objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList
        Me.ApplySubDirs = objSelectionInfo.ApplySubDirs
        Me.ApplySubFiles = objSelectionInfo.ApplySubFiles
        Me.RevokeCAP = objSelectionInfo.RevokeCAP
        Me.RevokeSpecifiedCAP = objSelectionInfo.RevokeSpecifiedCAP
        ' At the share level, both revoke calls can run. With RevokeCAP and RevokeSpecifiedCAP
        ' both True, the share gets RevokeCAPfromshare and then RevokeSpecifiedCAPfromshare.
        If Me.RevokeCAP Then
            objPermissionManager.RevokeCAPfromshare()
        End If
        If Me.RevokeSpecifiedCAP Then
            ' The policy name is read back from objPermissionManager, where it was set from
            ' objSelectionInfo.PolicyName a few lines up.
            objPermissionManager.RevokeSpecifiedCAPfromshare(objPermissionManager.PolicyName)
        End If
        ' Below the share, the two modes are exclusive, and the specified-policy revoke wins. With
        ' both flags True and ApplySubDirs True, only RevokingSpecifiedCAPfromSubNode runs.
        If Me.ApplySubDirs Then
            If Me.RevokeSpecifiedCAP Then
                objPermissionManager.RevokingSpecifiedCAPfromSubNode(objPermissionManager.PolicyName)
            ElseIf Me.RevokeCAP Then
                objPermissionManager.RevokingCAPfromSubNode()
            End If
        End If
        ' Sub files follow the same precedence as sub nodes, independently of ApplySubDirs.
        If Me.ApplySubFiles Then
            If Me.RevokeSpecifiedCAP Then
                objPermissionManager.RevokingSpecifiedCAPfromSubFiles(objPermissionManager.PolicyName)
            ElseIf Me.RevokeCAP Then
                objPermissionManager.RevokingCAPfromSubFiles()
            End If
        End If
        objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
        objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
        objProcessingDlg.CloseDialog()
    End Sub
    ''' <summary>
    ''' Loaded from objSelectionInfo by GrantRules, CopyRules and GrantReport before each reads it.
    ''' </summary>
    Property IncludeDescendants As Boolean
    'Copy permission
    Public Sub CopyRules()
        ' Reached through StartProcess with "COPY". It has the same stage layout as GrantRules,
        ' but uses AddPermissiontoshare and ResetExistpermissionforCopy, and its helper marks the
        ' manager as copying.
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Copy Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()

            objPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' SourceFolderName and the checked items are loaded onto this object as well. The
            ' helper sends the same objSelectionInfo values to the manager.
            Me.CheckeditemCount = objSelectionInfo.Count
            Me.SourceFolderName = objSelectionInfo.SourceFolderName
            Me.ResetAllPermissions = objSelectionInfo.ResetAllPermissions
            Me.AddwithExistAccPermissions = objSelectionInfo.AddwithExistAccPermissions
            Me.ResetExistAccPermissions = objSelectionInfo.ResetExistAccPermissions
            Me.RemoveChildExplicity = objSelectionInfo.RemoveChildExplicity
            Me.IncludeDescendants = objSelectionInfo.IncludeDescendants
            Me.AllowInheritance = objSelectionInfo.AllowInheritance
            Me.CopyInheritance = objSelectionInfo.CopyInheritance
            Me.RemoveInheritance = objSelectionInfo.RemoveInheritance
            GetPermissionCopyDetailsfor_searchselectedpath()

            ' The same precedence as in GrantRules applies: ResetAllPermissions, then
            ' AddwithExistAccPermissions, then ResetExistAccPermissions. At most one of these
            ' runs.
            If ResetAllPermissions Then
                objPermissionManager.RemoveAllExplicitPermission()
                objPermissionManager.AddPermissiontoshare()
            ElseIf AddwithExistAccPermissions Then
                objPermissionManager.AddPermissiontoshare()
            ElseIf ResetExistAccPermissions Then
                objPermissionManager.ResetExistpermissionforCopy()
            End If

            If RemoveChildExplicity Then
                objPermissionManager.RemoveExplicitPermissionfromSubNode()
            End If

            If IncludeDescendants Then
                ' As in GrantRules, all three raw share-level flags are passed through.
                objPermissionManager.ApplyPermissionOnDescendants(AddwithExistAccPermissions, ResetExistAccPermissions, ResetAllPermissions)
            End If

            ' At most one inheritance change runs, in the order Allow, Copy, Remove.
            If AllowInheritance Then
                objPermissionManager.AllowInheritance()
            ElseIf CopyInheritance Then
                objPermissionManager.CopyInheritance()
            ElseIf RemoveInheritance Then
                objPermissionManager.RemoveInheritance()
            End If
            objSelectionInfo.IsErrorFreeStatus = objPermissionManager.IsErrorFreeStatus
            objSelectionInfo.ErrorDescription = objPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' Unlike GrantRules, the Catch here only logs. objSelectionInfo keeps its earlier
            ' status, and the dialog is not closed.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "CopyRules")
        End Try
    End Sub

    ''' <summary>
    ''' Sets IsGrantActive False and IsCopyActive True, the reverse of the grant helper, on the
    ''' shared manager.
    ''' </summary>
    Private Sub GetPermissionCopyDetailsfor_searchselectedpath()
        'getting required object from PermissionManagerinfo class.
        objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        ' The copy source and the rights to copy (CopyPermission, FlagsList, SID, SelectedACE,
        ' ApplyOnTo, Rights) are what set this helper apart from the grant helper.
        objPermissionManager.SourceFolder = objSelectionInfo.SourceFolderName
        objPermissionManager.CheckedCount = objSelectionInfo.Count
        objPermissionManager.CopyPermission = objSelectionInfo.CopyPermission
        objPermissionManager.FlagsList = objSelectionInfo.Flaglist
        objPermissionManager.SID = objSelectionInfo.SID
        objPermissionManager.SelectedAccounts = objSelectionInfo.SelectedAccounts
        objPermissionManager.SharedFolderCounter = objSelectionInfo.SharedFolderCounter
        objPermissionManager.SharedFolderList = objSelectionInfo.SharedFolderList
        objPermissionManager.SelectedACE = objSelectionInfo.SelectedACE
        objPermissionManager.ApplyOnTo = objSelectionInfo.ApplyOnTo
        objPermissionManager.SearchReportName = objSelectionInfo.SearchReportName
        objPermissionManager.Rights = objSelectionInfo.Rights
        objPermissionManager.IsGrantActive = False
        objPermissionManager.IsCopyActive = True
        ' The error state comes from this object, which CopyRules resets just before calling here.
        objPermissionManager.ErrorDescription = Me.ErrorDescription
        objPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub
    ''' <summary>
    ''' Shows the modal status dialog for one task. The dialog gets this object as
    ''' DataCollectorObject and strTaskname as CallBackProcedureName.
    ''' </summary>
    Public Sub Collect(ByVal strTaskname As String)

        ' Declared As Object, which relies on Option Strict Off to allow the assignment to
        ' ProgressDialog.
        Dim statusDialog As Object = New NTFSManagerDataCom.frmStatusDialogManager
        objProcessingDlg = New NTFSManagerDataCom.StatusDialogManager
        objProcessingDlg.ProgressDialog = statusDialog
        objProcessingDlg.CallBackProcedureName = strTaskname
        objProcessingDlg.DataCollectorObject = Me
        ' ShowDialog is modal, so the lines after it run only once the dialog has closed.
        objProcessingDlg.ShowDialog()
        ' After this line, objProcessingDlg is Nothing until the next Collect call. Any job
        ' started outside a Collect dialog reaches its first dialog call with no dialog.
        objProcessingDlg = Nothing
        statusDialog = Nothing
    End Sub
    Public Function SetStausText(ByVal Foldertext As String, ByVal Processingtext As String, ByVal uitext As String) As Boolean
    End Function
End Class
