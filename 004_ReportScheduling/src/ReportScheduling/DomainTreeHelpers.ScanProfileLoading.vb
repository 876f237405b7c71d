' Fills Windows Forms tree views with the domains and computers of a named scan profile. It also
' reads a report's host input settings from the schedule database and runs the scan-profile
' dialogs that refresh a profile combo box. The public Load functions wrap private list builders:
' each shows a wait cursor, freezes form painting with LockWindowUpdate and raises the shared
' Processing flag, then undoes all three in its exit path even after an error. Domain loading puts
' a "Searching computers..." placeholder child under each domain, and computer loading later
' removes a domain's first child and adds the computers, so the domain load has to run first.
' Errors are logged through WriteToLog and come back as a False or zero result.
Option Strict Off
Option Explicit On
Namespace ReportScheduling
    Partial Module DomainTreeHelpers
        ''' <summary>
        ''' True while LoadDomainsForProfile or LoadComputersForProfile is rebuilding the tree. Both
        ''' set it back to False in their exit paths, including after an error.
        ''' </summary>
        Public Processing As Boolean

        ''' <summary>
        ''' Adds one top-level node with an empty key, labelled "Enterprise - " and an uppercased
        ''' caption. Four resource names, matched case-insensitively, map to fuller captions, and
        ''' any other name is uppercased as it stands; for example "users" gives "Enterprise - USERS
        ''' AND GROUPS". Returns True only when a node was added.
        ''' </summary>
        Public Function AddRootTreeNode(ByRef objTreeview As System.Windows.Forms.TreeView, ByVal strInternalResourceName As String, ByRef RootNodeReference As System.Windows.Forms.TreeNode, Optional ByVal strNodeImage As Object = "net") As Boolean
            On Error GoTo Err_Renamed
            ' Cleared first so the caller gets Nothing on every path that adds no node, including
            ' the error path.
            RootNodeReference = Nothing
            Dim blnReturn As Boolean = False
            ' A Nothing tree or a blank or whitespace-only name adds nothing and returns False.
            If objTreeview IsNot Nothing And Not ISEmpty(Trim$(strInternalResourceName)) Then
                If UCase$(strInternalResourceName) = UCase$("SystemInfos") Then
                    RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase$("SystemInfo"), strNodeImage, strNodeImage)
                ElseIf UCase$(strInternalResourceName) = UCase$("Registrys") Then
                    RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase$("Registry"), strNodeImage, strNodeImage)
                ElseIf UCase$(strInternalResourceName) = UCase$("Users") Then
                    RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase$("Users and Groups"), strNodeImage, strNodeImage)
                ElseIf UCase$(strInternalResourceName) = UCase$("Resources") Then
                    RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase$("Shares and Resources"), strNodeImage, strNodeImage)
                Else
                    RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase$(strInternalResourceName), strNodeImage, strNodeImage)
                End If
                blnReturn = True
            End If
Exit_Renamed:
            AddRootTreeNode = blnReturn
            Exit Function
Err_Renamed:
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "AddRootTreeNode")
            blnReturn = False
            Resume Exit_Renamed
        End Function


        ''' <summary>
        ''' Clears the whole tree, optionally adds a bold, highlighted root for the data handler's
        ''' current resource, then delegates to LoadProfileDomainList and returns its result.
        ''' </summary>
        Public Function LoadDomainsForProfile(ByVal strProfileName As String, ByRef objTreeview As System.Windows.Forms.TreeView, ByVal blnLoadOnlyDomains As Boolean, Optional ByVal blnAddRootNode As Boolean = True, Optional ByVal strNodeImage As String = "computers") As Boolean
            On Error GoTo Err_Renamed
            Dim ProfileNode As System.Windows.Forms.TreeNode = Nothing
            LoadDomainsForProfile = False
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            objTreeview.Refresh()
            ' LockWindowUpdate is given the handle of the form that hosts the tree, so the whole
            ' form stops repainting until LockWindowUpdate(0) runs in the exit path.
            Dim treeViewHandle As System.IntPtr = objTreeview.FindForm.Handle
            LockWindowUpdate(treeViewHandle.ToInt32)
            Processing = True
            objTreeview.Nodes.Clear()
            objTreeview.ImageList = My.Forms.MainForm.img16by16
            If blnAddRootNode Then
                ' The root always uses the "favorites" image, whatever strNodeImage holds;
                ' strNodeImage is only passed on for the domain nodes.
                If AddRootTreeNode(objTreeview, StartupHelpers.GObj_DataHandler.GStr_Resource, ProfileNode, "favorites") Then
                    ProfileNode.ForeColor = SystemColors.Highlight
                    ProfileNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                    ProfileNode.Text += ""
                End If
            End If
            ' blnAddRootNode is passed on so the list builder knows whether to nest the domains
            ' under Nodes(0), the root that was just added.
            LoadDomainsForProfile = LoadProfileDomainList(strProfileName, objTreeview, blnLoadOnlyDomains, blnAddRootNode, strNodeImage)
            ' Expanding the root shows the domain children, and selecting it makes it the tree's
            ' current node once loading ends.
            If blnAddRootNode = True Then
                ProfileNode.Expand()
                objTreeview.SelectedNode = ProfileNode
            End If
