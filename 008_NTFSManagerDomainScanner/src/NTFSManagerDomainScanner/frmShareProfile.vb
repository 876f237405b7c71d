' Edits a named share profile: a list of UNC share paths, each tagged with its computer's domain,
' stored as rows in a profile table. Paths come in three ways: typed in and validated, imported
' from a text file under a processing dialog, or picked from the checked nodes of a computer tree
' dialog. The list view is keyed by the lowercase path, so every route skips a path already
' listed, and each item's Tag holds the domain name that saving writes. On OK the inputs are
' validated, the rows stored under the profile name are deleted, and one row is written per list
' item. ShareInfo must be set, either through the constructor or the property, before the form
' loads, because Load and the save path read its mode, database path and error log file.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon
Imports ShareSelection

Namespace NTFSManagerDomainScanner
Public Class frmShareProfile

    ''' <summary>
    ''' Holds a SharedFolderInfo for each share gathered, keyed by the lowercase UNC path so that
    ''' Contains and Add match whatever case was typed. Both constructors create it. Saving reads
    ''' the list view, not this collection.
    ''' </summary>
    Private colSharedFolders As Collection
    ''' <summary>
    ''' The text file picked in the import handler. Prepare reads it later, so it is set before the
    ''' processing dialog is shown.
    ''' </summary>
    Private strUNCSourcePath As String
    ''' <summary>
    ''' Set only by the import handler. While it is set, Prepare runs the import and
    ''' ImportUNCFolderPathListFromFile reports each accepted path to it.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProcessingDialog

    ''' <summary>
    ''' The profile being created or edited. Load reads OperationMode (1 means editing), ProfileName
    ''' and ShareDomWrapper. Validation and saving read DatabasePath and ErrorLogFile.
    ''' </summary>
    Private objshareProfile As ShareProfileInfo
    ''' <summary>
    ''' Passed as the module name in every log entry written here, except the one in the import
    ''' function.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmShareProfile"

    ''' <summary>
    ''' Gets or sets the share profile information.
    ''' </summary>
    Public Property ShareInfo() As ShareProfileInfo
        Get
            Return objshareProfile
        End Get
        Set(ByVal value As ShareProfileInfo)
            objShareProfile = value
        End Set
    End Property

    ' Add the specified share/folder path to the list view.
    Private Sub cmdAddFolder_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdAddFolder.Click
        Dim strComputerName As String = ""
        Dim strNetBiosDnsDomainName As String = ""
        Dim strNetbiosDnsHostName As String = ""
        Dim strErrDescription As String = ""
        Dim varErrorInfo As Object = Nothing

        On Error GoTo ErrHandler

        ' One trailing backslash is dropped first, because IsValidUNCPath rejects a path that ends
        ' in one. For example, "\\srv\share\" becomes "\\srv\share".
        Dim strTemp As String = Trim(txtFolderPath.Text)
        If Microsoft.VisualBasic.Right(strTemp, 1) = "\" Then
            strTemp = Mid(strTemp, 1, Len(strTemp) - 1)
        End If

        If Not IsValidUNCPath(strTemp) Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' List keys are the lowercase path, so "\\SRV\Share" counts as a duplicate of
        ' "\\srv\share".
        If ListItemPresent(lvwFolders, strTemp) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub
        End If

        ' Without the full version, a path is accepted only when its computer's domain can be
        ' found. An empty domain or a failed lookup shows a message and nothing is added. The
        ' empty Then branch is the success case, which falls through.
        If Not NTFSManagerCommon.mGlob.GB_FullVersion Then
            If GetComputerNameFromUncPath(strTemp, strComputerName) Then
                If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Handle.ToInt32, strNetBiosDnsDomainName, strNetbiosDnsHostName, varErrorInfo) Then
                    If Not NTFSManagerCommon.mGlob.ISEmpty(strNetBiosDnsDomainName) Then
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                        Exit Sub
                    End If
                Else
                    strErrDescription = "An unknown error occurred."
                    If Not IsNothing(varErrorInfo) Then
                        ' GetComputerDomainName fills varErrorInfo as a two-element array of code
                        ' and description, so index 1 is the text to show.
                        strErrDescription = varErrorInfo(1)
                        varErrorInfo = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strErrDescription, MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                End If
            End If
        End If

        'Finally Add.
        GetComputerNameFromUncPath(strTemp, strComputerName)
        ' The lookup runs again in every version, and here its result only chooses the domain
        ' stored on the row. Its result is not checked: unless both the domain and host names come
        ' back non-empty, the share is stored with an empty domain.
        GetComputerDomainName(strComputerName, Nothing, Nothing, True, Handle.ToInt32, strNetBiosDnsDomainName, strNetbiosDnsHostName, varErrorInfo)
        If Not NTFSManagerCommon.mGlob.ISEmpty(strNetBiosDnsDomainName) And Not NTFSManagerCommon.mGlob.ISEmpty(strNetbiosDnsHostName) Then
            'This is a domain member. Also add its domain name.
            Dim strItem As String = String.Empty
            strItem = "D" & strNetBiosDnsDomainName & "\" & strNetbiosDnsHostName
            AddCollectedSharedFolderToListview(lvwFolders, strTemp, colSharedFolders, strNetBiosDnsDomainName)
        Else
            AddCollectedSharedFolderToListview(lvwFolders, strTemp, colSharedFolders, "")
        End If

        ' The item was added under the lowercase key, so it is looked up the same way to tick it.
        lvwFolders.Items(LCase(strTemp)).Checked = True

        'Enable remove and OK buttons.
        RemoveButton.Enabled = lvwFolders.Items.Count > 0
        OkButton.Enabled = lvwFolders.Items.Count > 0
        txtFolderPath.Text = Nothing

        If Not IsNothing(varErrorInfo) Then
            varErrorInfo = Nothing
        End If
        Exit Sub
