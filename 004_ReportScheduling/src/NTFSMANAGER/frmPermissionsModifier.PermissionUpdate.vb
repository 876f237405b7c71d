' Reads and rewrites NTFS access rules for the folder selected in the permissions form, and
' resolves account names to SID strings for that work. LoadUsersForFile fills shareEnum with one
' entry per access rule. ShowMatchingShare and ShowSecurityInfo load a chosen entry into the
' advanced-permission controls, and GetAppliesToText turns inheritance and propagation flags into
' the labels used there and in logs. UpdatePermissions, run by SecondActionButton, packs the
' chosen rights into a PermissionManagerinfo for PermissionAnalyser, reloads the grid, and writes
' old and new values to the log and report. The text builders share _rightsNames, _popupFolderPath
' and _currentFolderPath, so the order in which UpdatePermissions calls them matters. GetSidValue,
' GetAccountSid, CheckSessionStatus and ShowWindowsConnectionDialog form a fallback chain that may
' prompt for network credentials before retrying a lookup.
Imports System.Text
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerAnalyser

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
   Inherits System.Windows.Forms.Form
#Region " Local Variables "

#Region " Methods"

   ''' <summary>
   ''' Adds a shareEnum entry for every access rule on filepath, both explicit and inherited.
   ''' Identities are read as SecurityIdentifier so each can be translated to a name against the
   ''' server in the UNC path. The grids are refreshed only after all rules are added. Any failure
   ''' sets IsErrorFreeStatus to False and records the message instead of throwing.
   ''' </summary>
   Private Sub LoadUsersForFile(ByVal filepath As String)
      Try
         Dim objfilesecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(filepath, System.Security.AccessControl.AccessControlSections.Access)
         ' AreAccessRulesProtected is True when the rules do not inherit from the parent, so the
         ' checkbox is cleared in that case and set when inheritance is on.
         Dim access As Boolean = objfilesecurity.AreAccessRulesProtected
         If access = True Then
            SubfolderCheckBox.Checked = False
         Else
            SubfolderCheckBox.Checked = True
         End If
         ' Resolved once before the loop. For a local path such as C:\data this is an empty
         ' string, which is passed to TranslateAccountSid as is.
         Dim strServerName As String = GetServerNameFromUNCPath(filepath)
         For Each objfilesystemaccessrule As System.Security.AccessControl.FileSystemAccessRule In objfilesecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            Dim userrights As String = DomainTreeHelpers.TranslateAccountSid(objfilesystemaccessrule.IdentityReference, strServerName, _ownerSid, _ownerName)
            ' Each rule becomes its own entry, so one account with both an allow and a deny rule,
            ' or with explicit and inherited rules, appears several times in shareEnum.
            shareEnum.Add(filepath, userrights, objfilesystemaccessrule.FileSystemRights, objfilesystemaccessrule.AccessControlType, objfilesystemaccessrule.InheritanceFlags, objfilesystemaccessrule.PropagationFlags, objfilesystemaccessrule.IsInherited, objfilesystemaccessrule.IdentityReference)
         Next
         FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
      Catch ex As Exception
         IsErrorFreeStatus = False
         ErrorDescription.Add(Err.Description)
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadUsersforFile")
      End Try
   End Sub
   ''' <summary>
   ''' GetServerNameFromUNCPath method is used to Get server name from UNC path. 
   ''' </summary>
   ''' <param name="ShareFolderUNCPath">Pass ShareFolderUNCPath as string(Folder Path).</param>
   ''' <returns>String</returns> 
   Public Function GetServerNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
      ' Returns the first segment after the leading two backslashes, so \\srv\share\dir gives srv.
      ' A path not starting with \\ leaves the result empty. A Nothing argument raises in
      ' StartsWith, is logged, and also yields an empty string.
      Dim server As String = String.Empty
      Try
         If (ShareFolderUNCPath.StartsWith("\\")) Then
            server = ShareFolderUNCPath.Remove(0, 2)
            Dim arrFolder() As String
            arrFolder = Split(server, "\")
            server = arrFolder(0)
         End If
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromUNCPath")
      End Try
      Return server
   End Function
   ''' <summary>
   ''' ShowMatchingShare is used to show the detail of the matching shared folder entry.
   ''' </summary>
   ''' <param name="strUser">Provide the user name.</param>
   ''' <param name="index">Provide the index of the selected entry.</param>
   ''' <remarks></remarks>
   Private Sub ShowMatchingShare(ByVal strUser As String, ByVal index As Integer)
      ' Both the account name (an ordinal, case-sensitive String.Equals) and the stored Index must
      ' match. Only the first such entry is shown, and if none matches the panels are left
      ' unchanged.
      Try
         For i As Integer = 0 To shareEnum.Shares.Length - 1
            If (String.Equals(strUser, shareEnum.Shares(i).AccountName) And index = shareEnum.Shares(i).Index) Then
               FilterPanel.Show()
               FilterPanel.BringToFront()
               ShowSecurityInfo(shareEnum.Shares(i).sharepath, shareEnum.Shares(i).Permissions, shareEnum.Shares(i).AccessType, shareEnum.Shares(i).Isinherited, shareEnum.Shares(i).inheritanceflag, shareEnum.Shares(i).Propagationflag)
               Exit For
            End If
         Next
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSecurityInfo")
      End Try
   End Sub
   ''' <summary>
   ''' Show the security info of the specified share.
   ''' </summary>
   ''' <param name="filepath">Specify the Sharedfolder path.</param>
   ''' <remarks></remarks>
   Private Sub ShowSecurityInfo(ByVal filepath As String, ByVal Permissions As FileSystemRights, ByVal accessType As Short, ByVal Isinherited As Boolean, ByVal inheritanceFlag As Short, ByVal PropagationFlag As Short)
      ' Allow entries set the allow-side checkboxes and any other access type sets the deny side,
      ' with Isinherited passed through to the setter.
      Try
         Dim allowdenyoption As Boolean
         If accessType = AccessControlType.Allow Then
            SetAdvancedAllowStates(Permissions, Isinherited)
         Else
            SetAdvancedDenyStates(Permissions, Isinherited)
         End If

         Dim applyonto As String = GetAppliesToText(filepath, PropagationFlag, inheritanceFlag)
         ' OptionCheckBox ends up checked only for propagation values other than None (0) and
         ' InheritOnly (2), that is NoPropagateInherit (1) alone or with InheritOnly (3). For
         ' example, a rule with inheritance 3 and propagation 0 shows "This folder, subfolders and
         ' files" with the box cleared.
         If PropagationFlag = PropagationFlags.None Or PropagationFlag = PropagationFlags.InheritOnly Then
            allowdenyoption = False
         Else
            allowdenyoption = True
         End If
         ButtonsPanel.Visible = True
         cmboxRightsOption.Text = applyonto
         OptionCheckBox.Checked = allowdenyoption
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowSecurityinfo")
      End Try
   End Sub
   ''' <summary>
   ''' Get apply onto option.
   ''' </summary>
   ''' <param name="filepath">Pass user file pth.</param>
   ''' <param name="accesscontrol">Pass propagation flag.</param>
   ''' <param name="inheritanceflag">Pass inheritance flag.</param>
   ''' <returns>Apply onto option</returns>
   ''' <remarks></remarks>
   Private Function GetAppliesToText(ByVal filepath As String, ByVal accesscontrol As Short, ByVal inheritanceflag As Short) As String
      ' Uses Select Case True, so each Case is a Boolean test and the first one that holds wins.
      ' Combinations that no Case matches, such as propagation InheritOnly with inheritance None,
      ' return an empty string.
      Dim applyonto As String = String.Empty
      Dim opth As Boolean = True
      Select Case opth
         Case (inheritanceflag = InheritanceFlags.None And accesscontrol = PropagationFlags.None)
            ' With no inheritance flags the rule covers only the object itself, so the label
            ' depends on whether filepath names an existing directory. A missing or unreachable
            ' path is labelled as files.
            Dim _isDirectory As Boolean = IO.Directory.Exists(filepath)
            If _isDirectory = True Then
               applyonto = "This folder only"
            Else
               applyonto = "Files only"
            End If
         ' Worked example: ContainerInherit (1) Or ObjectInherit (2) is 3, so inheritance 3 with
         ' propagation 0 or 1 lands here. NoPropagateInherit does not change the label in any of
         ' these cases.
         Case (inheritanceflag = (InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit) And accesscontrol = PropagationFlags.None), (inheritanceflag = (InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit) And accesscontrol = PropagationFlags.NoPropagateInherit)
            applyonto = "This folder, subfolders and files"
         Case (inheritanceflag = InheritanceFlags.ContainerInherit And accesscontrol = PropagationFlags.None), (inheritanceflag = InheritanceFlags.ContainerInherit And accesscontrol = PropagationFlags.NoPropagateInherit)
            applyonto = "This folder and subfolders"
         Case (inheritanceflag = InheritanceFlags.ObjectInherit And accesscontrol = PropagationFlags.None), (inheritanceflag = InheritanceFlags.ObjectInherit And accesscontrol = PropagationFlags.NoPropagateInherit)
            applyonto = "This folder and files"
         ' Adding InheritOnly (2) removes the folder itself from the scope, so inheritance 3 with
         ' propagation 2 or 3 reads "Subfolders and files only".
         Case (inheritanceflag = (InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit) And accesscontrol = PropagationFlags.InheritOnly), (inheritanceflag = (InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit) And accesscontrol = (PropagationFlags.NoPropagateInherit Or PropagationFlags.InheritOnly))
            applyonto = "Subfolders and files only"
         Case (inheritanceflag = InheritanceFlags.ContainerInherit And accesscontrol = PropagationFlags.InheritOnly), (inheritanceflag = InheritanceFlags.ContainerInherit And accesscontrol = (PropagationFlags.NoPropagateInherit Or PropagationFlags.InheritOnly))
            applyonto = "Subfolders only"
         Case (inheritanceflag = InheritanceFlags.ObjectInherit And accesscontrol = PropagationFlags.InheritOnly), (inheritanceflag = InheritanceFlags.ObjectInherit And accesscontrol = (PropagationFlags.NoPropagateInherit Or PropagationFlags.InheritOnly))
            ' ObjectInherit with InheritOnly yields the same "Files only" label as a
            ' non-inheriting rule on a file.
            applyonto = "Files only"
      End Select
      Return applyonto
   End Function

   ''' <summary>
   ''' UpdatePermissions is used to update the permissions of users and groups. 
   ''' </summary>
   ''' <param name="sender">Triggering object</param>
   ''' <param name="e">Additional inforamation</param>
   ''' <remarks>Triggering object is used to pass additional information on events.</remarks>
   Private Sub UpdatePermissions(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondActionButton.Click
      ' Gathers either the basic or the advanced selection into infotostore and logs the old
      ' values. It then hands the selection to PermissionAnalyser.Collect, reloads the entries for
      ' the same folder, and logs and reports the new values.
      Dim infotostore As New PermissionManagerinfo
      Dim allowdenyoptionriginaltext As String = String.Empty
      Dim allowPer As System.Security.AccessControl.FileSystemRights = Nothing
      Dim denyPer As System.Security.AccessControl.FileSystemRights = Nothing
      Dim permission As String = String.Empty
      Dim finalstatus As String = String.Empty
      Try
         Dim inheritanceflag As Short
         Dim propagationflag As Short
         Dim SharefolderName As String = String.Empty
         ' Captured before shareEnum.Clear so the folder can still be passed to HandleDroppedPath
         ' after the entries are discarded.
         SharefolderName = shareEnum.Shares(0).sharepath
         _evalWarningShown = False
         ' _isLicensed is True only for the VssEvalTypeEval setting. That path goes through the
         ' count check in the Else branch before jumping back into the shared update code at
         ' PermissionUpdation.
         If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
            _isLicensed = True
         Else
            _isLicensed = False
         End If
         If _isLicensed = False Then
' Target of the GoTo from the Else branch, so both branches run the same update steps.
PermissionUpdation:
            If IsBasicAccountSelected = True Then
               infotostore.Allowpermissions = GetBasicAllowedRights()
               infotostore.Denypermissions = GetBasicDeniedRights()
               infotostore.SharedFolder = shareEnum.Shares(0).sharepath
               infotostore.SelectedAccountname = selectedaccountname
               infotostore.SelectedAccountsid = selectedaccountSid
               ' Basic changes are always stored with inheritance 3 (ContainerInherit Or
               ' ObjectInherit) and propagation 0. GetAppliesToText renders this as "This folder,
               ' subfolders and files", matching the text passed to ModifierLog.
               infotostore.Inheritenceflag = 3
               infotostore.Propagationflag = 0
               infotostore.Basicpermission = True
               infotostore.lstSelectedIndex = lstindex
               infotostore.SelectedAccountIndex = SelectedAccount
               infotostore.SpecialAllowper = IsBasicAllowDisabled()
               infotostore.SpecialDenyper = IsBasicDenyDisabled()
               ' Old values are logged before Collect runs, while shareEnum still holds the
               ' entries read before the change.
               ModifierLog("Basic Permission Change", "Old Values:", shareEnum.Shares(0).sharepath, selectedaccountname, GetBasicPermissionsBeforeUpdate(selectedaccountname), True, "This folder, Subfolders and files")
            Else
               ' inheritanceflag and propagationflag start at zero and are passed to
               ' ComputeAceFlags together with the chosen apply-onto text and the option checkbox
               ' state. Whatever they hold afterwards is stored, and is later used for the
               ' new-values applies-to text.
               ComputeAceFlags(GetSelectedApplyonto(), SharefolderName, OptionCheckBox.CheckState = Windows.Forms.CheckState.Checked, inheritanceflag, propagationflag)
               infotostore.SharedFolder = shareEnum.Shares(0).sharepath
               infotostore.SelectedAccountname = selectedaccountname
               infotostore.SelectedAccountsid = selectedaccountSid
               infotostore.Allowpermissions = GetAdvancedAllowedRights()
               infotostore.Denypermissions = GetAdvancedDeniedRights()
               infotostore.Inheritenceflag = inheritanceflag
               infotostore.Propagationflag = propagationflag
               infotostore.Basicpermission = False
               infotostore.lstSelectedIndex = lstindex
               infotostore.SelectedAccountIndex = SelectedAccount
               ModifierLog("Advanced permission Change", "Old Values:", shareEnum.Shares(0).sharepath, selectedaccountname, GetAdvancedPermissionsBeforeUpdate(lstindex), False, GetAppliesToText(shareEnum.Shares(_retryCount).sharepath, shareEnum.Shares(_retryCount).Propagationflag, shareEnum.Shares(_retryCount).inheritanceflag))
            End If
            ' IslocalDrive depends only on whether the selected tree node's full path begins with
            ' the "Local Drives" root text.
            _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString
            If _selectedNodePath.StartsWith("Local Drives") Then
               infotostore.IslocalDrive = True
            Else
               infotostore.IslocalDrive = False
            End If

            Dim objanalyser As New PermissionAnalyser
            objanalyser.BRSelectionInfoObject = infotostore
            objanalyser.Collect("Updatepermissions")
            ' The shared counter rises once per update from either branch, and it is the value the
            ' Else branch compares with EvalRestrictionvalue.
            NTFSManagerCommon.mGlob.EvalRestrictioncount = NTFSManagerCommon.mGlob.EvalRestrictioncount + 1
            objanalyser = Nothing
            shareEnum.Clear()
            HandleDroppedPath(SharefolderName)
            FillAccountGridWithDelegate(SecondaryGrid, ResultsGrid)
            If IsBasicAccountSelected = True Then
               ' Both fields are reset before BuildBasicPermissionText runs as a ModifierLog
               ' argument, so afterwards they reflect only this update. That function sets both
               ' fields only in its single-side branch. Its first branch sets only
               ' _popupFolderPath and its no-match case sets neither, so the ModifierReport below
               ' runs only after a single-side result.
               _currentFolderPath = String.Empty
               _popupFolderPath = String.Empty
               ModifierLog(Nothing, "New Values:", shareEnum.Shares(0).sharepath, selectedaccountname, BuildBasicPermissionText(), True, "This folder, Subfolders and files")
               BuildBasicPermissionText()
               If infotostore.IsErrorFreeStatus = True Then
                  finalstatus = "Task Completed Successfully"
               Else
                  finalstatus = "Task completed with the following errors."
                  finalstatus += vbCrLf
                  finalstatus += "Errors: "
                  ' Error texts are appended one after another, with no separator after the
                  ' "Errors: " prefix.
                  For Each errorText As String In infotostore.ErrorDescription
                     finalstatus += errorText
                  Next
               End If
               If (Not String.IsNullOrWhiteSpace(_popupFolderPath) And Not String.IsNullOrWhiteSpace(_currentFolderPath)) Then
                  DomainTreeHelpers.ModifierReport("Update Basic Permission", shareEnum.Shares(0).sharepath, selectedaccountname, _popupFolderPath, True, _currentFolderPath, finalstatus, "This folder, subfolders and files")
               End If
            Else
               ' Same reset as in the basic branch. AdvAllowDenyPermission, passed to ModifierLog
               ' without parentheses, is invoked there and fills the two fields.
               _currentFolderPath = String.Empty
               _popupFolderPath = String.Empty
               ModifierLog(Nothing, "New Values:", shareEnum.Shares(0).sharepath, selectedaccountname, AdvAllowDenyPermission, True, GetAppliesToText(shareEnum.Shares(0).sharepath, propagationflag, inheritanceflag))
               AdvAllowDenyPermission()
               If infotostore.IsErrorFreeStatus = True Then
                  finalstatus = "Task Completed Successfully"
               Else
                  finalstatus = "Task completed with the following errors."
                  finalstatus += vbCrLf
                  finalstatus += "Errors: "
                  For Each errorText As String In infotostore.ErrorDescription
                     finalstatus += errorText
                  Next
               End If
               If (Not String.IsNullOrWhiteSpace(_popupFolderPath) And Not String.IsNullOrWhiteSpace(_currentFolderPath)) Then
                  DomainTreeHelpers.ModifierReport("Update Advanced Permission", shareEnum.Shares(0).sharepath, selectedaccountname, _popupFolderPath, True, _currentFolderPath, finalstatus, GetAppliesToText(shareEnum.Shares(0).sharepath, propagationflag, inheritanceflag))
               End If
            End If

            infotostore = Nothing
            ThirdGrid.Rows.Clear()
            GrantsGrid.Rows.Clear()
            FilterPanel.Show()
            FilterPanel.BringToFront()
            ButtonsPanel.Visible = False
            MainPanel.Refresh()
         Else
            ' Below EvalRestrictionvalue, control jumps back to the update steps. Because
            ' _evalWarningShown is cleared at the top of every call, each blocked click shows the
            ' message box again and then exits.
            If NTFSManagerCommon.mGlob.EvalRestrictioncount < EvalRestrictionvalue Then
               GoTo PermissionUpdation
            ElseIf _evalWarningShown = False Then
               _evalWarningShown = True
               MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, "NTFS Security Manager")
               Exit Sub
            End If
         End If
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnUpdate_Click")
      End Try
   End Sub
   ''' <summary>
   ''' Get permission before update the permission.
   ''' </summary>
   ''' <param name="selectedaccountname">Pass selected account name.</param>
   ''' <returns>Allow or deny permissions</returns>
   ''' <remarks></remarks>
   Private Function GetBasicPermissionsBeforeUpdate(ByVal selectedaccountname As String) As String
      ' Scans every entry for the account, comparing names case-insensitively. It keeps only
      ' explicit rules with inheritance 3 and propagation 0 whose rights pass HasBasicRightFlags,
      ' which are rules shaped like the ones a basic update writes. AccessType 0 (Allow) goes
      ' under key 0 and any other type under key 1. The ContainsKey checks keep only the first
      ' match for each side.
      Dim permission As String = String.Empty
      Try
         ' _rightsNames is a shared field, so it is emptied first to keep values from an earlier
         ' call out of the text.
         _rightsNames.Clear()
         For i As Integer = 0 To shareEnum.Shares.Length - 1
            If String.Equals(selectedaccountname, shareEnum.Shares(i).AccountName, StringComparison.InvariantCultureIgnoreCase) Then
               If (shareEnum.Shares(i).Isinherited = False And (shareEnum.Shares(i).inheritanceflag = 3 And shareEnum.Shares(i).Propagationflag = 0 And HasBasicRightFlags(shareEnum.Shares(i).Permissions))) Then
                  If shareEnum.Shares(i).AccessType = 0 Then
                     If Not _rightsNames.ContainsKey(0) Then
                        _rightsNames.Add(0, SeparateBasicAndAdvancedPermissions(shareEnum.Shares(i).Permissions))
                     End If
                  Else
                     If Not _rightsNames.ContainsKey(1) Then
                        _rightsNames.Add(1, SeparateBasicAndAdvancedPermissions(shareEnum.Shares(i).Permissions))
                     End If
                  End If
               End If
            End If
         Next
         permission = CombineAllowAndDenyText(_rightsNames)
         GetBasicPermissionsBeforeUpdate = permission
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "permissionsBeforeUpdate")
         Return GetBasicPermissionsBeforeUpdate
      End Try
   End Function
   ''' <summary>
   ''' Get Permission before update the advance permission.
   ''' </summary>
   ''' <param name="lstSelectedIndex">Pass list selected index.</param>
   ''' <returns>Allow or Deny permissions for advanced permissions.</returns>
   ''' <remarks></remarks>
   Private Function GetAdvancedPermissionsBeforeUpdate(ByVal lstSelectedIndex As List(Of Integer)) As String
      ' Looks only at the entries whose positions are listed in lstSelectedIndex, which index
      ' shareEnum.Shares as it stood before the update. Inherited entries are skipped, and each
      ' remaining entry is filed under key 0 for Allow or key 1 for any other type, for
      ' CombineAllowAndDenyText.
      Dim permission As String = String.Empty
      Try
         _rightsNames.Clear()
         For Each j As Integer In lstSelectedIndex
            If shareEnum.Shares(j).Isinherited = False Then
               If shareEnum.Shares(j).AccessType = 0 Then
                  _rightsNames.Add(0, SeparateBasicAndAdvancedPermissions(shareEnum.Shares(j).Permissions))
               Else
                  _rightsNames.Add(1, SeparateBasicAndAdvancedPermissions(shareEnum.Shares(j).Permissions))
               End If
            End If
         Next
         permission = CombineAllowAndDenyText(_rightsNames)
         GetAdvancedPermissionsBeforeUpdate = permission
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "permissionsBeforeUpdateforAdvance")
         Return GetAdvancedPermissionsBeforeUpdate
      End Try
   End Function
   ''' <summary>
   ''' Seperate allow and deny permission.
   ''' </summary>
   ''' <param name="permissionpair">Pass permissionpair as dictionary.</param>
   ''' <returns>Retun allow and deny permissions</returns>
   ''' <remarks></remarks>
   Private Function CombineAllowAndDenyText(ByVal permissionpair As Dictionary(Of Short, String)) As String
      ' Key 0 supplies the allow text and key 1 the deny text. A missing key leaves the out value
      ' as Nothing, which VB treats as equal to String.Empty, so that side is omitted. Example:
      ' {0: Read, 1: Write} gives "Allow Permissions:Read   Deny permissions:Write   ", with three
      ' spaces after each part. An empty dictionary gives an empty string.
      Dim builder As New StringBuilder
      Dim allowpermission As String = String.Empty
      Dim allowvalue As String = String.Empty
      Dim denyvalue As String = String.Empty
      Try
         permissionpair.TryGetValue(0, allowvalue)
         If Not allowvalue = String.Empty Then
            builder.Append("Allow Permissions:").Append(allowvalue).Append("   ")
         End If
         permissionpair.TryGetValue(1, denyvalue)
         If Not denyvalue = String.Empty Then
            builder.Append("Deny permissions:").Append(denyvalue).Append("   ")
         End If
         allowpermission = builder.ToString
         CombineAllowAndDenyText = allowpermission
         Exit Function
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateAllowandDenypermission")
      End Try
   End Function
   ''' <summary>
   ''' Get Allow and deny permissions used for Get the permissions on basic permissions.
   ''' </summary>
   ''' <returns>Return allow or deny permissions</returns>
   ''' <remarks></remarks>
   Private Function BuildBasicPermissionText() As String
      ' Besides returning the log text, this sets the shared report fields. The first branch puts
      ' the combined text in _popupFolderPath only. The single-side branch stores Allow or Deny in
      ' _currentFolderPath and that side's rights in _popupFolderPath. When neither test passes,
      ' the result is empty and both fields keep their previous values. Each test calls the two
      ' rights getters afresh rather than reusing a value.
      Dim permission As String = String.Empty
      If (GetBasicAllowedRights And GetBasicDeniedRights) Then
         permission = "Allow permissions:" & GetBasicAllowedRights.ToString & "   Deny permissions:" & GetBasicDeniedRights.ToString
         _popupFolderPath = permission
      ElseIf GetBasicAllowedRights Or GetBasicDeniedRights Then
         ' Allow takes priority: the deny text is used only when the allowed rights evaluate to
         ' False.
         If GetBasicAllowedRights Then
            permission = "Allow permissions:" & GetBasicAllowedRights.ToString
            _currentFolderPath = "Allow"
            _popupFolderPath = GetBasicAllowedRights.ToString
         Else
            permission = "Deny permissions:" & GetBasicDeniedRights.ToString
            _currentFolderPath = "Deny"
            _popupFolderPath = GetBasicDeniedRights.ToString
         End If
      End If
      Return permission
   End Function
   ''' <summary>
   ''' Get allow or deny permissions used for Get the permissions on advanced permissions.
   ''' </summary>
   ''' <returns>Retunr allow or deny permissions</returns>
   ''' <remarks></remarks>
   Private Function AdvAllowDenyPermission() As String
      ' Same shape as BuildBasicPermissionText, but fed by the advanced rights getters, and it
      ' fills the same two report fields.
      Dim permission As String = String.Empty
      If (GetAdvancedAllowedRights And GetAdvancedDeniedRights) Then
         permission = "Allow permissions:" & GetAdvancedAllowedRights.ToString & "   Deny permissions:" & GetAdvancedDeniedRights.ToString
         _popupFolderPath = permission
      ElseIf GetAdvancedAllowedRights Or GetAdvancedDeniedRights Then
         If GetAdvancedAllowedRights Then
            permission = "Allow permissions:" & GetAdvancedAllowedRights.ToString
            _currentFolderPath = "Allow"
            _popupFolderPath = GetAdvancedAllowedRights.ToString
         Else
            permission = "Deny permissions:" & GetAdvancedDeniedRights.ToString
            _currentFolderPath = "Deny"
            _popupFolderPath = GetAdvancedDeniedRights.ToString
         End If
      End If
      Return permission
   End Function
   ''' <summary>
   ''' Get Allow and deny permission
   ''' </summary>
   ''' <returns>Allow or Deny permission or both.</returns>
   ''' <remarks></remarks>
   Private Function GetBasicPermissionState() As String
      ' Classifies the basic selection as Both, Allow, Deny or an empty string, using the same And
      ' and Or tests as BuildBasicPermissionText.
      Dim allowdeny As String = String.Empty
      If (GetBasicAllowedRights And GetBasicDeniedRights) Then
         allowdeny = "Both"
      ElseIf GetBasicAllowedRights Or GetBasicDeniedRights Then
         If GetBasicAllowedRights Then
            allowdeny = "Allow"
         Else
            allowdeny = "Deny"
         End If
      End If
      Return allowdeny
   End Function
   ''' <summary>
   ''' Get AdvAllowDeny permission.
   ''' </summary>
   ''' <returns>Allow or Deny permissions</returns>
   ''' <remarks></remarks>
   Private Function GetAdvancedPermissionState() As String
      ' When the Or test passes, the result is Allow if the allowed rights evaluate to True and
      ' Deny otherwise. There is no Both result here, and the result is an empty string when the
      ' Or test fails.
      Dim allowdeny As String = String.Empty
      If GetAdvancedAllowedRights Or GetAdvancedDeniedRights Then
         If GetAdvancedAllowedRights Then
            allowdeny = "Allow"
         Else
            allowdeny = "Deny"
         End If
      End If
      Return allowdeny
   End Function
   ''' <summary>
   ''' Get SID value for user validation.
   ''' </summary>
   ''' <param name="username">Username used to find Sid</param>
   ''' <param name="path">Pass the file path</param>
   ''' <returns>Return SID based on combination of AD, Server and computer user.</returns>
   ''' <remarks></remarks>
   Public Function GetSidValue(ByVal username As String, ByVal path As String) As String
      Dim sid As String = String.Empty
      Dim SSid As String = String.Empty
      Try
         _objectPath = GetServerNameFromUNCPath(path)
         sid = GetAccountSid(username, _objectPath)
         If Not sid = Nothing Then
            SSid = sid
         Else
            _objectPath = GetServerNameFromAccount(username)
            sid = GetAccountSid(username, _objectPath)
            If Not sid = Nothing Then
               SSid = sid
            Else
               _objectPath = Environment.MachineName
               If Not _objectPath = Nothing Then
                  sid = GetAccountSid(username, _objectPath)
                  If Not sid = Nothing Then
                     SSid = sid
                  End If
               End If
            End If
         End If
      Catch ex As Exception
         ' Failures set the form's IsErrorFreeStatus to False and add the message to
         ' ErrorDescription only once; an empty string is then returned.
         IsErrorFreeStatus = False
         If Not ErrorDescription.Contains(Err.Description) Then
            ErrorDescription.Add(Err.Description)
         End If
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetSidValue")
      End Try
      Return SSid
   End Function
   ''' <summary>
   ''' Get domain name.
   ''' </summary>
   ''' <param name="Accountname">Pass Accountname</param>
   ''' <returns>Return domain name</returns>
   ''' <remarks></remarks>
   Private Function GetDomainNameFromAccount(ByVal Accountname As String) As String
      Dim domain As String = String.Empty
      Try
         If Accountname.IndexOf("\") > 0 Then
            Dim arrFolder() As String
            arrFolder = Split(Accountname, "\")
            domain = arrFolder(0)
         End If
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDomainNameFromAccount")
      End Try
      Return domain
   End Function
   ''' <summary>
   ''' GetServerNameFromAccount method is used to Get server name from Account. 
   ''' </summary>
   ''' <param name="Accountname">Pass Accountname as string(Folder Path).</param>
   ''' <returns>String</returns> 
   Public Function GetServerNameFromAccount(ByVal Accountname As String) As String
      Dim server As String = String.Empty
      Try
         Dim arrFolder() As String
         arrFolder = Split(Accountname, "\")
         server = arrFolder(0)
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromAccount")
      End Try
      Return server
   End Function
   ''' <summary>
   ''' Get account SID
   ''' </summary>
   ''' <param name="username">Pass the user name.</param>
   ''' <param name="systemname">Pass the system name</param>
   ''' <returns>Account sid</returns>
   ''' <remarks></remarks> 
   Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
      ' Uses the two-call LookupAccountName pattern. The first call reports the needed SID buffer
      ' size in cbSid and the domain length in sDomain, the buffer is allocated with AllocHGlobal,
      ' and the second call fills it. ConvertSidToStringSid yields the S-1-... text form, and both
      ' unmanaged buffers are freed after use. An empty result means no SID was found.
      Dim cbSid As Integer = Nothing
      Dim sDomain As Integer = Nothing
      Dim peUse As Int32
      Dim sid As IntPtr
      Dim ptrSid As IntPtr
      Dim fisession As Boolean
      Dim sidstring As IntPtr
      Dim strSid As String = String.Empty
      Dim builder As New System.Text.StringBuilder
      Dim domainname As String
      Try
         Dim isallowed As Boolean = LookupAccountName(systemname, username, ptrSid, cbSid, domainname, sDomain, peUse)
         sid = Marshal.AllocHGlobal(cbSid)
         builder.EnsureCapacity(sDomain)
         domainname = sDomain
         isallowed = LookupAccountName(systemname, username, sid, cbSid, domainname, sDomain, peUse)
         If isallowed Then
            If ConvertSidToStringSid(sid, sidstring) Then
               strSid = Marshal.PtrToStringAuto(sidstring)
               Marshal.FreeHGlobal(sidstring)
            End If
         End If
         Marshal.FreeHGlobal(sid)
         If strSid = "" Then
            If strSid = "" Then
               ' Only when the first lookup yields nothing is the remote session checked using
               ' connectionprocessflag, which may prompt for credentials. The lookup is repeated
               ' only if the registry path on systemname is then reachable.
               fisession = CheckSessionStatus(systemname, connectionprocessflag)
               If fisession = True Then
                  If IsRegistryAccessAllowed(systemname, DEFAULT_REGISTRY_PATH) Then
                     domainname = Nothing
                     isallowed = LookupAccountName(systemname, username, ptrSid, cbSid, domainname, sDomain, peUse)
                     sid = Marshal.AllocHGlobal(cbSid)
                     builder.EnsureCapacity(sDomain)
                     domainname = sDomain
                     isallowed = LookupAccountName(systemname, username, sid, cbSid, domainname, sDomain, peUse)
                     If isallowed Then
                        If ConvertSidToStringSid(sid, sidstring) Then
                           strSid = Marshal.PtrToStringAuto(sidstring)
                           Marshal.FreeHGlobal(sidstring)
                        End If
                     End If
                     Marshal.FreeHGlobal(sid)
                  End If

               End If
            End If
         End If
      Catch ex As Exception
         WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetAccountSid")
      End Try
      Return strSid
   End Function

   ''' <summary>
   ''' Check the session status for the specified server.
   ''' </summary>
   ''' <param name="servername">Specify the server name.</param>
   ''' <param name="ispowerexport">Power exporter true or false.</param> 
   ''' <remarks></remarks>
   Public Function CheckSessionStatus(ByVal servername As String, ByVal ispowerexport As String) As Boolean
      ' When ispowerexport is "Y", an unreachable registry leads to the Windows connection dialog,
      ' and the result follows that dialog. With any other value only the registry test counts and
      ' no prompt is shown. Exceptions are shown in a message box rather than logged.
      Dim IsConnect As Boolean = False
      Try
         If ispowerexport = "Y" Then
            If IsRegistryAccessAllowed(servername, DEFAULT_REGISTRY_PATH) Then
               IsConnect = True
            Else
               If ShowWindowsConnectionDialog(0, servername) Then
                  IsConnect = True
               Else
                  IsConnect = False
               End If
            End If
         Else
            If IsRegistryAccessAllowed(servername, DEFAULT_REGISTRY_PATH) Then
               IsConnect = True
            End If
         End If
      Catch ex As Exception
         MessageBox.Show(ex.Message, "Checkconenctionstatus")
      End Try
      Return IsConnect
   End Function
   ''' <summary>
   ''' Establish the connection for the specified server.
   ''' </summary>
   ''' <param name="handle">Specify the hwnd of calling application.</param>
   ''' <param name="Servername">Specify the server name.</param>
   ''' <returns>IsConnected (true or false).</returns> 
   ''' <remarks></remarks>
   Public Function ShowWindowsConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
      ' Builds a disk-type NETRESOURCE for \\Servername. If the registry path there is not
      ' reachable, WNetAddConnection3 is called with flags 9, CONNECT_UPDATE_PROFILE (1) plus
      ' CONNECT_INTERACTIVE (8), so Windows may show its credential prompt owned by handle; a
      ' handle of 0 gives no owner window. A non-zero return becomes a Win32Exception, and the
      ' catch forcibly cancels the connection and reports False. When the registry is already
      ' reachable, True is returned with no dialog.
      Dim NewNr As New NTFSManagerCommon.Utilities.NETRESOURCE()
      Dim IsConnected As Boolean = False
      Dim network As String = String.Empty
      Dim nRetCode As Integer
      Dim applicationName As String
      Try
         network = "\\" + Servername
         NewNr.dwType = 1 ' RESOURCETYPE_DISK
         NewNr.lpRemoteName = network
         applicationName = DEFAULT_REGISTRY_PATH
         If Not IsRegistryAccessAllowed(Servername, applicationName) Then
            'Show Common Windows Connection Dialog box
            nRetCode = WNetAddConnection3(CType(handle, IntPtr), NewNr, Nothing, Nothing, 9) ' CONNECT_INTERACTIVE Or CONNECT_UPDATE_PROFILE
            ThrowOnWinError(nRetCode)
            IsConnected = True
         Else
            IsConnected = True
         End If
      Catch ex As Exception
         nRetCode = WNetCancelConnection2(network, 0, True)
         IsConnected = False
      End Try
      Return IsConnected
   End Function
   ''' <summary>
   ''' Zero means success for the WNet calls. Any other code becomes a Win32Exception carrying the
   ''' system message for that code.
   ''' </summary>
   Private Sub ThrowOnWinError(ByVal UnmanagedErrorMessage As Integer)
      If Not UnmanagedErrorMessage = 0 Then
         Throw New Win32Exception(UnmanagedErrorMessage)
      End If
   End Sub
#End Region

#End Region

End Class
End Namespace
