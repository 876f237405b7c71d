' Shared helpers for the share-selection screens: logging, WMI binding, loading domain computers
' into a TreeView, scan-profile combos and dialogs, reading saved user and share profiles, grid
' search, and Access and SQL Server database handling. Most readers choose their path from
' ADConnectionManager.BackEndDatabase. With MDB they use OpenConnection/OpenRecordSet and plain
' table names. Otherwise they use OpenDBConnectionEx/OpenRecordsetExWithLocation and table names
' with a prefix such as SCPRUSER or SCPRSHARE. Each reader opens its own connection and recordset,
' closes them in the matching order, and reports failures through WriteToLogFile or WriteToLog
' instead of throwing. The profile helpers build a new ScanProfile each time and call Initialize
' with PRODUCT_VERSION_NUMBER before any other call on it.
Imports NTFSManagerCommon
Imports NTFSManagerDomainScanner
Imports System.Data.OleDb
Imports System.Data.SqlClient

Namespace ShareSelection

Module ScanUtilities

    Private Const PROFILE_DB_CREATE_ERROR As String = "Unable to create profile database."

    ''' <summary>
    ''' Passed as the version argument to every ScanProfile.Initialize call in this module.
    ''' </summary>
    Public Const PRODUCT_VERSION_NUMBER As String = "2.0"

    ''' <summary>
    ''' Text of the first combo entry that LoadSavedProfiles always inserts, so index 0 never holds
    ''' a real profile.
    ''' </summary>
    Public Const NO_SCAN_PROFILE_APPLIED As String = "--Select a Profile--"

    ''' <summary>
    ''' Item data stored with the NO_SCAN_PROFILE_APPLIED entry; real profiles get item data 0, so a
    ''' value of -1 marks the placeholder.
    ''' </summary>
    Public Const INVALID_SCAN_PROFILE_IETM As Int16 = -1

    'Module name constant for error logging
    Public Const MODULE_NAME As String = "mfunctions-DomainScanner"

    'Flag which determines whether the scan process has to be aborted
    Public isReportCancelled As Boolean

    'Name of operating System of Windows 2000 family
    Private objOSName As String = String.Empty

    'Version of operating System of Windows 2000 family 
    Private objOSVersion As String = String.Empty

    'Platform ID to identify the operating system family
    Private lngPlatformID As Integer = 0

    'Name of the service pack
    Private objServicePackName As String = String.Empty

    'Number of the service pack
    Private nServicePackNumber As Int32 = 0

    'Product type string which specifies the edition of the operating system
    Private objProductType As Int32 = 0


    'To write the error information to log file
    Public Sub WriteToLogFile(ByVal strLogFilePathName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String, Optional ByVal strHostName As String = "")

        ' Stays 0 unless FreeFile runs, which lets the shared exit block skip FileClose when
        ' nothing was opened.
        Dim lngFileNumber As Int16

        On Error GoTo ErrorHandler

        ' A Nothing path writes nothing, and the routine falls through to the close block.
        If Not IsNothing(strLogFilePathName) Then

            ' FreeFile hands out an unused file number, so concurrent VB file handles elsewhere
            ' are not clobbered.
            lngFileNumber = FreeFile

            FileOpen(lngFileNumber, strLogFilePathName, OpenMode.Append)

            ' Print does not end the line, so the date, the time and the detail pieces all land on
            ' one log line, laid out as MM-DD-YYYY, a tab, then HH:MM:SS with two-digit zero
            ' padding.
            Print(lngFileNumber, Format(Month(Now()), "0#") & "-" & Format(Microsoft.VisualBasic.DateAndTime.Day(Now()), "0#") & "-" & Format(Microsoft.VisualBasic.DateAndTime.Year(Now()), "####"))
            Print(lngFileNumber, ControlChars.Tab & " " & Format(Hour(Now()), "0#") & ":" & Format(Minute(Now()), "0#") & ":" & Format(Second(Now()), "0#"))

            ' PrintLine finishes the entry: three spaces, then module-function, host, error number
            ' and message separated by tabs. For example, "
            ' mfunctions-DomainScanner-CreateMDB<TAB><TAB>n<TAB>text" when no host is given.
            PrintLine(lngFileNumber, Space(3) & strModuleName & "-" & strFunctionName & ControlChars.Tab & strHostName & ControlChars.Tab & lngErrorNumber & ControlChars.Tab & strErrorMessage)

        End If
' Reached both on success and on any error, so the file is always closed once a number was
' assigned.
ErrorHandler:
        If lngFileNumber <> 0 Then
            FileClose(lngFileNumber)
        End If
    End Sub


    'Wrapper function to WMI Get Object function(commonly used under all the modules
    Public Function WMIOpenObjectEx(ByVal strHostName As String, ByVal strWMINameSpace As String, ByVal strUserName As String, ByVal strPassword As String, ByRef objBindedObjectReference As Object, ByRef varErrorInfo As Object) As Boolean

        ' Errors never escape; each failure is read from Err after the call that raised it.
        On Error Resume Next

        Dim nWMIErrorNumber As Integer

        Dim strWMIErrorDescription As String

        Dim varReturnValue As Boolean

        varReturnValue = True

        Dim objLocator As Object

        ' Late-bound WMI scripting locator; every later call goes through it.
        objLocator = CreateObject("WbemScripting.SWbemLocator")

        If Not objLocator Is Nothing Then

            'Clear the error number
            Err.Clear()

            ' The first attempt connects to the named host with the supplied credentials; the
            ' result is returned through the ByRef parameter.
            objBindedObjectReference = objLocator.ConnectServer(strHostName, strWMINameSpace, strUserName, strPassword)

            'May be because of NTLM Authentication requirements the access is being denied
            'Try to open the object without the credential information
            If Err.Number = -2147217308 Then

                Err.Clear()

                ' On that specific error the call is retried with no server or credentials, which
                ' binds the namespace on the local computer as the current user.
                objBindedObjectReference = objLocator.ConnectServer(, strWMINameSpace)

            End If

            If Err.Number <> 0 Then

                'WMI Error Code
                nWMIErrorNumber = Err.Number

                'WMI Error Description
                strWMIErrorDescription = Err.Description

                ' On failure the caller receives a two-slot array: index 0 holds the error number
                ' and index 1 the description.
                ReDim varErrorInfo(1)

                varErrorInfo(0) = nWMIErrorNumber
                varErrorInfo(1) = strWMIErrorDescription

                varReturnValue = False

            End If

            'Impersonate the client while doing the action
            If Not objBindedObjectReference Is Nothing Then
                ' Applied to whichever bind succeeded, including the local retry, before the
                ' object is handed back.
                objBindedObjectReference.Security_.ImpersonationLevel = 3
            End If

        End If
        ' True unless an error remained after the bind attempts.
        WMIOpenObjectEx = varReturnValue
    End Function



    'To check the correctness of host Name
    Public Function IsValidHostName(ByVal strHostName As String) As Boolean

        Dim nResult As Int16

        Dim bResult As Boolean = False

        ' Accepts only "domain\host" shapes: no spaces and exactly one backslash that is neither
        ' the first nor the last character.
        nResult = 0

        If IsNothing(Trim(strHostName)) Then
            bResult = False
        Else
            ' Any space rejects the name outright, for example "CORP\MY PC".
            nResult = InStr(strHostName, " ")
            If nResult <> 0 Then
                bResult = False
            Else
                nResult = 0
                ' InStr returns 0 when there is no backslash, so a bare host such as "SRV01" is
                ' rejected.
                nResult = InStr(strHostName, "\")
                If nResult = 0 Then
                    bResult = False
                Else
                    ' For "CORP\SRV01" the backslash is at 5, which is neither 1 nor the length
                    ' 10, so checking continues; "\SRV01" and "CORP\" fail here.
                    If nResult = 1 Or nResult = Len(strHostName) Then
                        bResult = False
                    Else
                        ' A second search starts just after the first backslash; finding another
                        ' one, as in "A\B\C", rejects the name.
                        nResult = InStr(nResult + 1, strHostName, "\")
                        If nResult <> 0 Then
                            bResult = False
                        Else
                            bResult = True
                        End If
                    End If
                End If
            End If
        End If
        IsValidHostName = bResult
    End Function

    'To retrieve a tree Node
    Public Sub GetTreeNode(ByVal strNodeKey As String, ByRef objSourceTree As System.Windows.Forms.TreeView, ByRef NodeReference As System.Windows.Forms.TreeNode)

        'Error Handler
        On Error Resume Next

        ' Cleared first, so the caller gets Nothing when the tree is missing, the key is not
        ' found, or the lookup raises an error under Resume Next.
        NodeReference = Nothing

        If Not objSourceTree Is Nothing Then

            If Not IsNothing(Trim(strNodeKey)) Then
                ' The string indexer searches only the top-level Nodes collection of the tree, not
                ' child nodes.
                NodeReference = objSourceTree.Nodes.Item(strNodeKey)
            End If
        End If
    End Sub




    'Creating MDB Access Database
    Public Function CreateMDB(ByRef strDatabasePath As String, ByVal ErrorLogFileName As String) As Boolean

        Dim oCat As Object

        On Error GoTo ErrMsg
        ' Stays False unless Create completes; an error jumps to ErrMsg before the True
        ' assignment.
        CreateMDB = False

        oCat = CreateObject("ADOX.Catalog")
        ' ADOX creates a new empty Jet 4.0 database file at the given path.
        oCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabasePath)

        CreateMDB = True

' Common exit for success and error; the catalog reference is released on both paths.
ErrHandler:
        oCat = Nothing
        Exit Function

' Logging happens only when ISEmpty does not flag the log file name; the handler then resumes at
' the release block.
ErrMsg:
        If Not ISEmpty(ErrorLogFileName) Then
            WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateMDB", Nothing)
        End If
        Resume ErrHandler

    End Function


    ''' <summary>
    ''' Loads computers for one domain node on demand from the server table, replacing a "torch"
    ''' placeholder child. It expects the domain node to already have at least one child. After a
    ''' successful load the first child is a host node, so later calls skip the query.
    ''' </summary>
    Public Sub LoadComputersToTree(ByVal strDatabaseName As String, ByRef domainNode As TreeNode, ByVal mobjUtil As DomainDataManager, ByVal tvwEnterprise As System.Windows.Forms.TreeView, ByVal mstrErrorLogFileName As String, ByVal strResourceName As String)

        'Autodeclare Variables
        On Error GoTo ErrorHandler
        Dim varOpenConnectionSuccess As Boolean = False
        Dim mconDB As Object = Nothing
        Dim objComputerSet As Object = Nothing     'Object to hold the tblservers recordset
        Dim varOpenRecordsetSuccess As Boolean = False
        Dim strDomainName As String
        Dim strHostName As String
        Dim varRootHostFlag As Boolean = False
        Dim varCloseRecordsetSuccess As Boolean
        Dim varIsSortRequired As Object = Nothing

        'Initialize the rootflag to false
        varOpenConnectionSuccess = False
        varOpenRecordsetSuccess = False
        varRootHostFlag = False

        ' The placeholder check makes the load happen once: a node whose first child is not the
        ' "torch" placeholder is left unchanged.
        If domainNode.FirstNode.ImageKey = "torch" Then

            'Change the mouse pointer to hour glass
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            strDomainName = domainNode.Name

            ' GetComputerList runs first so the server table holds this domain's computers before
            ' it is read; if it fails no connection is opened.
            If mobjUtil.GetComputerList(strDatabaseName, strDomainName) Then


                ' The connection helper must match the back end; the same test later picks the
                ' matching recordset and close calls.
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                    varOpenConnectionSuccess = mobjUtil.OpenConnection(mconDB, strDatabaseName)

                Else

                    varOpenConnectionSuccess = OpenDBConnectionEx(mconDB, strDatabaseName)

                End If
            End If


            If varOpenConnectionSuccess Then

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                    ' The Access query uses the bare table name with a forward-only, read-only,
                    ' server-side cursor.
                    varOpenRecordsetSuccess = mobjUtil.OpenRecordSet(objComputerSet, "SELECT * FROM [tblServers] WHERE [Domain Name]=" & Quotes(strDomainName), mconDB, ScanProfileConstants.CursorType.adOpenForwardOnly, ScanProfileConstants.LockType.adLockReadOnly, ScanProfileConstants.CursorLocation.adUseServer)

                Else

                    ' The SQL back end prefixes the table name with strResourceName, so the
                    ' resource name must match the prefix used when the tables were created.
                    varOpenRecordsetSuccess = OpenRecordsetEx(mconDB, objComputerSet, "SELECT * FROM [" & strResourceName & "tblServers] WHERE [Domain Name]=" & Quotes(strDomainName))

                End If

                'Sort the tblservers and append the data's to the tree structure
                If varOpenRecordsetSuccess Then

                    ' The placeholder is removed only when at least one row exists; otherwise it
                    ' stays so the error marking below can relabel it.
                    If Not objComputerSet.EOF Then
                        varRootHostFlag = True
                        tvwEnterprise.Nodes.Remove(domainNode.FirstNode)
                    End If

                    While Not objComputerSet.EOF

                        ' Each row becomes a child keyed by the lower-cased "domain\host" and
                        ' shown upper-cased. For example, domain "Corp" and host "srv01" give key
                        ' "corp\srv01" and text "SRV01", using the domain node's own image.
                        strHostName = objComputerSet("Host Name").Value

                        'Add the host Names in to the Tree
                        domainNode.Nodes.Add(LCase(strDomainName & "\" & strHostName), UCase(strHostName), domainNode.ImageKey, domainNode.ImageKey)

                        ' Forward-only cursor: each row is visited once, in the order the query
                        ' returns it.
                        objComputerSet.MoveNext()

                    End While

                End If

            End If

        End If

        'Update the images for node and child node as error
        If varRootHostFlag = False AndAlso domainNode.FirstNode.ImageKey = "torch" Then

            ' This runs whenever no host was added in this call and the placeholder is still the
            ' first child.
            domainNode.ImageKey = "domainerror"
            domainNode.SelectedImageKey = "domainerror"

            domainNode.FirstNode.Text = "No Workstations\Servers found"
            domainNode.FirstNode.ImageKey = "computererror"
            domainNode.FirstNode.SelectedImageKey = "computererror"

        End If

        ' The recordset is closed before its connection, each through the helper that matches the
        ' back end.
        If Not (objComputerSet Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then

                mobjUtil.CloseRecordset(objComputerSet, True)

            Else
                CloseRecordsetEx(objComputerSet)
            End If
        End If

        'Second Stage Close of the Connection
        If Not (mconDB Is Nothing) Then
            ' The connection is closed last, and only if it was created.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mobjUtil.CloseConnection(mconDB)
            Else
                CloseDBConnectionEx(mconDB)
            End If
        End If

        If Not IsNothing(varIsSortRequired) Then varIsSortRequired = Nothing

        Windows.Forms.Cursor.Current = Cursors.Default

        Exit Sub

' Resume Next continues after the failing statement, so an error is logged and the close calls and
' cursor reset below still run.
ErrorHandler:
        If Not ISEmpty(mstrErrorLogFileName) Then
            WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadComputersToTree", Nothing)
        End If
        Resume Next

    End Sub

    'Get List of Saved profiles to an array
    Public Function GetSavedProfiles(ByRef varProfiles As Object, ByVal mstrErrorLogFileName As String, ByVal strAppdatapath As String) As Boolean

        Dim varReturnValue As Boolean

        'Error handling initialization
        On Error GoTo ErrorHandler

        ' A new ScanProfile is built for each call; Initialize must succeed before its profile
        ' list can be read.
        Dim objProfile As New ScanProfile

        'Initialize the profile object
        If objProfile.Initialize(strAppdatapath, mstrErrorLogFileName, PRODUCT_VERSION_NUMBER) Then
            ' The outcome comes from ScanProfile; if Initialize fails the default False is
            ' returned and varProfiles is not touched.
            varReturnValue = objProfile.GetSavedProfiles(varProfiles)
        End If

' Shared exit for success, an Initialize failure and the error handler.
ExitGetSavedProfiles:
        GetSavedProfiles = varReturnValue
        Exit Function

' Any error is logged under this function's name and reported as False.
ErrorHandler:
        WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedProfiles", String.Empty)
        varReturnValue = False
        Resume ExitGetSavedProfiles

    End Function

    ''' <summary>
    ''' Refills a profile combo: the placeholder entry first, then every saved profile, and finally
    ''' selects the placeholder.
    ''' </summary>
    Public Sub LoadSavedProfiles(ByRef objComboBox As System.Windows.Forms.ComboBox, ByVal mstrErrorLogFileName As String, ByVal strappdatapath As String)

        Dim varProfiles As Object = Nothing

        Dim nItemCount As Int16

        Dim nItemIndex As Int32

        'Error handling initialization
        On Error GoTo ErrorHandler

        'Change the mouse pointer to hour glass
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'Clear the combo box
        objComboBox.Items.Clear()

        ' The placeholder carries INVALID_SCAN_PROFILE_IETM as item data, which sets it apart from
        ' real profiles.
        objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(NO_SCAN_PROFILE_APPLIED, INVALID_SCAN_PROFILE_IETM))

        If GetSavedProfiles(varProfiles, mstrErrorLogFileName, strappdatapath) Then

            ' varProfiles is read as a zero-based array from GetSavedProfiles; a failed read
            ' leaves only the placeholder in the combo.
            For nItemCount = 0 To UBound(varProfiles)

                ' Add returns the new index, which is needed to attach item data to that exact
                ' entry.
                nItemIndex = objComboBox.Items.Add(varProfiles(nItemCount))

                ' To store item data
                Microsoft.VisualBasic.Compatibility.VB6.SetItemData(objComboBox, nItemIndex, 0)

            Next

        End If

' Reached on success and after an error, so the wait cursor is always reset.
ExitLoadSavedProfiles:

        ' Index 0 is always the placeholder here, so after a reload nothing but the placeholder is
        ' selected.
        If objComboBox.Items.Count > 0 Then
            objComboBox.SelectedIndex = 0
        End If

        If Not IsNothing(varProfiles) Then varProfiles = Nothing

        'Set the mouse pointer to default
        Windows.Forms.Cursor.Current = Cursors.Default

        Exit Sub

ErrorHandler:
        WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadSavedProfiles", String.Empty)
        Resume ExitLoadSavedProfiles

    End Sub

    'Invoke New/Edit profile dialog 
    Public Function InvokeScanProfileDialog(ByRef objProfilesCombo As System.Windows.Forms.ComboBox, ByVal strCurrentlyAppliedProfileName As String, ByVal creationDisposition As ScanProfile.ScanProfileCreationDispositionEnum, ByRef strNewlyAppliedProfileName As String, ByVal Appdatapath As String, ByVal ErrorLogPath As String, Optional ByVal spFlags As Int32 = 1) As Boolean

        ' Defaults to the first enum value if the disposition is neither of the two handled
        ' values.
        Dim nResult As ScanProfile.ScanProfileDialogResultEnum

        Dim varReturnValue As Boolean

        Dim varProfileInfo As Object = Nothing

        'Default value 
        varReturnValue = False

        ' Cleared up front so the caller sees Nothing unless the dialog is applied.
        strNewlyAppliedProfileName = Nothing

        'error Handler
        On Error GoTo ErrorHandler

        'Invoke New profile dialog
        If creationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionCreateNew Then

            ' A new profile has no starting name, so Nothing is passed.
            nResult = ShowScanProfileDialog(creationDisposition, Nothing, varProfileInfo, ErrorLogPath, Appdatapath, spFlags)

            'Invoke Edit Profile
        ElseIf creationDisposition = ScanProfile.ScanProfileCreationDispositionEnum.spDispositionEditExisting Then

            ' Edit mode opens the currently applied profile by name.
            nResult = ShowScanProfileDialog(creationDisposition, strCurrentlyAppliedProfileName, varProfileInfo, ErrorLogPath, Appdatapath, spFlags)
        End If

        'User accepted the dialog, set the new profile name after Save...
        If nResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultApply Then
            ' varProfileInfo is filled by the dialog; only after Apply is its ProfileName read.
            strNewlyAppliedProfileName = varProfileInfo.ProfileName
            varReturnValue = True
        End If

        ' The combo is refreshed whenever one is given, because the dialog may have added, renamed
        ' or removed profiles.
        If Not (objProfilesCombo Is Nothing) Then

            ' The reload resets the selection to the placeholder, so the selection below must be
            ' restored afterwards.
            LoadSavedProfiles(objProfilesCombo, ErrorLogPath, Appdatapath)

            ' After Apply, the combo shows the name just saved.
            If varReturnValue Then

                objProfilesCombo.Text = varProfileInfo.ProfileName

            ElseIf Not ISEmpty(Trim(strCurrentlyAppliedProfileName)) Then

                'To check whether the item exists
                If IsItemPresentInList(objProfilesCombo, strCurrentlyAppliedProfileName, Nothing) = False Then

                    ' When the previous profile is no longer in the reloaded list, the placeholder
                    ' is selected and True is returned, while strNewlyAppliedProfileName stays
                    ' Nothing.
                    objProfilesCombo.SelectedIndex = 0
                    varReturnValue = True

                Else
                    ' Otherwise the previous profile name is shown again.
                    objProfilesCombo.Text = strCurrentlyAppliedProfileName
                End If
            End If
        End If

' Shared exit for normal and error paths; the dialog data is released before the result is
' returned.
Exit_InvokeScanProfileDialog:

        'Set the objects to nothing
        If Not varProfileInfo Is Nothing Then varProfileInfo = Nothing

        'Return Value
        InvokeScanProfileDialog = varReturnValue
        Exit Function

ErrorHandler:
        WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "InvokeScanProfileDialog", String.Empty)
        Resume Exit_InvokeScanProfileDialog
    End Function

    ''' <summary>
    ''' Builds and initializes a ScanProfile, then runs its dialog. Cancel is returned when
    ''' Initialize fails or an error is raised.
    ''' </summary>
    Public Function ShowScanProfileDialog(ByVal creationDisposition As ScanProfile.ScanProfileCreationDispositionEnum, ByVal strProfileName As String, ByRef varProfileInfo As Object, ByVal ErrorLogPath As String, ByVal AppDataPath As String, Optional ByVal spFlags As Object = 1) As ScanProfile.ScanProfileDialogResultEnum

        Dim objProfile As ScanProfile

        Dim nResult As ScanProfile.ScanProfileDialogResultEnum

        'Initialize the result to cancel
        nResult = ScanProfile.ScanProfileDialogResultEnum.spDialogResultCancel

        'Hook error handler
        On Error GoTo ErrorHandler

        ' A fresh instance for each dialog, so no state is carried between calls.
        objProfile = New ScanProfile

        If objProfile.Initialize(AppDataPath, ErrorLogPath, PRODUCT_VERSION_NUMBER) Then

            ' Flags must be set before InvokeDialog so the dialog opens with them.
            objProfile.Flags = spFlags
            nResult = objProfile.InvokeDialog(creationDisposition, strProfileName, varProfileInfo)

        End If

ExitShowScanProfileDialog:
        ShowScanProfileDialog = nResult
        Exit Function

ErrorHandler:
        WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "ShowScanProfileDialog", String.Empty)
        Resume ExitShowScanProfileDialog
    End Function

    'Whether an item is present in a listbox with specified value
    Public Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, Optional ByRef varIndex As Object = Nothing) As Boolean

        Dim RetVal As Boolean

        Dim nItemIndex As Int16

        'Initialize the return value to true
        RetVal = True

        ' Compares each item's ToString upper-cased with the upper-cased search text, so the match
        ' ignores case. For example, "weekly" finds "Weekly".
        For nItemIndex = 0 To SourceControl.Items.Count - 1
            If UCase(SourceControl.Items(nItemIndex).ToString()) = UCase(strItem) Then
                ' The index is written only when the caller passed a non-Nothing holder; passing
                ' Nothing asks only whether the item exists.
                If Not IsNothing(varIndex) Then
                    varIndex = nItemIndex
                End If
                ' Leaves on the first match with RetVal still True; finishing the loop falls
                ' through to set False.
                GoTo End_IsItemPresentInList
            End If
        Next nItemIndex

        'Set return value to false
        RetVal = False

