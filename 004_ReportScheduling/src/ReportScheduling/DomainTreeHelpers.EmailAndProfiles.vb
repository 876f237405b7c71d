' Emails report data through a mailer dialog, gathers the computers of a scan profile, reads the
' host input settings stored for a scheduled report, and manages the saved account profiles shown
' in combo boxes. EmailReportViewerDataEX runs a query against either an OLE DB file or SQL
' Server, renames the result columns, adds header lines and hands the table to the mailer dialog.
' EmailReportViewerDataEXForPermissionData repeats the header and dialog steps with a table the
' caller has already filled. Both read the last sender and SMTP server before building the mailer
' and store them back after Success or Cancel. LoadSavedAccountProfiles fills a combo through
' GetSavedAccountProfiles, CreateAccountProfile reloads that combo and then selects the new name,
' and EditAccountProfile opens the editor only after IsSavedAccountProfileExists finds the name.
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerDomainScanner

Namespace ReportScheduling
Partial Module DomainTreeHelpers

#Region "DECLARATIONS"

    ''' <summary>
    ''' File name of the saved user profile database, resolved through CurrentPath when the back end
    ''' is an MDB file (see IsSavedAccountProfileExists).
    ''' </summary>
    Public Const ENTERPRISE_USER_PROFILE_DATABASE As String = "SavedUserProfile.dat"
    ''' <summary>
    ''' Placeholder text put into the profile combo, with item data -1, when no saved account
    ''' profile is found.
    ''' </summary>
    Public Const EMPTY_PROFILE As String = "<No Profile found.>"

#End Region

