' Changes NTFS access rules on shared files and directories. It sets or replaces allow and deny
' rules for a selected account, turns inherited rules into explicit ones or drops them, records
' which directories have children, and applies the rules listed in CopyPermission to every share.
' Most routines follow the same order: read the Access section with GetAccessControl, note in
' _inheritanceEnabled whether rules are protected, change the security object, write it back, then
' hand the path and that flag to ApplyInheritanceToPath. The fields _fileInfo, _fileSecurity,
' _directoryInfo, _directorySecurity, _accountSid and _inheritanceEnabled are shared working state
' that each routine overwrites, so one routine's values do not carry over into the next. Most
' routines catch their own exceptions: they set IsErrorFreeStatus to False, add the message to
' ErrorDescription once, and log through mGlob.WriteToLog, so callers learn of failures from those
' members rather than from an exception.
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon


Partial Public Class PermissionManager

#Region "Variables"

    ''Variables used for the current item of the permission list

    ''used to Add Permission

    ''Used to hold the path and account sid
#End Region

#Region "PersisteSpecialDenyPermissions For File"
    ''Added to copy Special deny Permissions To the existing users Deny Permissions
    Private Sub PersistSpecialDenyPermissionForFile(ByVal ShareItem As String)

        ' SelAcount holds an index into mGlob.shareEnum.Shares, taken from lstSelectedIndex for
        ' each pass of the loop.
        Dim SelAcount As Integer = 0
        Dim countPermStructcopy As Integer
        Try
            ' Each selected entry is handled on its own, and the file's ACL is read again on every
            ' pass. A rule written in one pass is therefore already part of the security object
            ' read in the next.
            For countPermStructcopy = 0 To lstSelectedIndex.Count - 1
                SelAcount = lstSelectedIndex(countPermStructcopy)

                ' An entry qualifies when AccessType is 1 (the value AccessControlType.Deny has),
                ' it is not inherited, and its mask does not fully contain FullControl,
                ' ReadAndExecute, Write or Delete. For example, a mask of ReadData alone (1)
                ' qualifies: 1 And ReadAndExecute (131241) gives 1, not 131241. A mask containing
                ' every Write bit does not qualify.
                If (mGlob.shareEnum.Shares(SelAcount).AccessType = 1) And Not (mGlob.shareEnum.Shares(SelAcount).Isinherited = True) AndAlso Not ((mGlob.shareEnum.Shares(SelAcount).Permissions And FileSystemRights.FullControl) = FileSystemRights.FullControl Or (mGlob.shareEnum.Shares(SelAcount).Permissions And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Or (mGlob.shareEnum.Shares(SelAcount).Permissions And FileSystemRights.Write) = FileSystemRights.Write Or (mGlob.shareEnum.Shares(SelAcount).Permissions And FileSystemRights.Delete) = FileSystemRights.Delete Or (mGlob.shareEnum.Shares(SelAcount).Permissions And 0) <> 0) Then
                    ' _fileInfo is the object whose SetAccessControl writes the changed rules back
                    ' to the same ShareItem path.
                    _fileInfo = New System.IO.FileInfo(ShareItem)

                    'First get the FileSecurity object that contains the Files's current security settings
                    _fileSecurity = System.IO.File.GetAccessControl(ShareItem, System.Security.AccessControl.AccessControlSections.Access)

                    ' Protected access rules mean the file does not inherit from its parent. The
                    ' flag is captured before any write so that ApplyInheritanceToPath can be
                    ' given the file's original inheritance state afterwards.
                    If _fileSecurity.AreAccessRulesProtected Then
                        Me._inheritanceEnabled = False
                    Else
                        Me._inheritanceEnabled = True
                    End If

                    ' Entries whose mask equals one of these three exact values are skipped, and
                    ' nothing is written for them.
                    If Not (mGlob.shareEnum.Shares(SelAcount).Permissions = 268435456 Or mGlob.shareEnum.Shares(SelAcount).Permissions = -536805376 Or mGlob.shareEnum.Shares(SelAcount).Permissions = -1610612736) Then
                        ' The rule is made for SelectedAccountSid, not for the entry's own
                        ' account. The entry contributes only its mask, inheritance flags and
                        ' propagation flags, so its deny rights are copied onto the selected
                        ' account.
                        _accountSid = Me.SelectedAccountSid.ToString
                        ' The rule's inheritance and propagation flags are taken as stored on the
                        ' entry, not forced to None as the basic file routines do.
                        Dim objAcRule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), mGlob.shareEnum.Shares(SelAcount).Permissions, mGlob.shareEnum.Shares(SelAcount).inheritanceflag, mGlob.shareEnum.Shares(SelAcount).Propagationflag, AccessControlType.Deny)

                        ' AddAccessRule keeps whatever deny rules the account already has and adds
                        ' these rights to them; the Update routines use ModifyAccessRule Set
                        ' instead, which replaces the account's rules.
                        _fileSecurity.AddAccessRule(objAcRule)

                        ' Nothing on disk changes until this call, so an exception thrown before
                        ' it leaves the file as it was.
                        _fileInfo.SetAccessControl(_fileSecurity)
                        ' Inheritance is only reapplied when the path is not on a local drive.
                        ' This same check guards the call in each Update routine.
                        If Me.IslocalDrive = False Then
                            ApplyInheritanceToPath(ShareItem, Me._inheritanceEnabled)
                        End If

                    End If

                End If
            Next
        Catch ex As Exception
            ' An exception ends the whole loop, so selected entries after the failing one are not
            ' processed.
            Me.IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "PersistSpecialDenypermissionsforFile")

        End Try

    End Sub