Exit_Renamed:
            ' Resume Next keeps the cleanup running even if one step fails, so painting, the
            ' cursor and Processing are always restored.
            On Error Resume Next
            LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Processing = False
            Exit Function
Err_Renamed:
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadDomainsForProfile")
            Resume Exit_Renamed
        End Function

        ''' <summary>
        ''' Creates and initializes a ScanProfile with the application path and an error-log path,
        ''' then asks it for the profile's domain list as a late-bound array. Each domain becomes a
        ''' node, either under the root or at top level. Returns True whenever a list comes back,
        ''' even an empty one, which adds no nodes.
        ''' </summary>
        Private Function LoadProfileDomainList(ByVal strProfileName As String, ByRef objTreeview As System.Windows.Forms.TreeView, ByVal blnLoadOnlyDomains As Boolean, ByVal blnAddRootNode As Boolean, ByVal strNodeImage As String) As Boolean
            On Error GoTo Err_Renamed
            Dim blnReturn As Boolean
            Dim objProfileNode As System.Windows.Forms.TreeNode
            Dim ProfileindxList As Integer
            Dim DomainScanProfile As NTFSManagerDomainScanner.ScanProfile
            Dim objProfileDomains As Object = Nothing, ProfileDomainNames As Object = Nothing

            blnReturn = False
            DomainScanProfile = New NTFSManagerDomainScanner.ScanProfile

            If DomainScanProfile.Initialize(NTFSManagerCommon.mGlob.CurrentPath("", True), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "2.2.00") Then

                If DomainScanProfile.GetProfileDomainList(strProfileName, objProfileDomains, ProfileDomainNames) Then
                    If Not IsNothing(objProfileDomains) Then
                        ' UBound on the late-bound array drives the loop; a three-domain list runs
                        ' indices 0 to 2.
                        For ProfileindxList = 0 To UBound(objProfileDomains)
                            If blnAddRootNode Then
                                ' Nodes.Item(0) is the root that LoadDomainsForProfile added just
                                ' after clearing the tree.
                                objProfileNode = objTreeview.Nodes.Item(0).Nodes.Add("", objProfileDomains(ProfileindxList), strNodeImage, strNodeImage)
                            Else
                                objProfileNode = objTreeview.Nodes.Add("", objProfileDomains(ProfileindxList), strNodeImage, strNodeImage)
                            End If
                            ' In full mode each domain gets one placeholder child that
                            ' LoadProfileComputerList later removes. In domains-only mode the
                            ' node's Name is set to its text instead, so the domain can be looked
                            ' up by key.
                            If Not blnLoadOnlyDomains Then
                                ' The ContainsKey check keeps the placeholder from being added
                                ' more than once to a node.
                                If Not objProfileNode.Nodes.ContainsKey("Searching computers...") Then objProfileNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                            Else
                                objProfileNode.Name = objProfileNode.Text
                            End If
                        Next
                        blnReturn = True
                    End If
                End If
            End If
Exit_Renamed:
            ' References are dropped on both the success and the error path, because the error
            ' handler resumes here.
            If Not IsNothing(objProfileDomains) Then objProfileDomains = Nothing
            DomainScanProfile = Nothing
            LoadProfileDomainList = blnReturn
            Exit Function
Err_Renamed:
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadProfileDomainList")
            blnReturn = False
            Resume Exit_Renamed
        End Function

        ''' <summary>
        ''' Uses the same wait cursor, paint lock and Processing handling as the domain load. It
        ''' does not clear the tree; it only fills the given domain node.
        ''' </summary>
        Public Function LoadComputersForProfile(ByVal strProfileName As String, ByRef objTreeview As System.Windows.Forms.TreeView, ByRef DomainNode As System.Windows.Forms.TreeNode, Optional ByVal blnSetSelectedNodeImage As Boolean = True, Optional ByVal strNodeImage As String = "greencomputer") As Boolean
            On Error GoTo Err_Renamed
            Dim blnReturn As Boolean = False
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            objTreeview.ImageList = My.Forms.MainForm.img16by16
            objTreeview.Refresh()
            Dim treeViewHandle As System.IntPtr = objTreeview.FindForm.Handle
            LockWindowUpdate(treeViewHandle.ToInt32)
            Processing = True
            blnReturn = LoadProfileComputerList(strProfileName, objTreeview, DomainNode, blnSetSelectedNodeImage, strNodeImage)
