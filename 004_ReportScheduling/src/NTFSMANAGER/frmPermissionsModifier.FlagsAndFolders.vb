' Builds the permission editor's folder tree and turns the "apply onto" choice into NTFS
' inheritance and propagation flags. For flags, the combo box text from GetSelectedApplyonto goes
' to ComputeAceFlags, which calls GetselectedInheritenceflag and GetselectedPropagationflag; the
' latter also calls CollectPropagationflag. For the tree, shares and custom paths become nodes
' with a "#FOLDER#" placeholder child, and EnumerateFolders runs GetFolders and then AddFileNodes
' under the progress dialog. These methods share the form's RootNode, _folderPath,
' mobjProcessingDialog and IsDirectoryEnumerated, and they check the dialog's cancel state for
' each item.
Option Strict Off
Imports System.IO
Imports System.Security.AccessControl
Imports System.Windows.Forms.TreeView
Imports System.Drawing
Imports System.String
Imports Microsoft.Win32

Imports NTFSManagerCommon.mGlob
Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

#Region "Permissions Modifier Properties"



#End Region

#Region "Enumerate user accounts"

    ''' <summary>
    ''' Opens HKLM on the given host and tries to open the subkey read-only. It returns True
    ''' whenever both calls finish without an exception, even when the subkey does not exist,
    ''' because OpenSubKey then returns Nothing. Any exception gives False.
    ''' </summary>
    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
        Dim rk As Microsoft.Win32.RegistryKey
        IsRegistryAccessAllowed = False
        Try
            Using baseKey As RegistryKey = RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, strHostName)
                rk = baseKey.OpenSubKey(Registrypath, False)
                ' The key is closed only when it was found, so a missing key still counts as
                ' allowed.
                If rk IsNot Nothing Then rk.Close()
            End Using
            IsRegistryAccessAllowed = True
        Catch ex As Exception
            Dim lngErrorCode As Long
            Dim strErrorDesc As String

            lngErrorCode = Err.Number
            strErrorDesc = Err.Description
            ' Inside the Catch, Err holds the exception's number and description. For number 5 the
            ' description is replaced with an access-denied message that names the host; otherwise
            ' the host name is appended to the existing description.
            If Err().Number = 5 Then
                strErrorDesc = "Access is Denied for" & Space(1) & strHostName
            Else
                strErrorDesc += strHostName
            End If

            IsRegistryAccessAllowed = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' A path that is a directory goes to LoadUsersForDirectory, and an existing file goes to
    ''' LoadUsersForFile. A path that is neither is ignored without any message.
    ''' </summary>
    Private Sub HandleDroppedPath(ByVal strUserName As String)
        If Directory.Exists(strUserName) = True Then
            LoadUsersForDirectory(strUserName)
        Else
            If File.Exists(strUserName) = True Then
                LoadUsersForFile(strUserName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the combo box text, with the one option "This folder, subfolders and files"
    ''' rewritten in its exact casing. If an exception occurs, the empty result reaches the Case
    ''' Else branches of the flag functions, which give ContainerInherit|ObjectInherit and no
    ''' propagation.
    ''' </summary>
    Public Function GetSelectedApplyonto() As String
        Dim strAceType As String = String.Empty
        Try
            If (Not String.Equals(Me.cmboxRightsOption.Text.ToString(), "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase)) Then
                strAceType = Me.cmboxRightsOption.Text.ToString()
            Else
                strAceType = "This folder, subfolders and files"
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "GetSelectedAceType")
        End Try
        Return strAceType
    End Function

    ''' <summary>
    ''' Returns its results through the ByRef arguments. "Files only" on a path that is not an
    ''' existing directory, such as a file, gets 0 and 0. The same choice on a directory with dirObj
    ''' False gives ObjectInherit (2) and InheritOnly (2). Every other choice always computes the
    ''' flags.
    ''' </summary>
    Private Sub ComputeAceFlags(ByVal applyonto As String, ByVal strFileName As String, ByVal dirObj As Boolean, ByRef InheFlags As Short, ByRef PropFlags As Short)

        If String.Equals("Files only", applyonto, StringComparison.InvariantCultureIgnoreCase) Then
            If Directory.Exists(strFileName) = True Then
                InheFlags = GetselectedInheritenceflag(applyonto)
                PropFlags = GetselectedPropagationflag(applyonto, dirObj)
            Else
                InheFlags = 0
                PropFlags = 0
            End If
        Else
            InheFlags = GetselectedInheritenceflag(applyonto)
            PropFlags = GetselectedPropagationflag(applyonto, dirObj)
        End If
    End Sub

    ''' <summary>
    ''' The flags start at 0 and are built by addition. Each case adds different bits, so the sum
    ''' equals a bitwise Or. For example, "This folder, subfolders and files" gives ContainerInherit
    ''' (1) + ObjectInherit (2) = 3. Unknown or empty text also gives 3.
    ''' </summary>
    Public Function GetselectedInheritenceflag(ByVal SelectedApplyonto As String) As Integer
        Dim Inheflags As InheritanceFlags
        Dim Ret As Boolean = True

        ' Ret is always True, so the first case whose case-insensitive comparison succeeds is the
        ' one chosen.
        Select Case Ret
            Case [String].Equals(SelectedApplyonto, "This folder only", StringComparison.InvariantCultureIgnoreCase)
                Inheflags += InheritanceFlags.None
            Case [String].Equals(SelectedApplyonto, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase)
                Inheflags += InheritanceFlags.ContainerInherit
                Inheflags += InheritanceFlags.ObjectInherit
            Case [String].Equals(SelectedApplyonto, "This folder and subfolders", StringComparison.InvariantCultureIgnoreCase)
                Inheflags += InheritanceFlags.ContainerInherit
            Case [String].Equals(SelectedApplyonto, "This folder and files", StringComparison.InvariantCultureIgnoreCase)
                Inheflags += InheritanceFlags.ObjectInherit
            Case [String].Equals(SelectedApplyonto, "Subfolders and files only", StringComparison.InvariantCultureIgnoreCase)
                Inheflags += InheritanceFlags.ContainerInherit
                Inheflags += InheritanceFlags.ObjectInherit
            Case [String].Equals(SelectedApplyonto, "Subfolders only", StringComparison.InvariantCultureIgnoreCase)
                Inheflags += InheritanceFlags.ContainerInherit
            Case [String].Equals(SelectedApplyonto, "Files only", StringComparison.InvariantCultureIgnoreCase)
                Inheflags += InheritanceFlags.ObjectInherit
            Case Else
                Inheflags += InheritanceFlags.ContainerInherit
                Inheflags += InheritanceFlags.ObjectInherit
        End Select
        Return Inheflags
    End Function

    ''' <summary>
    ''' The plain propagation value is used when the entry is not for the immediate directory or
    ''' when the choice has no inheritance. Otherwise the value is incremented. For example, "This
    ''' folder and files" with ImmediateDir True has inheritance 2, so the result is None (0) + 1 =
    ''' 1.
    ''' </summary>
    Public Function GetselectedPropagationflag(ByVal applyonto As String, ByVal ImmediateDir As Boolean) As Integer
        Dim selectedPropagation As PropagationFlags
        ' VB's Or evaluates both sides, so GetselectedInheritenceflag runs even when ImmediateDir
        ' is False.
        If ImmediateDir = False Or GetselectedInheritenceflag(applyonto) = 0 Then
            selectedPropagation = CollectPropagationflag(applyonto)
        Else
            ' Adding 1 sets NoPropagateInherit on top of the chosen propagation, so inheriting
            ' children do not pass the entry further down. For example, "Subfolders only" gives
            ' InheritOnly (2) + 1 = 3. "This folder only" has no inheritance and keeps 0.
            selectedPropagation = CollectPropagationflag(applyonto) + 1
        End If
        Return selectedPropagation
    End Function


    ''' <summary>
    ''' The three choices that leave out the folder itself map to InheritOnly (2), so the entry
    ''' applies only to children. All other choices, including unknown text, map to None (0).
    ''' </summary>
    Public Function CollectPropagationflag(ByVal SelectedApplyonto As String) As Integer
        Dim propflags As PropagationFlags

        Select Case True

            Case [String].Equals(SelectedApplyonto, "This folder only", StringComparison.InvariantCultureIgnoreCase)
                propflags += PropagationFlags.None
            Case [String].Equals(SelectedApplyonto, "This folder, subfolders and files", StringComparison.InvariantCultureIgnoreCase)
                propflags += PropagationFlags.None
            Case [String].Equals(SelectedApplyonto, "This folder and subfolders", StringComparison.InvariantCultureIgnoreCase)
                propflags += PropagationFlags.None
            Case [String].Equals(SelectedApplyonto, "This folder and files", StringComparison.InvariantCultureIgnoreCase)
                propflags += PropagationFlags.None
            Case [String].Equals(SelectedApplyonto, "Subfolders and files only", StringComparison.InvariantCultureIgnoreCase)
                propflags += PropagationFlags.InheritOnly
            Case [String].Equals(SelectedApplyonto, "Subfolders only", StringComparison.InvariantCultureIgnoreCase)
                propflags += PropagationFlags.InheritOnly
            Case [String].Equals(SelectedApplyonto, "Files only", StringComparison.InvariantCultureIgnoreCase)
                propflags += PropagationFlags.InheritOnly
            Case Else
                propflags += PropagationFlags.None
        End Select
        Return propflags
    End Function