#End Region


#Region "Update Basic Permission for Directory"
    ''' <summary>
    ''' Makes Allowpermissions the selected account's allow rule on a directory, inherited by
    ''' subfolders and files.
    ''' </summary>
    Private Sub UpdateBasicAllowPermissionForDir(ByVal ShareItem As String)

        ' The status text is set only after the ACL read succeeds, so a path that cannot be read
        ' goes straight to the catch block without a status update.
        Try
            _directoryInfo = New System.IO.DirectoryInfo(ShareItem)

            'First get the DirectorySecurity object that contains the file's/folder's current security settings
            _directorySecurity = System.IO.Directory.GetAccessControl(ShareItem, System.Security.AccessControl.AccessControlSections.Access)

            ' Captured before the write so that ApplyInheritanceToPath receives the directory's
            ' original protection state.
            If _directorySecurity.AreAccessRulesProtected Then

                Me._inheritanceEnabled = False
            Else
                Me._inheritanceEnabled = True
            End If

            SetStausTextnew(ShareItem, SelectedAccountname, "Updating allow permissions for the selected account...", "")
            _accountSid = SelectedAccountSid.ToString
            ' ContainerInherit with ObjectInherit and PropagationFlags.None makes the rule apply
            ' to the folder itself, all subfolders and all files below it.
            Dim objAcRule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), Allowpermissions, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow)
            ' AccessControlModification.Set removes the account's existing Allow rules in this ACL
            ' and adds this one. The account ends up with exactly Allowpermissions, not the union
            ' with what it had before.
            _directorySecurity.ModifyAccessRule(AccessControlModification.Set, objAcRule, True)

            ' The change is in memory only until this write.
            _directoryInfo.SetAccessControl(_directorySecurity)
            If Me.IslocalDrive = False Then
                ' Remote paths get the captured inheritance state reapplied. Local paths skip this
                ' step.
                ApplyInheritanceToPath(ShareItem, Me._inheritanceEnabled)
            End If

        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            ' The routine name and module arguments are passed in the reverse order from the other
            ' routines in this class.
            mGlob.WriteToLog(Err.Number, Err.Description, "UpdateBasicAllowpermissionforDir", "DataCom-Permission Manager")

        End Try
    End Sub
#End Region