Exit_Renamed:
            On Error Resume Next
            Processing = False
            LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            LoadComputersForProfile = blnReturn
            Exit Function
Err_Renamed:
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadComputersForProfile")
            Resume Exit_Renamed
        End Function

        ''' <summary>
        ''' Takes the domain name from DomainNode's text, or an empty string when DomainNode is
        ''' Nothing. Asks GetComputerListForScanProfile for the profile's computers in that domain,
        ''' then either replaces the placeholder with computer nodes or turns it into a "no servers"
        ''' marker. blnSetSelectedNodeImage is an Object and is converted with CBool for each node.
        ''' </summary>
        Private Function LoadProfileComputerList(ByVal strProfileName As String, ByRef objTreeview As System.Windows.Forms.TreeView, ByRef DomainNode As System.Windows.Forms.TreeNode, ByVal blnSetSelectedNodeImage As Object, ByVal strNodeImage As String) As Boolean
            On Error GoTo Err_Renamed
            Dim blnReturn As Boolean
            Dim objComputerNode As System.Windows.Forms.TreeNode
            Dim ProfileindxList As Integer
            Dim DomainScanProfile As NTFSManagerDomainScanner.ScanProfile
            Dim strDomainName As String
            Dim ProfileComputerNames As Object = Nothing, objProfileComputerNames As Object = Nothing
            strDomainName = ""
            blnReturn = False
            If Not DomainNode Is Nothing Then strDomainName = DomainNode.Text
            DomainScanProfile = New NTFSManagerDomainScanner.ScanProfile
            If DomainScanProfile.Initialize(NTFSManagerCommon.mGlob.CurrentPath("", True), NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "2.2.00") Then
                ' Called only after ScanProfile.Initialize succeeds; if it fails, the tree is left
                ' untouched and the function returns False.
                GetComputerListForScanProfile(strProfileName, strDomainName, ProfileComputerNames, objProfileComputerNames)
                If Not IsNothing(ProfileComputerNames) Then
                    ' Expects the first child to be the placeholder left by the domain load.
                    ' Removing it before the loop keeps only real computers under the domain.
                    objTreeview.Nodes.Remove(DomainNode.FirstNode)
                    For ProfileindxList = 0 To UBound(ProfileComputerNames)
                        ' The key is "D" + domain text + "\" + raw computer name, and the visible
                        ' text is uppercased. For domain "CORP" and computer "srv01", the key is
                        ' "DCORP\srv01" and the text "SRV01".
                        objComputerNode = DomainNode.Nodes.Add("D" + DomainNode.Text + "\" & ProfileComputerNames(ProfileindxList), UCase(ProfileComputerNames(ProfileindxList)), strNodeImage, strNodeImage)
                        If CBool(blnSetSelectedNodeImage) Then objComputerNode.SelectedImageKey = "greencomputersel"
                    Next
                    blnReturn = True
                Else
                    ' When no list comes back, the placeholder is kept but relabelled. Both the
                    ' domain and the child switch to error images, and the function returns False.
                    DomainNode.FirstNode.Text = "No Servers/Workstations found"
                    DomainNode.ImageKey = "domainerror"
                    DomainNode.FirstNode.ImageKey = "computererror"
                End If
            End If
Exit_Renamed:
            If Not IsNothing(ProfileComputerNames) Then ProfileComputerNames = Nothing
            LoadProfileComputerList = blnReturn
            Exit Function
Err_Renamed:
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadProfileComputerList")
            Resume Exit_Renamed
        End Function


        ''' <summary>
        ''' Shows the profile manager dialog. On Apply it returns the profile's IsDirty flag and
        ''' reports the applied name. The "IsMissing" default marks an omitted optional argument:
        ''' varNewlyAppliedProfileName is written only when the caller passed one, and it is reset
        ''' to "" first, so any result other than Apply leaves it empty.
        ''' </summary>
        Public Function InvokeScanProfileMgr(ByVal dialogButtons As NTFSManagerCommon.ScanProfileDialogStyleEnum, ByRef dialogResult As NTFSManagerCommon.ScanProfileDialogResultEnum, Optional ByRef objProfilesCombo As System.Windows.Forms.ComboBox = Nothing, Optional ByVal strCurrentlyAppliedProfileName As String = "IsMissing", Optional ByRef varNewlyAppliedProfileName As String = "IsMissing") As Boolean
            On Error GoTo Err_Renamed
            Dim objNewProfile As Object = Nothing, dlgReturnValue As Boolean
            dlgReturnValue = False
            If Not varNewlyAppliedProfileName = "IsMissing" Then varNewlyAppliedProfileName = ""
            dialogResult = ShowProfileManagerDialog(dialogButtons, objNewProfile, 1)
            If dialogResult = NTFSManagerCommon.ScanProfileDialogResultEnum.spDialogResultApply Then
                ' objNewProfile is late-bound, so ProfileName and IsDirty are resolved at run time
                ' on whatever object the dialog returned.
                If Not varNewlyAppliedProfileName = "IsMissing" Then varNewlyAppliedProfileName = objNewProfile.ProfileName
                dlgReturnValue = objNewProfile.IsDirty
            End If
            ' When a combo is given, it is reloaded from the saved profiles and a selection is
            ' restored: the new profile if it changed, otherwise the previously applied one.
            If Not objProfilesCombo Is Nothing Then
                LoadSavedProfiles(objProfilesCombo)
                If dlgReturnValue Then
                    objProfilesCombo.Text = objNewProfile.ProfileName
                Else
                    If Not ISEmpty(Trim$(strCurrentlyAppliedProfileName)) Then
                        ' If the previously applied name is not in the reloaded list, the first
                        ' entry is selected and True is returned, telling the caller the selection
                        ' changed even though no profile was applied.
                        If Not IsItemPresentInList(objProfilesCombo, strCurrentlyAppliedProfileName, Nothing) Then
                            objProfilesCombo.SelectedIndex = 0
                            dlgReturnValue = True
                        Else
                            objProfilesCombo.Text = strCurrentlyAppliedProfileName
                        End If
                    End If
                End If
            End If
Exit_Renamed:
            objNewProfile = Nothing
            InvokeScanProfileMgr = dlgReturnValue
            Exit Function
Err_Renamed:
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "InvokeScanProfileMgr")
            Resume Exit_Renamed
        End Function
        ''' <summary>
        ''' Opens the scan profile dialog to create or edit a profile. A new profile passes Nothing
        ''' as the name, and an edit passes the current name. Any other disposition skips the
        ''' dialog, so fDialogResult keeps its default and is not treated as Apply. Unlike
        ''' InvokeScanProfileMgr, an Apply here returns True whether or not anything changed.
        ''' </summary>
        Public Function InvokeScanProfileDialog(ByRef objProfilesCombo As System.Windows.Forms.ComboBox, ByVal strCurrentlyAppliedProfileName As String, ByVal creationDisposition As NTFSManagerCommon.ScanProfileCreationDispositionEnum, ByRef strNewlyAppliedProfileName As String, Optional ByVal spFlags As Integer = 1) As Boolean
            Dim fDialogResult As NTFSManagerCommon.ScanProfileDialogResultEnum
            On Error GoTo Err_Renamed
            Dim objNewProfile As Object = Nothing, dlgReturnValue As Boolean
            dlgReturnValue = False
            ' Reset to Nothing so a cancelled or skipped dialog reports no new profile name.
            strNewlyAppliedProfileName = Nothing
            If creationDisposition = NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then
                fDialogResult = ShowScanProfileDialog(creationDisposition, Nothing, objNewProfile, spFlags)
            ElseIf creationDisposition = NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then
                fDialogResult = ShowScanProfileDialog(creationDisposition, strCurrentlyAppliedProfileName, objNewProfile, spFlags)
            End If
            If fDialogResult = NTFSManagerCommon.ScanProfileDialogResultEnum.spDialogResultApply Then
                strNewlyAppliedProfileName = objNewProfile.ProfileName
                dlgReturnValue = True
            End If
            ' The combo refresh and fallback selection work the same way as in
            ' InvokeScanProfileMgr.
            If Not objProfilesCombo Is Nothing Then
                LoadSavedProfiles(objProfilesCombo)
                If dlgReturnValue Then
                    objProfilesCombo.Text = objNewProfile.ProfileName
                Else
                    If Not ISEmpty(Trim$(strCurrentlyAppliedProfileName)) Then
                        If Not IsItemPresentInList(objProfilesCombo, strCurrentlyAppliedProfileName, Nothing) Then
                            objProfilesCombo.SelectedIndex = 0
                            dlgReturnValue = True
                        Else
                            objProfilesCombo.Text = strCurrentlyAppliedProfileName
                        End If
                    End If
                End If
            End If
