' Reads and writes small status and settings records in the back-end database, and drives the
' startup wizard and domain tree from them. At each call the code chooses between an ADO
' file-database path and a SQL path by checking ADConnectionManager.BackEndDatabase.
' GetReportCollectionDate builds a status query for one resource kind and passes it to
' GetReportStatusWithTableName, which returns the status and date through ByRef arguments.
' MakeForcedRefresh can then turn that date into a prompt that sets refresh flags. The startup
' pair reads and writes the "Startup" row of the custom property table, and
' StartupHelpers.GObj_DataHandler supplies the shared host, domain, interactive flag and database
' names.
Imports NTFSManagerCommon

Namespace ReportScheduling
    Partial Module DomainTreeHelpers

        ''' <summary>
        ''' Runs strQuery, which is expected to select ReportStatus and ReportDate, against
        ''' Astr_DbName and maps the first row to readable text. No row gives "NotCollected" with
        ''' the date text "Not Collected". Code "C" gives "Canceled" and code "D" gives "Done", each
        ''' with that row's ReportDate. Any other code leaves both ByRef outputs as the caller
        ''' passed them. The return value is whatever ReportStatus holds at the end, so a caller may
        ''' use either. Example: a first row of ("D", d) sets ReportStatus to "Done" and
        ''' ReportGeneratedDate to d.
        ''' </summary>
        Public Function GetReportStatusWithTableName(ByRef strQuery As String, ByVal Astr_DbName As String, ByRef ReportGeneratedDate As String, ByRef ReportStatus As String) As String
            Dim AObj_Cnn As Object = Nothing
            Dim AObj_Rs As Object = Nothing
            Dim gResult As String = (String.Empty)
            Dim lngErr As Integer = 0
            Dim strErrMsg As String = String.Empty

            Try
                ' On the file-database path the connection is opened directly from a Jet OLE DB
                ' provider string plus the file path. Otherwise the shared helper opens the SQL
                ' database by name.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    AObj_Cnn = CreateObject("ADODB.Connection")
                    AObj_Rs = CreateObject("ADODB.Recordset")
                    AObj_Cnn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
                Else
                    OpenDBConnectionEx(AObj_Cnn, Astr_DbName)
                End If

                ' State is nonzero only when the connection is open, so a failed open skips the
                ' query and leaves both outputs untouched.
                If AObj_Cnn.State Then

                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' A forward-only, read-only cursor is enough because only the first row is
                        ' ever read.
                        AObj_Rs.Open(strQuery, AObj_Cnn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        OpenRecordsetEx(AObj_Cnn, AObj_Rs, strQuery)
                    End If

                    If AObj_Rs.State Then


                        ' Only the current (first) row is inspected; if several rows match, the
                        ' rest are ignored.
                        If AObj_Rs.EOF Then
                            ReportStatus = "NotCollected"
                            ReportGeneratedDate = "Not Collected"
                        ElseIf AObj_Rs("ReportStatus").Value = "C" Then
                            ReportStatus = "Canceled"
                            ReportGeneratedDate = AObj_Rs("ReportDate").Value
                        ElseIf AObj_Rs("ReportStatus").Value = "D" Then
                            ReportStatus = "Done"
                            ReportGeneratedDate = AObj_Rs("ReportDate").Value
                        End If

                    End If

                End If

            Catch ex As Exception
                lngErr = Err.Number
                strErrMsg = Err.Description
                ' Errors with this one code are not written to the log, but ReportStatus still
                ' becomes "Error" on the next line.
                If lngErr <> -2147467259 Then
                    mGlob.WriteToLog(lngErr, strErrMsg, "modGlob", "GetReportStatusWithTableName")
                End If
                ReportStatus = "Error"
            Finally
                ' Every exit, including failures, leaves the wait cursor set. It then closes the
                ' recordset before the connection, and closes each one only if it is still open.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                If AObj_Rs IsNot Nothing Then
                    If AObj_Rs.State Then
                        AObj_Rs.Close()
                    End If
                End If
                If AObj_Cnn IsNot Nothing Then
                    If AObj_Cnn.State Then
                        AObj_Cnn.Close()
                    End If
                End If
                AObj_Cnn = Nothing
                AObj_Rs = Nothing
            End Try

            Return ReportStatus

        End Function

        ''' <summary>
        ''' Chooses the table and the Src key from strResource. "Resources-Folders" and
        ''' "Resources-Files" look up the host prefixed with two backslashes in the Resources
        ''' database. "Domains-Shares" looks up the current domain in the Domains database. The file
        ''' database uses tblStatus, while SQL uses the prefixed status tables. Example:
        ''' "Resources-Files" with host SRV1 queries Src "\\SRV1" and ReportName "Files". An
        ''' unrecognised strResource runs no query, so the result depends only on the Status value
        ''' passed in.
        ''' </summary>
        Public Function GetReportCollectionDate(ByVal strResource As String, ByRef ReportGenerated As String, ByRef Status As String) As Boolean
            Dim strQuery As String = String.Empty
            Try
                If strResource = "Resources-Folders" Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' The Src and ReportName values are built straight into the SQL text
                        ' rather than passed as parameters.
                        strQuery = "Select ReportStatus,ReportDate from tblStatus Where Src=" + Quotes("\\" & StartupHelpers.GObj_DataHandler.GStr_Host) + " And ReportName = " + Quotes("Folders")
                    Else
                        strQuery = "Select ReportStatus,ReportDate from [ResourcetblStatus] Where Src=" + Quotes("\\" & StartupHelpers.GObj_DataHandler.GStr_Host) + " And ReportName = " + Quotes("Folders")
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Resources"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                    Else
                        GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Resources"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                    End If
                ElseIf strResource = "Resources-Files" Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        strQuery = "Select ReportStatus,ReportDate from tblStatus Where Src=" + Quotes("\\" & StartupHelpers.GObj_DataHandler.GStr_Host) + " And ReportName = " + Quotes("Files")
                    Else
                        strQuery = "Select ReportStatus,ReportDate from [ResourcetblStatus] Where Src=" + Quotes("\\" & StartupHelpers.GObj_DataHandler.GStr_Host) + " And ReportName = " + Quotes("Files")
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Resources"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                    Else
                        GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Resources"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Resources")), ReportGenerated, Status)
                    End If
                ElseIf strResource = "Domains-Shares" Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        strQuery = "Select ReportStatus,ReportDate from tblStatus Where Src=" + Quotes(StartupHelpers.GObj_DataHandler.GStr_Domain) + " And ReportName = " + Quotes("Shares")
                    Else
                        strQuery = "Select ReportStatus,ReportDate from [DomtblStatus] Where Src=" + Quotes(StartupHelpers.GObj_DataHandler.GStr_Domain) + " And ReportName = " + Quotes("Shares")
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Domains"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Domains")), ReportGenerated, Status)
                    Else
                        GetReportStatusWithTableName(strQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, StartupHelpers.GObj_DataHandler.DbName("Domains"), StartupHelpers.GObj_DataHandler.SingleSQLDbName("Domains")), ReportGenerated, Status)
                    End If
                End If
                ' Any status other than "Error" counts as success, including "NotCollected". An
                ' exception raised before this line leaves the function at its default False.
                GetReportCollectionDate = (Status <> "Error")
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetReportCollectionDate")
            End Try
        End Function

        ''' <summary>
        ''' Asks the user only in interactive mode ("Y") and only when a date text is present. A Yes
        ''' answer sets both ShowDialog and blnForced to True. A No answer, or any skipped case,
        ''' leaves them as passed in and never resets them to False.
        ''' </summary>
        Public Sub MakeForcedRefresh(ByVal ReportGeneratedDate As String, ByRef ShowDialog As Boolean, ByRef blnForced As Boolean)
            Dim MyDate As Date
            Dim formattedDate As String = String.Empty
            Dim MyReturn As New DialogResult
            Try
                If StartupHelpers.GObj_DataHandler.GStr_Interactive = "Y" Then
                    If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                        ' A date text that CDate cannot parse raises an error. The error is logged
                        ' and no prompt is shown.
                        MyDate = CDate(ReportGeneratedDate)
                        formattedDate = MyDate.ToString("dd MMM, yyyy, hh:mm:ss tt")
                        MyReturn = MessageBox.Show("The report has been collected on " + formattedDate + ". Do you want to refresh the report?", "NTFS Security Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If MyReturn = Windows.Forms.DialogResult.Yes Then
                            ShowDialog = True
                            blnForced = True
                        End If
                    End If
                End If
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "MakeForcedRefresh")
            End Try
        End Sub

        ''' <summary>
        ''' Reads every row of the custom property table in the Filter database and copies the value
        ''' of the row named "Startup" into strShowActionPane. If several such rows exist, the last
        ''' one read wins. strAutoHideMode is never written. Returns True only if at least one row
        ''' was read. A failed open, an empty table or an error gives False, and strShowActionPane
        ''' keeps its incoming value when no "Startup" row exists.
        ''' </summary>
        Public Function GetStartupWizardSetting(Optional ByRef strShowActionPane As String = "", Optional ByRef strAutoHideMode As String = "") As Boolean
            Dim blnIsTable As Boolean
            Dim BobjCnn As Object = Nothing
            Dim BobjRs As Object = Nothing
            Dim BError As Boolean = False
            Dim OpenRecordsetBool As Boolean = False
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    BobjCnn = CreateObject("ADODB.Connection")
                    BobjRs = CreateObject("ADODB.Recordset")
                    ' BError holds the result of the open: True means the connection succeeded,
                    ' and only then is the table queried.
                    BError = OpenConnection(BobjCnn, StartupHelpers.GObj_DataHandler.DbName("Filter"))
                Else
                    BError = OpenDBConnectionEx(BobjCnn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter"))
                End If
                If BError Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        OpenRecordsetBool = OpenRecordSet(BobjRs, "Select * from tblCustomPropertySettings", BobjCnn, CursorType.adOpenDynamic, LockType.adLockPessimistic)
                    Else
                        ' On SQL the table name is built by placing the Filter resource prefix
                        ' from GetTableResName in front of tblCustomPropertySettings.
                        OpenRecordsetBool = OpenRecordsetEx(BobjCnn, BobjRs, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings]")
                    End If
                    If OpenRecordsetBool Then
                        While Not BobjRs.EOF
                            Select Case BobjRs("Property Name").Value
                                Case "Startup"
                                    strShowActionPane = BobjRs("Property Value").Value
                            End Select
                            BobjRs.MoveNext()
                            ' Set inside the loop, so it becomes True only once at least one row
                            ' has been read.
                            blnIsTable = True
                        End While
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                            CloseRecordset(BobjRs, True)
                        Else
                            CloseRecordsetEx(BobjRs)
                        End If
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseConnection(BobjCnn)
                    Else
                        CloseDBConnectionEx(BobjCnn)
                    End If
                End If
                GetStartupWizardSetting = blnIsTable
            Catch objError As Exception
                GetStartupWizardSetting = False
            Finally
                ' The Finally block runs the back-end-specific close for the recordset and then
                ' the connection on every path, which covers errors raised after the open.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseRecordset(BobjRs, True)
                Else
                    CloseRecordsetEx(BobjRs)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(BobjCnn)
                Else
                    CloseDBConnectionEx(BobjCnn)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Writes "Y" or "N" into the Property Value of the "Startup" row, which is the value
        ''' GetStartupWizardSetting reads back. The statement is an UPDATE only, so if no such row
        ''' exists nothing is changed and no row is added.
        ''' </summary>
        Public Sub SetStartupWizardVisibleSetting(ByRef blnActionPaneAlertSetting As Boolean)
            Dim objCon As Object = Nothing
            Dim objRs As Object = Nothing
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objCon = CreateObject("ADODB.Connection")
                    objRs = CreateObject("ADODB.Recordset")
                    If (OpenConnection(objCon, StartupHelpers.GObj_DataHandler.DbName("Filter"))) Then
                        objCon.Execute("Update tblCustomPropertySettings set [Property Value] = '" + IIf(blnActionPaneAlertSetting, "Y", "N") + "' WHERE [Property Name] = 'Startup'")
                        CloseConnection(objCon)
                    End If
                Else
                    If OpenDBConnectionEx(objCon, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter")) Then
                        objCon.Execute("Update [" + StartupHelpers.GObj_DataHandler.GetTableResName("Filter") + "tblCustomPropertySettings] set [Property Value] = '" + IIf(blnActionPaneAlertSetting, "Y", "N") + "' WHERE [Property Name] = 'Startup'")
                        CloseDBConnectionEx(objCon)
                    End If
                End If
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetStartupWizardVisibleSetting")
            Finally
                CloseRecordset(objRs, True)
                CloseConnection(objCon)
            End Try
        End Sub

        ''' <summary>
        ''' Opens the startup wizard modally with the node tagged "enumeration" preselected,
        ''' ignoring strNodeName. Nothing happens if the wizard is already visible.
        ''' </summary>
        Public Sub ShowEnumerationSettings(ByVal strNodeName As String)
            Try
                If Not My.Forms.frmStartupWizard.Visible Then
                    My.Forms.frmStartupWizard.ToSelectNodeTag = "enumeration"
                    My.Forms.frmStartupWizard.ShowDialog()
                    ' Clearing the default form instance after the dialog closes makes the next
                    ' access create a fresh wizard.
                    My.Forms.frmStartupWizard = Nothing
                End If
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowEnumerationSettings")
            End Try
        End Sub

        ''' <summary>
        ''' Does the same as ShowEnumerationSettings, but preselects the node named by strNodeName.
        ''' </summary>
        Public Sub ShowDatabaseSettings(ByVal strNodeName As String)
            Try
                If Not My.Forms.frmStartupWizard.Visible Then
                    My.Forms.frmStartupWizard.ToSelectNodeTag = strNodeName
                    My.Forms.frmStartupWizard.ShowDialog()
                    My.Forms.frmStartupWizard = Nothing
                End If
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowDatabaseSettings")
            End Try
        End Sub

        ''' <summary>
        ''' Runs Zap on the domain scan profile list table and then adds one row holding
        ''' strProfileName. The file path uses the NTFSManagerInfo.src file, and SQL uses a database
        ''' whose name is built from this computer's name.
        ''' </summary>
        Public Sub SetDomainProfileStatus(ByVal strProfileName As String)
            Dim objCon As Object = Nothing
            Dim objRs As Object = Nothing
            Dim strQuery As String = String.Empty
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objCon = CreateObject("ADODB.Connection")
                    objRs = CreateObject("ADODB.Recordset")
                    Zap("[tblDomainScanProfileList]", mGlob.CurrentPath("NTFSManagerInfo.src", True), "")
                    If (OpenConnection(objCon, mGlob.CurrentPath("NTFSManagerInfo.src", True))) Then
                        ' The condition 1=2 returns no rows. The recordset is opened empty only to
                        ' supply the table's columns for AddNew.
                        strQuery = "Select * from [tblDomainScanProfileList] where 1=2"
                        If (OpenRecordSet(objRs, strQuery, objCon, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)) Then
                            objRs.AddNew()
                            objRs("Profile Name") = strProfileName
                            objRs.Update()
                        End If
                        CloseRecordset(objRs, True)
                    End If
                    CloseConnection(objCon)
                Else
                    ZapSQLTable("[InfotblDomainScanProfileList]", "NTFSSecurityManager-" + My.Computer.Name, "")
                    If (OpenDBConnectionEx(objCon, "NTFSSecurityManager-" + My.Computer.Name)) Then
                        strQuery = "Select * from [InfotblDomainScanProfileList] where 1=2"
                        If (OpenRecordsetEx(objCon, objRs, strQuery)) Then
                            objRs.AddNew()
                            objRs("Profile Name") = strProfileName
                            objRs.Update()
                        End If
                        CloseRecordsetEx(objRs)
                    End If
                    CloseDBConnectionEx(objCon)
                End If
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetDomainProfileStatus")
            End Try
        End Sub

        ''' <summary>
        ''' Loads the profile's domain list through DomainProfile and adds one node per domain,
        ''' using AStr_SelPict as its image. With ABWithRoot the node goes under the tree's first
        ''' root node; otherwise it goes at the top level. Returns True even when an error is
        ''' logged, so the result does not signal failure.
        ''' </summary>
        Public Function GetSavedProfileDomains(ByVal strprofileName As String, ByRef ATree As System.Windows.Forms.TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String) As Boolean
            On Error GoTo L1
            Dim strDomainList As New List(Of String)
            Dim objNode As TreeNode
            Dim oCP As New NTFSManagerDomainScanner.DomainProfile
            GetSavedProfileDomains = True
            oCP.Initialize(mGlob.CurrentPath("", False), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "")
            oCP.GetProfileDomainList(strprofileName, strDomainList)
            For Each strDomainName As String In strDomainList
                If ABWithRoot Then
                    ' ABWithRoot requires ATree to already have a node at index 0. Without one,
                    ' the error jumps to L1 and the remaining domains are skipped.
                    objNode = ATree.Nodes.Item(0).Nodes.Add("", strDomainName, AStr_SelPict, AStr_SelPict)
                Else
                    objNode = ATree.Nodes.Add("", strDomainName, AStr_SelPict, AStr_SelPict)
                End If
                If Not (ABOnlyDomains) Then
                    If Not (objNode.Nodes.ContainsKey("Searching computers...")) Then
                        ' The placeholder child gives the domain node an expand marker so its
                        ' computers can be listed later.
                        objNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                    End If
                    ' In the computer chooser form the node Name gets a "D" prefix, so domain CORP
                    ' becomes "DCORP". In domains-only mode the Name equals the text.
                    If (ATree.FindForm.Name = "frmChooseComputers") Then
                        objNode.Name = "D" & objNode.Text
                    End If
                Else
                    objNode.Name = objNode.Text
                End If
            Next
L0:
            Exit Function
' Logs the error and then resumes at L0 to exit. Domains that come after the failing one are not
' added.
L1:
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetSavedProfileDomains")
            Resume L0
        End Function

    End Module
End Namespace