#Region "Update Basic Permission for File"
    ''' <summary>
    ''' Works like the directory allow routine, but on a single file.
    ''' </summary>
    Private Sub UpdateBasicAllowPermissionForFile(ByVal ShareItem As String)

        Try

            ' Only _fileInfo's SetAccessControl persists the change, so it must point at the same
            ' path that was read below.
            _fileInfo = New System.IO.FileInfo(ShareItem)

            'First get the FileSecurity object that contains the Files's current security settings
            _fileSecurity = System.IO.File.GetAccessControl(ShareItem, System.Security.AccessControl.AccessControlSections.Access)

            If _fileSecurity.AreAccessRulesProtected Then
                Me._inheritanceEnabled = False
            Else
                Me._inheritanceEnabled = True
            End If

            SetStausTextnew(ShareItem, SelectedAccountname, "Updating allow permissions for the selected account...", "")

            _accountSid = SelectedAccountSid.ToString
            ' InheritanceFlags.None is used because a file has no children to pass the rule down
            ' to.
            Dim objAcRule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), Allowpermissions, Security.AccessControl.InheritanceFlags.None, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow)
            ' Set replaces every Allow rule the account has on the file with this single rule
            ' built from Allowpermissions.
            _fileSecurity.ModifyAccessRule(AccessControlModification.Set, objAcRule, True)


            _fileInfo.SetAccessControl(_fileSecurity)
            ' Only paths off the local drive have inheritance reapplied after the write.
            If Me.IslocalDrive = False Then
                ApplyInheritanceToPath(ShareItem, Me._inheritanceEnabled)
            End If
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "UpdateBasicAllowpermissionforFile", "DataCom-Permission Manager")

        End Try

    End Sub
#End Region


#Region "Update Basic Permission for Folder"
    ''' <summary>
    ''' Makes Denypermissions the selected account's deny rule on a directory, inherited by
    ''' subfolders and files.
    ''' </summary>
    Private Sub UpdateBasicDenyPermissionForDir(ByVal ShareItem As String)
        Try

            _directoryInfo = New System.IO.DirectoryInfo(ShareItem)

            'First get the DirectorySecurity object that contains the file's/folder's current security settings
            _directorySecurity = System.IO.Directory.GetAccessControl(ShareItem, System.Security.AccessControl.AccessControlSections.Access)

            ' The protection state is read before the change and handed to ApplyInheritanceToPath
            ' after it.
            If _directorySecurity.AreAccessRulesProtected Then

                Me._inheritanceEnabled = False
            Else
                Me._inheritanceEnabled = True
            End If


            SetStausTextnew(ShareItem, SelectedAccountname, "Updating deny permissions for the selected account...", "")

            _accountSid = SelectedAccountSid.ToString
            ' The flags match the allow version for directories: the rule covers the folder, its
            ' subfolders and its files. Only the rights and the Deny type differ.
            Dim objAcRule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), Denypermissions, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or Security.AccessControl.InheritanceFlags.ObjectInherit, Security.AccessControl.PropagationFlags.None, Security.AccessControl.AccessControlType.Deny)
            ' Set with a Deny rule removes the account's existing Deny rules and leaves its Allow
            ' rules untouched.
            _directorySecurity.ModifyAccessRule(System.Security.AccessControl.AccessControlModification.Set, objAcRule, True)

            ' Persisting here is required before ApplyInheritanceToPath, which works from the path
            ' and not from this in-memory object.
            _directoryInfo.SetAccessControl(_directorySecurity)

            If Me.IslocalDrive = False Then
                ApplyInheritanceToPath(ShareItem, Me._inheritanceEnabled)

            End If

        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "UpdateBasicDenypermissionforDir", "DataCom-Permission Manager")

        End Try
    End Sub
#End Region

#Region "Update Basic Permission for File"
    ''' <summary>
    ''' Makes Denypermissions the selected account's only deny rule on a single file.
    ''' </summary>
    Private Sub UpdateBasicDenyPermissionForFile(ByVal ShareItem As String)

        Try

            _fileInfo = New System.IO.FileInfo(ShareItem)
            ' Only the Access section is read, so the owner, group and audit parts are neither
            ' read nor rewritten.
            _fileSecurity = System.IO.File.GetAccessControl(ShareItem, System.Security.AccessControl.AccessControlSections.Access)

            If _fileSecurity.AreAccessRulesProtected Then
                Me._inheritanceEnabled = False
            Else
                Me._inheritanceEnabled = True
            End If

            SetStausTextnew(ShareItem, SelectedAccountname, "Updating deny permissions for the selected account...", "")

            _accountSid = SelectedAccountSid.ToString
            ' A file rule carries no inheritance or propagation flags.
            Dim objAcRule As New FileSystemAccessRule(New SecurityIdentifier(_accountSid), Me.Denypermissions, Security.AccessControl.InheritanceFlags.None, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Deny)

            ' Existing Deny rules for the account are replaced, and its Allow rules stay as they
            ' are.
            _fileSecurity.ModifyAccessRule(AccessControlModification.Set, objAcRule, True)
            _fileInfo.SetAccessControl(_fileSecurity)

            ' Only non-local paths have inheritance reapplied.
            If Me.IslocalDrive = False Then
                ApplyInheritanceToPath(ShareItem, Me._inheritanceEnabled)

            End If
        Catch ex As Exception
            Me.IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number, Err.Description, "UpdateBasicDenypermissionforFile", "DataCom-Permission Manager")

        End Try


    End Sub