End_IsItemPresentInList:
        IsItemPresentInList = RetVal
        Exit Function

    End Function


    'Show Balloon Tool-tip
    Public Sub ShowBaloonTooltip(ByVal ToolTip1 As System.Windows.Forms.ToolTip, ByVal TipString As String, ByVal Parent As IWin32Window, Optional ByVal TipCaption As String = "", Optional ByRef Tipicon As System.Windows.Forms.ToolTipIcon = ToolTipIcon.None)
        ' To show balloon tool-tip
        'ShowBaloonTooltip function does not have Me. keyword as it will be called from forms classes 
        With ToolTip1
            ' An empty TipCaption shows no title.
            .ToolTipTitle = TipCaption
            .ToolTipIcon = Tipicon
            ' With ShowAlways False the tip is shown only while the owning form is active.
            .ShowAlways = False
            ' IsBalloon False draws a standard rectangular tooltip.
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            ' Shown at Parent for 10000 ms, that is 10 seconds.
            .Show(TipString, Parent, 10000)
        End With
    End Sub


    'Create a function for opening the connection to the Access database using OLEDB 
    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDbConnection, ByVal DataSource As String) As Boolean
        Dim varReturnValue As Boolean = False

        Try
            ' Builds a Jet 4.0 connection to the given file; dbConnection refers to the new object
            ' even if Open then fails.
            dbConnection = New OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            varReturnValue = True
        Catch ex As Exception
            ' Every exception becomes False; nothing is logged.
            varReturnValue = False
        End Try
        OpenOLEDBConnection = varReturnValue
    End Function

    'Create a function for closing the connection to the Access database
    Public Sub CloseOLEDBConnection(ByRef dbConnection As OleDbConnection)
        ' An open connection is closed, disposed and cleared; the caller's variable becomes
        ' Nothing because it is passed ByRef.
        Try
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
            ' Handles a connection that was created but never opened, such as after a failed Open;
            ' a Nothing argument raises an exception that is caught and ignored.
            If Not dbConnection Is Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    'Load The User added  profiles to Grid
    Public Function GetUserSavedProfileListFromDB(ByVal strDatabaseName As String, ByRef varListOfProfiles As System.Collections.Generic.List(Of String), ByVal mstrErrorLogFileName As String) As Boolean

        ' Returns True only when at least one profile name was read; an empty table returns False
        ' with an empty list.
        Dim bIsDBOpenSuccess, varReturnValue As Boolean

        Dim varTotalRecords As Integer

        Dim mconDB As Object = Nothing

        Dim mrdsDB As Object = Nothing

        Dim bIsOpenRecordsetSuccess As Boolean

        'Initialize the flags
        bIsDBOpenSuccess = False
        bIsOpenRecordsetSuccess = False

        'Initialize the return value to false
        varReturnValue = False

        Try
            varTotalRecords = 0

            ' The caller's list is cleared first, so it never keeps stale names; it must not be
            ' Nothing.
            varListOfProfiles.Clear()

            ' The back end decides which helpers open, read and close; MDB uses plain table names
            ' and SQL uses the SCPRUSER prefix.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bIsDBOpenSuccess = OpenConnection(mconDB, strDatabaseName)
            Else
                bIsDBOpenSuccess = OpenDBConnectionEx(mconDB, strDatabaseName)
            End If
            If bIsDBOpenSuccess Then

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    ' DISTINCT plus ORDER BY gives unique profile names in sorted order.
                    bIsOpenRecordsetSuccess = OpenRecordSet(mrdsDB, "SELECT distinct [Profile Name] FROM [tblUserSavedProfiles] ORDER BY [Profile Name]", mconDB, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    ' A client-side cursor is requested for the SQL back end.
                    bIsOpenRecordsetSuccess = OpenRecordsetExWithLocation(mconDB, mrdsDB, "SELECT distinct [Profile Name] FROM [SCPRUSERtblUserSavedProfiles] ORDER BY [Profile Name]", mGlob.CursorLocationEnum.adUseClient)
                End If

                If bIsOpenRecordsetSuccess Then

                    'No saved profiles
                    If mrdsDB.Eof Then
                        ' Exit Try jumps to Finally, which closes what was opened and returns
                        ' False.
                        Exit Try
                    End If

                    'Add each profile name to the list
                    While Not mrdsDB.EOF

                        ' Contains keeps the list unique even if the query returns the same name
                        ' twice, and Add keeps the query's order.
                        If Not varListOfProfiles.Contains(mrdsDB("Profile Name").Value) Then
                            varListOfProfiles.Add(mrdsDB("Profile Name").Value)
                        End If
                        mrdsDB.MoveNext()
                    End While
                    ' Set only after every row was read, so an error during the loop returns
                    ' False.
                    varReturnValue = True

                    'Frees the memory used by the Db recordset object
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mrdsDB, True)
                    Else
                        CloseRecordsetEx(mrdsDB)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
        Catch ex As Exception
            If Not ISEmpty(mstrErrorLogFileName) Then
                WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedProfileListFromDB", Nothing)
            End If
            varReturnValue = False
        Finally
            'Retrieve the return value
            GetUserSavedProfileListFromDB = varReturnValue
            ' Finally closes the recordset and connection again when the variables are still set,
            ' covering early exits and exceptions.
            If Not mrdsDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(mrdsDB, True)
                Else
                    CloseRecordsetEx(mrdsDB)
                End If
            End If
            If Not mconDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
        End Try

        GetUserSavedProfileListFromDB = varReturnValue
    End Function

    ''' <summary>
    ''' Returns a map from account name to a two-item list of account type and host name for one
    ''' user profile. Returns True only when at least one account was found.
    ''' </summary>
    Public Function GetUserProfileSavedAccounts(ByVal strprofilename As String, ByVal strDatabaseName As String, ByRef varListOfProfiles As Dictionary(Of String, List(Of String)), ByVal mstrErrorLogFileName As String) As Boolean

        Dim mrdsDB As Object = Nothing
        Dim mconDB As Object = Nothing
        Dim varTotalRecords As Integer
        varTotalRecords = 0
        ' Cleared before the Try, so a Nothing dictionary raises an error to the caller instead of
        ' being logged.
        varListOfProfiles.Clear()

        Dim bIsOpenSuccess As Boolean = False
        Dim bIsDBOpenSuccess As Boolean = False
        Dim bIsOpenRecordsetSuccess As Boolean = False
        Dim listOfAccountNames As List(Of String)

        Try
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bIsDBOpenSuccess = OpenConnection(mconDB, strDatabaseName)
            Else
                bIsDBOpenSuccess = OpenDBConnectionEx(mconDB, strDatabaseName)
            End If
            If bIsDBOpenSuccess Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bIsOpenRecordsetSuccess = OpenRecordSet(mrdsDB, "SELECT distinct [Account Name],[Account Type],[Host Name] FROM [tblUserSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mconDB, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bIsOpenRecordsetSuccess = OpenRecordsetExWithLocation(mconDB, mrdsDB, "SELECT distinct [Account Name],[Account Type],[Host Name] FROM [SCPRUSERtblUserSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mGlob.CursorLocationEnum.adUseClient)
                End If
                If bIsOpenRecordsetSuccess Then
                    While Not mrdsDB.EOF
                        ' Only the first row for each account name is kept. For example, rows
                        ' ("svc1","User","SRV1") and ("svc1","User","SRV2") give {"svc1":
                        ' ["User","SRV1"]}.
                        If Not varListOfProfiles.ContainsKey(mrdsDB("Account Name").Value) Then
                            listOfAccountNames = New List(Of String)
                            listOfAccountNames.Add(mrdsDB("Account Type").Value)
                            listOfAccountNames.Add(mrdsDB("Host Name").Value)
                            varListOfProfiles.Add(mrdsDB("Account Name").Value, listOfAccountNames)
                            listOfAccountNames = Nothing
                        End If
                        mrdsDB.MoveNext()
                    End While
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mrdsDB, True)
                    Else
                        CloseRecordsetEx(mrdsDB)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
            ' The result depends only on whether the dictionary has entries; on an exception the
            ' function returns its default False.
            If varListOfProfiles.Keys.Count > 0 Then
                GetUserProfileSavedAccounts = True
            Else
                GetUserProfileSavedAccounts = False
            End If
        Catch ex As Exception
            If Not ISEmpty(mstrErrorLogFileName) Then
                WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedProfileListFromDB", Nothing)
            End If
        Finally
            If Not mrdsDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(mrdsDB, True)
                Else
                    CloseRecordsetEx(mrdsDB)
                End If
            End If
            If Not mconDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Flattens a scan profile into "domain\computer" keys mapped to computer names by reading its
    ''' domains and then each domain's computers.
    ''' </summary>
    Public Sub GetComputerListView(ByVal strProfileName As String, ByRef lstComputerList As System.Collections.Generic.Dictionary(Of String, String), ByVal AppDatapath As String, ByVal ErrorLogPath As String)

        Dim varDomainList As Object = New Object()

        Dim varEntriesRead As Object = New Object()

        Try
            lstComputerList.Clear()

            ' If the domain list cannot be read, the dictionary stays empty.
            If GetDomainListForScanProfile(strProfileName, varDomainList, varEntriesRead, AppDatapath, ErrorLogPath) Then

                'Add the computer objects to the list
                If Not varDomainList Is Nothing Then
                    Dim currentDomain As Object
                    Dim currentComputerList As Object
                    Dim currentComputer As String
                    Dim varDummy As Object
                    For Each currentDomain In varDomainList
                        currentComputerList = New Object()
                        varDummy = New Object()
                        ' A fresh holder for each domain; varDummy receives the entries-read
                        ' value, which is not used here.
                        GetComputerListForScanProfile(strProfileName, currentDomain, currentComputerList, varDummy, AppDatapath, ErrorLogPath)
                        If Not currentComputerList Is Nothing Then
                            For Each currentComputer In currentComputerList

                                ' The key joins domain and computer, for example "CORP\SRV1"
                                ' mapped to "SRV1", so the same computer name in two domains gives
                                ' two entries while repeats in one domain are skipped.
                                If Not lstComputerList.ContainsKey(currentDomain & "\" & currentComputer) Then
                                    lstComputerList.Add(currentDomain & "\" & currentComputer, currentComputer)
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "GetComputerListView", String.Empty)
        End Try
    End Sub

    'Get domain list for a specified scan profile
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object, ByVal AppDatapath As String, ByVal ErrorLogPath As String) As Boolean

        Dim varReturnValue As Boolean

        'Hook the error handler
        On Error GoTo ErrorHandler

        ' Each call builds and initializes its own ScanProfile; nothing is shared between calls.
        Dim objProfile As New ScanProfile

        varReturnValue = False

        'Initialize the Support Object
        If objProfile.Initialize(AppDatapath, ErrorLogPath, PRODUCT_VERSION_NUMBER) Then

            'Get the Domain List for a specified Profile
            varReturnValue = objProfile.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)

        End If