#Region "GENERAL FUNCTIONS"

    '   Purpose           :   To Send the current report using EMail 
    '   Inputs            :   strQuery  --> SQL Query name 
    '                         strDBFullPath  --> Database Full path 
    '                         FieldDisplayName --> Contains the Fieldname and Field values seperated by comma
    '   Outputs           :   None 
    '   Function calls    :   None 
    '   Date Created      :   14/11/08
    '   Date Modified     :   

    Public Function EmailReportViewerDataEX(ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean

        ' Returns True only when the mailer dialog reports Success. Every other path, including an
        ' empty query, a failed connection or any exception, ends with False, because the return
        ' value is set in the Finally block from blnSuccess.
        Dim blnSuccess As Boolean, blnTrial As Boolean, strErrorMessage As String
        Dim intRet As Short, blnResult As Boolean
        Dim lngCount As Integer, arrFieldDisplayName() As String
        Dim vRetVal As Object, strFile As String
        Dim objAdp As System.Data.OleDb.OleDbDataAdapter
        Dim objCon As System.Data.OleDb.OleDbConnection = Nothing
        objAdp = Nothing
        Dim GobjConString As SqlClient.SqlConnection = Nothing
        Dim GobjAdap As SqlClient.SqlDataAdapter = Nothing
        Dim strPreviousServer As String = String.Empty
        Dim strPreviousFrom As String = String.Empty
        Dim strQueryParams As String = ""
        Dim Ds As DataSet = Nothing
        Dim vOptPreview As Object = Nothing
        Dim mParentForm As Object = New Object()
        Dim Mailer As Pelvera.DirectoryServices.Mailer     'Object for Maile page
        Try

            ' An evaluation licence sets blnTrial, which is passed to the mailer constructor.
            If NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeEval Then
                blnTrial = True
            Else
                blnTrial = False
            End If
            Dim ReportHeaderName As String = "" 'strMailViewerreportName
            ' ObjFrm is typed Object, so ReportHeaderName and Handle are resolved at run time. A
            ' form without those members raises an exception, which the Catch logs before the
            ' function returns False.
            ReportHeaderName = ObjFrm.ReportHeaderName
            ' Leaving here still runs the Finally block, which sets the result to False and calls
            ' LockWindowUpdate(0).
            If ISEmpty(strQuery) Then Exit Function
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Freezes redraw of the calling form while data loads. It is released before the
            ' dialog opens and again in Finally, so error paths also unlock the window.
            LockWindowUpdate(ObjFrm.Handle.ToInt32())
            If (isregistryreport = True) Then
                ' Registry report names of 50 or more characters are cut to their first 48
                ' characters. A 50-character name and a 70-character name both end up 48
                ' characters long.
                If (ReportHeaderName.Length >= 50) Then
                    NTFSManagerCommon.mGlob.WriteToLog(0, "Report name is longer than 50 characters and has been truncated", "NTFSMANAGER-Main-mGlob", "cmdSend_Click")
                    ReportHeaderName = ReportHeaderName.Substring(0, 48)
                End If
            End If
            ' Characters not allowed in Windows file names become "_". A "<" or ">" is matched
            ' on its own.
            If (ReportHeaderName.Contains("/") = True) Or (ReportHeaderName.Contains("\") = True) Or (ReportHeaderName.Contains("|") = True) Or (ReportHeaderName.Contains("<") = True) Or (ReportHeaderName.Contains(">") = True) Or (ReportHeaderName.Contains("*") = True) Or (ReportHeaderName.Contains("?") = True) Or (ReportHeaderName.Contains(":") = True) Or (ReportHeaderName.Contains(ControlChars.Quote) = True) Then
                ' Each Replace changes nothing when its character is absent, so running all nine
                ' is harmless once any one character matched.
                ReportHeaderName = ReportHeaderName.Replace("/", "_")
                ReportHeaderName = ReportHeaderName.Replace("\", "_")
                ReportHeaderName = ReportHeaderName.Replace("|", "_")
                ReportHeaderName = ReportHeaderName.Replace("<", "_")
                ReportHeaderName = ReportHeaderName.Replace(">", "_")
                ReportHeaderName = ReportHeaderName.Replace("*", "_")
                ReportHeaderName = ReportHeaderName.Replace("?", "_")
                ReportHeaderName = ReportHeaderName.Replace(":", "_")
                ReportHeaderName = ReportHeaderName.Replace(ControlChars.Quote, "_")

            End If
            ' Fills the last-used sender address and SMTP server so the mailer opens prefilled.
            ' StoreConfigSettings writes them back after the dialog closes.
            Call GetPreviousSettings(strPreviousFrom, strPreviousServer)
            ' The mailer receives the sanitised report name, the application folder, the error log
            ' path, the trial flag and the previous sender settings. It must exist before headers
            ' are added below.
            Mailer = New Pelvera.DirectoryServices.Mailer("NTFS Security Manager", NTFS_AUDITOR, "2.2", ReportHeaderName, CurrentPath("", True), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), blnTrial, 10, strPreviousFrom, strPreviousServer)

            ' Permission reports always open OLE DB on strDBFullPath. Other reports choose by back
            ' end: an MDB opens OLE DB on that path, and SQL opens a SQL connection with an empty
            ' second argument. With any other back end blnResult stays False, Ds stays Nothing,
            ' and the dialog call further down throws into the Catch.
            If (IsPermissionReport = False) Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    blnResult = OpenOLEDBConnection(objCon, strDBFullPath)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                    blnResult = OpenSQLConnection(GobjConString, "")
                End If
            Else
                blnResult = OpenOLEDBConnection(objCon, strDBFullPath)
            End If
            If blnResult Then
                If (IsPermissionReport = False) Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        objAdp = New System.Data.OleDb.OleDbDataAdapter(strQuery, objCon)
                        Ds = New DataSet()
                        ' The table is named "ResultTable", and the column renaming and the dialog
                        ' call below look it up by that name.
                        objAdp.Fill(Ds, "ResultTable")
                    ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                        GobjAdap = New SqlClient.SqlDataAdapter(strQuery, GobjConString)
                        Ds = New DataSet()
                        GobjAdap.Fill(Ds, "ResultTable")

                    End If
                Else
                    objAdp = New System.Data.OleDb.OleDbDataAdapter(strQuery, objCon)
                    Ds = New DataSet()
                    objAdp.Fill(Ds, "ResultTable")
                End If

                ' The filled DataSet no longer needs its connection, so the SQL connection is
                ' closed here. OLE DB connections stay open until the shared close after this
                ' block.
                If (IsPermissionReport = False) Then
                    If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                        GobjAdap = Nothing
                        Call CloseSQLConnection(GobjConString, True)
                    End If

                End If


                ' Names are split on tab characters and element 0 is skipped, so element i renames
                ' column i-1. For example, "x<TAB>User<TAB>Rights" renames columns 0 and 1 to User
                ' and Rights. More names than columns throws, and the function returns False.
                If Not ISEmpty(FieldDisplayName) Then
                    arrFieldDisplayName = FieldDisplayName.Split(ControlChars.Tab)
                    For lngCount = 1 To arrFieldDisplayName.GetLength(0) - 1
                        Ds.Tables("ResultTable").Columns(lngCount - 1).ColumnName = arrFieldDisplayName(lngCount)
                    Next
                End If

                ' ":" and "/" were already turned into "_" above, so in practice only "=" still
                ' changes here, becoming "-" in the header text.
                ReportHeaderName = ReportHeaderName.Replace(":", "-")
                ReportHeaderName = ReportHeaderName.Replace("/", "-")
                ReportHeaderName = ReportHeaderName.Replace("=", "-")
                Mailer.AddReportHeader("Report Name", ReportHeaderName)
                ' The "Generated on" line is added only when the caller passed a non-empty date.
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    Mailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                ' The defaults are the literal text "Nothing", not the Nothing value. The block
                ' runs unless both arguments are still that text. A non-empty domain then wins
                ' over the host, so domain "" with host "SRV1" adds a "Server " line showing SRV1.
                If (Not String.IsNullOrEmpty(strDomainName)) Or (Not String.IsNullOrEmpty(strHostName)) Then
                    If (strDomainName <> "Nothing") Or (strHostName <> "Nothing") Then
                        If (strDomainName <> "") Then
                            Mailer.AddReportHeader("Domain ", strDomainName)
                        Else
                            Mailer.AddReportHeader("Server ", strHostName)
                        End If

                    End If
                End If
            End If
            ' Closes the OLE DB connection under the same condition that opened it.
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Or IsPermissionReport = True) Then
                Call CloseOLEDBConnection(objCon)
            End If
            LockWindowUpdate(0)
            ' Shows the dialog modally with the result table and returns a status code compared
            ' against the mailer's status values.
            Dim intResp As Integer = Mailer.ShowEmailDialog(Ds.Tables("ResultTable"))
            ' The sender and SMTP server are stored on Success and also on Cancel, provided a From
            ' address was entered, so the next email opens with them.
            If intResp = Pelvera.DirectoryServices.EMailStaus.Success Or intResp = Pelvera.DirectoryServices.EMailStaus.Cancel Then
                If Not String.IsNullOrEmpty(Mailer.FromAddress) Then
                    Call StoreConfigSettings(Mailer.SMTPServerName, Mailer.FromAddress)
                End If
            End If
            If intResp = Pelvera.DirectoryServices.EMailStaus.Success Then blnSuccess = True

        Catch ex As Exception
            ' The error is logged from the Err object. Either connection may still be open if the
            ' exception hit during open or fill, so both are closed here.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "EmailReportViewerDataEx")
            blnSuccess = False
            If objCon IsNot Nothing Then Call CloseOLEDBConnection(objCon)
            If GobjConString IsNot Nothing Then Call CloseSQLConnection(GobjConString, True)
        Finally
            Mailer = Nothing
            ' Setting the result in Finally covers the early exit and the Catch path alike.
            EmailReportViewerDataEX = IIf(blnSuccess = True, True, False)
            Ds = Nothing
            ' Unlocks the window a second time so no path leaves the form frozen.
            LockWindowUpdate(0)

        End Try
    End Function


    '   Purpose           :   To Send the current report using EMail for Permission Report
    '   Inputs            :   DtResultTable  --> Table holding the report data
    '                         FieldDisplayName --> Contains the Fieldname and Field values seperated by comma
    '   Outputs           :   None 
    '   Function calls    :   None 
    '   Date Created      :   14/11/08
    '   Date Modified     :   

    Public Function EmailReportViewerDataEXForPermissionData(ByVal ObjFrm As Object, ByVal DtResultTable As System.Data.DataTable, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean

        ' Takes a table the caller has already filled and sends it through the same name cleanup,
        ' header and dialog steps as EmailReportViewerDataEX, without opening any connection. It
        ' returns True only when the dialog reports Success.
        Dim blnSuccess As Boolean, blnTrial As Boolean, strErrorMessage As String
        Dim intRet As Short, blnResult As Boolean
        Dim lngCount As Integer
        Dim vRetVal As Object, strFile As String
        Dim strPreviousServer As String = String.Empty
        Dim strPreviousFrom As String = String.Empty
        Dim strQueryParams As String = ""
        Dim Ds As DataSet = Nothing
        Dim vOptPreview As Object = Nothing
        Dim mParentForm As Object = New Object()
        Dim mailer As Pelvera.DirectoryServices.Mailer       'Object for Maile page
        Try

            If NTFSManagerCommon.mGlob.gVssEvalType = NTFSManagerCommon.mGlob.VSSEvalType.VssEvalTypeEval Then
                blnTrial = True
            Else
                blnTrial = False
            End If
            Dim ReportHeaderName As String = ""
            ' Resolved at run time as in EmailReportViewerDataEX. No empty-query check exists
            ' here, because no query is run.
            ReportHeaderName = ObjFrm.ReportHeaderName
            Cursor.Current = Windows.Forms.Cursors.WaitCursor
            LockWindowUpdate(ObjFrm.Handle.ToInt32())
            If (isregistryreport = True) Then
                If (ReportHeaderName.Length >= 50) Then
                    NTFSManagerCommon.mGlob.WriteToLog(0, "Report name is longer than 50 characters and has been truncated", "NTFSMANAGER-Main-mGlob", "cmdSend_Click")
                    ReportHeaderName = ReportHeaderName.Substring(0, 48)
                End If
            End If
            If (ReportHeaderName.Contains("/") = True) Or (ReportHeaderName.Contains("\") = True) Or (ReportHeaderName.Contains("|") = True) Or (ReportHeaderName.Contains("<") = True) Or (ReportHeaderName.Contains(">") = True) Or (ReportHeaderName.Contains("*") = True) Or (ReportHeaderName.Contains("?") = True) Or (ReportHeaderName.Contains(":") = True) Or (ReportHeaderName.Contains(ControlChars.Quote) = True) Then
                ReportHeaderName = ReportHeaderName.Replace("/", "_")
                ReportHeaderName = ReportHeaderName.Replace("\", "_")
                ReportHeaderName = ReportHeaderName.Replace("|", "_")
                ReportHeaderName = ReportHeaderName.Replace("<", "_")
                ReportHeaderName = ReportHeaderName.Replace(">", "_")
                ReportHeaderName = ReportHeaderName.Replace("*", "_")
                ReportHeaderName = ReportHeaderName.Replace("?", "_")
                ReportHeaderName = ReportHeaderName.Replace(":", "_")
                ReportHeaderName = ReportHeaderName.Replace(ControlChars.Quote, "_")

            End If
            Call GetPreviousSettings(strPreviousFrom, strPreviousServer)
            mailer = New Pelvera.DirectoryServices.Mailer("NTFS Security Manager", NTFS_AUDITOR, "2.2", ReportHeaderName, CurrentPath("", True), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), blnTrial, 10, strPreviousFrom, strPreviousServer)
            ' No data is loaded here, so the flag is forced True and the header block always runs.
            blnResult = True
            If blnResult Then


                ReportHeaderName = ReportHeaderName.Replace(":", "-")
                ReportHeaderName = ReportHeaderName.Replace("/", "-")
                ReportHeaderName = ReportHeaderName.Replace("=", "-")
                mailer.AddReportHeader("Report Name", ReportHeaderName)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    mailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                If (Not String.IsNullOrEmpty(strDomainName)) Or (Not String.IsNullOrEmpty(strHostName)) Then
                    If (strDomainName <> "Nothing") Or (strHostName <> "Nothing") Then
                        If (strDomainName <> "") Then
                            mailer.AddReportHeader("Domain ", strDomainName)
                        Else
                            mailer.AddReportHeader("Server ", strHostName)
                        End If

                    End If
                End If
            End If

            LockWindowUpdate(0)
            ' The caller's table goes to the dialog unchanged. Column names are whatever the
            ' caller gave it.
            Dim intResp As Integer = mailer.ShowEmailDialog(DtResultTable)
            If intResp = Pelvera.DirectoryServices.EMailStaus.Success Or intResp = Pelvera.DirectoryServices.EMailStaus.Cancel Then
                If Not String.IsNullOrEmpty(mailer.FromAddress) Then
                    Call StoreConfigSettings(mailer.SMTPServerName, mailer.FromAddress)
                End If
            End If
            ' Cancel still stores the sender settings above, but only Success makes the function
            ' return True.
            If intResp = Pelvera.DirectoryServices.EMailStaus.Success Then blnSuccess = True

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "EmailReportViewerDataExForPermissionData")
            blnSuccess = False
        Finally
            mailer = Nothing
            ' As in EmailReportViewerDataEX, the result comes from blnSuccess in Finally on every
            ' path.
            EmailReportViewerDataEXForPermissionData = IIf(blnSuccess = True, True, False)
            Ds = Nothing
            LockWindowUpdate(0)

        End Try
    End Function

    ''' <summary>
    ''' This function is used to get all the Computerlist in a particular Scan Profile
    ''' </summary>
    ''' <param name="profilename"></param>
    ''' <param name="computerlist"></param>
    ''' <remarks></remarks>
    Public Sub GetComputerListView(ByVal profilename As String, ByRef computerlist As List(Of String))
        ' Builds a list of unique computer names across every domain of the named scan profile,
        ' keeping the order in which each name is first seen. The list is cleared first, so a
        ' failed lookup leaves it empty, and errors are only logged.
        Dim ObjDomainList As New Object
        'Get the Domain List from GetDomainListForScanProfile function.
        Dim ObjComputerList As New Object
        Try
            computerlist.Clear()
            ' When this lookup returns False, no domain is visited and computerlist stays empty.
            If (GetDomainListForScanProfile(profilename, ObjDomainList, ObjComputerList)) Then
                If (ObjDomainList IsNot Nothing) Then
                    ' ObjDomainList is late-bound, and each element is read as a domain name
                    ' string.
                    For Each strDmnName As String In ObjDomainList
                        Dim ObjCompList As New Object
                        Dim objGrpList As New Object
                        ' Fills ObjCompList with the computers that this profile lists for one
                        ' domain.
                        Call GetComputerListForScanProfile(profilename, strDmnName, ObjCompList, objGrpList)
                        For Each strtempcomputer As String In ObjCompList
                            ' List.Contains compares case-sensitively, so "PC1" and "pc1" are both
                            ' kept, while a computer listed under two domains is kept once.
                            If Not computerlist.Contains(strtempcomputer) Then
                                computerlist.Add(strtempcomputer)
                            End If
                        Next
                    Next

                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetComputerListView")
        End Try
    End Sub


    Public Function GetReportHostInputOption_UserScanProfile(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As NTFSManagerCommon.ScanProfileTypeEnum) As Short
        ' Returns the Host Input Option of the step 2 row for the report, and fills the profile
        ' name and type through the ByRef arguments. With no matching row or on any error it
        ' returns 0, with the profile name Nothing and the type spTypeUnknown. The
        ' TempScheduleInfo database is read when called from a schedule, and the Schedule database
        ' otherwise.
        On Error GoTo L1
        Dim oConnection As Object = Nothing
        Dim oRecordSet As Object = Nothing
        ' The outputs are reset before any database work, so callers see the defaults if the
        ' lookup fails.
        strProfileName = Nothing
        ProfileType = NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown
        Dim strDBName As String
        If blnFromSchedule Then
            strDBName = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
        Else
            strDBName = StartupHelpers.GObj_DataHandler.DbName("Schedule")
        End If

        Dim strTableName As String = "[tblReportHostInputSettings]"
        Dim strCriteria As String

        ' The criteria match the report name at StepNumber 2. A non-empty task name adds a
        ' TaskName filter. If several rows still match, only the first from the forward-only,
        ' read-only cursor is used.
        strCriteria = " WHERE [Report Name] = " & Quotes(strReportName) & " and [StepNumber]=2"
        If Not ISEmpty(strTaskName) Then strCriteria = strCriteria & " And [TaskName] = " & Quotes(strTaskName)

        oConnection = CreateObject("ADODB.Connection")
        ' Defaults the return value to 0 before the connection is tried.
        GetReportHostInputOption_UserScanProfile = 0
        If OpenConnection(oConnection, strDBName) Then
            oRecordSet = CreateObject("ADODB.Recordset")
            If OpenRecordSet(oRecordSet, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTableName & strCriteria, oConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                If Not oRecordSet.EOF Then
                    ' Fields are read through late binding in this order. If a later field fails
                    ' to convert, the handler runs, and values already assigned stay in place.
                    GetReportHostInputOption_UserScanProfile = oRecordSet("Host Input Option").Value
                    strProfileName = oRecordSet("Profile Name").Value
                    ProfileType = oRecordSet("Profile Type").Value
                End If
                Call CloseRecordset(oRecordSet, True)
            End If
            Call CloseConnection(oConnection)
        End If
' Cleanup runs here on both paths. After success the recordset and connection were already closed
' above, so these calls repeat the close.
L0:
        Call CloseRecordset(oRecordSet, True)
        Call CloseConnection(oConnection)
        Exit Function

L1:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportHostInputOption_UserScanProfile")
        ' Resume clears the error and sends control to the cleanup at L0.
        Resume L0
    End Function

    '--------------------------------------------------------------------------------
    '   Function name   :   ShowAccountProfileMgr
    '   Purpose         :   Show account profile manager form - saving and editing 
    '                       account profile details
    '   Inputs          :   None
    '   Outputs         :   None
    '   Date            :   1/3/06
    '   Comments        :   None
    '   Modifications   :
    '--------------------------------------------------------------------------------

    Public Sub ShowAccountProfileMgr()
        Try

        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowAccountProfileMgr")
        Finally

        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    '   Function name   :   GetSavedAccountProfiles
    '   Purpose         :   Populate saved account profile details in combo box
    '   Inputs          :   lstAccountProfiles - to recive AccountProfiles
    '   Outputs         :   None
    '   Date            :   1/3/06
    '   Comments        :   None
    '   Modifications   :
    '--------------------------------------------------------------------------------------

    Public Function GetSavedAccountProfiles(ByRef lstAccountProfiles As List(Of String)) As Boolean
        ' Returns True only when at least one saved profile name was loaded into the list. The
        ' list is cleared first, and the result stays False if an exception occurs.
        GetSavedAccountProfiles = False
        Dim UP As New NTFSManagerDomainScanner.UserProfile
        Try
            lstAccountProfiles.Clear()
            With UP
                ' The profile reader needs the application path and the error log path set before
                ' GetSavedUserProfile is called.
                .AppPath = CurrentPath("", False)
                .ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            End With
            UP.GetSavedUserProfile(lstAccountProfiles)
            If lstAccountProfiles.Count > 0 Then GetSavedAccountProfiles = True Else GetSavedAccountProfiles = False
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedAccountProfiles")
        Finally
        End Try
    End Function

    '—————————————————————————————————————————————————————————————————————————————
    '   Function name	:	LoadSavedAccountProfiles
    '   Purpose			:	Populate combo box with SavedAccount Profiles
    '   Inputs			:	objComboBox   --> Reference of VB6.ComboBox to 
    '									populate profiles
    '   Outputs			:	
    '   Function calls	:	GetSavedAccountProfiles
    '   Date Created	:	
    '   Date Modified	:   1/3/06
    ' 						
    '—————————————————————————————————————————————————————————————————————————————
    Public Sub LoadSavedAccountProfiles(ByRef objComboBox As ComboBox)
        ' Rebuilds the combo from scratch. With profiles A and B it becomes "--Select a
        ' Profile--", A, B. With none it holds only EMPTY_PROFILE. Both placeholder entries carry
        ' item data -1, and index 0 is selected in Finally.
        Dim lstSavedAccountProfiles As New List(Of String)
        Dim lngCount As Integer = 0
        Dim lngId As Long = 0
        Dim strProfileName As String
        ' The wait cursor is set before the Try, and Finally restores it even when loading fails.
        Cursor.Current = Cursors.WaitCursor
        Try

            objComboBox.Items.Clear()
            If GetSavedAccountProfiles(lstSavedAccountProfiles) Then    ''Check whether at least one profile exists
                objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("--Select a Profile--", -1))
                If lstSavedAccountProfiles.Count > 0 Then
                    For Each strProfileName In lstSavedAccountProfiles
                        objComboBox.Items.Add(strProfileName)
                    Next
                End If
            Else
                '' If no profiles are available, add the default "<No Profile found.>" text  
                objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(EMPTY_PROFILE, -1))
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedAccountProfiles")
        Finally
            ''Load the first item as default if there are items in combo
            If objComboBox.Items.Count > 0 Then objComboBox.SelectedIndex = 0
            ' Restores the normal cursor after the combo is rebuilt or loading has failed.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    '   Function name   :   CreateAccountProfile
    '   Purpose         :   Show User profile form to create new profile
    '   Inputs          :   objCombo - reference of combo box 
    '   Outputs         :   Account profile name
    '   Date            :   6/3//06
    '   Comments        :   None
    '   Modifications   :
    '--------------------------------------------------------------------------------------
    Public Sub CreateAccountProfile(ByVal objCombo As ComboBox)
        ' Opens the profile creation UI through UserProfile, then reloads the combo and selects
        ' the newly created name. If no name comes back, or it is not found, the selection stays
        ' on index 0, which LoadSavedAccountProfiles set.
        Dim UserProfileobj As UserProfile
        Dim strProfileName As String = String.Empty
        Try
            UserProfileobj = New UserProfile
            With UserProfileobj
                .AppPath = CurrentPath("", False)
                .ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            End With
            ' strProfileName is passed so the creator can return the new name through it. It stays
            ' empty when nothing is returned.
            Call UserProfileobj.CreateNewAccountProfile(strProfileName)
            UserProfileobj = Nothing
            ' Reloading clears and refills the combo, so the new profile is searched for only
            ' after this call.
            LoadSavedAccountProfiles(objCombo)
            If objCombo.Items.Count > 0 Then
                Dim IndexFound As Long
                If Not String.IsNullOrEmpty(strProfileName) Then
                    ' FindStringExact matches the whole item text, ignoring case, and returns -1
                    ' when no item matches. In that case the current selection is kept.
                    IndexFound = objCombo.FindStringExact(strProfileName)
                    If IndexFound >= 0 Then objCombo.SelectedIndex = IndexFound
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CreateAccountProfile")
        Finally
        End Try
    End Sub

    '--------------------------------------------------------------------------------------
    '   Function name   :   EditAccountProfile
    '   Purpose         :   Show User profile form to edit an existing profile
    '   Inputs          :   StrProfileName - ProfileName to be edited 
    '   Outputs         :   Boolean - True - Profile namename edited successfully
    '                                 False - Profile failed to update
    '   Date            :   6/3/06
    '   Comments        :   None
    '   Modifications   :
    '--------------------------------------------------------------------------------------
    Public Function EditAccountProfile(ByVal StrProfileName As String)
        ' Declared without a return type, so it returns an Object holding the Boolean. The result
        ' is True only when the profile is stored and EditExistingProfile reports success. A
        ' missing profile, a failed edit or an exception gives False.
        Dim mUserProfileobj As UserProfile
        Dim blnResult As Boolean = False
        Try
            mUserProfileobj = New UserProfile
            With mUserProfileobj
                .AppPath = CurrentPath("", False)
                .ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            End With
            ' The existence check runs first, so the editor is never opened for a name that is not
            ' saved.
            If IsSavedAccountProfileExists(StrProfileName) = True Then
                If mUserProfileobj.EditExistingProfile(StrProfileName) = True Then
                    blnResult = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "EditAccountProfile")
        Finally
        End Try
        Return blnResult
    End Function

    '——————————————————————————————————————————————————————————
    '   Function name	:	IsSavedAccountProfileExists
    '   Purpose			:	Check whether an account profile is saved
    '   Inputs			:	strProfileName     		-	Profile Name
    '   Outputs			:	True if the profile exists
    '   Date Created	:	1/3/06
    '   Date Modified	:	
    '——————————————————————————————————————————————————————————
    Private Function IsSavedAccountProfileExists(ByVal StrProfileName As String) As Boolean
        ' Looks the name up in the saved-profile table of the current back end. An MDB back end
        ' uses the profile database file beside the application. SQL uses a database named from
        ' the machine name, so machine WS01 gives "NTFSSecurityManager-WS01". Any non-zero count
        ' returns True, and exceptions leave False.
        IsSavedAccountProfileExists = False
        Dim strEnterprisedb As String = String.Empty
        Dim strCriteria As String = String.Empty
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                strEnterprisedb = CurrentPath(ENTERPRISE_USER_PROFILE_DATABASE, True)
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                strEnterprisedb = "NTFSSecurityManager-" & My.Computer.Name
            End If

            ' The criteria compare [Profile Name] with the name wrapped by Quotes, so only that
            ' one profile is counted.
            strCriteria = "[Profile Name]=" & Quotes(StrProfileName)
            If GetRecordCount("[SCPRUSERtblUserSavedProfiles]", strEnterprisedb, strCriteria) <> 0 Then
                IsSavedAccountProfileExists = True
            Else
                IsSavedAccountProfileExists = False
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "IsSavedAccountProfileExists")
        Finally
        End Try
    End Function

#End Region

End Module
End Namespace