#End Region

#Region "CopyPermissionChange"
    ''' <summary>
    ''' Turns the inherited rules on SharedFolder into explicit rules and stops inheritance from the
    ''' parent. The same steps are used for a directory and for a file.
    ''' </summary>
    Public Sub CopyinheritanceforModifier()

        ' Declared outside the Try so it can hold the path used in every message below.
        Dim Sharepathdir As String = String.Empty
        Try

            Sharepathdir = SharedFolder

            SetStausTextnew(Sharepathdir, "", "Copying inheritance...", "")

            ' Any path that is not an existing directory is treated as a file. A missing path
            ' therefore fails in File.GetAccessControl and is reported by the catch block.
            If System.IO.Directory.Exists(SharedFolder) Then

                'First get the DirectorySecurity object that contains the file's/folder's current security settings
                _directorySecurity = System.IO.Directory.GetAccessControl(Sharepathdir, System.Security.AccessControl.AccessControlSections.Access)

                'If inheritance is currently enabled we can't copy it.
                If Not _directorySecurity.AreAccessRulesProtected Then

                    'if not then set the copy parameter to true and disable
                    _directorySecurity.SetAccessRuleProtection(True, True)

                    ' After this write, the rules that were inherited are stored as explicit
                    ' entries on the directory.
                    System.IO.Directory.SetAccessControl(Sharepathdir, _directorySecurity)

                    ' The ACL is read back from disk because the stored rules, now explicit, may
                    ' no longer be in canonical order, and the object in memory would not show
                    ' that.
                    _directorySecurity = System.IO.Directory.GetAccessControl(Sharepathdir, System.Security.AccessControl.AccessControlSections.Access)

                    ' Canonical order puts explicit deny before explicit allow, and both before
                    ' inherited entries. CanonicalizeDacl runs only when the re-read ACL breaks
                    ' that order, and the result is written a second time.
                    If Not _directorySecurity.AreAccessRulesCanonical Then
                        CanonicalizeDacl(_directorySecurity)

                        'resave the rules
                        System.IO.Directory.SetAccessControl(Sharepathdir, _directorySecurity)
                    End If
                Else
                    ' A directory that is already protected has no inherited rules to copy, so
                    ' this is recorded as a failure rather than treated as done.
                    IsErrorFreeStatus = False

                    If Not ErrorDescription.Contains("Unable to Copy the Inherited permissions for the Directory " & Sharepathdir) Then
                        ErrorDescription.Add("Unable to Copy the Inherited permissions for the Directory " & Sharepathdir)
                    End If

                    mGlob.WriteToLog(0, "Unable to Copy the Inherited permissions for the Directory " & Sharepathdir, "DataCom-Permission Manager", "CopyInheritanceforModifier")

                End If
            Else


                    'First get the FileSecurity object that contains the Files's current security settings
                    _fileSecurity = System.IO.File.GetAccessControl(Sharepathdir, System.Security.AccessControl.AccessControlSections.Access)

                    'If inheritance is currently enabled we can't copy it.
                    If Not _fileSecurity.AreAccessRulesProtected Then
                        'if not then set the copy parameter to true and disable
                        _fileSecurity.SetAccessRuleProtection(True, True)

                        ' The copied rules become explicit entries on the file, as in the
                        ' directory branch.
                        System.IO.File.SetAccessControl(Sharepathdir, _fileSecurity)

                        ' Re-read for the same reason as for directories: the stored order decides
                        ' whether a second write is needed.
                        _fileSecurity = System.IO.File.GetAccessControl(Sharepathdir, System.Security.AccessControl.AccessControlSections.Access)

                        ' A second write happens only when CanonicalizeDacl had to reorder the
                        ' rules.
                        If Not _fileSecurity.AreAccessRulesCanonical Then
                            CanonicalizeDacl(_fileSecurity)

                            'resave the rules
                            System.IO.File.SetAccessControl(Sharepathdir, _fileSecurity)
                        End If

                    Else
                        ' A file that is already protected is reported like a directory. The
                        ' ErrorDescription text says Directory while the log text says file.
                        IsErrorFreeStatus = False

                        If Not ErrorDescription.Contains("Unable to Copy the Inherited permissions for the Directory " & Sharepathdir) Then
                            ErrorDescription.Add("Unable to Copy the Inherited permissions for the Directory " & Sharepathdir)
                        End If

                        mGlob.WriteToLog(0, "Unable to Copy the Inherited permissions for the file" & Sharepathdir, "DataCom-Permission Manager", "CopyInheritanceforModifier")
                    End If

                End If

        Catch ex As Exception
            ' Any exception, including a missing path, ends here without changing the ACL further.
            Me.IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CopyinheritanceforModifier")
        End Try
    End Sub

    ''' <summary>
    ''' Applies RemoveSelectedShareInheritance to SharedFolder.
    ''' </summary>
    Public Sub RemoveinheritanceforModifier()

        RemoveSelectedShareInheritance(SharedFolder)

    End Sub


    ''' <summary>
    ''' Stops sharepath from inheriting from its parent and discards the inherited entries, keeping
    ''' only explicit ones.
    ''' </summary>
    Public Sub RemoveSelectedShareInheritance(ByVal sharepath As String)

        Dim SharepathInd As String = String.Empty

        Try

            SharepathInd = sharepath

            SetStausTextnew(SharepathInd, "", "Removing inheritance...", "")

            ' A path that is neither an existing directory nor an existing file matches neither
            ' branch, so nothing is written and no error is recorded.
            If System.IO.Directory.Exists(SharepathInd) Then

                ''If sharepathInd is Directory

                'First get the DirectorySecurity object that contains the file's/folder's current security settings
                _directorySecurity = System.IO.Directory.GetAccessControl(SharepathInd, System.Security.AccessControl.AccessControlSections.Access)

                'If inheritance is currently enabled we need to disable it.
                If Not _directorySecurity.AreAccessRulesProtected Then

                    ' The second argument False drops inherited rules instead of copying them.
                    ' This is the difference from CopyinheritanceforModifier.
                    _directorySecurity.SetAccessRuleProtection(True, False)

                    ' The write happens only when inheritance was on, so an already protected
                    ' directory is left untouched.
                    System.IO.Directory.SetAccessControl(SharepathInd, _directorySecurity)

                End If


            ElseIf System.IO.File.Exists(SharepathInd) Then

                ''If sharePathind is a file
                'Get the FileSecurity object that contains the Files's current security settings
                _fileSecurity = System.IO.File.GetAccessControl(SharepathInd, System.Security.AccessControl.AccessControlSections.Access)

                'If inheritance is currently enabled we need to disable it.

                If Not _fileSecurity.AreAccessRulesProtected Then

                    ' For a file, the inherited entries are likewise dropped rather than kept as
                    ' explicit rules.
                    _fileSecurity.SetAccessRuleProtection(True, False)

                    ' Skipped when the file was already protected, which leaves its ACL as it is.
                    System.IO.File.SetAccessControl(SharepathInd, _fileSecurity)

                End If

            End If

        Catch ex As Exception
            ' The error message, not the exception, is what callers see through ErrorDescription.
            IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)

            End If

            ' Logged under RemoveinheritanceforModifier even when the routine was called directly
            ' with another path.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveinheritanceforModifier")

        End Try
    End Sub
    ''To Allow Inheritance
    Public Sub AllowinheritanceforModifier()

        ' Unlike the other inheritance routines, this one has no catch block of its own, so errors
        ' from ApplyInheritanceToPath reach the caller.
        SetStausTextnew(SharedFolder, "", "Allowing inheritance...", "")
        ' Passing True asks ApplyInheritanceToPath to turn inheritance on for SharedFolder.
        Me.ApplyInheritanceToPath(SharedFolder, True)

    End Sub


#End Region

#Region "CollectShareDescendentDetails"

    ''' <summary>
    ''' Rebuilds ShareDescentdetails from scratch, with one entry for each directory in
    ''' SharedFolderList.
    ''' </summary>
    Public Sub collectShareDescendentDetails()
        ' Clearing before the loop keeps entries from an earlier run from mixing with this one.
        Me.ShareDescentdetails.Clear()
        Try
            For Each Sharepath In Me.SharedFolderList
                ' A share that fails is recorded and the next share is still checked.
                CollectDescendantDetails(Sharepath, "collectShareDescendentDetails")
            Next

        Catch ex As Exception
            ' Only logged, with no change to IsErrorFreeStatus. Failures for single shares are
            ' handled inside CollectDescendantDetails.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "collectShareDescendentDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Records a single folder using the same rules as the share loop. Its messages are logged
    ''' under this routine's name.
    ''' </summary>
    Public Sub CollectFolderDescendantDetails(ByVal Folderpath As String)
        CollectDescendantDetails(Folderpath, "CollectFolderDescendantDetails")
    End Sub

    ''' <summary>
    ''' Stores whether Folderpath has descendants. A missing path or a failure is recorded in
    ''' IsErrorFreeStatus and ErrorDescription and logged under strRoutine.
    ''' </summary>
    Private Sub CollectDescendantDetails(ByVal Folderpath As String, ByVal strRoutine As String)

        ' Files and missing paths are handled separately below, so only existing directories add
        ' an entry.
        Try

            ' A directory counts as having descendants when it directly contains at least one
            ' subdirectory or file. Only the top level is listed.
            If System.IO.Directory.Exists(Folderpath) Then
                ' Example: a folder holding one file and no subfolders gives objDirInfo.Length 0
                ' and objFileInfo.Length 1, so True is stored. An empty folder stores False.
                Dim objDirInfo As String() = System.IO.Directory.GetDirectories(Folderpath)
                Dim objFileInfo As String() = System.IO.Directory.GetFiles(Folderpath)

                ' Subdirectories are checked first, but either kind of child gives the same True
                ' entry.
                If objDirInfo.Length > 0 Then
                    Me.ShareDescentdetails.add(True, Folderpath)

                ElseIf objFileInfo.Length > 0 Then
                    Me.ShareDescentdetails.add(True, Folderpath)


                Else

                    ' False is stored only when both lists are empty.
                    Me.ShareDescentdetails.add(False, Folderpath)

                End If

                ' Clearing the arrays has no effect on the stored entry.
                objDirInfo = Nothing
                objFileInfo = Nothing
            ElseIf System.IO.File.Exists(Folderpath) Then

            Else
                ' A path that exists as neither a file nor a directory is reported. A file path is
                ' skipped quietly, with no entry and no error.
                Me.IsErrorFreeStatus = False

                If Not ErrorDescription.Contains(Folderpath & " not found") Then
                    ErrorDescription.Add(Folderpath & " not found")
                End If
                ' No exception has been raised at this point, so the message text, not Err.Number,
                ' carries the meaning.
                mGlob.WriteToLog(Err.Number, Folderpath & " not found", "DataCom-Permission Manager", strRoutine)

            End If

        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", strRoutine)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up sharepath in ShareDescentdetails and reports whether any matching entry says it has
    ''' descendants. It returns False when no entry matches, so collectShareDescendentDetails must
    ''' run first.
    ''' </summary>
    Private Function IsDescendentExist(ByVal sharepath As String) As Boolean
        Try

            Dim descendentExists As Boolean = False

            ' Linear scan with an exact, case-sensitive String.Equals. A path that differs only in
            ' case or in a trailing separator does not match.
            For indxRef As Integer = 0 To Me.ShareDescentdetails.Descendentdetails.Length - 1
                If String.Equals(sharepath, Me.ShareDescentdetails.Descendentdetails(indxRef).path) Then

                    ' The first True match stops the scan. A False match keeps scanning, so if a
                    ' path was recorded twice, any True entry decides the result.
                    If Me.ShareDescentdetails.Descendentdetails(indxRef).iscontaindescendents = True Then
                        descendentExists = True
                        Exit For
                    Else
                        descendentExists = False
                    End If

                End If
            Next indxRef

            ' Returns False when the list is empty or no path matches.
            Return descendentExists

        Catch ex As Exception
            ' The exception is only logged, and the function returns Boolean's default value,
            ' False.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "IsdescendentExist")
        End Try
    End Function
