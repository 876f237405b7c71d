' Turns the Power Search wizard's page selections into stored report settings and prepares the
' data that scheduled reports need. ToggleFrames moves between the wizard pages and, once the last
' page is reached, saves the search. PrepareFolderPermissionsReport copies the chosen folders,
' accounts, ACE types, permissions and options into the shared _builtinReportSelection object.
' Other members write checked folders to the report database, check whether every host of a task
' already has a status row, and gather per-host domain credentials for share enumeration. Each
' database routine branches the same way between the MDB (ADODB objects) and SQL back ends chosen
' by ADConnectionManager.BackEndDatabase.
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Imports ReportScheduling

Namespace NTFSMANAGER
Partial Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the panel for the current wizard page (_currentStep2 from 1 to 4) and sets the cancel
    ''' button to "&amp;Finish" when that page equals _currentStep. The same button text is checked
    ''' at the top of a later call, which then saves the search and closes the form with OK. Any
    ''' exception, including a report key that does not parse, is caught and logged, and the page is
    ''' left as it was.
    ''' </summary>
    Public Sub ToggleFrames()
        Dim dicComputerPaths As Dictionary(Of String, List(Of String))
        Dim iInc As Short
        Dim iPageNo As Short
        Dim aryComputerPaths As List(Of String)
        Dim strDomainName As String
        Dim strCropComputerPaths As String = ""
        strDomainName = ""
        iPageNo = 0
        aryComputerPaths = New List(Of String)
        dicComputerPaths = New Dictionary(Of String, List(Of String))
        Try

            UpdateStepBannerForReportKey()

            ' Because iInc is 255 here, the Finish check below depends only on the button text;
            ' the report number is read afterwards.
            iInc = 255

            If iInc > 200 And iInc < 300 Then
                If cmdCancel.Text = "&Finish" Then
                    Dim strSearchName As String = _txtSearchPattern.Text.Trim
                    ' A blank pattern still saves, under the placeholder name, so finishing never
                    ' leaves the search unnamed.
                    If String.IsNullOrEmpty(strSearchName) Then
                        strSearchName = "<New search(unsaved)>"
                    End If
                    SaveSearch(False, strSearchName)
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
            ' The report key carries its number after the word "Report", e.g. "Report231" becomes
            ' 231 through Replace and CShort. A key with other text makes CShort throw, and the
            ' Catch block logs it.
            If Not _builtinReportSelection.ReportKey = "" Then
                iInc = CShort(Replace(_builtinReportSelection.ReportKey, "Report", ""))
            End If

            If _currentStep2 = 1 Then

                pnlFolders.Visible = True
                pnlFolders.BringToFront()

                If iInc > 200 And iInc < 300 Then
                    Select Case iInc
                        ' Only report numbers 221 to 299 take this path on the folders page, e.g.
                        ' 231 does and 215 does not.
                        Case Is > 220
                            If iInc > 200 And iInc < 300 Then
                                If iInc > 220 Then
                                    ' If Listview Gets Empty..Reinitialise
                                    If lvwFolders.Items.Count = 0 Then
                                        Dim aMain As Object = New Object()
                                        IsInputFromProgram = True
                                        IsInputFromProgram = False
                                    End If
                                    ' Runs for every report number in that range, whether or not
                                    ' the folder list was empty.
                                    ProcessSpecicUserShareInput()
                                End If
                            End If


                    End Select
                End If
            ElseIf _currentStep2 = 2 Then

                Me._pnlOptions.Visible = True
                Me._pnlOptions.BringToFront()
                Me._treeAccounts.ExpandAll()
            ElseIf _currentStep2 = 3 Then

                Me.pnlAccountsSelection.Visible = True
                Me.pnlAccountsSelection.BringToFront()
            ElseIf _currentStep2 = 4 Then

                Me._pnlSearchOptions.Visible = True
                Me._pnlSearchOptions.BringToFront()
            End If


            ' When the page just shown is the last one, the button is relabelled; the save happens
            ' on the next call through the Finish branch above.
            If _currentStep2 = _currentStep Then
                Me.cmdCancel.Text = "&Finish"
            End If


        Catch excp As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "ToggleFrames")
        End Try
    End Sub


    ''' <summary>
    ''' Writes one row to tblSharedFoldersList for each checked folder in the list view, using its
    ''' options from ComputerPaths keyed by the folder path. With On Error Resume Next, a failed
    ''' open, lookup or write is passed over silently rather than raised to the caller.
    ''' </summary>
    Private Sub SaveSelectedSharedFolders(ByRef lvwFolders As ListView, ByRef strReportId As String, ByRef ComputerPaths As Collection, ByRef strMDBPath As String)
        On Error Resume Next
        Dim i As Short
        Dim objRecordset As Object = Nothing
        Dim aryComputerPaths As SharedFolderOptions
        Dim objConnection As Object = Nothing
        Dim strDomainName As String
        Dim strFPath As String
        ' Called with the table and a ReportID condition before any new rows for that report are
        ' added.
        mGlob.Zap("tblSharedFoldersList", strMDBPath, "[ReportID] = " & mGlob.Quotes(strReportId))
        objConnection = CreateObject("ADODB.Connection")
        If mGlob.OpenConnection(objConnection, strMDBPath) = True Then
            objRecordset = CreateObject("ADODB.Recordset")
            ' The "1=2" condition returns no rows, so the recordset is opened empty, only to add
            ' new rows through AddNew.
            If mGlob.OpenRecordSet(objRecordset, "Select * from [tblSharedFoldersList] where 1=2", objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockOptimistic) = True Then
                For i = 0 To lvwFolders.Items.Count - 1
                    Err.Clear()
                    If lvwFolders.Items(i).Checked Then
                        Err.Clear()
                        ' A checked folder that has no entry in ComputerPaths raises an error on
                        ' lookup; Err.Number then stays non-zero and that folder is skipped.
                        aryComputerPaths = ComputerPaths.Item(lvwFolders.Items(i).Text)
                        If Err.Number = 0 Then
                            objRecordset.AddNew()
                            ' Takes the server from a UNC path: for "\\SRV01\Share" the next
                            ' backslash after position 3 is at 8, so Mid(text, 3, 5) gives
                            ' "SRV01".
                            strFPath = Mid(lvwFolders.Items(i).Text, 3, InStr(3, lvwFolders.Items(i).Text, "\") - 3)
                            ' The item's ImageKey is stored as the folder's domain name.
                            strDomainName = lvwFolders.Items(i).ImageKey
                            objRecordset("ServerName") = strFPath
                            objRecordset("Folder Path") = lvwFolders.Items(i).Text
                            objRecordset("Include subFolders") = aryComputerPaths.IncludeSubFolders
                            objRecordset("Folder Level") = aryComputerPaths.SubFolderLevel
                            objRecordset("ReportID") = strReportId
                            objRecordset("DomainName") = strDomainName
                            objRecordset.Update()
                        End If
                    End If
                Next
                Call mGlob.CloseRecordset(objRecordset, True)
            End If
            Call mGlob.CloseConnection(objConnection)
        End If
    End Sub

    ''' <summary>
    ''' Fills _builtinReportSelection from the wizard controls for a folder-permissions report and
    ''' sets DialogResult to OK. On any error it logs and jumps to the cleanup, so DialogResult is
    ''' not set to OK by this method in that case.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef TaskName As String, ByRef rptViewer As ListView, ByRef tvAction As TreeView, ByVal strReportName As String)

        On Error GoTo Err_Handler
        Dim iIndex As Short
        Dim i As Integer
        Dim aryaction() As Object = Nothing
        Dim arySelAceTypes As New List(Of String)
        Dim arySelectedAccounts As New List(Of String)
        Dim objAccount As System.Windows.Forms.ListViewItem
        Me.Refresh()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        i = 0
        ' The array is grown one slot ahead of the item count: with 3 items it ends with indexes 0
        ' to 3, slots 0 to 2 holding the item texts and slot 3 Nothing, and i is 3. With no items
        ' the array stays Nothing and i is 0.
        For iIndex = 0 To rptViewer.Items.Count - 1
            i = i + 1
            ReDim Preserve aryaction(i)
            aryaction(i - 1) = rptViewer.Items(iIndex).Text
        Next iIndex

        ' Account names are trimmed, blanks dropped and duplicates kept once, e.g. "Admins" and "
        ' Admins " become a single entry.
        For Each objAccount In lvwSelectedAccounts.Items
            If Not String.IsNullOrEmpty(objAccount.Text.Trim) Then
                If Not arySelectedAccounts.Contains(objAccount.Text.Trim) Then
                    arySelectedAccounts.Add(objAccount.Text.Trim)
                End If
            End If
        Next
        arySelAceTypes = GetSelectedAceType()
        ' Runs before the BasicPermissions, CommonPermissions and AdvancedPermissions values are
        ' read below, so it has to stay ahead of those assignments.
        CollectSelectedPermissions()


        ' The counter is stored as text and equals the number of list items, not the array length.
        _builtinReportSelection.SharedFolderCounter = CStr(i)
        _builtinReportSelection.GroupsRequired = False
        _builtinReportSelection.SharedFolderList = aryaction
        _builtinReportSelection.IsDialogCancelled = False
        _builtinReportSelection.SelectedAceTypes = arySelAceTypes
        _builtinReportSelection.BasicPermissions = BasicPermissions
        _builtinReportSelection.CommonPermissions = CommonPermissions
        _builtinReportSelection.AdvancedPermissions = AdvancedPermissions
        _builtinReportSelection.SearchReportName = strReportName


        ' Each check box is turned into a Boolean: True only when it is fully checked, so an
        ' indeterminate box counts as False.
        _builtinReportSelection.IncludeFiles = IIf(_chkIncludeSubfolders.CheckState = CheckState.Checked, True, False)
        _builtinReportSelection.ExactPermissions = IIf(_chkIncludeSystem.CheckState = CheckState.Checked, True, False)
        _builtinReportSelection.HideIdenticalPermissions = IIf(chkHideIdenticalPermissions.CheckState = CheckState.Checked, True, False)
        _builtinReportSelection.IsDialogCancelled = False
        _builtinReportSelection.SelectedAccounts = arySelectedAccounts

        If Me._rbSelectedFolders.Checked = True Then
            _builtinReportSelection.IsBasic = True
        Else
            _builtinReportSelection.IsBasic = False
        End If
        ' Radio buttons map to stored values 0, 1 and 2 in this order; if none of the three is
        ' checked, InheritanceMode keeps its earlier value.
        If _rbShowDifferences.Checked = True Then
            _builtinReportSelection.InheritanceMode = InheritanceModeType.InheritApply
        ElseIf _rbShowAll.Checked = True Then
            _builtinReportSelection.InheritanceMode = InheritanceModeType.InheritOnly
        ElseIf _rbIncludeNone.Checked = True Then
            _builtinReportSelection.InheritanceMode = InheritanceModeType.Both
        End If

        mGlob.LockWindowUpdate(0)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

Exit_Handler:
        On Error Resume Next
        If Not IsNothing(aryaction) Then
            ' Erase only clears the local variable; the array already handed to SharedFolderList
            ' stays with the selection object.
            Erase aryaction
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        mGlob.LockWindowUpdate(0)
        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "PrepareFolderPermissionsReport")
        Resume Exit_Handler
    End Sub

    ''' <summary>
    ''' Returns True as soon as one host listed in tblHostsListForObjectEnum for this task and
    ''' object type has no tblStatus row for that host and report. It returns False when the
    ''' connection or query fails or every host has a status row.
    ''' </summary>
    Private Function IsReportStale(ByRef strTaskName As String, ByRef strEnumObjectType As String, ByRef strReportName As String) As Boolean
        Dim objCommand As Object = Nothing

        Dim blnConnectionOpened As Boolean = False

        Dim objRecordset As Object = Nothing
        Dim strComputerName As String

        Dim blnDataAvailable As Boolean = False
        Dim blnNotHostAvailable As Boolean = False
        Dim strTableResName As String = String.Empty

        ' Keeps the text after the first "-": "Reports-Enumeration-Shares" gives
        ' "Enumeration-Shares". With no "-", InStr returns 0 and the whole string is kept.
        Dim strTaskNameGetHostDetail As String = Mid(strEnumObjectType, InStr(strEnumObjectType, "-") + 1)


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objCommand = CreateObject("ADODB.Connection")
            blnConnectionOpened = mGlob.OpenConnection(objCommand, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnectionOpened = mGlob.OpenDBConnectionEx(objCommand, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            ' Only the SQL back end uses a table-name prefix; for MDB strTableResName stays empty
            ' and the names below are used as written.
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If


        If blnConnectionOpened Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRecordset = CreateObject("ADODB.Recordset")
                blnDataAvailable = mGlob.OpenRecordSet(objRecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & mGlob.Quotes(strEnumObjectType), objCommand, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnDataAvailable = mGlob.OpenRecordsetEx(objCommand, objRecordset, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & mGlob.Quotes(strEnumObjectType))
            End If

            If blnDataAvailable Then
                Do While Not objRecordset.EOF
                    strComputerName = objRecordset("Host Name").Value
                    ' Host names may be stored as "DOMAIN\PC1"; only "PC1" is kept, and the status
                    ' row is then looked up with Src "\\PC1".
                    If Not InStr(strComputerName, "\") = 0 Then
                        strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                    End If

                    If Not mGlob.HasData("Select * from [" & strTableResName & "tblStatus] where [Src] = " & mGlob.Quotes("\\" & strComputerName) & "  And [ReportName] = " & mGlob.Quotes(strTaskNameGetHostDetail), strReportName) Then
                        blnNotHostAvailable = True

                        ' One missing host is enough to make the result True, so the remaining
                        ' rows are not read.
                        Exit Do
                    End If

                    objRecordset.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objCommand)
            Else
                mGlob.CloseDBConnectionEx(objCommand)
            End If


        End If


        Return blnNotHostAvailable


    End Function


    ''' <summary>
    ''' Joins the chosen member types into a quoted, comma-separated list and then calls
    ''' ResetSearchState. With blnUser and blnGlobalGroup set, it first builds "'User','Global
    ''' Group',", and the trailing comma is then cut off.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(strReportName As String, ByRef lvwFolders As ListView, ByRef strMDBPath As String, ByRef strReportId As String, blnUser As Boolean, blnLocalGroup As Boolean, blnGlobalGroup As Boolean)

        On Error Resume Next

        Dim strMemberType As String = ""

        If blnUser Then
            strMemberType = "'User',"
        End If

        If blnLocalGroup Then
            strMemberType += "'Local Group',"
        End If

        If blnGlobalGroup Then
            strMemberType += "'Global Group',"
        End If

        ' The trim is guarded so that no comma is removed when no type was chosen.
        If Not mGlob.ISEmpty(strMemberType) Then
            strMemberType = Microsoft.VisualBasic.Left(strMemberType, Len(strMemberType) - 1)
        End If

        ResetSearchState()

    End Sub


    ''' <summary>
    ''' Gets domain credentials for each given host and passes them to a new Enumerator to collect
    ''' folders. The data handler's resource and tab are set first so the enumerator works under the
    ''' shares-enumeration tab. A Nothing list skips the lookups and the collection.
    ''' </summary>
    Private Sub CollectSharesForHosts(aryComputername As List(Of String))

        Dim [Enum] As Enumerator

        Dim aryAllowedHosts() As String = Nothing

        Dim strdomainName As String

        Dim aryUserIdPassword As New List(Of DomainUserNameandPasswordInfo)

        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

        [Enum] = New Enumerator
        [Enum].GObj_DataHandler = StartupHelpers.GObj_DataHandler


        If Not aryComputername Is Nothing Then
            Dim iInc As Integer
            Dim strComputerName As String
            Dim strNoRev As String
            If aryComputername.Count > 0 Then
                ReDim aryAllowedHosts(aryComputername.Count - 1)
            End If
            For iInc = 0 To aryComputername.Count - 1
                strComputerName = String.Empty
                ' An entry such as "CORP\FS01" gives host "FS01" and domain "CORP"; an entry
                ' without a backslash gives the full name as host and an empty domain.
                strComputerName = aryComputername(iInc).ToString
                strNoRev = String.Empty
                strNoRev = strComputerName

                If Not InStr(strComputerName, "\") = 0 Then
                    strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                End If

                aryAllowedHosts(iInc) = strComputerName

                strdomainName = String.Empty
                If Not InStr(strNoRev, "\") = 0 Then
                    strdomainName = Mid(strNoRev, 1, InStr(strNoRev, "\") - 1)
                End If
                Dim ObjDomainUserPass As New DomainUserNameandPasswordInfo
                ' The form handle is passed so the credential lookup can show UI owned by this
                ' window.
                ObjDomainUserPass = DomainTreeHelpers.GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32, strdomainName)


                aryUserIdPassword.Add(ObjDomainUserPass)

            Next
            ' The Enumerator tables are checked for the active back end before collection starts,
            ' even when the list is empty.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                Call StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                Call StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            [Enum].CollectFolderWithDictionary(aryUserIdPassword, False)

        End If
        [Enum] = Nothing

        aryAllowedHosts = Nothing

    End Sub

    ''' <summary>
    ''' Reads the hosts saved for a task under "Reports-Enumeration-Shares", gets domain credentials
    ''' for each, and has a new Enumerator collect their folders. It follows the same per-host steps
    ''' as CollectSharesForHosts, with the database rows as input instead of a list.
    ''' </summary>
    Private Sub LoadHostSharesFromDatabase(ByRef strTaskName As String)
        Dim blnEOF As Boolean
        Dim blnConnectionOpened As Boolean
        Dim iIndex As Short
        Dim objConnection As Object
        Dim objEnum As Enumerator
        Dim objRecordset As Object
        Dim blnDataAvailable As Boolean
        Dim aryUserIdPassword As List(Of DomainUserNameandPasswordInfo)
        Dim strComputerName As String
        Dim strTableResName As String
        Dim aryAllowedHosts() As String = Nothing
        Dim strdomainName As String
        Dim ObjDomainUserPass As DomainUserNameandPasswordInfo
        Dim strNoRev As String
        objConnection = Nothing
        objRecordset = Nothing
        aryUserIdPassword = New List(Of DomainUserNameandPasswordInfo)
        blnConnectionOpened = False
        blnDataAvailable = False
        strTableResName = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            blnConnectionOpened = mGlob.OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            blnConnectionOpened = mGlob.OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strTableResName = StartupHelpers.GObj_DataHandler.GetTableResName("Power Search")
        End If

        objEnum = New Enumerator

        If blnConnectionOpened Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objRecordset = CreateObject("ADODB.Recordset")
                ' Value 3 is ADO's adUseClient; a client-side cursor reports a real RecordCount,
                ' which is needed to size aryAllowedHosts below.
                objRecordset.CursorLocation = 3
                blnDataAvailable = mGlob.OpenRecordSet(objRecordset, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & mGlob.Quotes("Reports-Enumeration-Shares"), objConnection, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                blnDataAvailable = DomainTreeHelpers.OpenRecordsetEx_WithLocation(objConnection, objRecordset, "Select * from [" & strTableResName & "tblHostsListForObjectEnum] where [TaskName] = " & mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & mGlob.Quotes("Reports-Enumeration-Shares"), DomainTreeHelpers.CursorLocation.adUseClient)
            End If

            If blnDataAvailable Then
                ' blnEOF records whether the query came back empty; an empty result skips the
                ' setup here and the folder collection at the end.
                blnEOF = objRecordset.EOF
                If Not blnEOF Then
                    StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    objEnum.GObj_DataHandler = StartupHelpers.GObj_DataHandler
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        Call StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        Call StartupHelpers.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' Sized from RecordCount, so 4 host rows give indexes 0 to 3, and iIndex below
                    ' starts at -1 to fill them in order.
                    ReDim aryAllowedHosts(objRecordset.recordcount - 1)
                End If

                iIndex = -1
                Do While Not objRecordset.EOF
                    strNoRev = String.Empty
                    strComputerName = objRecordset("Host Name").Value
                    strNoRev = strComputerName
                    ' "CORP\FS01" is split into host "FS01" and, below, domain "CORP"; a name
                    ' without a backslash keeps an empty domain.
                    If Not InStr(strComputerName, "\") = 0 Then
                        strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                    End If

                    iIndex = iIndex + 1
                    aryAllowedHosts(iIndex) = strComputerName

                    strdomainName = String.Empty
                    If Not InStr(strNoRev, "\") = 0 Then
                        strdomainName = Mid(strNoRev, 1, InStr(strNoRev, "\") - 1)
                    End If
                    ObjDomainUserPass = New DomainUserNameandPasswordInfo
                    ObjDomainUserPass = DomainTreeHelpers.GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32, strdomainName)
                    aryUserIdPassword.Add(ObjDomainUserPass)

                    objRecordset.MoveNext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    mGlob.CloseRecordset(objRecordset, True)
                Else
                    mGlob.CloseRecordsetEx(objRecordset)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mGlob.CloseConnection(objConnection)
            Else
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End If

        ' Collection runs after both the recordset and the connection are closed, using the
        ' credentials already gathered.
        If Not blnEOF Then
            objEnum.CollectFolderWithDictionary(aryUserIdPassword, False)
        End If
        objEnum = Nothing

        aryAllowedHosts = Nothing

    End Sub
    ''' <summary>
    ''' Inheritance mode stored with the search (written from its callers). The readers (BuiltinReports,
    ''' Reports) take 0 = inherited and explicit rows, 1 = inherited rows only, 2 = explicit rows only.
    ''' </summary>
    Public Enum InheritanceModeType
        ''' <summary>
        ''' Set when _rbShowDifferences is checked.
        ''' </summary>
        InheritApply = 0
        ''' <summary>
        ''' Set when _rbShowAll is checked.
        ''' </summary>
        InheritOnly = 1
        ''' <summary>
        ''' Set when _rbIncludeNone is checked.
        ''' </summary>
        Both = 2
    End Enum
End Class
End Namespace
