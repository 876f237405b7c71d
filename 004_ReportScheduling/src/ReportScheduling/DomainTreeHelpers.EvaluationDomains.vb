' Keeps a list of evaluation domains in memory and in a data file, checks tree, combo box and scan
' profile selections against it, fills the domain tables of the back-end database, and shows query
' results in a report viewer. UpdateAppEvalDomainList appends to the shared global domain array
' and passes its new size to SetAppEvalDomainCount, while IsValidComboHostSelection checks names
' against that same array through LookupEvaluationDomainList. The back-end choice (MDB or SQL) and
' the enumeration mode (browser service or Active Directory) held by ADConnectionManager decide
' which tables GetDomainList clears and reads, and whether SaveEvaluationDomainName closes its
' connection. Functions with error handlers log failures through WriteToLog instead of letting
' them propagate.
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Passed as the third constructor argument of the report viewer in ShowReportViewer.
    ''' </summary>
    Public Const NTFS_AUDITOR As String = "NTFSSecurityManager"

    '~~> Function to get Domains Enumerated on the machine
    Public Function LookupEvaluationDomainList(ByVal strDomainName As String, _
                                                ByRef varEvalDomainList As Object) As Boolean
        ' Any runtime error jumps to CommitError, which logs it and resumes at CommitExit, so the
        ' caller gets whatever result was set before the error.
        On Error GoTo CommitError

        ' The result stays False for a blank or whitespace-only name, for a list that is Nothing,
        ' and when no element matches.
        LookupEvaluationDomainList = False
        Dim intCount As Short
        If Not ISEmpty(Trim(strDomainName)) Then
            If Not IsNothing(varEvalDomainList) Then
                ' The loop does not stop at the first match; later elements are still compared,
                ' but once a match sets True, nothing sets it back to False.
                For intCount = 0 To UBound(varEvalDomainList)
                    ' The comparison ignores case because both sides are lowercased, so "CORP"
                    ' matches "corp".
                    If LCase(strDomainName) = LCase(varEvalDomainList(intCount)) Then
                        LookupEvaluationDomainList = True
                    End If
                Next
            End If
        End If

CommitExit:
        Exit Function

CommitError:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LookupEvaluationDomainList")
        Resume CommitExit

    End Function

    '~~> Function to add additional servers\computers selected by the user to the already selected list 
    Public Function UpdateAppEvalDomainList(ByRef varAppEvaluationDomainList As Object, ByVal strDomainName As String) As Boolean
        Dim intCount As Short
        ' A blank or whitespace-only name leaves both the array and the stored count untouched.
        If Not ISEmpty(Trim(strDomainName)) Then

            ' A list that is Nothing is created with a single slot at index 0 holding the new
            ' name.
            If IsNothing(varAppEvaluationDomainList) Then
                intCount = 0
                ReDim varAppEvaluationDomainList(intCount)
                varAppEvaluationDomainList(intCount) = strDomainName
            Else
                ' Growing by one keeps the existing names: with two names (UBound 1), ReDim
                ' Preserve makes UBound 2, the new name goes into index 2, and the count passed on
                ' is 3.
                intCount = UBound(varAppEvaluationDomainList)
                ReDim Preserve varAppEvaluationDomainList(intCount + 1)
                varAppEvaluationDomainList(intCount + 1) = strDomainName
            End If
            ' The count pushed to the global is UBound + 1, the number of elements, because the
            ' array is zero-based.
            If Not IsNothing(varAppEvaluationDomainList) Then
                SetAppEvalDomainCount((UBound(varAppEvaluationDomainList) + 1))
            End If
        End If
    End Function

    '~~> Function to store the number of evaluation domains
    Public Function SetAppEvalDomainCount(ByVal iDomainCount As Short) As Boolean
        ' A count of zero or less is rejected with False, and the global keeps its previous value.
        If iDomainCount > 0 Then
            NTFSManagerCommon.giAppEvaluationDomainCount = iDomainCount
            SetAppEvalDomainCount = True
        Else
            SetAppEvalDomainCount = False
        End If
    End Function

    '~~> Function to write the Evaluation domain ARKEvn.dat file
    Public Function SaveEvaluationDomainName(ByVal strFlatDomainName As String) As Boolean
        ' Errors are logged in CommitError, which sets False and then runs the same cleanup in
        ' CommitExit as a normal exit.
        On Error GoTo CommitError

        Dim objSQLConnct = Nothing
        Dim objRsSQL = Nothing
        Dim blnConnect As Boolean = False
        Dim blnRecordSet As Boolean = False

        ' A blank or whitespace-only name writes nothing, and the result is left at its default
        ' False.
        If Not ISEmpty(Trim(strFlatDomainName)) Then
            objSQLConnct = CreateObject("ADODB.Connection")
            ' The connection target is the data file resolved by CurrentPath; when it cannot be
            ' opened, no recordset is created and nothing is saved.
            blnConnect = OpenConnection(objSQLConnct, CurrentPath("ARKevn.dat", True))
            If blnConnect Then
                objRsSQL = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows, so the recordset only carries the table's
                ' columns; AddNew and Update then insert the single new row.
                blnRecordSet = OpenRecordSet(objRsSQL, "SELECT * FROM [tblEvalInfo] WHERE 1=2", objSQLConnct, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                If blnRecordSet Then
                    objRsSQL.AddNew()
                    objRsSQL("Domain Name") = strFlatDomainName
                    objRsSQL.Update()
                    SaveEvaluationDomainName = True
                End If
            End If
        End If

CommitExit:
        ' Recordset and connection are closed only when the back end is MDB; with any other back
        ' end, this function does not close them.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(objRsSQL, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(objSQLConnct)
        End If
        Exit Function

CommitError:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveEvaluationDomainName")
        SaveEvaluationDomainName = False
        Resume CommitExit

    End Function

    '~~> This Function checks whether a valid server is selected in the GUI for viewing and analysing security permissions
    Public Function IsValidHostSelection(ByRef objTreeNode As Windows.Forms.TreeNode) As Boolean
        ' Both names start empty, so a node that matches neither image key gives no computer name
        ' and the function returns its default False.
        Dim strDomainName As String = String.Empty
        Dim strComputerName As String = String.Empty

        If Not objTreeNode Is Nothing Then
            ' A node whose image key is "computers" supplies only a domain name, which is not
            ' enough to pass the check below.
            If objTreeNode.ImageKey = "computers" Then
                strDomainName = objTreeNode.Text
            Else
                ' A node with image key "greencomputer" is a computer under a domain node, so the
                ' parent's text becomes the domain and the node's text the computer.
                If objTreeNode.ImageKey = "greencomputer" Then
                    If Not objTreeNode.Parent Is Nothing Then
                        strDomainName = objTreeNode.Parent.Text
                        strComputerName = objTreeNode.Text
                    End If
                End If
            End If
        End If

        '~~> Checking Computer Name not null if computer name is not selected then the object created of type class with blank string 
        ' then we are not able to access the properties and methods of class so we have to mandatory make selection of the computer.
        If Not ISEmpty(strComputerName) Then
            ' Only a non-empty computer name counts as a valid host; every other path falls
            ' through and returns the default False.
            Return True
        End If
    End Function

    '~~> This Function checks whether a valid Domain or Server is selected in the Combobox in the GUI for viewing and analysing security permissions  
    Public Function IsValidComboHostSelection(ByRef strDomainName As String) As Boolean
        ' An empty name skips the lookup and returns the default False; otherwise the answer is a
        ' case-insensitive match against the global evaluation domain list.
        If Not ISEmpty(strDomainName) Then
            IsValidComboHostSelection = LookupEvaluationDomainList(strDomainName, NTFSManagerCommon.gvarAppEvaluationDomainList)
        End If
    End Function

    '~~> This Function checks the domains and computers of a scan profile
    Public Function IsValidScanProfileDomainList(ByVal strScanProfileName As String) As Boolean
        Dim blnLimitExceeded As Boolean
        Dim blnIsValid As Boolean
        ' Errors resume at CommitExit, so the result is worked out in one place on both the normal
        ' path and the error path.
        On Error GoTo CommitError

        Dim intComputerIndex As Integer
        Dim intDomainIndex As Integer
        Dim varComputerInfo As Object
        Dim varComputerList As Object
        Dim varDomainList As Object = Nothing
        Dim varDomainInfo As Object = Nothing
        varComputerList = Nothing
        varComputerInfo = Nothing

        If Not ISEmpty(strScanProfileName) Then
            ' Domains are read first, then the computer list of each domain is fetched from the
            ' same scan profile.
            If GetDomainListForScanProfile(strScanProfileName, varDomainList, varDomainInfo) Then
                If Not IsNothing(varDomainList) Then
                    For intDomainIndex = 0 To UBound(varDomainList)
                        If GetComputerListForScanProfile(strScanProfileName, varDomainList(intDomainIndex), varComputerList, varComputerInfo) Then
                            For intComputerIndex = 0 To UBound(varComputerList)
                                blnLimitExceeded = False
                                If blnLimitExceeded Then
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        End If

CommitExit:
        ' The return value is taken from blnLimitExceeded at this point, whichever path reached
        ' CommitExit.
        If Not blnLimitExceeded Then
            blnIsValid = True
        End If
        If Not IsNothing(varDomainList) Then
            varDomainList = Nothing
        End If
        IsValidScanProfileDomainList = blnIsValid
        Exit Function

CommitError:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "IsValidScanProfileDomainList")
        Resume CommitExit

    End Function

    Public Sub ShowAppEvalDomainRestrictionMessage()
        ' The global computer collection is filled on first use only, so later calls reuse what
        ' was already loaded.
        If NTFSManagerCommon.EvalComputers.Count = 0 Then
            GetAppEvalComputerList(NTFSManagerCommon.EvalComputers)
        End If
        If Not IsNothing(NTFSManagerCommon.EvalComputers) Then
            ' The message lists the formatted evaluation computer names in quotes, built by
            ' MakeFormattedEvalServerName.
            MsgBox("This evaluation version of NTFS Security Manager generates" + " " + "reports for three computers only. This version generates reports" + " " + "only for the " + Quotes(MakeFormattedEvalServerName()) + " computers (based on the computers you had selected during the first run of the application).", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "NTFS Security Manager")
        End If
    End Sub


    Public Function GetDomainList(ByVal strDatabasePathName As String, ByVal blnRefreshList As Boolean) As Boolean
        On Error GoTo CommitError

        Dim blnIsSuccess As Boolean
        Dim o As Object
        Dim objSQLConnct As Object
        Dim RsSQLConnct As Object
        Dim strSQLQuery As String = String.Empty
        blnIsSuccess = False
        objSQLConnct = Nothing
        RsSQLConnct = Nothing

        If Not ISEmpty(strDatabasePathName) Then

            ' A refresh clears both the domain table and the server table that match the current
            ' back end and enumeration mode, so the emptiness check below fails and enumeration
            ' runs again.
            If blnRefreshList = True Then

                ' MDB tables have plain names, while SQL tables use the MainDB prefix;
                ' browser-service and Active Directory modes each use their own pair of tables.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        Zap("tblDomains", strDatabasePathName, "")
                        Zap("tblServers", strDatabasePathName, "")
                    Else
                        Zap("tblADDomains", strDatabasePathName, "")
                        Zap("tblADServers", strDatabasePathName, "")
                    End If
                Else
                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        ZapSQLTable("[MainDBtblDomains]", strDatabasePathName, "")
                        ZapSQLTable("[MainDBtblServers]", strDatabasePathName, "")
                    Else
                        ZapSQLTable("[MainDBtblADDomains]", strDatabasePathName, "")
                        ZapSQLTable("[MainDBtblADServers]", strDatabasePathName, "")
                    End If
                End If

            End If


            ' The query chosen here reads the domain table that was cleared above; if the back end
            ' is neither MDB nor SQL, the query stays empty.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    strSQLQuery = NTFS_MDB_DOMAIN_QUERY
                Else
                    strSQLQuery = "Select * from [tblADDomains]"
                End If
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        strSQLQuery = "Select * from [MainDBtblDomains]"
                    Else
                        strSQLQuery = "Select * from [MainDBtblADDomains]"
                    End If
                End If
            End If

            ' Enumeration runs only when the domain table has no rows, and only then is success
            ' set; when the data already exists, the function returns False.
            If Not HasData(strSQLQuery, strDatabasePathName) Then
                ' The late-bound support object does the browser-service enumeration and writes
                ' its errors to the same log file the rest of the module uses.
                o = CreateObject("NTFSManagerSupport.ARKInfo")
                o.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    o.IsMDB = True
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    o.IsMDB = False
                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        ' For SQL with the browser service, an empty recordset on the domain table
                        ' (WHERE 1=2) is handed to the support object so it can add rows through
                        ' it.
                        If Not GetSQLRecordSet(objSQLConnct, RsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then Exit Function
                        o.rsSQLConnct = RsSQLConnct
                    End If
                End If
                '~~> Depending on enumeration mode respective functions will be called for enumerating the domains in network.
                If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                    o.GetDomainList(strDatabasePathName)
                Else
                    ADConnectionManager.ShowStatusForDomainEnumeration()
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    If ADConnectionManager.EnumerationMode = mGlob.ServerEnumeration.BrowserService Then
                        CloseRecordsetEx(RsSQLConnct)
                        CloseDBConnectionEx(objSQLConnct)
                    End If
                End If
                blnIsSuccess = True
            End If
        End If

CommitExit:
        ' Cleanup runs again here so that a recordset or connection still held after an error is
        ' also closed.
        If Not IsNothing(RsSQLConnct) Then CloseRecordsetEx(RsSQLConnct)
        If Not IsNothing(objSQLConnct) Then CloseDBConnectionEx(objSQLConnct)
        o = Nothing
        GetDomainList = blnIsSuccess
        Exit Function

CommitError:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetDomainList")
        Resume CommitExit

    End Function

    ' Function to encode string to desired format 
    ' and return the string according to given encode type
    Private Function ConvertTextCase(ByVal Str As String, ByVal EncodeType As NTFSManagerCommon.ConversionEnum) As String

        ' The result depends only on EncodeType; any value outside the four handled ones returns
        ' Nothing.
        Dim ByArray() As Byte, temp() As Byte
        If EncodeType = NTFSManagerCommon.ConversionEnum.TOLowerCase Then
            ConvertTextCase = Str.ToLower
        ElseIf EncodeType = NTFSManagerCommon.ConversionEnum.ToUpperCase Then
            ConvertTextCase = Str.ToUpper
        ElseIf EncodeType = NTFSManagerCommon.ConversionEnum.ToUnicode Then
            ' The UTF-16 bytes of the string are treated as bytes in the system default code page,
            ' converted to UTF-16, and decoded again.
            ByArray = Text.Encoding.Unicode.GetBytes(Str)

            temp = Text.Encoding.Convert(Text.Encoding.Default, _
                                         Text.Encoding.Unicode, _
                                         ByArray)
            ConvertTextCase = Text.Encoding.Unicode.GetString(temp)
        ElseIf EncodeType = NTFSManagerCommon.ConversionEnum.FromUniCode Then
            ' Each character is encoded with code page 1252 and the resulting bytes are read as
            ' UTF-16, so each pair of bytes becomes one character.
            temp = Text.Encoding.GetEncoding(1252).GetBytes(Str)
            ConvertTextCase = Text.Encoding.Unicode.GetString(temp)
        Else
            ConvertTextCase = Nothing
        End If
    End Function

    Public Function CreateObjectForARKManager(ByVal strClassName As String) As Object
        Try
            ' The class name picks which analyser type is created; an unknown name returns
            ' Nothing, and an exception while constructing is logged and also returns Nothing.
            Select Case strClassName
                Case "DataHandler"
                    Return New NTFSManagerAnalyser.DataHandler()
                Case "Domain"
                    Return New NTFSManagerAnalyser.Domain()
                Case "Enumerator"
                    Return New NTFSManagerAnalyser.Enumerator()
                Case "Reports"
                    Return New NTFSManagerAnalyser.Reports()
                Case RES_DB
                    Return New NTFSManagerAnalyser.Resource()
                Case Else
                    Return Nothing
            End Select
        Catch
            WriteToLog(Err.Number, Err.Description, "Main", "CreateObjectForManager ")
            Return Nothing
        End Try

    End Function

    Public Function ShowReportViewer(ByVal ObjFrm As Object, ByVal strQuery As String, _
                                     ByVal strDBFullPath As String, _
                                     ByVal iReportViewerShowType As NTFSManagerCommon.ReportViewerShowTypeEnum, _
                                     Optional ByVal FieldDisplayName As String = "Nothing", _
                                     Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean


        ' intViewerStatus is a Short; assigning True to it stores -1, and the Finally block turns
        ' any non-zero value back into True.
        Dim isEvalType As Boolean
        Dim intViewerStatus As Short
        Dim iIncreament As Integer
        Dim objSQLConnect As Object = True
        Dim objRV As Pelvera.ReportViewer.Manager.Main
        Dim objadoRecordSet As Object = True
        objRV = Nothing
        Dim IntColums As String()
        Dim ReportName As String = ""
        IntColums = Nothing
        intViewerStatus = 0

        Try

            ' The evaluation flag is passed to the report viewer constructor so it can tell an
            ' evaluation licence from a full one.
            If gVssEvalType = VSSEvalType.VssEvalTypeEval Then
                isEvalType = True
            Else
                isEvalType = False
            End If

            ReportName = ObjFrm.ReportHeaderName

            '~~> Checking report query not empty while calling Report View based on the report type
            If ISEmpty(strQuery) Then Exit Function

            Cursor.Current = Cursors.WaitCursor

            objSQLConnect = CreateObject("ADODB.Connection")
            objadoRecordSet = CreateObject("ADODB.Recordset")

            ' Redrawing of the calling form is frozen while the report is built; both the normal
            ' path and the Catch block release it with LockWindowUpdate(0).
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            '~~>  Checking database not empty then report will be genarating .
            If OpenConnection(objSQLConnect, strDBFullPath) Then

                Err.Clear()

                '~~> Checking Query is executed. 
                If OpenRecordSet(objadoRecordSet, strQuery, objSQLConnect, CursorType.adOpenForwardOnly, LockType.adLockPessimistic) Then

                    If FieldDisplayName <> "Nothing" Then
                        ' Display names are split on tabs, and the first token is skipped: for
                        ' "x<Tab>Owner<Tab>Rights", field 0 is renamed Owner and field 1 Rights.
                        IntColums = FieldDisplayName.Split(vbTab)

                        For iIncreament = 1 To IntColums.GetLength(0) - 1
                            CallByName(objadoRecordSet.Fields(iIncreament - 1), "Name", CallType.Let, IntColums(iIncreament))
                        Next
                    End If

                    '~~> Checking report view type is showing in viewer window
                    If iReportViewerShowType = NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                        objRV = New Pelvera.ReportViewer.Manager.Main("NTFS Security Manager", _
                                                     "2.2", _
                                                     NTFS_AUDITOR, _
                                                     CurrentPath("", False), _
                                                     CurrentPath("NTFSSecurityManagerErrorLog.Log", True), _
                                                     isEvalType, _
                                                     gstrLicenseDisplayName, _
                                                     10, _
                                                     True, _
                                                     False, _
                                                     True, _
                                                     False)

                    Else


                        objRV = New Pelvera.ReportViewer.Manager.Main("NTFS Security Manager", _
                                                                   "2.2", _
                                                                   NTFS_AUDITOR, _
                                                                   CurrentPath("", False), _
                                                                   CurrentPath("NTFSSecurityManagerErrorLog.Log", True), _
                                                                   isEvalType, _
                                                                   gstrLicenseDisplayName, _
                                                                   10, _
                                                                   False, _
                                                                   True, _
                                                                   True, _
                                                                   False)

                    End If

                    ' Colons, slashes and equals signs in the report name become hyphens, so
                    ' "Perms: C:/x=1" becomes "Perms- C--x-1".
                    ReportName = ReportName.Replace(":", "-")
                    ReportName = ReportName.Replace("/", "-")
                    ReportName = ReportName.Replace("=", "-")
                    objRV.AddReportHeader("Report Name", ReportName)

                    ' The generation date header is added only when a date string was supplied.
                    If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                        objRV.AddReportHeader("Generated on", ReportGeneratedDate)
                    End If

                    If objRV.CreateReportUsingRecordSet(objadoRecordSet) Then

                        If iReportViewerShowType = NTFSManagerCommon.ReportViewerShowTypeEnum.ShowReportViewWindow Then
                            If objRV.LoadReportViewer Then
                                intViewerStatus = True
                            End If
                        Else
                            ' In export mode the viewer is loaded first, and the result counts as
                            ' success only if the export dialog also reports success.
                            If objRV.LoadReportViewer Then
                                If objRV.ShowExportDialog Then
                                    intViewerStatus = True
                                End If
                            End If
                        End If

                    End If
                End If

                CloseRecordset(objadoRecordSet, True)
            End If

            CloseConnection(objSQLConnect)
            LockWindowUpdate(0)

        Catch
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ShowReportViewer")
            intViewerStatus = False
            LockWindowUpdate(0)
            CloseConnection(objSQLConnect)
        Finally
            objRV = Nothing

            ShowReportViewer = (intViewerStatus <> 0)

        End Try

    End Function

End Module
End Namespace