#End Region

#Region "AddPermissiontoShare"
    ''' <summary>
    ''' Applies the CopyPermission rules to every path in SharedFolderList. Directories go to
    ''' AddnewPermissiontoDirectory with the domain check on, and files go to
    ''' ApplyPermissionsToFile.
    ''' </summary>
    Public Sub AddPermissiontoshare()
        Try

            ' _currentFolder is shared state read by AddnewPermissiontoDirectory for its status
            ' text, so it must be set before that call.
            For Each Sharepath In Me.SharedFolderList
                ''To Check whether the shared path is file or folder.

                _currentFolder = Sharepath

                ' The status is set once per share. For directories, AddnewPermissiontoDirectory
                ' updates it again for each account.
                SetStausTextnew(_currentFolder, "", "Applying new permissions to the target share's existing permissions...", "")


                ' Directories are tested first, so a path that exists as a directory is never
                ' passed to the file routine.
                If System.IO.Directory.Exists(Sharepath) Then
                    AddnewPermissiontoDirectory(Sharepath, True)

                ElseIf System.IO.File.Exists(Sharepath) Then

                    ApplyPermissionsToFile(Sharepath, True)
                Else
                    ' A missing share is recorded and the loop continues with the next share.
                    Me.IsErrorFreeStatus = False

                    If Not ErrorDescription.Contains(Sharepath & " not found") Then
                        ErrorDescription.Add(Sharepath & " not found")
                    End If
                    mGlob.WriteToLog(Err.Number, Sharepath & " not found", "DataCom-Permission Manager", "ApplyPermissiontoshare")
                End If
            Next

        Catch ex As Exception
            ' Only an exception that escapes the called routines ends the loop early.
            Me.IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If

            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyPermissiontoshare")

        End Try
    End Sub

#Region "Apply new PermissionOnExisting Access- Directory"
    ''' <summary>
    ''' Builds one rule from each checked CopyPermission row and adds it to pathdir's ACL.
    ''' CopyPermission, SID and FlagsList are read at the same index, so their rows must stay in
    ''' step.
    ''' </summary>
    Public Sub AddnewPermissiontoDirectory(ByVal pathdir As String, ByVal CheckTrust As Boolean)

        ' The per-call fields are reset so that rights, flags or access type from a previous call
        ' cannot leak into this one.
        Me.ApplyPermissions.Clear()
        _accountName = Nothing

        _rights = Nothing
        _accessControlType = AccessControlType.Allow

        Me._inheritanceFlags = Nothing
        Me._propagationFlags = Nothing

        Try

            Dim osplit As String
            Dim Strsplittemp As String
            Dim spliCount As Integer
            Dim spliCount1 As Integer
            Dim objAcRule As FileSystemAccessRule
            Dim objAddinheritance As System.IO.DirectoryInfo

            objAddinheritance = New System.IO.DirectoryInfo(pathdir)

            'First get the DirectorySecurity object that contains the file's/folder's current security settings
            _directorySecurity = System.IO.Directory.GetAccessControl(pathdir, System.Security.AccessControl.AccessControlSections.Access)

            ' The original protection state is captured once for the whole call and applied to the
            ' path after every row has been processed.
            If _directorySecurity.AreAccessRulesProtected Then

                Me._inheritanceEnabled = False
            Else
                Me._inheritanceEnabled = True
            End If

            ' _itemIndex is a class field, so the loop position is shared state while this runs.
            _itemCount = Me.CopyPermission.Items.Count

            For _itemIndex = 0 To _itemCount - 1

                If Me.CopyPermission.Items(_itemIndex).Checked = True Then

                    ' The existence test is on _currentPath, not pathdir. It decides whether the
                    ' flags come from FlagsList or are forced to None.
                    If System.IO.Directory.Exists(_currentPath) Then

                        SetStausTextnew(_currentFolder, Me.CopyPermission.Items(_itemIndex).Text, "Applying new permissions to the target share's existing permissions...", "")

                        ' The SID comes from the SID list at the same index as the checked
                        ' CopyPermission row.
                        _accountSid = Me.SID.Items(_itemIndex).Text

                        ' Column 0 of FlagsList holds the inheritance flags and column 1 the
                        ' propagation flags. Both are converted implicitly from text.
                        Me._inheritanceFlags = Me.FlagsList.Items(_itemIndex).Text
                        Me._propagationFlags = Me.FlagsList.Items(_itemIndex).SubItems(1).Text

                    Else
                        SetStausTextnew(_currentFolder, Me.CopyPermission.Items(_itemIndex).Text, "Applying new permissions to the target share's existing permissions...", "")

                        _accountSid = Me.SID.Items(_itemIndex).Text

                        ' When _currentPath is not a directory, the rule carries no inheritance,
                        ' as for a file.
                        Me._inheritanceFlags = System.Security.AccessControl.InheritanceFlags.None
                        Me._propagationFlags = System.Security.AccessControl.PropagationFlags.None
                    End If


                    ' An empty SID cannot form a SecurityIdentifier, so the row is reported and
                    ' skipped instead of throwing.
                    If Not (_accountSid = String.Empty) Then
                        ' When CheckTrust is set and both domain checks fail, a warning is added
                        ' and logged. The rule is still applied, and IsErrorFreeStatus is not
                        ' changed.
                        If CheckTrust AndAlso Not IsAccountInSameDomain(pathdir, Me.CopyPermission.Items(_itemIndex).Text) AndAlso (Not CheckUserAndShareDomain(pathdir, Me.CopyPermission.Items(_itemIndex).Text)) Then
                            ' Added without a Contains check, so the same warning can appear once
                            ' per row and per share.
                            ErrorDescription.Add("The domains for the share path """ + pathdir + """ and the user name """ + Me.CopyPermission.Items(_itemIndex).Text + """ are different. The account will be displayed as SID " + "only if the appropriate trust relationship does not exist between the domains. ")
                            mGlob.WriteToLog(Err.Number, "The domains for the share path """ + pathdir + """ and the user name """ + Me.CopyPermission.Items(_itemIndex).Text + """ are different. The account will be displayed as SID " + "only if the appropriate trust relationship does not exist between the domains. ", "DataCom-Permission Manager", "AddnewPermissiontoDirectory")
                        End If
                        ' Column 1 holds the access type text. It is passed to SetAccessType
                        ' before the rule is built, and _accessControlType starts at Allow for
                        ' this call.
                        SetAccessType(Me.CopyPermission.Items(_itemIndex).SubItems(1).Text)
                        ' Column 2 holds the comma-separated permission names. Trim removes spaces
                        ' only from the two ends of the whole string.
                        osplit = Trim(Me.CopyPermission.Items(_itemIndex).SubItems(2).Text)

                        Me._rights = Nothing
                        ' ApplyPermissions is rebuilt for each row, so the rights of one account
                        ' never add to the next.
                        Me.ApplyPermissions.Clear()
                        ''Splitting Permission Selection 

                        Dim arrList As String() = osplit.Split(","c)
                        ' Split keeps the space after each comma, so only the first name lacks a
                        ' leading space. Example: "Read, Write" splits to "Read" and " Write", and
                        ' the prefix turns the first into " Read" so that every entry has the same
                        ' form.
                        Strsplittemp = " " + arrList(0)
                        Me.ApplyPermissions.Add(Strsplittemp)

                        spliCount = arrList.Length

                        For spliCount1 = 1 To spliCount - 1
                            Me.ApplyPermissions.Add(arrList(spliCount1))

                        Next

                        ' _rights was cleared above and is read right after this call, so
                        ' CollectPermissionsforCopy must leave the row's rights in _rights.
                        Me.CollectPermissionsforCopy()
                        objAcRule = New FileSystemAccessRule(New SecurityIdentifier(_accountSid), Me._rights, Me._inheritanceFlags, Me._propagationFlags, Me._accessControlType)

                        ' _directorySecurity is the single object read before the loop, so each
                        ' row's rule is added to the same in-memory ACL.
                        AddPermissionToDirectory(objAcRule, _directorySecurity, objAddinheritance)

                    Else
                        ' Reported with no duplicate check, and the loop moves on to the next row.
                        Me.IsErrorFreeStatus = False
                        Me.ErrorDescription.Add("Unable to add the account " + Me.CopyPermission.Items(_itemIndex).Text + " to the directory " + pathdir + " permission list")

                        mGlob.WriteToLog(Err.Number, "Unable to add the account " + Me.CopyPermission.Items(_itemIndex).Text + " to the directory " + pathdir + " permission list", "DataCom-Permission Manager", "ApplynewPermissiontoDirectory")

                    End If
                End If
            Next

            ' Runs after all rows and is not restricted to non-local drives, unlike in the Update
            ' routines. It is skipped if an exception ends the loop.
            ApplyInheritanceToPath(pathdir, Me._inheritanceEnabled)
        Catch ex As Exception
            ' An exception in one row stops the remaining rows, and inheritance is not reapplied
            ' for this path.
            Me.IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AddnewPermissiontoDirectory")
        End Try
    End Sub

#End Region

#End Region

End Class