' Shared exit: the profile object is released on both the normal and the error path.
ExitGetDomainListForScanProfile:
        objProfile = Nothing
        GetDomainListForScanProfile = varReturnValue
        Exit Function

ErrorHandler:
        WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "GetDomainListForScanProfile", String.Empty)
        Resume ExitGetDomainListForScanProfile
    End Function

    'Get computer list for a specified scan profile
    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object, ByVal AppDatapath As String, ByVal ErrorLogPath As String) As Boolean
        Dim varReturnValue As Boolean

        'Hook the error handler
        On Error GoTo ErrorHandler

        ' Each call builds and initializes its own ScanProfile; False is returned on an Initialize
        ' failure or an error.
        Dim objProfile As New ScanProfile

        varReturnValue = False

        'Initialize the Support Object
        If objProfile.Initialize(AppDatapath, ErrorLogPath, PRODUCT_VERSION_NUMBER) Then
            'Get the computer list for a specified Profile
            varReturnValue = objProfile.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)
        End If

' Shared exit for success and error; the profile object is released before returning.
ExitGetComputerListForScanProfile:
        objProfile = Nothing
        GetComputerListForScanProfile = varReturnValue
        Exit Function

ErrorHandler:
        WriteToLogFile(ErrorLogPath, Err.Number, Err.Description, MODULE_NAME, "GetComputerListForScanProfile", String.Empty)
        Resume ExitGetComputerListForScanProfile
    End Function

    ''' <summary>
    ''' Fills the given UserProfileInfo from every stored row of one user profile. The object and
    ''' its SelectedServers dictionary must already exist. Returns True once the recordset opened,
    ''' even when it held no rows.
    ''' </summary>
    Public Function GetSavedUserProfilesDetails(ByVal strProfileName As String, ByVal strDatabaseName As String, ByRef objEditUserProfInfo As UserProfileInfo, ByVal mstrErrorLogFileName As String) As Boolean

        On Error GoTo ErrorHandler

        Dim bIsOpenSuccess, bIsDBOpenSuccess, bIsCloseSuccess, varReturnValue_1 As Boolean

        Dim varTotalRecords As Integer

        Dim mconDB As Object = Nothing

        Dim mrdsDB As Object = Nothing

        Dim bIsOpenRecordsetSuccess As Boolean

        'Initialize the flags
        bIsOpenSuccess = False
        bIsOpenRecordsetSuccess = False

        'Initialize the return value to false
        varReturnValue_1 = False

        varTotalRecords = 0

        ' Connection and recordset helpers follow the back end, as in the other readers; SQL
        ' tables carry the SCPRUSER prefix.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            bIsDBOpenSuccess = OpenConnection(mconDB, strDatabaseName)
        Else
            bIsDBOpenSuccess = OpenDBConnectionEx(mconDB, strDatabaseName)
        End If
        If bIsDBOpenSuccess Then

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bIsOpenRecordsetSuccess = OpenRecordSet(mrdsDB, "SELECT * FROM [tblUserSavedProfiles] where [Profile Name]=" & Quotes(strProfileName), mconDB, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
            Else
                bIsOpenRecordsetSuccess = OpenRecordsetExWithLocation(mconDB, mrdsDB, "SELECT * FROM [SCPRUSERtblUserSavedProfiles] where [Profile Name]=" & Quotes(strProfileName), mGlob.CursorLocationEnum.adUseClient)
            End If

            If bIsOpenRecordsetSuccess Then

                'Fill the profile information from each record
                While Not mrdsDB.EOF
                    ' The flags, the mode and the scan profile name are overwritten on each row,
                    ' so the last row read decides them.
                    objEditUserProfInfo.IsGlobalGroup = mrdsDB("Is GlobalGroup").value
                    objEditUserProfInfo.IsLocalGroup = mrdsDB("Is LocalGroup").value
                    objEditUserProfInfo.IsUserAccount = mrdsDB("Is UserAccount").value
                    ' A stored Profile Type of False maps to Server; any other value maps to
                    ' ScanProfile.
                    objEditUserProfInfo.ScanProfileMode = IIf(mrdsDB("Profile Type").value = False, UserProfileInfo.ProfileType.Server, UserProfileInfo.ProfileType.ScanProfile)
                    objEditUserProfInfo.SelectedScanProfileName = mrdsDB("Scan Profile Name").value.ToString
                    ' SelectedServers is keyed by domain, so only the first host read for each
                    ' domain is kept.
                    If objEditUserProfInfo.SelectedServers.ContainsKey(mrdsDB("Domain Name").value) = False Then
                        objEditUserProfInfo.SelectedServers.Add(mrdsDB("Domain Name").value, mrdsDB("Host Name").value)
                    End If
                    mrdsDB.MoveNext()
                End While
                ' Success is recorded after the loop, whether or not any rows were present.
                varReturnValue_1 = True

                'Frees the memory used by the Db recordset object
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(mrdsDB, True)
                Else
                    CloseRecordsetEx(mrdsDB)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(mconDB)
            Else
                CloseDBConnectionEx(mconDB)
            End If

        End If

' Shared exit for success and error; resources still held are closed here before returning.
GetSavedProfilesListFromDB_Exit:

        'Retrieve the return value
        GetSavedUserProfilesDetails = varReturnValue_1
        If Not mrdsDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(mrdsDB, True)
            Else
                CloseRecordsetEx(mrdsDB)
            End If
        End If
        If Not mconDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(mconDB)
            Else
                CloseDBConnectionEx(mconDB)
            End If
        End If
        Exit Function

' Errors are logged under the name "GetSavedProfileListFromDB", then the exit block runs the
' closing steps.
ErrorHandler:
        If Not ISEmpty(mstrErrorLogFileName) Then
            WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedProfileListFromDB", Nothing)
        End If
        varReturnValue_1 = False
        Resume GetSavedProfilesListFromDB_Exit
    End Function

    'To retrieve shared profiles list from the databases
    Public Function GetSavedShareProfilesDetails(ByVal strProfileName As String, ByVal strDatabaseName As String, ByRef objEditUserProfInfo As ShareProfileInfo, ByVal mstrErrorLogFileName As String) As Boolean

        On Error GoTo ErrorHandler

        Dim bIsOpenSuccess, bIsDBOpenSuccess, bIsCloseSuccess, varReturnValue_1 As Boolean

        Dim varTotalRecords As Integer

        Dim mconDB As Object = Nothing

        Dim mrdsDB As Object = Nothing

        Dim bIsOpenRecordsetSuccess As Boolean

        'Initialize the flags
        bIsOpenSuccess = False
        bIsOpenRecordsetSuccess = False

        'Initialize the return value to false
        varReturnValue_1 = False

        varTotalRecords = 0

        ' Same open, walk and close sequence as the user-profile reader, with share tables
        ' prefixed SCPRUSER on the SQL side.
        If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            bIsDBOpenSuccess = OpenConnection(mconDB, strDatabaseName)
        Else
            bIsDBOpenSuccess = OpenDBConnectionEx(mconDB, strDatabaseName)
        End If
        If bIsDBOpenSuccess Then

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bIsOpenRecordsetSuccess = OpenRecordSet(mrdsDB, "SELECT * FROM [tblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strProfileName), mconDB, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
            Else
                bIsOpenRecordsetSuccess = OpenRecordsetExWithLocation(mconDB, mrdsDB, "SELECT * FROM [SCPRUSERtblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strProfileName), mGlob.CursorLocationEnum.adUseClient)
            End If

            If bIsOpenRecordsetSuccess Then

                'Move through the records
                While Not mrdsDB.EOF

                    mrdsDB.MoveNext()
                End While

                'Frees the memory used by the Db recordset object
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(mrdsDB, True)
                Else
                    CloseRecordsetEx(mrdsDB)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(mconDB)
            Else
                CloseDBConnectionEx(mconDB)
            End If

        End If

' Reached on success and after errors, so the recordset and connection are closed on both paths.
GetSavedProfilesListFromDB_Exit:

        'Retrieve the return value
        GetSavedShareProfilesDetails = varReturnValue_1
        If Not mrdsDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseRecordset(mrdsDB, True)
            Else
                CloseRecordsetEx(mrdsDB)
            End If
        End If
        If Not mconDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                CloseConnection(mconDB)
            Else
                CloseDBConnectionEx(mconDB)
            End If
        End If
        Exit Function

ErrorHandler:
        If Not ISEmpty(mstrErrorLogFileName) Then
            WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedShareProfileListFromDB", Nothing)
        End If
        varReturnValue_1 = False
        Resume GetSavedProfilesListFromDB_Exit
    End Function

    'Load The User added shared profiles to Grid
    Public Function GetShareSavedProfileListFromDB(ByVal strDatabaseName As String, ByRef varListOfProfiles As System.Collections.Generic.List(Of String), ByVal mstrErrorLogFileName As String) As Boolean

        ' Lists the distinct share profile names in sorted order; SQL tables carry the SCPRSHARE
        ' prefix.
        Dim bIsDBOpenSuccess, varReturnValue As Boolean

        Dim varTotalRecords As Integer

        Dim mconDB As Object = Nothing

        Dim mrdsDB As Object = Nothing

        Dim bIsOpenRecordsetSuccess As Boolean

        'Initialize the flags
        bIsDBOpenSuccess = False
        bIsOpenRecordsetSuccess = False

        'Initialize the return value to false
        varReturnValue = False

        Try
            varTotalRecords = 0

            varListOfProfiles.Clear()

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bIsDBOpenSuccess = OpenConnection(mconDB, strDatabaseName)
            Else
                bIsDBOpenSuccess = OpenDBConnectionEx(mconDB, strDatabaseName)
            End If

            If bIsDBOpenSuccess Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bIsOpenRecordsetSuccess = OpenRecordSet(mrdsDB, "SELECT distinct [Profile Name] FROM [tblShareSavedProfileDetails] ORDER BY [Profile Name]", mconDB, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    ' A client-side cursor is requested on the SQL back end.
                    bIsOpenRecordsetSuccess = OpenRecordsetExWithLocation(mconDB, mrdsDB, "SELECT distinct [Profile Name] FROM [SCPRSHAREtblShareSavedProfileDetails] ORDER BY [Profile Name]", mGlob.CursorLocationEnum.adUseClient)
                End If
                If bIsOpenRecordsetSuccess Then
                    'No saved profiles
                    If mrdsDB.Eof Then
                        ' An empty table leaves through Finally before varReturnValue is set, so
                        ' it returns False with an empty list.
                        Exit Try
                    End If
                    'Add each profile name to the list
                    While Not mrdsDB.EOF
                        ' Duplicates are skipped and the sorted order from the query is kept.
                        If Not varListOfProfiles.Contains(mrdsDB("Profile Name").Value) Then
                            varListOfProfiles.Add(mrdsDB("Profile Name").Value)
                        End If
                        mrdsDB.MoveNext()
                    End While
                    'Frees the memory used by the Db recordset object
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mrdsDB, True)
                    Else
                        CloseRecordsetEx(mrdsDB)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
            ' Reached after the connection block completes without an exception.
            varReturnValue = True
        Catch ex As Exception
            If Not ISEmpty(mstrErrorLogFileName) Then
                WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "GetSavedShareProfileListFromDB", Nothing)
            End If
            varReturnValue = False
        Finally
            GetShareSavedProfileListFromDB = varReturnValue
            If Not mrdsDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(mrdsDB, True)
                Else
                    CloseRecordsetEx(mrdsDB)
                End If
            End If
            If Not mconDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
        End Try

        GetShareSavedProfileListFromDB = varReturnValue
    End Function

    'Search a grid for matching string
    Public Sub SearchGrid(ByRef objSourceGrid As DataGridView, ByVal strStringToFind As String)

        ' Highlights every cell whose lower-cased text matches the search pattern, then scrolls to
        ' the first matching row.
        Dim varColumnCount, varRowCount, nMatchCount, objFoundIndex As Integer

        varRowCount = 0
        nMatchCount = 0
        objFoundIndex = 0


        On Error Resume Next

        'Initialize the row Count
        varRowCount = 0

        'To denote that this is for the first find operation
        nMatchCount = 0
        ' -1 means no match yet; it keeps the first matching row so the scroll target is the
        ' topmost hit.
        objFoundIndex = -1

        'Loop until we find the match or the last row
        While varRowCount < objSourceGrid.RowCount

            'Initialize the column count
            varColumnCount = 0

            'Loop until a substring is found
            While varColumnCount < objSourceGrid.ColumnCount

                'Store the Value of the Cell in the String Variable
                Dim strCellData As String = LCase(objSourceGrid.Rows(varRowCount).Cells(varColumnCount).Value.ToString)

                ' The cell text and the search string are both lowered before matching.
                If FindSubString(strCellData, LCase(strStringToFind)) Then

                    'Highlight the matching cell
                    objSourceGrid.Rows(varRowCount).Cells(varColumnCount).Style.BackColor = Color.Yellow
                    ' Highlights are only added, never cleared, so marks from an earlier search
                    ' stay unless the caller resets the cell styles.
                    nMatchCount = nMatchCount + 1
                    If objFoundIndex = -1 Then
                        objFoundIndex = varRowCount
                    End If
                End If

                'Increment the Column
                varColumnCount = varColumnCount + 1
            End While

            'Increment the row
            varRowCount = varRowCount + 1
        End While

        'Scroll to the found cell
        If objFoundIndex <> -1 Then
            ' Scrolls so that column 0 of the first matching row is the first displayed cell.
            objSourceGrid.FirstDisplayedCell = objSourceGrid.Rows(objFoundIndex).Cells(0)
        End If
    End Sub

    'Functions for checking the matching of the substring
    Private Function FindSubString(ByVal strParentString As String, ByVal strStringToFind As String) As Boolean

        'Surround each wild card with separators
        strStringToFind = Replace(strStringToFind, "*", "+*+")

        'If the search string is having a separator at the start, it is ignored
        If Left(strStringToFind, 1) = "+" Then
            strStringToFind = Mid(strStringToFind, 2)
        End If

        'If the search string is having a separator at the end, it is ignored
        If Right(strStringToFind, 1) = "+" Then
            strStringToFind = Left(strStringToFind, (Len(strStringToFind) - 1))
        End If

        Dim bIsMatched As Boolean

        Dim nCount, nInnerCount As Int16

        Dim nStartAt As Integer = 1

        ' Splitting on "+" yields literal parts and "*" parts. For example, "ab*cd" becomes
        ' "ab+*+cd" and splits into ["ab","*","cd"].
        Dim varSearchStringList As Object = Split(strStringToFind, "+")

        'Size the index list to the number of search parts
        Dim partPositions As Object = New Object(UBound(varSearchStringList)) {}

        ' Each slot starts as "*"; slots for literal parts are replaced by a found position, 0
        ' when not found, or -1 when an anchor check fails.
        For nCount = 0 To UBound(varSearchStringList)
            partPositions(nCount) = "*"
        Next

        For nCount = 0 To UBound(varSearchStringList)

            'Fill the CharToFindIndex
            If varSearchStringList(nCount) <> "*" And Not IsNothing(varSearchStringList(nCount)) Then
                ' Each part is looked for after the end of the part found before it.
                partPositions(nCount) = InStr(nStartAt, strParentString, varSearchStringList(nCount))
                ' nStartAt moves only when the part was found, so a missing part leaves the next
                ' search starting at the same place.
                If partPositions(nCount) > 0 Then nStartAt = partPositions(nCount) + Len(varSearchStringList(nCount))

                ' The first part, when literal, must start the cell text. In "ab*cd" against
                ' "abxcd", "ab" is at 1 and passes; against "xabcd" it gets -1.
                If nCount = 0 Then
                    If Left(strParentString, Len(varSearchStringList(nCount))) <> varSearchStringList(nCount) Then
                        partPositions(nCount) = -1
                    End If
                End If

                'See if we missed last character it is necessary
                If partPositions(nCount) <> 0 Then
                    ' The last part, when literal, must end the cell text. In "ab*cd", "cd" must
                    ' be the final two characters. A pattern with no asterisk is both first and
                    ' last, so "ab" matches "ab" but not "xaby".
                    If nCount = UBound(varSearchStringList) Then
                        If partPositions(UBound(partPositions)).ToString <> "*" Then
                            If Right(strParentString, Len(varSearchStringList(nCount))) <> varSearchStringList(nCount) Then
                                partPositions(nCount) = -1
                            End If
                        End If
                    End If
                End If
            End If
        Next

        'Check that no two parts were found at the same index
        bIsMatched = True

        ' Each part is searched for after the end of the one before, so "*ab*ab*" matches "xabyab"
        ' but not "xaby". The match is rejected when two literal parts report the same position.
        For nCount = 0 To UBound(partPositions, 1)
            For nInnerCount = 0 To UBound(partPositions, 1)
                If CStr(partPositions(nInnerCount)) <> "*" AndAlso nInnerCount <> nCount Then
                    If CStr(partPositions(nCount)) = CStr(partPositions(nInnerCount)) Then
                        bIsMatched = False
                        Exit For
                    End If
                End If
            Next
        Next

        'Check to see that each charfoundindex > 0
        If bIsMatched Then
            ' Every literal slot must hold a positive position: 0 means the part was not found and
            ' -1 means an anchor check failed; "*" slots are ignored.
            For nCount = 0 To UBound(partPositions, 1)
                If CStr(partPositions(nCount)) <> "*" Then
                    If partPositions(nCount) <= 0 Then
                        bIsMatched = False
                        Exit For
                    End If
                End If
            Next
        End If

        'Assign the return value
        FindSubString = bIsMatched

    End Function
    'Check whether SQL database exists
    Public Function CheckSQLExistence(ByVal SQLDBName As String, ByVal ErrorLogFileName As String) As Boolean
        Dim varReturnValue As Boolean
        Dim sqlCmd As Object
        Dim sqlCounter As Integer
        Dim sqlConn As New SqlConnection
        Dim strQueryText As String = String.Empty
        sqlCmd = Nothing
        sqlCounter = 0
        varReturnValue = False
        Try
            ' Only the SQL back end is checked; under MDB the function returns False without
            ' connecting.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                ' The database name is passed as a parameter rather than joined into the query
                ' text.
                strQueryText = "Select count(*) from sys.databases where name= @DatabaseName"
                If OpenSQLConnection(sqlConn, "Master", ErrorLogFileName) Then
                    sqlCmd = New SqlCommand(strQueryText, sqlConn)
                    ' If() turns a Nothing name into an empty string so the parameter always has a
                    ' value.
                    sqlCmd.Parameters.AddWithValue("@DatabaseName", If(SQLDBName, String.Empty))
                    sqlCounter = sqlCmd.ExecuteScalar
                    ' A count of 1 or more means a database with that exact name exists; connect
                    ' failures and exceptions leave False and are not logged.
                    If sqlCounter > 0 Then
                        varReturnValue = True
                    Else
                        varReturnValue = False
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            ' The master connection is closed on every path.
            CloseSQLConnection(sqlConn)
        End Try
        'Return the value
CheckSQLExistence_Exit:
        CheckSQLExistence = varReturnValue
        Exit Function
    End Function

    'Creating SQL Server Database
    Public Function CreateSQLDatabase(ByVal SQLDBName As String, ByVal ErrorLogFileName As String) As Boolean
        Dim objCreateQuery As SqlCommand
        Dim varReturnValue As Boolean
        Dim objSQLConnection As Object = Nothing
        Dim sqlConn As New SqlConnection
        Try
            ' Nothing is created unless the back end is SQL; the function then returns False.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                'Create the SQL database
                If OpenSQLConnection(sqlConn, String.Empty, ErrorLogFileName) Then
                    Dim strCreateQuery As String
                    ' The name is bracket-quoted with each "]" doubled, so "a]b" becomes "[a]]b]"
                    ' and is read as a single identifier.
                    strCreateQuery = "Create database [" & Replace(SQLDBName, "]", "]]") & "]"
                    objCreateQuery = New SqlCommand(strCreateQuery, sqlConn)
                    objCreateQuery.ExecuteNonQuery()
                    varReturnValue = True
                End If
            End If
        Catch ex As Exception
            If Not ISEmpty(ErrorLogFileName) Then
                WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateSQLDatabase", "")
            End If
        Finally
            ' The connection is closed also when the Create statement fails.
            CloseSQLConnection(sqlConn)
        End Try
        Return varReturnValue
    End Function
    'Close the sql connection
    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal SetNothing As Boolean = False, Optional ByVal ErrorLogFileName As String = Nothing) As Boolean
        Dim varReturnValue As Boolean = False
        Try
            ' Only closes under the SQL back end and only an open connection; True means a close
            ' actually happened.
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                If Not objConnectionObject Is Nothing AndAlso objConnectionObject.State = ConnectionState.Open Then
                    objConnectionObject.Close()
                    varReturnValue = True
                End If
            End If
        Catch ex As Exception
            If Not ISEmpty(ErrorLogFileName) Then
                WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CloseSQLConnection", "")
            End If
            varReturnValue = False
        Finally
            ' With SetNothing the caller's variable is cleared even when nothing was closed or
            ' Close failed.
            If SetNothing = True Then
                objConnectionObject = Nothing
            End If
        End Try
Exit_CloseSQLConnection:
        CloseSQLConnection = varReturnValue
        Exit Function
    End Function
    'Open the sql connection
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal strDatabaseName As String = "Master", Optional ByVal ErrorLogFileName As String = Nothing) As Boolean
        Dim varReturnValue As Boolean = False
        Dim strConnectionString As String = String.Empty
        Try
            Try
                ' The connection string comes from the server name and authentication mode held by
                ' ADConnectionManager.
                If ADConnectionManager.CurrentAuthMode = NTFSManagerCommon.mGlob.AuthenticationMode.SQLAuthentication Then
                    strConnectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";" & "Initial Catalog=" & strDatabaseName & ";" & "User ID=" & ADConnectionManager.SQLServerUserName & ";" & "Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = NTFSManagerCommon.mGlob.AuthenticationMode.WindowsAuthentication Then
                    ' Windows authentication uses the current user's identity through SSPI instead
                    ' of a user name and password.
                    strConnectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";" & "Initial Catalog=" & strDatabaseName & ";" & "Integrated Security=SSPI"
                End If
                ' Replaces whatever connection the caller passed in; if neither authentication
                ' mode matched, the string is empty and Open throws, which is logged and returns
                ' False.
                objConnectionObject = New SqlConnection(strConnectionString)
                objConnectionObject.Open()
                varReturnValue = True
            Catch ex As Exception
                If Not ISEmpty(ErrorLogFileName) Then
                    WriteToLogFile(ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "OpenSQLConnection", "")
                End If
                varReturnValue = False
            End Try
        Finally
        End Try
Exit_OpenSQLConnection:
        OpenSQLConnection = varReturnValue
        Exit Function
    End Function

    ''' <summary>
    ''' Reports whether the database behind an already open ADO connection holds any object whose
    ''' name begins with the given prefix.
    ''' </summary>
    Public Function ResourceTableExistsSQL(ByVal Lobj_Cn As Object, ByRef strResourceName As String, ByVal ErrorLogFile As String) As Boolean
        Dim adhocQuery As String
        Dim adorsCount As Object = Nothing
        Dim varReturnValue As Boolean
        Try
            varReturnValue = False
            adorsCount = CreateObject("ADODB.Recordset")
            ' LIKE with a trailing % matches by prefix. For example, "SCPRUSER" matches
            ' "SCPRUSERtblUserSavedProfiles". In SQL LIKE, "_" and "%" inside the prefix act as
            ' wildcards.
            adhocQuery = "Select count(*) as FldCount from sys.objects where name like " & Quotes(strResourceName & "%")
            ' Execute returns its own recordset, which replaces the one created on the line above.
            adorsCount = Lobj_Cn.Execute(adhocQuery)
            'Table Exists
            If adorsCount.state Then
                If adorsCount("FldCount").Value = 0 Then
                    varReturnValue = False
                Else
                    If adorsCount("FldCount").Value > 0 Then
                        varReturnValue = True
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "ResourceTableExistsSQL", "")
        Finally
            ' The count recordset is closed once it was opened.
            If Not adorsCount Is Nothing AndAlso adorsCount.State <> 0 Then
                adorsCount.Close()
            End If
        End Try
        ResourceTableExistsSQL = varReturnValue
    End Function

    'Check whether a profile database exists
    Public Function CheckProfileTableExistence(ByVal SQLDBName As String, ByVal ErrorLogFileName As String, ByVal strResourceToCheck As String) As Boolean
        Dim varReturnValue As Boolean
        Dim sqlCmd As Object
        Dim sqlCounter As Integer
        Dim varObject As Object
        Dim sqlConn As New SqlConnection
        Dim strQueryText As String = String.Empty
        sqlCmd = Nothing
        sqlCounter = 0
        varReturnValue = False
        varObject = Nothing
        Try
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                strQueryText = "Select count(*) from sys.databases where name= @DatabaseName"
                If OpenSQLConnection(sqlConn, "Master", ErrorLogFileName) Then
                    sqlCmd = New SqlCommand(strQueryText, sqlConn)
                    sqlCmd.Parameters.AddWithValue("@DatabaseName", If(SQLDBName, String.Empty))
                    sqlCounter = sqlCmd.ExecuteScalar
                    If sqlCounter > 0 Then
                        varReturnValue = True
                    Else
                        varReturnValue = False
                    End If
                End If
                ' The table check runs only after the database itself was found in master.
                If varReturnValue Then
                    ' A second connection, opened on the profile database, is used for the prefix
                    ' lookup.
                    If OpenDBConnectionEx(varObject, SQLDBName) Then
                        varReturnValue = ResourceTableExistsSQL(varObject, strResourceToCheck, ErrorLogFileName)
                    End If
                    ' Called whether or not the open succeeded, so any partly created connection
                    ' object is released.
                    CloseDBConnectionEx(varObject)
                End If
            End If
        Catch ex As Exception
        Finally
            ' The master connection is closed on every path.
            CloseSQLConnection(sqlConn)
        End Try
        'Return the value
CheckProfileTableExistence_Exit:
        CheckProfileTableExistence = varReturnValue
        Exit Function
    End Function

    ''' <summary>
    ''' Same on-demand load as LoadComputersToTree, but the host names come from an Active Directory
    ''' enumeration of the domain instead of a database table.
    ''' </summary>
    Public Sub LoadComputersToTreeForAD(ByRef domainNode As TreeNode, ByVal tvwEnterprise As System.Windows.Forms.TreeView, ByVal mstrErrorLogFileName As String, ByVal strResourceName As String)

        'Autodeclare Variables
        On Error GoTo ErrorHandler
        Dim varRootHostFlag As Boolean = False
        Dim varDictionary As New Dictionary(Of String, String)
        If domainNode.FirstNode.ImageKey = "torch" Then

            'Change the mouse pointer to hour glass
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim strDomainName As String = domainNode.Name

            ' Fills the dictionary with host names as keys; only the keys are used below.
            ADConnectionManager.EnumerateADComputersForDomain(strDomainName, varDictionary)

            ' The placeholder is removed only when at least one computer was found, so the error
            ' marking below can still relabel it.
            If varDictionary.Count > 0 Then
                varRootHostFlag = True
                tvwEnterprise.Nodes.Remove(domainNode.FirstNode)
            End If

            Dim strHostName As String
            'Add the host Names in to the Tree
            For Each strHostName In varDictionary.Keys
                ' Keys follow the same lower-cased "domain\host" form as the database loader, so
                ' nodes from either loader can be looked up the same way.
                domainNode.Nodes.Add(LCase(strDomainName & "\" & strHostName), UCase(strHostName), domainNode.ImageKey, domainNode.ImageKey)
            Next

        End If

        'Update the images for node and child node as error
        If varRootHostFlag = False AndAlso domainNode.FirstNode.ImageKey = "torch" Then

            ' The domain and its placeholder show error images when nothing was added and the
            ' placeholder is still present, for example on an empty domain or a failed
            ' enumeration.
            domainNode.ImageKey = "domainerror"
            domainNode.SelectedImageKey = "domainerror"

            domainNode.FirstNode.Text = "No Workstations\Servers found"
            domainNode.FirstNode.ImageKey = "computererror"
            domainNode.FirstNode.SelectedImageKey = "computererror"

        End If

        Windows.Forms.Cursor.Current = Cursors.Default

        Exit Sub

ErrorHandler:
        If Not ISEmpty(mstrErrorLogFileName) Then
            WriteToLogFile(mstrErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadComputersToTreeForAD", Nothing)
        End If
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns the distinct share paths stored for one share profile. The list is never Nothing:
    ''' errors are logged through WriteToLog and whatever was read so far is returned.
    ''' </summary>
    Public Function GetProfileSavedShares(ByVal strprofilename As String, ByVal strDatabaseName As String) As List(Of String)

        Dim mrdsDB As Object = Nothing
        Dim mconDB As Object = Nothing
        Dim varTotalRecords As Integer
        varTotalRecords = 0


        Dim bIsOpenSuccess As Boolean = False
        Dim bIsDBOpenSuccess As Boolean = False
        Dim bIsOpenRecordsetSuccess As Boolean = False
        Dim list As New List(Of String)
        Try
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bIsDBOpenSuccess = OpenConnection(mconDB, strDatabaseName)
            Else
                bIsDBOpenSuccess = OpenDBConnectionEx(mconDB, strDatabaseName)
            End If
            If bIsDBOpenSuccess Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bIsOpenRecordsetSuccess = OpenRecordSet(mrdsDB, "SELECT distinct [Profile Name],[Share Path],[Domain Name] FROM [tblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mconDB, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bIsOpenRecordsetSuccess = OpenRecordsetExWithLocation(mconDB, mrdsDB, "SELECT distinct [Profile Name],[Share Path],[Domain Name] FROM [SCPRSHAREtblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mGlob.CursorLocationEnum.adUseClient)
                End If
                If bIsOpenRecordsetSuccess Then
                    While Not mrdsDB.EOF
                        ' The same path stored under two domains appears once; the first-seen
                        ' order is kept.
                        If Not list.Contains(mrdsDB("Share Path").Value.ToString) Then
                            list.Add(mrdsDB("Share Path").Value.ToString)
                        End If
                        mrdsDB.MoveNext()
                    End While
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mrdsDB, True)
                    Else
                        CloseRecordsetEx(mrdsDB)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
        Catch ex As Exception
            ' Logged through WriteToLog, the logger that needs no file name, instead of
            ' WriteToLogFile.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetProfileSavedShares")
        Finally
            If Not mrdsDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(mrdsDB, True)
                Else
                    CloseRecordsetEx(mrdsDB)
                End If
            End If
            If Not mconDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
        End Try
        ' Returned after Finally has closed the recordset and connection.
        Return list
    End Function

    ''' <summary>
    ''' Returns one domain and path pair for each distinct row of a share profile, so the same path
    ''' in two domains gives two entries; errors are logged and a partial list is returned.
    ''' </summary>
    Public Function GetShareProfileSavedShares(ByVal strprofilename As String, ByVal strDatabaseName As String) As List(Of ShareDomainWrapper)

        Dim mrdsDB As Object = Nothing
        Dim mconDB As Object = Nothing
        Dim varTotalRecords As Integer
        varTotalRecords = 0


        Dim bIsOpenSuccess As Boolean = False
        Dim bIsDBOpenSuccess As Boolean = False
        Dim bIsOpenRecordsetSuccess As Boolean = False
        Dim list As New List(Of ShareDomainWrapper)
        Try
            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                bIsDBOpenSuccess = OpenConnection(mconDB, strDatabaseName)
            Else
                bIsDBOpenSuccess = OpenDBConnectionEx(mconDB, strDatabaseName)
            End If
            If bIsDBOpenSuccess Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    bIsOpenRecordsetSuccess = OpenRecordSet(mrdsDB, "SELECT distinct [Profile Name],[Share Path],[Domain Name] FROM [tblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mconDB, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly)
                Else
                    bIsOpenRecordsetSuccess = OpenRecordsetExWithLocation(mconDB, mrdsDB, "SELECT distinct [Profile Name],[Share Path],[Domain Name] FROM [SCPRSHAREtblShareSavedProfileDetails] where [Profile Name]=" & Quotes(strprofilename), mGlob.CursorLocationEnum.adUseClient)
                End If
                If bIsOpenRecordsetSuccess Then
                    While Not mrdsDB.EOF
                        ' A new wrapper for each row, so list entries never share an instance.
                        Dim obj As New ShareDomainWrapper
                        obj.DomainName = mrdsDB("Domain Name").Value.ToString
                        obj.SharePath = mrdsDB("Share Path").Value.ToString
                        ' The fields are copied before MoveNext, so moving the cursor before Add
                        ' does not change the stored values.
                        mrdsDB.MoveNext()
                        list.Add(obj)
                    End While
                    If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                        CloseRecordset(mrdsDB, True)
                    Else
                        CloseRecordsetEx(mrdsDB)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetShareProfileSavedShares")
        Finally
            If Not mrdsDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseRecordset(mrdsDB, True)
                Else
                    CloseRecordsetEx(mrdsDB)
                End If
            End If
            If Not mconDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                    CloseConnection(mconDB)
                Else
                    CloseDBConnectionEx(mconDB)
                End If
            End If
        End Try
        Return list
    End Function

End Module

End Namespace
