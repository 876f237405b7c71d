' Handles the e-mail and scheduling parts of the export form: it maps a stored scheduled report to
' a category, resolves typed names into e-mail addresses through the directory-services library,
' and checks From addresses. The mail server, From address, subject and body live in shared mGlob
' fields; SetInitialEmailSettings fills them, and the additional-settings dialog reads and writes
' them back. The recipient list is kept in NotesTextBox, whose text is copied into and out of that
' dialog. Checking the e-mail box enables or disables the same seven controls that EmailControls
' sets, and several value-change handlers just refresh the schedule text.
Imports NTFSManagerCommon
Imports Pelvera.DirectoryServices

Namespace ReportScheduling
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads every row of tblScheduledReports and maps its "Report Name" to a category name. The
    ''' result is overwritten for each row, so the value returned comes from the last row read. An
    ''' unknown name gives "", and a failed connection or an empty table leaves the starting
    ''' String.Empty.
    ''' </summary>
    Private Function GetReportCategory() As String
        ' Any runtime error moves on to the next statement, so a failed open or lookup never
        ' raises to the caller.
        On Error Resume Next

        Dim res As Boolean
        Dim dbconn As Object = Nothing
        Dim rs As Object = Nothing
        res = False

        ' Despite its name, this flag only records whether the recordset opened.
        Dim isADmangercore As Boolean = False
        Dim appname As String = String.Empty

        GetReportCategory = String.Empty

        Select Case (ADConnectionManager.BackEndDatabase)

            Case (mGlob.DatabaseOption.MDB)
                dbconn = CreateObject("ADODB.Connection")
                res = mGlob.OpenConnection(dbconn, StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo"))

            Case (mGlob.DatabaseOption.SQL)

                res = mGlob.OpenDBConnectionEx(dbconn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                ' On SQL the table name has to be prefixed with this value; the MDB query uses the
                ' bare table name.
                appname = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")

        End Select

        If (res = True) Then
            Select Case (ADConnectionManager.BackEndDatabase)
                Case (mGlob.DatabaseOption.MDB)
                    rs = CreateObject("ADODB.Recordset")
                    isADmangercore = mGlob.OpenRecordSet(rs, "Select * from [tblScheduledReports]", dbconn, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly)
                Case (mGlob.DatabaseOption.SQL)
                    isADmangercore = mGlob.OpenRecordsetEx(dbconn, rs, "Select * from [" & appname & "tblScheduledReports]")
            End Select
            If (isADmangercore = True) Then
                Do Until (rs.EOF)

                    Select Case (rs.Fields("Report Name").Value)

                        ' For example, a row named "Report302" gives "Shares and Resources",
                        ' unless a later row overwrites it.
                        Case "Report222", "Report211", "Report223", "Report212", "Report213", "Report214", "Report215", "Report224", "Report225"
                            GetReportCategory = "Permissions"
                        Case "Report16", "Report17", "Report302", "Report303", "Report304", "Report305"
                            GetReportCategory = "Shares and Resources"
                        Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report114", "Report15", "Report301", "Report308", "Report318"
                            GetReportCategory = "Users and Groups"
                        Case "Report1", "Report2", "Report3", "Report4", "Report5", "Report6", "Report7"
                            GetReportCategory = "Domains"

                        Case Else
                            GetReportCategory = ""
                    End Select
                    rs.MoveNext()
                Loop

                ' Each back end closes its recordset through its own helper, and this happens only
                ' when the recordset actually opened.
                Select Case (ADConnectionManager.BackEndDatabase)

                    Case (mGlob.DatabaseOption.MDB)
                        mGlob.CloseRecordset(rs, True)
                    Case (mGlob.DatabaseOption.SQL)
                        mGlob.CloseRecordsetEx(rs)
                End Select
            End If

            ' The connection is closed only inside the res = True branch, so a connection that
            ' failed to open is never closed here.
            Select Case (ADConnectionManager.BackEndDatabase)

                Case (mGlob.DatabaseOption.MDB)
                    mGlob.CloseConnection(dbconn)
                Case (mGlob.DatabaseOption.SQL)
                    mGlob.CloseDBConnectionEx(dbconn)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Refresh the Schedule setting area
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnRefreshRequested(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpStartTime.ValueChanged
        ' Each of these ValueChanged handlers only rebuilds the schedule text, so any change to
        ' the start time or to the week, month-day, day or minute counters updates the display at
        ' once.
        UpdateScheduleText()
    End Sub

    Private Sub OnRefreshTriggered(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDWeek.ValueChanged
        UpdateScheduleText()
    End Sub

    Private Sub OnRefreshNeeded(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDMonthDay.ValueChanged
        UpdateScheduleText()
    End Sub

    Private Sub OnRefreshClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDDay.ValueChanged
        UpdateScheduleText()
    End Sub

    Private Sub OnRefreshChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UDMin.ValueChanged
        UpdateScheduleText()
    End Sub

    Private Sub OnHeaderPaint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles fraScheduleSettings.Paint

    End Sub

    Private Sub tvwDomainReports_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomainReports.AfterSelect

    End Sub

    ''' <summary>
    ''' Runs on ExportButton.Click. A new directory object, which logs to the error log file in the
    ''' current path, resolves the names typed in NotesTextBox. Errors are logged and never shown to
    ''' the user.
    ''' </summary>
    Private Sub OnCheckNamesClick(sender As System.Object, e As System.EventArgs) Handles ExportButton.Click
        Dim objCheckNames As Pelvera.DirectoryServices.ActiveDirectory
        Try
            objCheckNames = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Manager", String.Empty, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
            objCheckNames.GetDisplayNames(NotesTextBox)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdCheckName_Click()")
        Finally
            objCheckNames = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Splits the ";"-separated names and looks each one up in the directory. Only non-empty
    ''' addresses are kept, without duplicates, in first-seen order. For example, "Sales;;Admins;"
    ''' gives the pieces "Sales", "", "Admins", "", and the empty pieces are skipped. Pieces are not
    ''' trimmed before the lookup. If an exception is thrown, the addresses found so far are still
    ''' returned.
    ''' </summary>
    Public Function GetEmailAddress(ByVal displayname As String) As List(Of String)
        Dim objApi As Pelvera.DirectoryServices.ActiveDirectory

        Dim lstToAddress As List(Of String) = New List(Of String)()
        Dim strsplit = ";"

        Try

            objApi = New Pelvera.DirectoryServices.ActiveDirectory("NTFS Security Manager", String.Empty, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))

            Dim strName As String
            Dim listName() As String = displayname.Split(strsplit)

            For Each strName In listName

                If (Not String.IsNullOrEmpty(strName) = True) Then

                    'Used as temp. parameter to get email address of Active directory objects 
                    Dim strAddress As String = String.Empty

                    ' The address comes back through the second argument; it starts empty so that
                    ' a failed lookup adds nothing.
                    objApi.GetEMailAddressForADObjects(strName, strAddress)

                    If Not String.IsNullOrEmpty(strAddress) Then

                        If (Not lstToAddress.Contains(strAddress)) Then
                            lstToAddress.Add(strAddress)
                        End If

                    End If

                End If

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "GetEmailAddress")
        End Try

        Return lstToAddress

    End Function

    ''' <summary>
    ''' Runs on RunButton.Click and opens the additional mail-settings dialog. Outside "Create"
    ''' mode, the dialog is always loaded from the shared mGlob values. In "Create" mode, the dialog
    ''' keeps what it already holds unless the server or From field is blank. Only an OK result
    ''' writes the four mail values back to mGlob and the To text back to NotesTextBox.
    ''' </summary>
    Private Sub OnAdditionalSettingsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RunButton.Click
        Try

            If Not gTaskSettings.Mode = "Create" Then
                _additionalMailSettings.SmtpServerTextBox.Text = mGlob.strmailserver
                _additionalMailSettings.FromTextBox.Text = mGlob.strfromaddress
                _additionalMailSettings.SubjectTextBox.Text = mGlob.strmailsubject
                _additionalMailSettings.MailBodyBox.Text = mGlob.strmailbody
                _additionalMailSettings.ToTextBox.Text = NotesTextBox.Text.Trim()

                Dim r As DialogResult = _additionalMailSettings.ShowDialog()

                If r = DialogResult.OK Then
                    mGlob.strmailbody = _additionalMailSettings.MailBodyBox.Text
                    mGlob.strmailsubject = _additionalMailSettings.SubjectTextBox.Text
                    mGlob.strfromaddress = _additionalMailSettings.FromTextBox.Text
                    mGlob.strmailserver = _additionalMailSettings.SmtpServerTextBox.Text
                    NotesTextBox.Text = _additionalMailSettings.ToTextBox.Text.Trim()
                End If

            Else

                ' If either field is blank, the previously saved server and From values are passed
                ' in to fill them.
                If _additionalMailSettings.SmtpServerTextBox.Text = "" Or _additionalMailSettings.FromTextBox.Text = "" Then
                    DomainTreeHelpers.GetPreviousSettings(_additionalMailSettings.SmtpServerTextBox.Text, _additionalMailSettings.FromTextBox.Text)
                End If

                ' If a field is still blank after that, all four dialog fields are reset from the
                ' shared mGlob values.
                If _additionalMailSettings.SmtpServerTextBox.Text = "" Or _additionalMailSettings.FromTextBox.Text = "" Then
                    _additionalMailSettings.MailBodyBox.Text = mGlob.strmailbody
                    _additionalMailSettings.SubjectTextBox.Text = mGlob.strmailsubject
                    _additionalMailSettings.FromTextBox.Text = mGlob.strfromaddress
                    _additionalMailSettings.SmtpServerTextBox.Text = mGlob.strmailserver

                End If

                ' The To field always starts from the current recipients, whichever mode is
                ' active.
                _additionalMailSettings.ToTextBox.Text = NotesTextBox.Text.Trim()
                Dim r As DialogResult = _additionalMailSettings.ShowDialog()

                If r = DialogResult.OK Then

                    mGlob.strmailbody = _additionalMailSettings.MailBodyBox.Text
                    mGlob.strmailsubject = _additionalMailSettings.SubjectTextBox.Text
                    mGlob.strfromaddress = _additionalMailSettings.FromTextBox.Text
                    mGlob.strmailserver = _additionalMailSettings.SmtpServerTextBox.Text
                    NotesTextBox.Text = _additionalMailSettings.ToTextBox.Text.Trim()
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "cmdAdditionalSettings_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the same seven controls as EmailControls, following the e-mail check
    ''' box.
    ''' </summary>
    Private Sub OnEmailCheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectAllCheckBox.CheckStateChanged

        Try

            Dim IsEmialChecked As Boolean

            If SelectAllCheckBox.Checked = True Then
                IsEmialChecked = True
            Else
                IsEmialChecked = False
            End If

            StatusLabel.Enabled = IsEmialChecked
            NotesTextBox.Enabled = IsEmialChecked
            ReportTypeComboBox.Enabled = IsEmialChecked
            ReportTitleLabel.Enabled = IsEmialChecked
            RunButton.Enabled = IsEmialChecked
            ExportButton.Enabled = IsEmialChecked
            ShowDetailsCheckBox.Enabled = IsEmialChecked
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "chkemail_CheckStateChanged")
        End Try

    End Sub

    ''' <summary>
    ''' Lets other code turn the e-mail controls on or off without changing the check box.
    ''' </summary>
    Public Sub EmailControls(ByVal blnenable As Boolean)
        Try
            StatusLabel.Enabled = blnenable
            NotesTextBox.Enabled = blnenable
            ReportTypeComboBox.Enabled = blnenable
            ReportTitleLabel.Enabled = blnenable
            RunButton.Enabled = blnenable
            ExportButton.Enabled = blnenable
            ShowDetailsCheckBox.Enabled = blnenable
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "EmailControls")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the saved mail server and From address into the shared fields, then sets a fixed
    ''' default subject and body. Those fixed texts replace any subject or body already held there.
    ''' </summary>
    Public Sub SetInitialEmailSettings()
        Try
            'Set Mail server and email address fields
            DomainTreeHelpers.GetPreviousSettings(mGlob.strmailserver, mGlob.strfromaddress)
            mGlob.strmailsubject = "Reports generated by NTFS Security Auditor"
            mGlob.strmailbody = "Please find the attached report generated by NTFS Security Auditor"

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "SetInitialEmailSettings")
        End Try
    End Sub

    ''' <summary>
    ''' Hides the validation tip when the recipient box gets focus, so an old warning does not stay
    ''' over it.
    ''' </summary>
    Private Sub HideAddressTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotesTextBox.GotFocus
        If ToolTip1.Active = True Then
            ToolTip1.Hide(NotesTextBox)
        End If
    End Sub

    ''' <summary>
    ''' Checks a single From address typed in a TextBox and returns it through email. Text
    ''' containing ";" is rejected, since only one sender is allowed. Text with "@" is used as typed
    ''' after trimming; any other text is treated as a directory name and resolved to an address.
    ''' Whatever results must also pass IsValidMailAddress. Blank or invalid input shows a tip and
    ''' returns False.
    ''' </summary>
    Private Function ValidateFromAddressText(ByVal tobeChecked As TextBox, ByRef email As String) As Boolean

        Dim objvalidate As Pelvera.DirectoryServices.ActiveDirectory
        Dim res As Boolean = False

        Try
            If Not String.IsNullOrEmpty(tobeChecked.Text.Trim()) Then

                If tobeChecked.Text.Contains(";") Then
                    email = String.Empty
                ElseIf tobeChecked.Text.Contains("@") Then
                    email = tobeChecked.Text.Trim()
                Else
                    objvalidate = New ActiveDirectory("NTFS Security Manager", String.Empty, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                    objvalidate.GetEMailAddressForADObjects(tobeChecked.Text.Trim(), email)
                End If

                If (Not IsValidMailAddress(email)) Then
                    email = String.Empty
                End If

                ' A valid result is assumed at first and then withdrawn if the address came out
                ' empty, whether from a failed lookup or a failed format check.
                res = True
                If String.IsNullOrEmpty(email) Then
                    mGlob.ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", tobeChecked, "E-mail", ToolTipIcon.Info)
                    mGlob.ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", tobeChecked, "E-mail", ToolTipIcon.Info)
                    res = False
                End If

            Else
                mGlob.ShowTip(ToolTip1, "Enter a value for From address.", tobeChecked, "E-mail", ToolTipIcon.Info)
                mGlob.ShowTip(ToolTip1, "Enter a value for From address.", tobeChecked, "E-mail", ToolTipIcon.Info)
                res = False
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "GetFromAddress")
            res = False
        Finally
            ' The result is set in Finally, so an exception returns the False set in the Catch
            ' block.
            ValidateFromAddressText = res
        End Try


    End Function

    ''' <summary>
    ''' Works the same way as ValidateFromAddressText, but takes a RichTextBox, so both kinds of
    ''' control get the same rules and tips.
    ''' </summary>
    Private Function ValidateFromAddressRich(ByVal tobeChecked As RichTextBox, ByRef email As String) As Boolean

        Dim objvalidate As Pelvera.DirectoryServices.ActiveDirectory
        Dim res As Boolean = False

        Try
            If Not String.IsNullOrEmpty(tobeChecked.Text.Trim()) Then

                If tobeChecked.Text.Contains(";") Then
                    email = String.Empty
                ElseIf tobeChecked.Text.Contains("@") Then
                    email = tobeChecked.Text.Trim()
                Else
                    objvalidate = New ActiveDirectory("NTFS Security Manager", String.Empty, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True))
                    objvalidate.GetEMailAddressForADObjects(tobeChecked.Text.Trim(), email)
                End If

                If (Not IsValidMailAddress(email)) Then
                    email = String.Empty
                End If

                res = True
                If String.IsNullOrEmpty(email) Then
                    mGlob.ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", tobeChecked, "E-mail", ToolTipIcon.Info)
                    mGlob.ShowTip(ToolTip1, "Enter a valid From address in someone@example.com format.", tobeChecked, "E-mail", ToolTipIcon.Info)
                    res = False
                End If

            Else
                mGlob.ShowTip(ToolTip1, "Enter a value for From address.", tobeChecked, "E-mail", ToolTipIcon.Info)
                mGlob.ShowTip(ToolTip1, "Enter a value for From address.", tobeChecked, "E-mail", ToolTipIcon.Info)
                res = False
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "GetFromAddress")
            res = False
        Finally
            ValidateFromAddressRich = res
        End Try


    End Function


    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean

        Dim res As Boolean = False
        Dim arrSplit() As String = {}

        Try

            If (Not String.IsNullOrEmpty(EmailAddress)) Then

                EmailAddress = EmailAddress.Trim()

                ' Exit Function inside Try still runs the Finally block, which returns the res
                ' value of False.
                If (Not EmailAddress.Contains("@")) Then Exit Function
                If (EmailAddress.StartsWith(".")) Then Exit Function
                If (EmailAddress.EndsWith(".")) Then Exit Function
                If (EmailAddress.Contains("..")) Then Exit Function
                If (EmailAddress.StartsWith("@")) Then Exit Function
                If (EmailAddress.EndsWith("@")) Then Exit Function

                arrSplit = EmailAddress.Split("@")

                ' An upper bound above 1 means more than one "@" was found.
                If arrSplit.GetUpperBound(0) > 1 Then Exit Function
                ' arrSplit(1) is always present here, because the address was already shown to
                ' contain an "@" that is not at either end.
                If (Not arrSplit(1).Contains(".")) Then Exit Function
                If (arrSplit(1).StartsWith("-")) Then Exit Function
                If (arrSplit(0).EndsWith(".")) Then Exit Function

                res = True

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "IsValidMailaddress")
            res = False
        Finally
            IsValidMailAddress = res
        End Try

    End Function

    ''' <summary>
    ''' Returns True for the fixed group names used as top-level tree nodes, so callers can tell
    ''' category nodes from report nodes. If an error occurs, the function returns its default of
    ''' False.
    ''' </summary>
    Public Function IsRootNode(ByVal name As String) As Boolean

        Try

            Select Case name
                Case "Domain Reports", "Domains", "Server Reports", "Users and Groups", "Policies", "Events", "Services", "Shares and Resources"
                    IsRootNode = True
                Case Else
                    IsRootNode = False
            End Select

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "IsRootNode")
        End Try

    End Function

    ''' <summary>
    ''' Covers only the three group names that GetReportCategory can also return: "Domains", "Users
    ''' and Groups" and "Shares and Resources".
    ''' </summary>
    Public Function IsRootNode_Builtin(ByVal name As String) As Boolean

        Try

            Select Case name
                Case "Domains", "Users and Groups", "Shares and Resources"
                    IsRootNode_Builtin = True
                Case Else
                    IsRootNode_Builtin = False
            End Select

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerExport", "IsRootNode_Builtin")
        End Try

    End Function

End Class
End Namespace