#End Region


    ''' <summary>
    ''' Errors jump to the label at the end through On Error GoTo and are logged there. A path whose
    ''' second character is "/" is only validated. Any other path has its host and domain resolved
    ''' before it is added under the "Custom" node.
    ''' </summary>
    Private Sub AddFolderButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo err_cmdAddFolder_Click

        Dim strFolderName As String = ""
        Dim HostName As String = ""
        Dim DomainName As String = ""
        Dim UserName As String = ""
        Dim ADsPath As String = ""
        Dim ADOconObject As Object = Nothing
        Dim strUNCPath As String = ""
        strUNCPath = ""

        ' Strips one trailing backslash, so "\\host\share\" and "\\host\share" give the same node
        ' key in AddCustomFolderNode's duplicate check.
        If Microsoft.VisualBasic.Right(strUNCPath, 1) = "\" Then strUNCPath = Microsoft.VisualBasic.Mid(strUNCPath, 1, Microsoft.VisualBasic.Len(strUNCPath) - 1)
        If String.Equals(Microsoft.VisualBasic.Mid(strUNCPath, 2, 1), "/", StringComparison.InvariantCultureIgnoreCase) = True Then
            If Not ReportScheduling.DomainTreeHelpers.IsValidUNCPath(strUNCPath) Then
                MsgBox("The share/folder UNC path is incorrect.", vbExclamation, "NTFS Security Manager")
                Exit Sub
            End If
        Else
            mGlob.GetComputerNameFromUncPath(strUNCPath, HostName)
            mGlob.GetComputerDomainName(HostName, False, strFolderName, True, Me.Handle.ToInt32(), DomainName, UserName, ADOconObject)
            ' If either the domain or the user name comes back empty, nothing is added and no
            ' message is shown.
            If mGlob.ISEmpty(DomainName) = False And mGlob.ISEmpty(UserName) = False Then


                ' Existing folders and existing files are both added under "Custom". A path that
                ' is neither gets the warning.
                If Directory.Exists(strUNCPath) = True Then
                    AddCustomFolderNode(Me.FolderTree, strUNCPath)
                Else
                    If File.Exists(strUNCPath) = True Then
                        AddCustomFolderNode(Me.FolderTree, strUNCPath)
                    Else
                        MsgBox("The folder UNC path is incorrect.", vbExclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Drops the object reference returned by GetComputerDomainName. The error path jumps past
        ' this step.
        If IsNothing(ADOconObject) = False Then
            ADOconObject = Nothing
        End If
        Exit Sub

' Logs the error number and description, and the sub then ends.
err_cmdAddFolder_Click:
        WriteToLog(Err().Number, Err().Description, MODULE_NAME, "cmdAddFolder_Click")
    End Sub

    ''' <summary>
    ''' Each wrapper's SharePath becomes a node under RootNode. colSharedFoldersInfo is created the
    ''' first time it is needed but is not filled here. An exception, including one from a Nothing
    ''' list, is logged and stops the remaining shares.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByVal dctUserAccounts As List(Of NTFSManagerCommon.ShareDomainWrapper))
        Try
            If (dctUserAccounts.Count > 0) Then
                For Each ShareItem As NTFSManagerCommon.ShareDomainWrapper In dctUserAccounts
                    If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection
                    AddShareNode(ShareItem.SharePath)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "AddSharesFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' The share path is both the key and the text, and the Tag "ScanShares" marks the node. Unlike
    ''' AddCustomFolderNode, this method makes no duplicate check. The placeholder child gives the
    ''' node an expand marker before its contents are loaded.
    ''' </summary>
    Private Sub AddShareNode(ByRef Sharename As String)
        Try
            Dim childNode As TreeNode = RootNode.Nodes.Add(Sharename, Sharename, "shares", "shares")
            childNode.Tag = "ScanShares"
            If Not childNode.Nodes.ContainsKey("#FOLDER#") Then
                childNode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                childNode.Nodes.Item("#FOLDER#").ImageKey = "#FOLDER#"
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "AddSharesfromprofilesintoTreeview")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a bold top-level "Custom" node on first use and then adds the path under it, keyed
    ''' by the full path. A duplicate key shows a warning and exits. This placeholder has the text
    ''' "Folder" and no Tag or image key.
    ''' </summary>
    Private Sub AddCustomFolderNode(ByVal AddShare As TreeView, ByVal strFileName As String)
        Dim addchildNode As TreeNode
        If AddShare.Nodes.ContainsKey("Custom") = False Then
            addchildNode = AddShare.Nodes.Add("Custom", "Custom")
            addchildNode.NodeFont = New Font(DefaultFont, FontStyle.Bold)
        End If
        If AddShare.Nodes.ContainsKey("Custom") = True Then
            If AddShare.Nodes.Item("Custom").Nodes.ContainsKey(strFileName) = False Then
                addchildNode = AddShare.Nodes.Item("Custom").Nodes.Add(strFileName, strFileName, "Folder", "Folder")
            Else
                MsgBox("The share/folder UNC path is already Exist in the list.", vbExclamation, "NTFS Security Manager")
                Exit Sub
            End If
        End If
        ' A duplicate has already exited above, so addchildNode here is the newly added path node.
        If addchildNode.Nodes.ContainsKey("#FOLDER#") = False Then
            addchildNode.Nodes.Add("#FOLDER#", "Folder")
        End If
    End Sub

    ''' <summary>
    ''' With Option Strict Off, sender is used late-bound as the parent node and e as the folder
    ''' path. Non-system subfolders are added under sender, and then its files. An exception is
    ''' logged as "GetFolders" and also skips the files step.
    ''' </summary>
    Private Sub LoadDirectoryInitials(ByVal sender As Object, ByVal e As Object)
        Try
            Dim arrDirectories As String()
            ' GetDirectories returns full paths, which become the node keys, while di.Name
            ' supplies the display text.
            arrDirectories = Directory.GetDirectories(CType((e & "\"), String))

            If arrDirectories.Length > 0 Then
                Dim directory As String

                For Each directory In arrDirectories
                    Dim currentNode As TreeNode
                    Dim di As DirectoryInfo = New DirectoryInfo(directory)
                    ' Folders with the System attribute are skipped and get no node.
                    If (di.Attributes And FileAttributes.System) <> FileAttributes.System Then
                        currentNode = sender.Nodes.Add(directory, di.Name, "Folder", "Folder")


                        If Not currentNode.Nodes.ContainsKey("#FOLDER#") Then
                            currentNode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                            currentNode.Nodes.Item("#FOLDER#").ImageKey = "#FOLDER#"
                        End If
                        ' The flag is True once any non-system subfolder is added and False when
                        ' the folder has no subfolders. AddFileNodes may set it again afterwards.
                        IsDirectoryEnumerated = True
                    End If
                Next
            Else
                IsDirectoryEnumerated = False
            End If
            AddFileNodes(e, sender)

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "GetFolders")
        End Try
    End Sub

    ''' <summary>
    ''' The controller gets this form as its DataCollectorObject and the shared progress form as its
    ''' dialog. EnumerateFolders depends on mobjProcessingDialog being set here.
    ''' </summary>
    Private Sub ShowProcessingDialog()
        mobjProcessingDialog = New ReportScheduling.ProgressDialogController
        mobjProcessingDialog.DialogCaption = "Enumerating..."
        mobjProcessingDialog.DataCollectorObject = Me
        mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialogForm
        mobjProcessingDialog.ShowDialog()
    End Sub

    ''' <summary>
    ''' Does nothing unless a dialog controller exists. GetFolders logs its own exceptions, so
    ''' CloseDialog is still reached after a failure inside it.
    ''' </summary>
    Public Sub EnumerateFolders()
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(True)
            mobjProcessingDialog.ShowProgressBar(True)

            mobjProcessingDialog.SetReportDescription("Enumerating """ & _folderPath & """subfolders and files. Please wait...")
            GetFolders()
            mobjProcessingDialog.CloseDialog()
        End If
    End Sub

    ''' <summary>
    ''' Lists the non-system subfolders of _folderPath under RootNode and then adds its files.
    ''' BeginUpdate and EndUpdate stop the tree from repainting during the bulk add. After a cancel,
    ''' AddFileNodes also adds no files, because it checks the same cancel flag.
    ''' </summary>
    Public Sub GetFolders()
        Try
            ' Get the subdirectories for the specified directory.

            Dim iCount As Integer

            Dim arrDirectories As String()
            arrDirectories = Directory.GetDirectories(_folderPath + "\")

            If arrDirectories.Length > 0 Then
                iCount = 0
                Dim currentNode As TreeNode
                FolderTree.BeginUpdate()
                For Each directory As String In arrDirectories
                    Dim di As DirectoryInfo = New DirectoryInfo(directory)
                    If (di.Attributes And FileAttributes.System) <> FileAttributes.System Then
                        If Not mobjProcessingDialog Is Nothing Then
                            If mobjProcessingDialog.CancelButtonclicked = False Then
                                currentNode = RootNode.Nodes.Add(directory, di.Name, "Folder", "Folder")
                                ' The counter covers only the folders that were added, and
                                ' progress is reported before it is incremented. For example, with
                                ' 5 entries and 1 system folder, the last call is SetProgress(3,
                                ' 5).
                                mobjProcessingDialog.SetProgress(iCount, arrDirectories.Length)
                                iCount = iCount + 1
                            Else
                                FolderTree.EndUpdate()
                                Exit For
                            End If
                        End If

                        If Not currentNode.Nodes.ContainsKey("#FOLDER#") Then
                            currentNode.Nodes.Add("#FOLDER#", "Searching for Folder").Tag = "#FOLDER#"
                            ' This placeholder uses the image key "torch", while the other
                            ' placeholders use "#FOLDER#".
                            currentNode.Nodes.Item("#FOLDER#").ImageKey = "torch"
                        End If
                        IsDirectoryEnumerated = True
                    End If
                Next
                FolderTree.EndUpdate()
            Else
                IsDirectoryEnumerated = False
            End If


            'Enumerate the files
            AddFileNodes(_folderPath, RootNode)

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "GetFolders")
        End Try
    End Sub

    ''' <summary>
    ''' Each file is added directly under treenode, keyed by its full path and shown by its file
    ''' name with the image "File". Files are added only while a dialog controller exists and cancel
    ''' has not been clicked; with no controller the loop adds nothing.
    ''' </summary>
    Private Sub AddFileNodes(ByVal foldername As String, ByVal treenode As TreeNode)
        'This Proc will add the files to the already enumerated files in a folder, during the expand process
        Try
            Dim iCount As Integer = 0

            Dim arrFiles As String()
            arrFiles = Directory.GetFiles(foldername)
            If arrFiles.Length > 0 Then
                FolderTree.BeginUpdate()

                For Each fileName As String In arrFiles
                    Dim currentNode As TreeNode
                    ' This temporary node only holds the file name; Nodes.Add creates the node
                    ' that actually goes into the tree.
                    currentNode = New TreeNode
                    currentNode.Text = Path.GetFileName(fileName)
                    If Not mobjProcessingDialog Is Nothing Then
                        If mobjProcessingDialog.CancelButtonclicked = False Then
                            treenode.Nodes.Add(fileName, currentNode.Text, "File", "File")
                            mobjProcessingDialog.SetProgress(iCount, arrFiles.Length)
                            iCount = iCount + 1
                        Else
                            FolderTree.EndUpdate()
                            Exit For
                        End If
                    End If
                Next
                FolderTree.EndUpdate()

                ' Set to True whenever the folder has at least one file, even if a cancel stopped
                ' every add. When the folder has no files, the flag is left as it was.
                IsDirectoryEnumerated = True

            Else
                If IsDirectoryEnumerated = False Then
                    IsDirectoryEnumerated = False
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "GetFiles")
        End Try
    End Sub


End Class
End Namespace
