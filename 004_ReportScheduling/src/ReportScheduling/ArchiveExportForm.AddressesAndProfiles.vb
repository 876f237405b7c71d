' Supports the address and profile steps of the archive export form. It checks a From e-mail
' address, either typed or resolved from Active Directory. It switches the account controls and
' the Next button between a whole-profile choice and a filtered-account choice, and opens the scan
' profile dialog to create or edit profiles. When a profile is chosen,
' ValidateProfileAndStoreServers expands it into its computers and StoreHostsForEnumeration writes
' them to the temporary schedule database. RunEnumerationCollect runs account collection on a
' server list, and LoadAccountsFromCheckedTypes loads the collected accounts of the checked types
' into the grid through LoadAllAccountsListToListView_Profile.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.DirectoryServices
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Class ArchiveExportForm
    Inherits System.Windows.Forms.Form

    '******************************************************************************/
    'Function Name      : ValidateFromAddress(ByVal fromTB As TextBox,ByRef strFromAddress As String) as Boolean
    'Purpose            : Validate From TextBox And Assign From Address Value.
    'Arguments          : fromTB As TextBox, strFromAddress As String
    'Return Values      : True if a valid From address was assigned
    'Date               : January 29 2010
    '******************************************************************************/
    Private Function ValidateFromAddress(ByVal fromTB As TextBox, ByRef strFromAddress As String) As Boolean
        ' Starts as False so that every path that does not reach the success assignment reports
        ' failure.
        ValidateFromAddress = False
        'Validate From address
        Try
            ' Blank or whitespace-only input skips resolution and shows the "enter a value" tip
            ' instead.
            If Not String.IsNullOrEmpty(fromTB.Text.Trim()) Then
                ' Input containing a semicolon is cleared here, so the validation below always
                ' rejects it and the method returns False for it.
                If fromTB.Text.Contains(";") Then 'If sent address is group name.
                    strFromAddress = String.Empty
                ElseIf fromTB.Text.Contains("@") Then 'Sent address is email address.
                    ' Text containing an @ is taken as typed, trimmed, and still goes through
                    ' IsValidMailAddress below.
                    strFromAddress = fromTB.Text.Trim()
                Else
                    ' Any other text is treated as a directory name. The lookup is given
                    ' strFromAddress, and whatever it holds afterwards is checked exactly like
                    ' typed input.
                    Dim ADWrapper As New ActiveDirectory("NTFS Security Manager", "NTFSSecurityManager", CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                    'Get Address For Groups without Domain name.
                    ADWrapper.GetEMailAddressForADObjects(fromTB.Text.Trim(), strFromAddress)
                End If
                'Validate From Address
                If IsValidMailAddress(strFromAddress) = False Then
                    ' Clearing a rejected address makes the empty check below the single test for
                    ' both unresolved and malformed input, so the caller never receives a rejected
                    ' address through the ByRef argument.
                    strFromAddress = String.Empty
                End If

                ' True is set first and withdrawn if the address ended up empty, so the result is
                ' True only when strFromAddress holds an address that passed validation.
                ValidateFromAddress = True
                If String.IsNullOrEmpty(strFromAddress) Then
                    ' The tip is anchored to the text box so the user sees which field was
                    ' rejected.
                    mGlob.ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", fromTB, "E-mail", ToolTipIcon.Info)
                    mGlob.ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", fromTB, "E-mail", ToolTipIcon.Info)
                    ValidateFromAddress = False
                End If
            Else
                mGlob.ShowTip(ToolTip1, "Enter a value for From address.", fromTB, "E-mail", ToolTipIcon.Info)
                mGlob.ShowTip(ToolTip1, "Enter a value for From address.", fromTB, "E-mail", ToolTipIcon.Info)
                ValidateFromAddress = False
            End If
        Catch ex As Exception
            ' Any exception, including one from the directory lookup, is logged and turned into
            ' False; strFromAddress keeps whatever value it had reached.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "GetFromAddress")
            Return False
        End Try
    End Function

    '******************************************************************************/
    'Function Name      : ValidateFromAddressRich(ByVal fromTB as RichTextBox,ByRef strFromAddress As string) as boolean
    'Purpose            : Validate From TextBox And Assign From Address Value.
    'Arguments          : fromTB As RichTextBox, strFromAddress As String
    'Return Values      : True if a valid From address was assigned
    'Date               : January 29 2010
    '******************************************************************************/
    Private Function ValidateFromAddressRich(ByVal fromTB As RichTextBox, ByRef strFromAddress As String) As Boolean
        ' Applies the same rules as ValidateFromAddress to a RichTextBox, so a change to either
        ' method must be made in both to keep the two inputs consistent.
        ValidateFromAddressRich = False
        'Validate From address
        Try
            If Not String.IsNullOrEmpty(fromTB.Text.Trim()) Then
                If fromTB.Text.Contains(";") Then 'If sent address is group name.
                    strFromAddress = String.Empty
                ElseIf fromTB.Text.Contains("@") Then 'Sent address is email address.
                    strFromAddress = fromTB.Text.Trim()
                Else
                    ' The directory fallback matches the TextBox version: the resolved value is
                    ' validated the same way as typed text.
                    Dim ADWrapper As New ActiveDirectory("NTFS Security Manager", "NTFSSecurityManager", CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

                    'Get Address For Groups without Domain name.
                    ADWrapper.GetEMailAddressForADObjects(fromTB.Text.Trim(), strFromAddress)
                End If
                'Validate From Address
                If IsValidMailAddress(strFromAddress) = False Then
                    strFromAddress = String.Empty
                End If

                ' As in the TextBox version, True survives only when the validated address is
                ' non-empty.
                ValidateFromAddressRich = True
                If String.IsNullOrEmpty(strFromAddress) Then
                    mGlob.ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", fromTB, "E-mail", ToolTipIcon.Info)
                    mGlob.ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", fromTB, "E-mail", ToolTipIcon.Info)
                    ValidateFromAddressRich = False
                End If
            Else
                mGlob.ShowTip(ToolTip1, "Enter a value for From address.", fromTB, "E-mail", ToolTipIcon.Info)
                mGlob.ShowTip(ToolTip1, "Enter a value for From address.", fromTB, "E-mail", ToolTipIcon.Info)
                ValidateFromAddressRich = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "GetFromAddress")
            Return False
        End Try
    End Function

    '******************************************************************************/
    'Function Name      : IsValidMailAddress(ByVal EmailAddress as String) as boolean
    'Purpose            : Validates the Email address.
    'Arguments          : EmailAddress as String
    'Return Values      : True if the address is valid
    'Date               : January 29 2010
    '******************************************************************************/
    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean
        ' Each rule below that fails leaves through Exit Function with this False.
        IsValidMailAddress = False
        Dim EmailAddressParts() As String = New String() {}
        Try
            ' Null or empty input skips all checks and returns False.
            If Not String.IsNullOrEmpty(EmailAddress) Then
                ' Trimming first means surrounding spaces do not count against the address; the
                ' caller's string is unchanged because the parameter is ByVal.
                EmailAddress = EmailAddress.Trim()
                ' The checks reject, in order: no @ at all, a leading or trailing dot, two dots in
                ' a row anywhere, and a leading or trailing @.
                If Not EmailAddress.Contains("@") Then
                    Exit Function
                End If
                If EmailAddress.StartsWith(".") Then
                    Exit Function
                End If
                If EmailAddress.EndsWith(".") Then
                    Exit Function
                End If
                If EmailAddress.Contains("..") Then
                    Exit Function
                End If
                If EmailAddress.StartsWith("@") Then
                    Exit Function
                End If
                If EmailAddress.EndsWith("@") Then
                    Exit Function
                End If
                EmailAddressParts = EmailAddress.Split(New Char() {"@"c})
                If EmailAddressParts.GetUpperBound(0) > 1 Then
                    Exit Function
                End If
                If Not EmailAddressParts(1).Contains(".") Then
                    Exit Function
                End If
                ' A domain starting with a hyphen, such as "x@-y.com", fails.
                If EmailAddressParts(1).StartsWith("-") Then
                    Exit Function
                End If
                If EmailAddressParts(0).EndsWith(".") Then
                    Exit Function
                End If
                IsValidMailAddress = True
            End If
        Catch ex As Exception
            ' A failure inside the checks is logged and reported as an invalid address.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "IsValidMailaddress")
            IsValidMailAddress = False
        End Try
    End Function

    '******************************************************************************/
    'Function Name      : IsRootNode(ByVal name As String) As Boolean
    'Purpose            : Check the roots of the node
    'Arguments          :  name As String
    'Return Values      : Returns boolean value
    'Date               : January 29 2010
    '******************************************************************************/
    Public Function IsRootNode(ByVal name As String) As Boolean
        Try
            ' Returns True only for one of the eight fixed category names; any other name gives
            ' False.
            Select Case name
                Case "Domain Reports", "Domains", "Server Reports", "Users and Groups", "Policies", "Events", "Services", "Shares and Resources"
                    Return True
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            ' After a logged exception the function ends without Return, so the caller gets the
            ' Boolean default of False.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "IsRootNode")
        End Try
    End Function

    '******************************************************************************/
    'Function Name      : IsRootNode_Builtin(ByVal name As String) As Boolean
    'Purpose            : Check the roots of the node
    'Arguments          :  name As String
    'Return Values      : Returns boolean value
    'Date               : January 29 2010
    '******************************************************************************/
    Public Function IsRootNode_Builtin(ByVal name As String) As Boolean
        Try
            Select Case name
                ' Only three of the names that IsRootNode accepts count as roots here.
                Case "Domains", "Users and Groups", "Shares and Resources"
                    Return True
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "IsRootNode_Builtin")
        End Try
    End Function

    '******************************************************************************/
    'Function Name              :       UpdateControlStates
    'Purpose                    :       Enable the controls for the selected option
    'Arguments                  :       eventSender, eventArgs
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub UpdateControlStates(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptAllAccounts.CheckedChanged, OptSelectedAccounts.CheckedChanged
        ' Handles both radio buttons, so it reads the state of both options rather than relying on
        ' the sender.
        Try
            ' The profile combo and the two profile buttons follow the all-accounts option, while
            ' the filter box and the select-all button follow the selected-accounts option.
            _cboAccountType.Enabled = OptAllAccounts.Checked
            _cmdRemoveAccount.Enabled = OptAllAccounts.Checked
            _cmdAddAccount.Enabled = OptAllAccounts.Checked
            _txtAccountFilter.Enabled = IIf(OptSelectedAccounts.Checked, True, False)
            _cmdSelectAll.Enabled = IIf(OptSelectedAccounts.Checked, True, False)
            ' With selected accounts chosen, Next needs a non-blank filter.
            If OptSelectedAccounts.Checked Then
                If Not String.IsNullOrEmpty(_txtAccountFilter.Text.Trim()) Then
                    cmdNext.Enabled = True
                Else
                    cmdNext.Enabled = False
                End If
            Else
                ' With all accounts chosen, Next needs a profile other than the placeholder entry;
                ' if neither option is checked, Next keeps its current state.
                If OptAllAccounts.Checked Then
                    ' With no selected item, ToString throws, the handler logs the error, and Next
                    ' keeps its previous state.
                    If _cboAccountType.SelectedItem.ToString <> "--Select a Profile--" Then
                        cmdNext.Enabled = True
                    Else
                        cmdNext.Enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "optSelectServer_CheckedChanged")
        End Try
    End Sub

    '******************************************************************************/
    'Function Name              :       OnNewProfileClick
    'Purpose                    :       Clicking new profile button
    'Arguments                  :       eventSender, eventArgs
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub OnNewProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdRemoveAccount.Click
        Dim tagValue As String
        Dim name As String = String.Empty
        tagValue = String.Empty
        Try
            ' Needs a selected entry. Its text is passed as the profile name together with the
            ' create-new disposition, and the dialog also receives the combo itself and a tagValue
            ' that starts empty.
            If _cboAccountType.Items.Count > 0 Then
                If Not _cboAccountType.SelectedIndex < 0 Then
                    name = VB6.GetItemString(_cboAccountType, _cboAccountType.SelectedIndex)
                    Call DomainTreeHelpers.InvokeScanProfileDialog(_cboAccountType, name, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionCreateNew, tagValue, 1)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "cmdNewProfile_Click")
        End Try
    End Sub

    '******************************************************************************/
    'Function Name              :       OnEditProfileClick
    'Purpose                    :       Clicking Edit profile button
    'Arguments                  :       eventSender, eventArgs
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub OnEditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdAddAccount.Click
        Dim tagValue As String
        Dim name As String = String.Empty
        tagValue = String.Empty
        Try
            If _cboAccountType.Items.Count > 0 Then
                If Not _cboAccountType.SelectedIndex < 0 Then
                    ' Entries whose item data is -1 are not opened for editing; the new-profile
                    ' handler has no such check.
                    If Not VB6.GetItemData(_cboAccountType, _cboAccountType.SelectedIndex) = -1 Then
                        name = VB6.GetItemString(_cboAccountType, _cboAccountType.SelectedIndex)
                        ' Same call as the new-profile handler except for the edit-existing
                        ' disposition.
                        Call DomainTreeHelpers.InvokeScanProfileDialog(_cboAccountType, name, NTFSManagerCommon.ScanProfileCreationDispositionEnum.spDispositionEditExisting, tagValue, 1)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "cmdEditProfile_Click")
        End Try
    End Sub

    '******************************************************************************/
    'Function Name              :       HandlePaint
    'Purpose                    :       Paint function of Server Selection Option Button
    'Arguments                  :       eventSender, eventArgs
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub HandlePaint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles fraServerSelForUserList.Paint
        'Not in Use right now.
    End Sub

    '******************************************************************************/
    'Function Name      : ValidateProfileAndStoreServers(ByVal reportName As String) As Boolean
    'Purpose            : Validate servers from the scan profile
    'Arguments          : reportName
    'Return Values      : Returns boolean value
    'Date               : January 29 2010
    '******************************************************************************/
    Private Function ValidateProfileAndStoreServers(ByVal reportName As String) As Boolean
        ' Filled by GetComputerListView with the computers of the selected profile.
        Dim serverList As New List(Of String)
        Try
            ' Without the full version, the profile's domains must pass a restriction check before
            ' any servers are stored.
            If Not GB_FullVersion Then
                ' With the placeholder or an empty entry selected, this branch is skipped and the
                ' function ends without Return, giving the default False.
                If Not (_cboAccountType.SelectedItem.ToString = "--Select a Profile--" Or _cboAccountType.SelectedItem.ToString = String.Empty) Then
                    ' A profile whose domain list fails the check shows the restriction message
                    ' and returns False before anything is stored.
                    If Not DomainTreeHelpers.IsValidScanProfileDomainList(_cboAccountType.SelectedItem.ToString()) Then
                        DomainTreeHelpers.ShowAppEvalDomainRestrictionMessage()
                        Return False
                    End If

                    DomainTreeHelpers.GetComputerListView(_cboAccountType.SelectedItem.ToString(), serverList)

                    ' An empty server list stores nothing, but the function still returns True.
                    If serverList.Count > 0 Then
                        StoreHostsForEnumeration(reportName, "Reports-Enumeration-UserGroups", serverList, _cboAccountType.SelectedItem.ToString())
                    End If
                    Return True
                End If
            Else
                'No restriction of domains when you buy license version
                DomainTreeHelpers.GetComputerListView(_cboAccountType.SelectedItem.ToString(), serverList)
                ' Here neither the domain check nor the placeholder test applies, so the selected
                ' item's text goes straight to GetComputerListView.
                If serverList.Count > 0 Then
                    StoreHostsForEnumeration(reportName, "Reports-Enumeration-UserGroups", serverList, _cboAccountType.SelectedItem.ToString())
                End If
                Return True
            End If
        Catch ex As Exception
            ' Exceptions are logged here and the function returns False, including those raised in
            ' StoreHostsForEnumeration, which has no handler of its own.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "ValidateProfileAndStoreServers")
        End Try

    End Function

    '******************************************************************************/
    'Function Name              :       StoreHostsForEnumeration
    'Purpose                    :       Store the hosts of the profile for Object Enumeration
    'Arguments                  :       ReportName, RepObjtype, Servernames, strprofilename
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub StoreHostsForEnumeration(ByVal ReportName As String, ByRef RepObjtype As String, ByRef Servernames As List(Of String), ByVal strprofilename As String)
        ' Both are late-bound ADODB objects created through CreateObject, so their members are
        ' resolved at run time.
        Dim rsTemp As Object = Nothing
        Dim conTempScheduleInfo As Object = Nothing
        Dim HostName As String
        Dim CompName As String
        Dim Servername As String


        conTempScheduleInfo = CreateObject("ADODB.Connection")

        ' If the temporary schedule database cannot be opened, nothing is deleted or written and
        ' the method returns silently.
        If mGlob.OpenConnection(conTempScheduleInfo, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")) = True Then
            ReportName = ReportName
            ' Earlier rows for this report and object type are removed first, so a repeated call
            ' replaces the stored host list instead of adding duplicates.
            conTempScheduleInfo.Execute("Delete from tblHostsListForObjectEnum where [Report Name] = " & mGlob.Quotes(ReportName) & " and [Enum Object Type] = " & mGlob.Quotes(RepObjtype), , mGlob.adExecuteNoRecords)
            rsTemp = CreateObject("ADODB.Recordset")
            ' The 1=2 condition returns no rows; the recordset is opened only so that new rows can
            ' be appended with AddNew.
            If mGlob.OpenRecordSet(rsTemp, "Select * from tblHostsListForObjectEnum where 1=2", conTempScheduleInfo, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic) = True Then
                For Each Servername In Servernames
                    CompName = Nothing
                    HostName = Servername
                    CompName = Mid(HostName, (InStr(HostName, "\") + 1))
                    With rsTemp
                        .AddNew()
                        ' The full server string is stored as the host name, including any domain
                        ' prefix.
                        .Fields("Host Name").Value = HostName
                        .Fields("Report Name").Value = ReportName
                        .Fields("Enum Object Type").Value = RepObjtype
                        !HostOption = 2
                        !ProfileName = strprofilename
                        ' Each Update writes one row per server, with HostOption set to 2 and
                        ' ProfileName set to the profile passed in.
                        .Update()
                    End With
                Next
                ' The recordset is closed only when it was opened; the connection is closed in
                ' both cases.
                mGlob.CloseRecordset(rsTemp, True)
            End If
            mGlob.CloseConnection(conTempScheduleInfo)
        End If

    End Sub

    '******************************************************************************/
    'Function Name              :       CollectUnscannedHosts
    'Purpose                    :       Collect the servers that have no status entry for the report
    'Arguments                  :       Servernames, ReportName, sDBName, HostNameList
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub CollectUnscannedHosts(ByVal Servernames As List(Of String), ByRef ReportName As String, ByRef sDBName As String, ByRef HostNameList As List(Of String))
        Dim strSql As String
        Dim strReportName As String
        Dim strCompName As String
        Try
            ' The report name is cut after its first hyphen: "Reports-UserGroups" gives InStr 8
            ' and keeps "UserGroups". With no hyphen, InStr is 0 and the whole name is kept.
            strReportName = Mid(ReportName, (InStr(ReportName, "-") + 1))
            If Servernames.Count > 0 Then
                For Each strCompName In Servernames
                    If Not String.IsNullOrEmpty(strCompName) Then
                        ' Status rows are matched on the source with a leading double backslash,
                        ' so one is prepended to the plain computer name for the lookup.
                        strSql = "Select * from tblStatus where [Src] = " & mGlob.Quotes("\\" & strCompName) & "  And [ReportName] = " & mGlob.Quotes(strReportName)
                        ' A server counts as unscanned when no status row exists for it and this
                        ' report.
                        If mGlob.HasData(strSql, sDBName) = False Then
                            If Not String.IsNullOrEmpty(strCompName) Then
                                ' HostNameList is appended to, not replaced, and the Contains
                                ' check keeps each name once, even across repeated calls or
                                ' duplicate input.
                                If Not HostNameList.Contains(strCompName) Then
                                    HostNameList.Add(strCompName)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors, including a Nothing HostNameList from the caller, are logged, and whatever
            ' was added before the failure stays in the list.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmArchiveExport", "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Sub

    '******************************************************************************/
    'Function Name              :       UpdateNextButtonState
    'Purpose                    :       Handles selection of profile combo box
    'Arguments                  :       eventSender, eventArgs
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub UpdateNextButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cboAccountType.SelectedIndexChanged
        ' AndAlso short-circuits the null check, so an empty selection disables Next instead of
        ' throwing.
        If _cboAccountType.SelectedItem IsNot Nothing AndAlso _cboAccountType.SelectedItem.ToString() <> "--Select a Profile--" Then
            cmdNext.Enabled = True
        Else
            cmdNext.Enabled = False
        End If
    End Sub

    '******************************************************************************/
    'Function Name              :       RunEnumerationCollect
    'Purpose                    :       Collect the accounts of the given servers
    'Arguments                  :       serverList
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub RunEnumerationCollect(ByVal serverList As List(Of String))
        Dim intIndex As Short
        Dim objEnumerator As Object
        Dim strHost As String
        Dim strServer As String
        Dim strServerNames() As String = Nothing
        Dim strItem As String
        strServer = String.Empty
        ' These shared data-handler settings are made before the enumerator is created and handed
        ' the handler, so collection runs under these resource and tab values.
        StartupHelpers.GObj_DataHandler.GStr_Resource = "Reports"
        StartupHelpers.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objEnumerator = New NTFSManagerAnalyser.Enumerator()
        objEnumerator.GObj_DataHandler = StartupHelpers.GObj_DataHandler
        intIndex = 0
        ' The array has one slot per server and is allocated only when the list is non-empty; with
        ' an empty list, nothing is collected.
        If serverList.Count > 0 Then ReDim strServerNames(serverList.Count - 1)
        If serverList.Count > 0 Then
            For Each strItem In serverList
                strServer = strItem
                strHost = strServer
                ' A "DOMAIN\HOST" entry is cut after the first backslash: InStr returns 7 and Mid
                ' from 8 gives "HOST". Entries without a backslash are used unchanged.
                If Not InStr(strHost, "\") = 0 Then strHost = Mid(strHost, InStr(strHost, "\") + 1)
                strServerNames(intIndex) = strHost
                intIndex = intIndex + 1
            Next
            ' The Enumerator database is checked before Collect runs on the stripped names.
            StartupHelpers.GObj_DataHandler.CheckDb("Enumerator")
            objEnumerator.Collect(strServerNames, False)
        End If
        ' The enumerator and the name array are released once collection returns.
        objEnumerator = Nothing
        strServerNames = Nothing
    End Sub

    '******************************************************************************/
    'Function Name              :       LoadAccountsFromCheckedTypes
    'Purpose                    :       Load the accounts of the checked account types
    'Arguments                  :       list1, ServerNames, strDBName
    'Return Values              :       None
    'Date                       :       January 29,2010
    '******************************************************************************/
    Private Sub LoadAccountsFromCheckedTypes(ByRef list1 As ListView, ByRef ServerNames As List(Of String), ByRef strDBName As String)

        ' Any error is skipped and execution continues with the next statement, so a failure while
        ' loading still leads to UpdateButtonStates and the row selection.
        On Error Resume Next

        ' Builds a quoted, comma-separated list of account types for an SQL IN clause.
        Dim strCondition As String = ""

        If chkUser.CheckState = System.Windows.Forms.CheckState.Checked Then
            strCondition = strCondition & "'User',"
        End If

        If chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            ' The group types use the checkbox captions as the stored type values, so changing a
            ' caption changes which accounts match.
            strCondition = strCondition & "'" & chkGlobalGroup.Text & "',"
        End If

        If chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            strCondition = strCondition & "'" & chkLocalGroup.Text & "',"
        End If

        If Not mGlob.ISEmpty(strCondition) Then
            ' Drops the trailing comma: with User and the global group checked, the condition
            ' becomes 'User' followed by the global group caption in quotes. With nothing checked,
            ' it stays empty and the load applies no type filter.
            strCondition = VB.Left(strCondition, Len(strCondition) - 1)
        End If
        ' Loads into dgAccountList, passing the server list and database name through.
        LoadAllAccountsListToListView_Profile(dgAccountList, ServerNames, strCondition, strDBName)

        UpdateButtonStates()

        ' The first row is selected only when the load produced rows.
        If dgAccountList.Rows.Count > 0 Then
            dgAccountList.Rows(0).Selected = True

        End If
    End Sub

    '******************************************************************************/
    'Function Name      : LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
    'Purpose            : Load all the account list in Grid view
    'Arguments          : objgrdview As DataGridView, Servernames As List(Of String), strFilter As String, strDBName As String
    'Return Values      : None
    'Date               : January 29 2010
    '******************************************************************************/
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        ' Errors are ignored statement by statement, so a failed open or fill leaves the grid
        ' cleared rather than raising.
        On Error Resume Next
        Dim ADPTAllObjectList As OleDb.OleDbDataAdapter
        Dim cnAllObjectList As OleDb.OleDbConnection
        Dim DS As DataSet
        Dim strSQL As String

        Dim strServerNameFilter As String = String.Empty
        Dim Servername As String
        For Each Servername In Servernames
            ' Each server becomes a quoted name with a leading double backslash and with single
            ' quotes doubled, so "SRV1" and "SRV2" give '\\SRV1','\\SRV2' once the last comma is
            ' removed below.
            strServerNameFilter = strServerNameFilter + "'\\" & Replace(Servername, "'", "''") + "',"
        Next
        If Not mGlob.ISEmpty(strServerNameFilter) Then
            strServerNameFilter = VB.Left(strServerNameFilter, Len(strServerNameFilter) - 1)
        End If

        ' An empty type filter returns all account types without ordering; otherwise, types are
        ' restricted and the results are sorted by account name.
        If mGlob.ISEmpty(strFilter) Then
            strSQL = "Select distinct [Account Name],[Account Type] from [tblAllAccounts] where [ServerName] in ( " & strServerNameFilter & ")"
        Else
            strSQL = "Select distinct [Account Name],[Account Type] from [tblAllAccounts] where [ServerName] in (" & strServerNameFilter & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
        End If

        cnAllObjectList = Nothing
        ADPTAllObjectList = Nothing
        ' Clearing the data source first leaves the grid empty if the connection cannot be opened.
        objgrdview.DataSource = Nothing
        If DomainTreeHelpers.OpenOLEDBConnection(cnAllObjectList, strDBName) = True Then
            ADPTAllObjectList = New OleDb.OleDbDataAdapter(strSQL, cnAllObjectList)
            DS = New DataSet
            ' Distinct name and type pairs fill the table named ResultTable, which is then bound
            ' to the grid.
            ADPTAllObjectList.Fill(DS, "ResultTable")
            objgrdview.DataSource = DS.Tables("ResultTable")
        End If
        ' The connection is closed whether or not it was opened successfully.
        DomainTreeHelpers.CloseOLEDBConnection(cnAllObjectList)
    End Sub

End Class
End Namespace