ErrHandler:
        ' Errors are only logged. The user gets no message, and the text box keeps its content if
        ' the error came before it was cleared.
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddFolder_Click")
    End Sub

    ''' <summary>
    ''' Accepts a path only when it starts with "\\", has no trailing backslash, contains "\\" just
    ''' once, has none of the characters / [ ] : | &lt; &gt; + ; , ? * =, and has another backslash
    ''' from position 3 on, so that both a server part and a share part exist. "\\srv\share" passes.
    ''' "\\srv" fails the last test, and "\\srv\\share" fails the double-backslash count.
    ''' </summary>
    Public Function IsValidUNCPath(ByRef strUncpath As String) As Boolean

        IsValidUNCPath = False

        If NTFSManagerCommon.mGlob.ISEmpty(strUncpath) Then
            Exit Function
        End If

        If Microsoft.VisualBasic.Left(strUncpath, 2) <> "\\" Then
            Exit Function
        End If

        If Microsoft.VisualBasic.Right(strUncpath, 1) = "\" Then
            Exit Function
        End If

        ' Occurs counts overlapping matches, so "\\\srv" counts 2 and is rejected as well.
        If Occurs(strUncpath, "\\") > 1 Then
            Exit Function
        End If

        ' InStr returns the match position, and any non-zero position counts as True.
        If InStr(strUncpath, "/") Then
            Exit Function
        End If

        If InStr(strUncpath, "[") Then
            Exit Function
        End If

        If InStr(strUncpath, "]") Then
            Exit Function
        End If

        If InStr(strUncpath, ":") Then
            Exit Function
        End If

        If InStr(strUncpath, "|") Then
            Exit Function
        End If

        If InStr(strUncpath, "<") Then
            Exit Function
        End If

        If InStr(strUncpath, ">") Then
            Exit Function
        End If

        If InStr(strUncpath, "+") Then
            Exit Function
        End If

        If InStr(strUncpath, ";") Then
            Exit Function
        End If

        If InStr(strUncpath, ",") Then
            Exit Function
        End If

        If InStr(strUncpath, "?") Then
            Exit Function
        End If

        If InStr(strUncpath, "*") Then
            Exit Function
        End If

        If InStr(strUncpath, "=") Then
            Exit Function
        End If

        If InStr(3, strUncpath, "\") = 0 Then
            Exit Function
        End If

        IsValidUNCPath = True
    End Function

    ''' <summary>
    ''' Finds an item by the lowercase form of the text. The ListView key indexer returns Nothing
    ''' when no item has that key, and the Err.Number test also covers a lookup that raises an
    ''' error. An empty name returns False without any lookup.
    ''' </summary>
    Public Function ListItemPresent(ByRef objListView As ListView, ByRef strAccountName As String) As Boolean

        On Error Resume Next

        Dim objListViewItem As ListViewItem

        If NTFSManagerCommon.mGlob.ISEmpty(strAccountName) Then Exit Function

        Err.Clear()
        objListViewItem = objListView.Items(LCase(strAccountName))
        If (Err.Number = 0 And Not objListViewItem Is Nothing) Then
            ListItemPresent = True
        End If
    End Function

    ''' <summary>
    ''' Takes the text between the leading "\\" and the next backslash. For "\\srv\share" the
    ''' separator is at position 6, so Mid(path, 3, 3) gives "srv". With no second backslash the
    ''' function returns False and leaves strComputerName unchanged.
    ''' </summary>
    Public Function GetComputerNameFromUncPath(ByVal strUncpath As String, ByRef strComputerName As String) As Boolean
        Dim intSeparatorPos As Int16

        On Error GoTo ErrHandler

        Dim blnRetVal As Boolean = False
        intSeparatorPos = InStr(3, strUncpath, "\")
        If intSeparatorPos > 0 Then
            strComputerName = Mid(strUncpath, 3, intSeparatorPos - 3)
            blnRetVal = True
        End If
ExitHere:
        GetComputerNameFromUncPath = blnRetVal
        Exit Function
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetComputerNameFromUncPath")
        blnRetVal = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Resolves a computer's NetBIOS domain name and computer name through a late-bound support COM
    ''' object, which is given the window handle of the calling form. Returns True only when
    ''' GetNETBIOSName returns 0. On a non-zero code or a raised error, varErrorInfo becomes a
    ''' two-element array of code and description, and the failure is logged.
    ''' </summary>
    Public Function GetComputerDomainName(ByVal strComputerName As String, ByVal strUserName As String, _
        ByVal strPassword As String, ByVal blnShowConnectAsDlg As Boolean, ByVal lngHandletoWindow As Integer, _
        ByRef strNetbiosDomainName As String, ByRef strNetbiosComputerName As String, ByRef varErrorInfo As Object) As Boolean

        On Error GoTo ErrHandler
        Dim blnRetVal As Boolean
        Dim lngErrCode As Integer
        Dim strErrDescription As String = ""
        Dim objARKInfo As Object
        objARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")

        'we will be using Admin mode Support Dll Object For This.
        objARKInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
        objARKInfo.WindowHWND = lngHandletoWindow

        lngErrCode = objARKInfo.GetNETBIOSName(strComputerName, strUserName, strPassword, blnShowConnectAsDlg, strNetbiosComputerName, strNetbiosDomainName, strErrDescription)

        If lngErrCode <> 0 Then
            ' A code of -1 gets its own message. Any other non-zero code keeps the description
            ' from the call, or the unknown-error text when that description is empty.
            If lngErrCode = -1 Then
                strErrDescription = "An exception occurred."
            End If

            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = lngErrCode
            If NTFSManagerCommon.mGlob.ISEmpty(strErrDescription) Then
                strErrDescription = "An unknown error occurred."
            End If
            varErrorInfo(1) = strErrDescription
            blnRetVal = False
            mGlob.WriteToLog(lngErrCode, strErrDescription, MODULE_NAME, "GetComputerDomainName")

        Else
            blnRetVal = True
        End If
ExitHere:
        ' Released on both paths, because ErrHandler resumes here.
        objARKInfo = Nothing
        GetComputerDomainName = blnRetVal
        Exit Function
ErrHandler:
        lngErrCode = Err.Number
        strErrDescription = Err.Description

        varErrorInfo = New Object(1) {}
        varErrorInfo(0) = lngErrCode
        varErrorInfo(1) = strErrDescription
        blnRetVal = False
        mGlob.WriteToLog(lngErrCode, strErrDescription, MODULE_NAME, "GetComputerDomainName")
        Resume ExitHere
    End Function
    ''' <summary>
    ''' Adds a path only when no item has its lowercase key yet, so repeated adds are ignored. The
    ''' text keeps the case as given, and the domain name is passed as the image key and kept in
    ''' Tag, which CollectShareFolders saves. A new SharedFolderInfo is stored in the
    ''' colSharedFolders argument under the same key. Its IncludeSubFolders and SubFolderLevel
    ''' values fill the next two sub-items. Errors are passed over by On Error Resume Next, and the
    ''' item is not ticked here.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListview(ByRef objListView As ListView, ByRef strPath As String, ByRef colSharedFolders As Collection, ByVal strDomainName As String)
        'This function will add the selected shared folder to the Listview.
        On Error Resume Next
        If Not objListView Is Nothing Then
            Err.Clear()
            Dim objListViewItem As ListViewItem


            ' The indexer returns Nothing when the key is absent, which leads to the add branch.
            objListViewItem = objListView.Items(LCase(strPath))

            If objListViewItem Is Nothing Then
                objListViewItem = objListView.Items.Add(LCase(strPath), strPath, strDomainName)
                objListViewItem.Tag = strDomainName

                Dim objSharedFolderInfo As SharedFolderInfo
                Dim blnScanstatus As Boolean
                Dim intSubFolderLevel As Short
                Err.Clear()

                'add to the collection.
                objSharedFolderInfo = New SharedFolderInfo
                objSharedFolderInfo.SharedFolderName = strPath
                blnScanstatus = objSharedFolderInfo.IncludeSubFolders
                intSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                ' Collection.Add raises an error for a key already present. Resume Next passes
                ' over it, and the sub-items are still filled.
                colSharedFolders.Add(objSharedFolderInfo, LCase(strPath))
                objSharedFolderInfo = Nothing

                'Add the include subfolder.
                If (objListViewItem.SubItems.Count > 1) Then
                    objListViewItem.SubItems(0).Text = CStr(blnScanstatus)
                Else
                    objListViewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(blnScanstatus)))
                End If

                'Add the SubFolder Level.
                If (intSubFolderLevel = 0) Then
                    If (objListViewItem.SubItems.Count > 2) Then
                        objListViewItem.SubItems.Item(1).Text = "All"
                    Else
                        objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                    End If

                Else
                    If (objListViewItem.SubItems.Count > 2) Then
                        objListViewItem.SubItems.Item(1).Text = CStr(intSubFolderLevel)
                    Else
                        objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(intSubFolderLevel)))
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts matches of AStr_Search in AStr_Source, starting each new search one character after
    ''' the last match, so overlapping matches count. For "\\srv\\x" and "\\", matches are found at
    ''' 1 and 6 and then 0 is returned, so P reaches 3 and the result is 2. A source with no match
    ''' gives 0.
    ''' </summary>
    Function Occurs(ByVal AStr_Source As String, ByVal AStr_Search As String) As Short
        Dim Pt As Short
        Dim P As Short

        Pt = 0
        Do
            Pt = InStr(Pt + 1, AStr_Source, AStr_Search)
            P = P + 1
        Loop While Pt <> 0

        Occurs = CShort(P - 1)
    End Function

    ''' <summary>
    ''' Opens the computer tree dialog set up for shared folder selection. On OK, its tree goes to
    ''' CollectSelectedShares with cancellation off and collection on, so checked shares reach both
    ''' colSharedFolders and the list view. The buttons are refreshed whether or not OK was pressed.
    ''' </summary>
    Private Sub AddServer_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles AddServer.Click
        Try
            Dim objSearchInfo As NTFSMANAGER.SearchInfo = New NTFSMANAGER.SearchInfo
            mGlob.IsInputAlreadyGiven = True
            objSearchInfo.IsPermissionsReport = True
            objSearchInfo.ReportID = "Report277"
            objSearchInfo.EnableApplyToOption = False
            objSearchInfo.OperationMode = True
            objSearchInfo.ReportName = "Report277"
            objSearchInfo.HostSelectionDescriptionType = NTFSMANAGER.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
            objSearchInfo.IsSearchReport = True
            objSearchInfo.EnumObjectType = CStr(2)
            Dim objSelectADObjects As ComputerTreeForm = New ComputerTreeForm
            objSelectADObjects.gobjReportInfo = objSearchInfo

            Dim myDialogResult As System.Windows.Forms.DialogResult
            myDialogResult = New System.Windows.Forms.DialogResult
            myDialogResult = objSelectADObjects.ShowDialog()

            If myDialogResult = Windows.Forms.DialogResult.OK Then
                CollectSelectedShares(objSelectADObjects.tvwEnterprise, False, True)
            End If
            objSelectADObjects = Nothing

            RemoveButton.Enabled = lvwFolders.Items.Count > 0
            OkButton.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddServer_Click")
        End Try
    End Sub

    ''' <summary>
    ''' This function will return the checked shares from the treeview.
    ''' </summary>
    ''' <param name="blnCollect">forces the operation to save the sub folder information. This is required for profile scans.</param>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strShare As String = String.Empty
        Dim strPath As String = String.Empty
        Dim blnScanstatus As Boolean = False
        Dim intSubFolderlevel As Integer = 0
        Try
            For Each objNode As TreeNode In trvShareFolder.Nodes
                If Not objNode Is Nothing And objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                    strPath = objNode.Tag
                    If blnCollect = True AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath = "#SHARE#" Then
                        Dim objSharedFolderInfo As SharedFolderInfo = New SharedFolderInfo

                        objSharedFolderInfo.SharedFolderName = objNode.Text
                        blnScanstatus = objSharedFolderInfo.IncludeSubFolders
                        intSubFolderlevel = objSharedFolderInfo.SubFolderLevel

                        If Not colSharedFolders.Contains(LCase(objNode.Text)) Then
                            'add to the collection if it doesnot exist.
                            colSharedFolders.Add(objSharedFolderInfo, LCase(objNode.Text))
                        End If
                        objSharedFolderInfo = Nothing
                    End If
                End If

                If objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                    strShare = objNode.Tag
                    If blnIsCanelled = False AndAlso Not String.IsNullOrEmpty(strShare) AndAlso strShare.StartsWith("*$^&@") Then
                        'Add it to the listview.
                        Dim strPath1 As String = strShare.Replace("*$^&@", "").Trim()

                        ' When the grandparent is tagged "WKC" or "DC", the domain label is the
                        ' great-grandparent's text; otherwise it is the grandparent's text.
                        If objNode.Parent.Parent.Tag = "WKC" Or objNode.Parent.Parent.Tag = "DC" Then
                            AddCollectedSharedFolderToListview(lvwFolders, objNode.Text, objNode.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedSharedFolderToListview(lvwFolders, objNode.Text, objNode.Parent.Parent.Text)
                        End If
                    End If
                End If
                SearchSharesSubNodes(objNode, blnIsCanelled, blnCollect)
            Next objNode
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode, then each direct child, then recurses into each child, which handles
    ''' that child again as PresentNode. The repeats add nothing twice, because colSharedFolders is
    ''' checked with Contains and the list view adder skips keys already present. Here a node is
    ''' collected when its Tag starts with the marker prefix. An error ends the walk of this subtree
    ''' only: it is logged and the caller's loop goes on.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strShare As String = String.Empty
        Dim strPath As String = String.Empty
        Dim blnScanstatus As Boolean = False
        Dim intSubFolderlevel As Integer = 0

        Try

            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strPath = PresentNode.Tag
                If blnCollect AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then
                    Dim objSharedFolderInfo As SharedFolderInfo = New SharedFolderInfo

                    objSharedFolderInfo.SharedFolderName = PresentNode.Text
                    blnScanstatus = objSharedFolderInfo.IncludeSubFolders
                    intSubFolderlevel = objSharedFolderInfo.SubFolderLevel

                    If Not colSharedFolders.Contains(LCase(PresentNode.Text)) Then
                        'add to the collection if it doesnot exist.
                        colSharedFolders.Add(objSharedFolderInfo, LCase(PresentNode.Text))
                    End If
                    objSharedFolderInfo = Nothing
                End If
            End If

            ' strShare stays empty unless PresentNode is checked and is not a server node, so only
            ' such nodes can reach the list view below.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strShare = PresentNode.Tag
            End If


            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strShare) AndAlso strShare.StartsWith("*$^&@") Then
                'Add it to the listview.
                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                    AddCollectedSharedFolderToListview(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddCollectedSharedFolderToListview(lvwFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            End If

            If PresentNode.Nodes.Count > 0 Then

                For Each objNode As TreeNode In PresentNode.Nodes
                    If Not objNode Is Nothing Then
                        strPath = String.Empty
                        strPath = objNode.Tag

                        If blnCollect AndAlso objNode.ImageKey = "checked1" AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then
                            'Add to collection if it doesn't exist already
                            Dim objSharedFolderInfo As SharedFolderInfo = New SharedFolderInfo
                            objSharedFolderInfo.SharedFolderName = objNode.Text
                            blnScanstatus = objSharedFolderInfo.IncludeSubFolders
                            intSubFolderlevel = objSharedFolderInfo.SubFolderLevel

                            If Not colSharedFolders.Contains(LCase(objNode.Text)) Then
                                'add to the collection.
                                colSharedFolders.Add(objSharedFolderInfo, LCase(objNode.Text))
                            End If
                            objSharedFolderInfo = Nothing
                        End If

                        ' Cleared for each child, so a previous child's tag cannot cause this
                        ' child to be added.
                        strShare = String.Empty
                        If objNode.ImageKey = "checked1" And Not (objNode.Tag = "server" Or objNode.Tag = "scanserver") Then
                            strShare = objNode.Tag
                            If blnIsCancelled = False AndAlso Not String.IsNullOrEmpty(strShare) AndAlso strShare.StartsWith("*$^&@") Then
                                'Add it to the listview.
                                If objNode.Parent.Parent.Tag = "WKC" Or objNode.Parent.Parent.Tag = "DC" Then
                                    AddCollectedSharedFolderToListview(lvwFolders, objNode.Text, objNode.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedSharedFolderToListview(lvwFolders, objNode.Text, objNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If

                    SearchSharesSubNodes(objNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Makes the same list entry as the four-argument overload: lowercase key, domain as image key
    ''' and Tag, and the include and level sub-items. Here the SharedFolderInfo only supplies
    ''' default values and is not stored anywhere. The new item is ticked, existing keys are
    ''' skipped, and errors are logged instead of ignored.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListview(ByRef objListView As ListView, ByRef strPath As String, ByVal strDomainName As String)
        'This function will add the selected shared folder to the Listview.
        Try
            If Not objListView Is Nothing Then
                Err.Clear()

                Dim objListViewItem As ListViewItem
                objListViewItem = objListView.Items(LCase(strPath))

                If objListViewItem Is Nothing Then
                    objListViewItem = objListView.Items.Add(LCase(strPath), strPath, strDomainName)
                    objListViewItem.Tag = strDomainName

                    Dim blnScanstatus As Boolean
                    Dim intSubFolderLevel As Short
                    Err.Clear()

                    Dim objSharedFolderInfo As SharedFolderInfo = New SharedFolderInfo
                    objSharedFolderInfo.SharedFolderName = strPath
                    blnScanstatus = objSharedFolderInfo.IncludeSubFolders
                    intSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                    objSharedFolderInfo = Nothing

                    'Add the include subfolder.
                    If (objListViewItem.SubItems.Count > 1) Then
                        objListViewItem.SubItems(0).Text = CStr(blnScanstatus)
                    Else
                        objListViewItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(blnScanstatus)))
                    End If

                    'Add the SubFolder Level.
                    If (intSubFolderLevel = 0) Then
                        If (objListViewItem.SubItems.Count > 2) Then
                            objListViewItem.SubItems.Item(1).Text = "All"
                        Else
                            objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If

                    Else
                        If (objListViewItem.SubItems.Count > 2) Then
                            objListViewItem.SubItems.Item(1).Text = CStr(intSubFolderLevel)
                        Else
                            objListViewItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(intSubFolderLevel)))
                        End If
                    End If

                    objListViewItem.Checked = True
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the list to a detail view with a single "Folder Path" column, removing any items and
    ''' columns already there. Sorting is set to Ascending, so items added later are kept in order
    ''' of their text. The width goes to twips and back, leaving 60 percent of the control width in
    ''' pixels; for example, a 500-pixel list gets a 300-pixel column.
    ''' </summary>
    Private Sub SetListViewProperties(ByRef objListView As ListView)
        objListView.Refresh()
        objListView.Sorting = SortOrder.Ascending
        objListView.Sort()
        objListView.LabelEdit = False
        objListView.FullRowSelect = True
        objListView.HideSelection = False
        objListView.View = View.Details
        objListView.Items.Clear()

        objListView.Columns.Clear()
        objListView.Columns.Add("Folder Path")
        objListView.Columns.Item(0).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(objListView.Width) * 0.6))
    End Sub

    Private Sub frmShareProfile_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Try
            'Now Set the properties of Listview.
            'Add the Columns.
            SetListViewProperties(lvwFolders)

            ' An OperationMode of 1 means editing: the name box is made read-only and the stored
            ' shares are loaded. Any other value starts an empty, editable profile.
            If objSHareProfile.OperationMode = 1 Then
                ProfileNameBox.ReadOnly = True
                ProfileNameBox.Text = objSHareProfile.ProfileName
                LoadExistingShares(objSHareProfile.ShareDomWrapper)
            Else
                ProfileNameBox.ReadOnly = False
            End If

            'Enable remove button.
            RemoveButton.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmShareProfile_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a .txt file. If one is chosen, the import runs under a modal ProcessingDialog that
    ''' gets this form as its DataCollectorObject and a new progress form. strUNCSourcePath and
    ''' mobjProcessingDialog are set before the dialog is shown, because Prepare reads both.
    ''' Cancelling the file dialog returns without refreshing the buttons.
    ''' </summary>
    Private Sub cmdImportFolderUNCPathFromFile_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo ErrHandler
        Dim blnRetVal As Boolean = False
        FileDialog.FileName = ""
        FileDialog.Filter = "Text Documents (*.txt)|*.txt"
        If (FileDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            blnRetVal = True
            strUNCSourcePath = FileDialog.FileName
        End If
        If blnRetVal = True Then
            If Not NTFSManagerCommon.mGlob.ISEmpty(strUNCSourcePath) Then
                mobjProcessingDialog = New ProcessingDialog()
                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                Dim frmProgress As New frmProgressDialog()
                mobjProcessingDialog.ProgressDialog = frmProgress
                mobjProcessingDialog.ShowDialog()
            End If
        Else
            Exit Sub
        End If

        RemoveButton.Enabled = lvwFolders.Items.Count > 0
        OkButton.Enabled = lvwFolders.Items.Count > 0
ExitHere:
        Exit Sub
ErrHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdImportFolderUNCPathFromFile_Click")
    End Sub

    ''' <summary>
    ''' Runs the import while mobjProcessingDialog is set: it hides the cancel button, shows the
    ''' file name, imports, then closes the dialog. A result message follows in every case. With no
    ''' dialog set, nothing is imported and the failure message appears.
    ''' </summary>
    Public Sub Prepare()
        Dim blnValid As Boolean
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing " & Chr(34) & strUNCSourcePath & Chr(34) & ". Please wait...")
            blnValid = ImportUNCFolderPathListFromFile(strUNCSourcePath)
            mobjProcessingDialog.CloseDialog()
        End If

        If blnValid Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, "NTFS Security Manager")
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
        End If
    End Sub

    ''' <summary>
    ''' Reads the file with VB Input, which returns one field per call, split at commas or line
    ''' ends. Each field is trimmed, loses one trailing backslash, and is skipped unless
    ''' IsValidUNCPath accepts it. Accepted paths get a domain lookup and are added and ticked like
    ''' typed ones. Returns True when at least one path was accepted, so a file with only invalid
    ''' entries returns False; an empty file name returns False without opening anything.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        'This procedure loads the selected folder UNC list from txt file.
        Dim blnRetVal As Boolean 'holds the return value.
        Dim intFileNumber As Int16
        On Error GoTo ErrHandler
        Dim strTemp As String
        strTemp = ""
        If Not NTFSManagerCommon.mGlob.ISEmpty(strFilePathName) Then
            ' The wait cursor is set back at ExitHere on every path, including errors, because
            ' ErrHandler resumes there.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            intFileNumber = CShort(FreeFile())
            FileOpen(intFileNumber, strFilePathName, OpenMode.Input)

            Do While Not EOF(intFileNumber)
                Input(intFileNumber, strTemp)
                strTemp = Trim(strTemp)

                If Microsoft.VisualBasic.Right(strTemp, 1) = "\" Then
                    strTemp = Mid(strTemp, 1, Len(strTemp) - 1)
                End If

                If IsValidUNCPath(Trim(strTemp)) Then
                    If mobjProcessingDialog IsNot Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(strTemp)
                    End If

                    'Now check whether the machine belongs to Standalone machine (or) Domain machine.
                    Dim strComputerName As String = String.Empty
                    Dim strNetBiosDnsDomainName As String = String.Empty
                    Dim strNetbiosFloorDnsHostName As String = String.Empty
                    Dim varErrorInfo As Object = Nothing

                    'get the computer name from the UNC path.
                    GetComputerNameFromUncPath(strTemp, strComputerName)
                    ' The lookup result is not checked. When the lookup fails, the domain stays
                    ' empty and the share is stored without one.
                    GetComputerDomainName(strComputerName, Nothing, Nothing, True, Handle.ToInt32, strNetBiosDnsDomainName, strNetbiosFloorDnsHostName, varErrorInfo)

                    If Not NTFSManagerCommon.mGlob.ISEmpty(strNetBiosDnsDomainName) And Not NTFSManagerCommon.mGlob.ISEmpty(strNetbiosFloorDnsHostName) Then
                        'This is a domain member. Also add its domain name.
                        Dim strItem As String = String.Empty
                        strItem = "D" & strNetBiosDnsDomainName & "\" & strNetbiosFloorDnsHostName
                        AddCollectedSharedFolderToListview(lvwFolders, strTemp, colSharedFolders, strNetBiosDnsDomainName)
                    Else
                        AddCollectedSharedFolderToListview(lvwFolders, strTemp, colSharedFolders, "")
                    End If
                    lvwFolders.Items(LCase(Trim(strTemp))).Checked = True
                    blnRetVal = True
                End If

                'Loop it.
            Loop


        Else
            blnRetVal = False
        End If
ExitHere:
        'close the file.
        If intFileNumber <> 0 Then
            ' intFileNumber stays 0 when no file number was taken, as for an empty path, so only a taken
            ' number is closed.
            FileClose(intFileNumber)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ImportUNCFolderPathListFromFile = blnRetVal
        Exit Function
ErrHandler:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerExport", "ImportUNCFolderPathListFromFile")
        blnRetVal = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' OK follows the item count here, while RemoveListItem updates the Remove button itself.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles RemoveButton.Click
        Try
            RemoveListItem(lvwFolders)
            OkButton.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRemove_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Removes the selected items. After each removal it selects the item that moved into the
    ''' removed index, or the last item when the removed one was last. For example, removing index 2
    ''' of 3 items selects index 1, the new last item. With nothing selected, it only selects the
    ''' last item. Only the list view changes: colSharedFolders keeps its entries, and saving reads
    ''' the list view.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim intIndex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each Sitem As ListViewItem In lvFolder.SelectedItems
                    intIndex = Sitem.Index
                    lvFolder.Items.Remove(Sitem)
                    If lvFolder.Items.Count > 0 Then
                        If lvFolder.Items.Count > intIndex Then
                            lvFolder.Items(intIndex).Selected = True
                        Else
                            lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                        End If
                    End If
                Next
            Else
                If lvFolder.Items.Count > 0 Then
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            RemoveButton.Enabled = lvwFolders.Items.Count > 0
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RemoveListItem")
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Constructor used for new profile scans,
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' The collection is created before any add, because the four-argument adder and both tree
        ' walkers write to it.
        colSharedFolders = New Collection 'This collection object, that holds the selected shared folders.
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal objProfile As ShareProfileInfo)
        MyBase.New()
        colSharedFolders = New Collection 'This collection object, that holds the selected shared folders.
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The profile supplies the mode and database details read in Load and on OK. With the
        ' parameterless constructor, ShareInfo has to be assigned before the form loads.
        Me.objshareProfile = objProfile

    End Sub

    ''' <summary>
    ''' Saving replaces the profile. Rows stored under the name are deleted first, then one row per
    ''' list item is written, so shares removed from the list do not survive an edit. DialogResult,
    ''' which closes a modal dialog, is set only when validation passes and the rows are written.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click
        Dim FileServerDomainDetails As New List(Of NTFSManagerCommon.ShareDomainWrapper)
        Try
            ' ValidateInputs shows a balloon tip for the check that failed, so a False result just
            ' leaves the dialog open for correction.
            If ValidateInputs() Then
                ShareInfo.ProfileName = ProfileNameBox.Text.Trim()
                'delete the existing profile from DB if any and add the new profile
                DeleteProfileFromDB(ShareInfo.ProfileName, ShareInfo.DatabasePath, ShareInfo.ErrorLogFile)
                FileServerDomainDetails = CollectShareFolders(lvwFolders)
                ' Returns True once at least one row is written, and ValidateInputs already
                ' requires at least one list item.
                If SaveShareProfileInDB(ShareInfo, FileServerDomainDetails) Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Checks in order: a non-blank name, then at least one list item, then, for a new profile
    ''' only, that the name is not already stored. Each failure shows a balloon tip on the related
    ''' control and returns False.
    ''' </summary>
    Public Function ValidateInputs() As Boolean
        ValidateInputs = False

        Dim strProfileName As String = String.Empty
        Try
            strProfileName = ProfileNameBox.Text.Trim()
            If Not String.IsNullOrEmpty(strProfileName) Then

                If Me.lvwFolders.Items.Count > 0 Then
                    ' Or evaluates both operands, so IsSavedProfileExists queries the database
                    ' even in edit mode. Its result only decides the outcome for a new profile.
                    ValidateInputs = True
                    'See for errors.
                    If ShareInfo.OperationMode = 1 Or Not IsSavedProfileExists(ShareInfo.DatabasePath, strProfileName) Then
                        'If in edit mode, then no need to check for duplicate profile name.
                        ValidateInputs = True
                    Else
                        ScanUtilities.ShowBaloonTooltip(InfoToolTip, "Profile already exists.", ProfileNameBox, "NTFS Security Manager", ToolTipIcon.Info)
                        ValidateInputs = False
                    End If
                Else
                    'Nothing entered to scan.
                    ScanUtilities.ShowBaloonTooltip(InfoToolTip, "Select at least one share path to create a profile.", lvwFolders, "NTFS Security Manager", ToolTipIcon.Warning)
                    ValidateInputs = False
                End If
            Else
                'Nothing entered to scan.
                ScanUtilities.ShowBaloonTooltip(InfoToolTip, "Profile name cannot be empty.", ProfileNameBox, "NTFS Security Manager", ToolTipIcon.Warning)
                ValidateInputs = False
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateInputs")
        End Try
    End Function

    ''' <summary>
    ''' Picks the table by back end: tblShareSavedProfileDetails for MDB, and the SCPRSHARE-prefixed
    ''' table otherwise. The recordset is opened with WHERE 1=2, which returns no rows but exposes
    ''' the columns that AddNew and Update need. One row per wrapper is written with profile name,
    ''' share path and domain. Errors go to the profile's error log when one is named, and the
    ''' recordset and connection are closed at ExitHere.
    ''' </summary>
    Private Function SaveShareProfileInDB(ByVal objShareProfile As ShareProfileInfo, ByVal FileServerDomDetails As List(Of ShareDomainWrapper)) As Boolean
        'This procedure saves the discovered profile in the Database.
        On Error GoTo ErrHandler
        Dim blnRetVal As Boolean
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        blnRetVal = False

        'open the database and add the information.
        Dim blnIsDBOpened As Boolean = False
        Dim blnIsRsOpened As Boolean = False

        If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            blnIsDBOpened = mGlob.OpenConnection(objConn, objShareProfile.DatabasePath)
        Else
            blnIsDBOpened = mGlob.OpenDBConnectionEx(objConn, objShareProfile.DatabasePath)
        End If

        If blnIsDBOpened Then

            If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                blnIsRsOpened = mGlob.OpenRecordSet(objRs, "SELECT * FROM [tblShareSavedProfileDetails] WHERE 1=2", objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
            Else
                blnIsRsOpened = mGlob.OpenRecordsetEx(objConn, objRs, "SELECT * FROM [SCPRSHAREtblShareSavedProfileDetails] WHERE 1=2")
            End If

            If blnIsRsOpened = True Then
                For Each ShareDomainDetail As ShareDomainWrapper In FileServerDomDetails
                    'Add the detais into the database.
                    objRs.AddNew()
                    objRs("Profile Name") = objShareProfile.ProfileName
                    objRs("Share Path") = ShareDomainDetail.SharePath
                    objRs("Domain Name") = ShareDomainDetail.DomainName

                    objRs.Update()
                    blnRetVal = True
                Next
            End If
        End If

        'Now Unload the connection object.
        If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(objConn)
        Else
            mGlob.CloseDBConnectionEx(objConn)
        End If
ExitHere:
        SaveShareProfileInDB = blnRetVal
        If objRs IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseRecordset(objRs, True)
            Else
                mGlob.CloseRecordsetEx(objRs)
            End If
        End If

        If objConn IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConn)
            Else
                mGlob.CloseDBConnectionEx(objConn)
            End If
        End If
        Exit Function
ErrHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(objShareProfile.ErrorLogFile) Then
            ScanUtilities.WriteToLogFile(objShareProfile.ErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB", Nothing)
        End If
        blnRetVal = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' This function will collect the list of share folders residing on the list view and returns the list of share folders as <see cref="NTFSManagerCommon.ShareDomainWrapper"/> object.
    ''' </summary>
    ''' <param name="ShareFolders">list of share folders to be scanned.</param>
    Public Function CollectShareFolders(ByRef ShareFolders As ListView) As List(Of NTFSManagerCommon.ShareDomainWrapper)
        'This function will collect the list of share folders residing on the list view.
        Dim FileServerDomainDetails As New List(Of NTFSManagerCommon.ShareDomainWrapper)
        Try
            If ShareFolders.Items.Count > 0 Then
                For Each lvwShareFolderItem As System.Windows.Forms.ListViewItem In ShareFolders.Items
                    Dim ObjectDetail As New NTFSManagerCommon.ShareDomainWrapper
                    ' Text holds the path as typed or loaded, not the lowercase key. Tag is the
                    ' domain name set when the item was added, and may be empty.
                    ObjectDetail.SharePath = lvwShareFolderItem.Text
                    ObjectDetail.DomainName = lvwShareFolderItem.Tag
                    FileServerDomainDetails.Add(ObjectDetail)
                Next
            End If

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectShareFolder")
        End Try

        CollectShareFolders = FileServerDomainDetails
    End Function

    ''' <summary>
    ''' Deletes the existing profile from the DB
    ''' </summary>
    ''' <param name="strProfileName">profile name to be deleted from the DB</param>
    ''' <param name="strDatabase">database full path with name from where the profile is to be deleted</param>
    Private Function DeleteProfileFromDB(ByVal strProfileName As String, ByVal strDatabase As String, ByVal strErrlog As String) As Boolean
        'This function deletes the existing profile from the Database.
        Dim objConn As Object = Nothing
        Dim blnRetVal As Boolean = False

        Dim blnIsDBOpen As Boolean = False
        If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            blnIsDBOpen = mGlob.OpenConnection(objConn, strDatabase)
        Else
            blnIsDBOpen = mGlob.OpenDBConnectionEx(objConn, strDatabase)
        End If

        If blnIsDBOpen Then

            ' The name is quoted by mGlob.Quotes before it goes into the DELETE text.
            ' adExecuteNoRecords tells the connection that no recordset is returned.
            If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                objConn.Execute("DELETE FROM [tblShareSavedProfileDetails] WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            Else
                objConn.Execute("DELETE FROM [SCPRSHAREtblShareSavedProfileDetails] WHERE [Profile Name] = " & NTFSManagerCommon.mGlob.Quotes(strProfileName), , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            End If
        End If

        'release the connection object.
        If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
            mGlob.CloseConnection(objConn)
        Else
            mGlob.CloseDBConnectionEx(objConn)
        End If
        Return blnRetVal
    End Function

    ''' <summary>
    ''' Counts rows for the name in the back end's profile table. A non-zero count converts to True,
    ''' so 3 stored rows mean the profile exists. An error is logged and gives False.
    ''' </summary>
    Private Function IsSavedProfileExists(ByVal strDatabasePath As String, ByVal strProfileName As String) As Boolean
        'This function checks whether the specified profile exists.

        Dim blnRetVal As Boolean
        Dim strCriteria As String = String.Empty
        Dim strTableWithPath As String = String.Empty

        Try
            strCriteria = "[Profile Name]=" & NTFSManagerCommon.mGlob.Quotes(strProfileName)

            If ADConnectionManager.BackEndDatabase() = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                strTableWithPath = "[tblShareSavedProfileDetails]"
            Else
                strTableWithPath = "[SCPRSHAREtblShareSavedProfileDetails]"
            End If

            If mGlob.GetRecordCount(strTableWithPath, strDatabasePath, strCriteria) Then
                blnRetVal = True
            Else
                blnRetVal = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsSavedProfileExists")
        End Try
        IsSavedProfileExists = blnRetVal
    End Function

    ''' <summary>
    ''' Rebuilds the list from stored rows, keeping each row's domain instead of doing a new lookup.
    ''' The four-argument adder does not tick items, and a path stored twice is listed once.
    ''' </summary>
    Public Sub LoadExistingShares(ByVal ShareDomainCollection As List(Of ShareDomainWrapper))
        Try
            For Each ShareWrapper As ShareDomainWrapper In ShareDomainCollection
                AddCollectedSharedFolderToListview(lvwFolders, ShareWrapper.SharePath, colSharedFolders, ShareWrapper.DomainName)
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingShares")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        ' Setting DialogResult closes the modal dialog without saving anything.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
End Namespace