Exit_Renamed:
            objNewProfile = Nothing
            InvokeScanProfileDialog = dlgReturnValue
            Exit Function
Err_Renamed:
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "InvokeScanProfileDialog")
            Resume Exit_Renamed
        End Function

        ''' <summary>
        ''' Reads the host input option, profile name and profile type for a report, and optionally
        ''' one task, from tblReportHostInputSettings. blnFromSchedule selects the TempScheduleInfo
        ''' store instead of Schedule. When no row matches or a step fails, it returns 0,
        ''' strProfileName stays Nothing and ProfileType stays spTypeUnknown; only the first
        ''' matching row is read.
        ''' </summary>
        Public Function GetReportHostInputOption(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As NTFSManagerCommon.ScanProfileTypeEnum) As Short
            On Error GoTo Err_Renamed
            Dim Connection As Object, Recordset As Object, ConnectionOpened As Boolean, RecordsetOpened As Boolean, Query As String, strWhereClause As String, ReturnValue As Short
            Dim TableResName As String = String.Empty, ScheduleTable As String

            Connection = Nothing
            Recordset = Nothing
            ConnectionOpened = False
            RecordsetOpened = False

            strProfileName = Nothing
            ProfileType = NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown

            ' With the MDB back end the store resolves to a database name and the table has no
            ' prefix. Other back ends use SingleSQLDbName plus a table-name prefix from
            ' GetTableResName.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If blnFromSchedule Then
                    ScheduleTable = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
                Else
                    ScheduleTable = StartupHelpers.GObj_DataHandler.DbName("Schedule")
                End If
            Else
                If blnFromSchedule Then
                    ScheduleTable = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                    TableResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
                Else
                    ScheduleTable = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")
                    TableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
                End If
            End If

            ' For a prefix P the table becomes "[PtblReportHostInputSettings]". With MDB,
            ' TableResName stays String.Empty, which gives "[tblReportHostInputSettings]".
            Query = "[" + TableResName + "tblReportHostInputSettings]"

            ' The filter values are built into the SQL text through Quotes. The TaskName condition
            ' is added only when a task name is given, so an empty task matches every task of the
            ' report.
            strWhereClause = " WHERE [Report Name] = " + Quotes(strReportName)

            If Not ISEmpty(strTaskName) Then
                strWhereClause += " And [TaskName] = " + Quotes(strTaskName)
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Connection = CreateObject("ADODB.Connection")
                ConnectionOpened = OpenConnection(Connection, ScheduleTable)

                If ConnectionOpened Then
                    Recordset = CreateObject("ADODB.Recordset")
                    ' A forward-only, read-only cursor is enough because only the first row is
                    ' read.
                    RecordsetOpened = OpenRecordSet(Recordset, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " + Query + strWhereClause, Connection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                End If
            Else
                ConnectionOpened = OpenDBConnectionEx(Connection, ScheduleTable)

                If ConnectionOpened Then
                    RecordsetOpened = OpenRecordsetEx(Connection, Recordset, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " + Query + strWhereClause)
                End If
            End If
            ReturnValue = 0

            If ConnectionOpened Then
                If RecordsetOpened Then
                    If Not Recordset.EOF Then
                        ' With Option Strict Off, these field values are converted implicitly to
                        ' Short, String and the enum type.
                        ReturnValue = Recordset("Host Input Option").Value
                        strProfileName = Recordset("Profile Name").Value
                        ProfileType = Recordset("Profile Type").Value
                    End If

                    ' The close helpers are chosen by back end, matching how the recordset and
                    ' connection were opened above.
                    If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(Recordset, True)
                    Else
                        CloseRecordsetEx(Recordset)
                    End If
                End If

                If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(Connection)
                Else
                    CloseDBConnectionEx(Connection)
                End If
            End If
Exit_Renamed:
            GetReportHostInputOption = ReturnValue
            ' The exit path closes the recordset and connection again, so they are also released
            ' when an error jumps here before the normal close.
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(Recordset, True)
            Else
                CloseRecordsetEx(Recordset)
            End If

            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(Connection)
            Else
                CloseDBConnectionEx(Connection)
            End If

            Exit Function
Err_Renamed:
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportHostInputOption")
            Resume Exit_Renamed
        End Function
    End Module
End Namespace
