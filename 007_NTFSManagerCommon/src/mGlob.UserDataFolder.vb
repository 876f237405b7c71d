' Shared helpers for the rest of the program: creating log files with a header on first use,
' counting table rows through ADO for either back end, finding the common user data folder, and
' moving or copying settings when that folder is relocated. RefreshConfigurationData stores the
' resolved folder in the shared CommonUserDataPath, which onappdatafolderchange and
' ShowAboutDialog read. ShowAboutDialog hands onappdatafolderchange and OnLicenseActivated to the
' registration form as callbacks, and onappdatafolderchange calls CopyDirectoryRecursively. The
' remaining members detect running processes, fill a profile combo, count checked tree nodes and
' look up a domain controller through the native directory API.
Imports System.Drawing
Imports System.Windows.Forms
Imports NTFSManagerCommon.Dialogs
Imports System.IO
Imports ProductConfiguration
Imports System.Runtime.InteropServices

Partial Public Module mGlob

#Region " Global Enums "


    'Common User Data stuff

    Private OldSettingsPath As String

#End Region

#Region " Initialisation of Log Files "

    ''' <summary>
    ''' Opens the activity log in Append mode, which creates the file if it is missing, and writes
    ''' the header block only when the file did not exist before. Any failure is passed to
    ''' WriteToLog instead of being raised.
    ''' </summary>
    Public Sub InitModifierLog()

        Dim fLogNo As Short, blnCreateNew As Boolean

        Try

            fLogNo = FreeFile()

            ' Dir returns an empty string when nothing matches, so a zero length means a new file.
            ' The check must come before FileOpen, because Append mode creates the file and the
            ' test would then always be false.
            blnCreateNew = (Len(Dir(CurrentPath("Activitylog.log"))) = 0)

            FileOpen(fLogNo, CurrentPath("Activitylog.log"), OpenMode.Append)

            If blnCreateNew Then

                PrintLine(fLogNo, Space(24) & DefaultCaption & Space(1) & "Activitylog")
                PrintLine(fLogNo, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(fLogNo, CopyRight)
                PrintLine(fLogNo, "-----------------------------------------------------------------------------------------------------------")
                PrintLine(fLogNo, "Current Computer   : " & Environ("COMPUTERNAME"))
                PrintLine(fLogNo, "Operating System : " & My.Computer.Info.OSFullName)
                PrintLine(fLogNo, "-----------------------------------------------------------------------------------------------------------")
            End If

            FileClose(fLogNo)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "InitModifierLog")
        End Try
    End Sub

    ''' <summary>
    ''' Works like InitModifierLog but for the error log. On Error Resume Next skips any failing
    ''' step silently, so FileClose is still attempted and no error reaches the caller.
    ''' </summary>
    Public Sub InitLog()

        On Error Resume Next

        Dim fLogNo As Short, blnCreateNew As Boolean

        fLogNo = FreeFile()

        blnCreateNew = (Len(Dir(CurrentPath("NTFSSecurityManagerErrorLog.Log"))) = 0)

        FileOpen(fLogNo, CurrentPath("NTFSSecurityManagerErrorLog.Log"), OpenMode.Append)

        If blnCreateNew Then
            PrintLine(fLogNo, Space(24) & DefaultCaption & Space(1) & "Error Log")
            PrintLine(fLogNo, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(fLogNo, CopyRight)
            PrintLine(fLogNo, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(fLogNo, "Current Server   : " & Environ("COMPUTERNAME"))
            PrintLine(fLogNo, "Operating System : " & My.Computer.Info.OSFullName)
            PrintLine(fLogNo, "-----------------------------------------------------------------------------------------------------------")
        End If

        FileClose(fLogNo)

    End Sub

#End Region

#Region " Generic Recordcount Function "

    ''' <summary>
    ''' Returns the row count of strTableName, filtered by strCondition when that is not empty. It
    ''' returns 0 when no row is read and -1 after an error. The ADO open and close helpers are
    ''' chosen by BackEndDatabase. Example: table "Users" with an empty condition gives "Select
    ''' distinct count(*) as Field1 from Users".
    ''' </summary>
    Public Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, ByVal strCondition As String) As Integer
        On Error GoTo L1
        Dim cnNTFS As Object = Nothing
        Dim rsCount As Object = Nothing
        GetRecordCount = 0
        If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
            cnNTFS = CreateObject("ADODB.Connection")
            rsCount = CreateObject("ADODB.RecordSet")

            If OpenConnection(cnNTFS, strDatabase) Then

                ' The condition text is appended after " Where " exactly as given, so callers must
                ' pass valid SQL for the back end.
                rsCount = cnNTFS.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

                If Not rsCount Is Nothing Then
                    ' A nonzero State means the recordset is open. A closed recordset is skipped
                    ' without reading Field1.
                    If rsCount.State Then
                        If Not rsCount.EOF Then GetRecordCount = rsCount("Field1").Value
                        CloseRecordset(rsCount, True)
                    End If
                End If
                CloseConnection(cnNTFS)

            End If
        Else

            If OpenDBConnectionEx(cnNTFS, strDatabase) Then
                rsCount = cnNTFS.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
                If Not rsCount Is Nothing Then
                    If rsCount.State Then
                        If Not rsCount.EOF Then GetRecordCount = rsCount("Field1").Value
                        CloseRecordsetEx(rsCount)
                    End If
                End If
                CloseDBConnectionEx(cnNTFS)
            End If

        End If

' This cleanup is reached by falling through after the normal path and by Resume L0 from the error
' handler. That way a connection opened before a failure is still closed with the helper that
' matches the back end.
L0:
        If cnNTFS Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                CloseConnection(cnNTFS)
            Else
                CloseDBConnectionEx(cnNTFS)
            End If
        End If

        ' The recordset close depends on the connection check rather than on rsCount, and uses the
        ' same back-end switch as the connection close above.
        If cnNTFS Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
                CloseRecordset(rsCount, True)
            Else
                CloseRecordsetEx(rsCount)
            End If

        End If
        Exit Function
' The -1 result lets callers tell a failure apart from an empty table, which gives 0, before
' cleanup resumes at L0.
L1:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetRecordCount")
        GetRecordCount = -1
        Resume L0
    End Function

#End Region

#Region " User Data Folder "

    ''' <summary>
    ''' Resolves the folder in this order. First, the configuration file's CommonAppPath, with
    ''' APPDATA_FOLDER appended unless the path already ends with it (case-insensitive); so
    ''' "D:\Data" and "D:\Data\" followed by APPDATA_FOLDER resolve to the same folder. Second, the
    ''' shell folder plus APPDATA_FOLDER when no configuration file exists. Third, on any exception,
    ''' including a failed deserialization, the user's Personal folder plus APPDATA_FOLDER.
    ''' </summary>
    Public Function RetrieveDataFromConfiguration() As String
        Dim strDataToReturn As String = String.Empty
        Dim strException As String = String.Empty

        Try
            If File.Exists(ConfigurationFilePath) = True Then
                ConfigurationManager.Deserialize()
                If ConfigurationManager.ProductConfig.CommonAppPath.EndsWith(APPDATA_FOLDER, StringComparison.InvariantCultureIgnoreCase) = True Then
                    strDataToReturn = ConfigurationManager.ProductConfig.CommonAppPath
                Else
                    strDataToReturn = Path.Combine(ConfigurationManager.ProductConfig.CommonAppPath, APPDATA_FOLDER)
                End If
            Else
                ' SHGetFolderPath writes into this buffer, which must hold at least MAX_PATH (260)
                ' characters; 300 meets that.
                Dim strCmnAppPath As New System.Text.StringBuilder(300)
                Dim CSIDL_COMMON_DOCUMENTS As Integer = &H2E
                SHGetFolderPath(IntPtr.Zero, CSIDL_COMMON_DOCUMENTS, IntPtr.Zero, 0, strCmnAppPath)
                strDataToReturn = Path.Combine(strCmnAppPath.ToString(), APPDATA_FOLDER)
            End If
        Catch ex As Exception
            strException = ex.Message
            strDataToReturn = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), APPDATA_FOLDER)
        End Try

        Return strDataToReturn
    End Function

    ''' <summary>
    ''' Joins the ProgramData install-state value and the file name, adding a backslash only when
    ''' the value lacks one. "C:\Data" and "C:\Data\" both give "C:\Data\a.log" for "a.log". With
    ''' IncludeBackSlash False the two are concatenated as they are, so the caller supplies the
    ''' separator.
    ''' </summary>
    Public Function CurrentPathNew(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String

        If IncludeBackSlash Then
            CurrentPathNew = RetrieveDataFromInstallState("ProgramData") & IIf(Right(RetrieveDataFromInstallState("ProgramData"), 1) = "\", "", "\") & AStr_FileName
        Else
            CurrentPathNew = RetrieveDataFromInstallState("ProgramData") & AStr_FileName
        End If

    End Function

    ''' <summary>
    ''' Re-reads the configured folder into the shared CommonUserDataPath so later readers see a
    ''' relocation made by onappdatafolderchange.
    ''' </summary>
    Public Sub RefreshConfigurationData()
        CommonUserDataPath = RetrieveDataFromConfiguration()
    End Sub

    ''' <summary>
    ''' Callback from the registration form; sNewAppDataPath is treated as the source folder. The
    ''' new path is saved and re-resolved first, so CommonUserDataPath already ends with
    ''' APPDATA_FOLDER before it is created, made the working directory and compared with the
    ''' source. Errors are shown to the user rather than returned to the form.
    ''' </summary>
    Private Sub onappdatafolderchange(ByVal sNewAppDataPath As String, ByVal sNewComAppDataPath As String)

        Try

            ConfigurationManager.ProductConfig.CommonAppPath = sNewComAppDataPath
            ConfigurationManager.Serialize()
            RefreshConfigurationData()

            If Directory.Exists(CommonUserDataPath) = False Then
                Directory.CreateDirectory(CommonUserDataPath)
            End If

            Environment.CurrentDirectory = CommonUserDataPath

            Dim diNewCommAppPath As New DirectoryInfo(CommonUserDataPath)
            Dim diSourcePath As New DirectoryInfo(sNewAppDataPath)
            ' Adding "\" stops a sibling that only shares a prefix from counting as inside the
            ' source. For a source of "C:\Data", the path "C:\DataX\App" does not match, but
            ' "C:\Data\App" does.
            Dim blnIsSubFolder As Boolean = diNewCommAppPath.FullName.StartsWith(diSourcePath.FullName & "\")

            WriteToLog(0, "Common", "", "OnAppDataFolderChange")

            ' No copy or move takes place when the source and destination are the same folder,
            ' when the destination lies inside the source (the copy would descend into its own
            ' output), or when the source is not named after the application data folder. This
            ' keeps an arbitrary folder from being moved.
            If String.Compare(diSourcePath.FullName, diNewCommAppPath.FullName, StringComparison.InvariantCultureIgnoreCase) = 0 OrElse blnIsSubFolder OrElse _
               sNewAppDataPath.EndsWith("\" & APPDATA_FOLDER, StringComparison.InvariantCultureIgnoreCase) = False Then
                WriteToLog(0, "Move or Copy operation not triggered", "Common", "onappdatafolderchange")
                Exit Sub
            End If


            Dim dlgCopyConfirm As New SettingsCopierConfirmationDialog
            Dim result As New DialogResult
            result = dlgCopyConfirm.ShowDialog()

            ' The flag is set as soon as the dialog has been shown, whatever the user picked.
            blnIsPathChanged = True

            ' OK leads to a copy or a move from the source. Any other result only creates an empty
            ' Settings subfolder under the new location.
            If result = DialogResult.OK Then

                Dim blnIsMoveOp As Boolean
                ' Only the MoveSettings choice moves files and removes emptied source folders;
                ' every other OK choice copies.
                blnIsMoveOp = (dlgCopyConfirm.SettingsCopierConfirmationDialogResult = SettingsCopierConfirmationType.MoveSettings)

                'Start Copy
                OldSettingsPath = diSourcePath.FullName
                CopyDirectoryRecursively(diSourcePath, diNewCommAppPath, blnIsMoveOp)

            Else
                'Create Empty Settings Folder
                Directory.CreateDirectory(CommonUserDataPath & "\Settings")

            End If

        Catch ex As Exception

            MessageBox.Show("The following error has occurred on changing Application Data Folder: " & vbNewLine & vbNewLine & ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

    ''' <summary>
    ''' Callback for the registration form. The conversion to EvalTypeEnum is wrapped so a failure
    ''' is logged rather than raised back into the form.
    ''' </summary>
    Private Sub OnLicenseActivated(ByVal EvalMode As Licensing2.LicenseManager.LicenseLevel)

        Try

            Dim EvalTypeOption As EvalTypeEnum = EvalMode

        Catch ex As Exception
            WriteToLog(0, ex.Message, "Common", "OnLicenseActivated")
        End Try

    End Sub

    ''' <summary>
    ''' Handles the files at this level first, then recurses into each subdirectory, writing it to a
    ''' same-named folder under newdi. Each file and subfolder has its own Try, so one failure is
    ''' logged and the rest continue. CopyTo does not overwrite, so a file that already exists at
    ''' the destination raises, is logged and is left unchanged.
    ''' </summary>
    Private Sub CopyDirectoryRecursively(ByVal di As System.IO.DirectoryInfo, ByVal newdi As System.IO.DirectoryInfo, Optional ByVal IsMoveOperation As Boolean = False)

        Try

            If IsMoveOperation Then

                ' Move Files into current directory
                For Each fi As System.IO.FileInfo In di.GetFiles()
                    Try
                        fi.MoveTo(IO.Path.Combine(newdi.FullName, fi.Name))
                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, "Common-CopyDirectoryRecursively", "MoveFiles")
                    End Try
                Next fi

            Else

                ' Copy Files into current directory
                For Each fi As System.IO.FileInfo In di.GetFiles()
                    Try
                        fi.CopyTo(IO.Path.Combine(newdi.FullName, fi.Name))
                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-CopyFiles")
                    End Try
                Next fi

            End If

            ' Copy each subdirectory using recursion
            Dim diSourceSubDir As System.IO.DirectoryInfo
            For Each diSourceSubDir In di.GetDirectories()

                Try
                    ' CreateSubdirectory returns the existing folder when it is already there, so
                    ' the contents are merged into a destination tree that already exists.
                    CopyDirectoryRecursively(diSourceSubDir, newdi.CreateSubdirectory(diSourceSubDir.Name), IsMoveOperation)
                Catch ex As Exception
                    WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively -Recursive")
                End Try

            Next diSourceSubDir

            ' The recursion finishes the children before this point, so a fully moved tree is
            ' deleted from the leaves up. Any folder still holding a file that failed to move is
            ' kept, and the case is logged.
            If (IsMoveOperation = True) Then

                ' Delete the source folder once it is empty
                Try
                    Dim strSubdirectories() As String = System.IO.Directory.GetDirectories(di.FullName)
                    If strSubdirectories.Length = 0 Then
                        Dim strFiles() As String = System.IO.Directory.GetFiles(di.FullName)
                        If strFiles.Length = 0 Then
                            di.Delete()
                        Else
                            WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory")
                        End If
                    Else
                        WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory-The directory still contains some sub-directories")
                    End If
                Catch ex As Exception
                    WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively-Delete empty directory")
                End Try

            End If

        Catch ex As Exception

            MessageBox.Show("Unable to copy existing settings to the new location due to the following error" & vbNewLine & vbNewLine & ex.Message, "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            WriteToLog(Err.Number, Err.Description, "Common", "CopyDirectoryRecursively")

        End Try

    End Sub

#End Region

#Region " Application Running Instance "

    ''' <summary>
    ''' Returns True when any process named NTFSSecurityManager is found, or failing that,
    ''' NTFSAuditorSchedule. Any exception also gives True, so callers treat a state that cannot be
    ''' checked as running.
    ''' </summary>
    Public Function EnsureApplicationInstanceRunning() As Boolean

        Dim objProcess() As Process = Nothing
        Dim isRunning As Boolean = False

        Try

            objProcess = Process.GetProcessesByName("NTFSSecurityManager")

            If objProcess IsNot Nothing AndAlso objProcess.Length > 0 Then

                isRunning = True
            Else

                objProcess = Nothing
                objProcess = Process.GetProcessesByName("NTFSAuditorSchedule")

                If objProcess IsNot Nothing AndAlso objProcess.Length > 0 Then

                    isRunning = True
                End If
            End If

        Catch ex As InvalidOperationException
            isRunning = True
            WriteToLog(Err.Number, Err.Description, "Common", "EnsureApplicationInstanceRunning")
        Catch ex As Exception
            isRunning = True
            WriteToLog(Err.Number, Err.Description, "Common", "EnsureApplicationInstanceRunning")
        End Try

        Return isRunning
    End Function

#End Region

#Region " Licensing "

    ''' <summary>
    ''' Sets up a Licensing2.LicenseManager with the data path and display strings, then shows its
    ''' registration form. The form receives onappdatafolderchange and OnLicenseActivated as
    ''' callbacks. CheckEval(False) runs after that call returns, so the evaluation state is read
    ''' after any change the form made.
    ''' </summary>
    Public Sub ShowAboutDialog(ByVal parent As Form, ByVal productLogo As Bitmap, Optional ByVal loadAtStartup As Boolean = False)

        Dim iEvalType As EvalTypeEnum
        Dim objP As Licensing2.LicenseManager = Nothing

        Try

            objP = New Licensing2.LicenseManager()

            If objP Is Nothing = False Then

                objP.SetDataPath(CommonApplicationPath)
                objP.Product = CObj("NTFS Security Manager")
                objP.Owner = CObj("NTFSSecurityManager")
                objP.Subtitle = CObj(VersionNumber)
                objP.Comment = CopyRight

                objP.Title = DefaultCaption

                iEvalType = CType(gVssEvalType, EvalTypeEnum)

                objP.ShowConfiguredRegistrationForm((parent), loadAtStartup, (productLogo), ProgramFilePath(""), CommonAppDataPath, CommonUserDataPath, "NTFSSecurityManager", loadAtStartup, AddressOf onappdatafolderchange, AddressOf OnLicenseActivated)

                CheckEval(False)

                objP = Nothing

            Else

                MessageBox.Show("Unable to create evaluation component", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End If

        Catch ex As Exception

            MessageBox.Show("Unable to create evaluation component", "NTFS Security Manager", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#Region " Others "

    ''' <summary>
    ''' Loads the existing profiles into the combo
    ''' </summary>
    Public Sub LoadExistingProfiles(ByRef cboUserName As ComboBox)

        ' The current Windows user is added when no exact match is listed, so the later
        ' FindStringExact always finds an entry to select. FindStringExact ignores case, so a
        ' profile differing only in case is selected in its place. Example: profiles "ProfileA"
        ' and "ProfileB" with user "ProfileC" give three items, with index 2 selected.
        Dim userProfilesCollection As New List(Of String)
        Dim intIndex As Integer = 0

        Try
            cboUserName.Items.Clear()

            userProfilesCollection = ProfileManagment.GetProfiles()

            cboUserName.Items.AddRange(userProfilesCollection.ToArray)

            If cboUserName.Items.Count > 0 Then

                intIndex = cboUserName.FindStringExact(My.User.Name)

                If intIndex = -1 Then
                    cboUserName.Items.Add(My.User.Name)
                End If
            Else

                cboUserName.Items.Add(My.User.Name)
            End If

            If cboUserName.Items.Count > 0 Then

                Dim intSelectedIndex As Integer = 0

                intSelectedIndex = cboUserName.FindStringExact(My.User.Name)
                cboUserName.SelectedIndex = intSelectedIndex
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadExistingProfiles")
        End Try

    End Sub

    ''' <summary>
    ''' Returns False for Enter and Space, so they still reach the default button, and True for
    ''' every other key so the caller can suppress it. KeyCode is compared with Keys values and must
    ''' carry a key code.
    ''' </summary>
    Public Function IgnoreKeyboardInputForNodeSelection(ByRef KeyCode As Short) As Boolean

        Select Case KeyCode

            Case Keys.Enter, Keys.Space

                'Allow Enter to select default button
                IgnoreKeyboardInputForNodeSelection = False
            Case Else

                IgnoreKeyboardInputForNodeSelection = True
        End Select

    End Function

    ''' <summary>
    ''' Walks only the direct children through FirstNode and NextNode, counting the checked ones;
    ''' grandchildren are not counted.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As TreeNode) As Short

        Dim iChckCount As Short

        Dim iNode As TreeNode

        iNode = ANode.FirstNode
        Do
            If iNode.Checked Then iChckCount = iChckCount + 1
            iNode = iNode.NextNode
        Loop Until iNode Is Nothing

        GetChildSelCount = iChckCount

    End Function

    ''' <summary>
    ''' Calls DsGetDcName for the given domain with no flags. On success it copies the structure and
    ''' sets blnIsDNS from whether the address type is an internet address. When the domain is empty
    ''' or the call fails, blnIsDNS is left as passed, and the name comes from the unfilled
    ''' structure.
    ''' </summary>
    Public Function GetPDCName(ByVal strInputtedDomainName As String, Optional ByRef blnIsDNS As Boolean = False) As String

        Dim DomainControllerInfo = New DOMAIN_CONTROLLER_INFO
        Dim pDomainControllerInfo = IntPtr.Zero
        Dim returncode As Integer
        Try

            If Not String.IsNullOrEmpty(strInputtedDomainName) Then

                returncode = DsGetDcName("", strInputtedDomainName, 0, "", DsGetDcFlagsEnum.DS_FLAGS_NONE, pDomainControllerInfo)

                If returncode = 0 Then

                    DomainControllerInfo = Marshal.PtrToStructure(pDomainControllerInfo, GetType(DOMAIN_CONTROLLER_INFO))
                    ' PtrToStructure copies the structure's strings into managed memory, so the
                    ' native buffer can be released once the copy is made, and must not be
                    ' released before it.
                    NetApiBufferFree(pDomainControllerInfo)

                    If DomainControllerInfo.DomainControllerAddressType = DsAddressTypeEnum.DS_INET_ADDRESS Then

                        blnIsDNS = True
                    Else

                        blnIsDNS = False
                    End If
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetPDCName")
        End Try

        Return DomainControllerInfo.DomainControllerName

    End Function

#End Region

End Module
