' Keeps the domain scan profile state and the evaluation computer list that other screens read.
' Saved domain names come from a DomainProfile object and fill a TreeView. The applied profile
' lives in one table, held either in the MDB file or in the SQL database, depending on
' ADConnectionManager.BackEndDatabase; GetConfigOptions sets that value, so the profile helpers
' follow whatever it last chose. Evaluation computers are stored as server/domain rows in
' ARKevn.dat, and GetAppEvalComputerList loads them into the shared
' NTFSManagerCommon.EvalComputers dictionary, which the lookup and formatting helpers then read.
' Errors are logged through WriteToLog and turned into False or empty results rather than raised.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers



#Region "Domain Scan Profile API"

    ''' <summary>
    ''' Adds one node per saved domain name, either as roots or, when blnAppend is True, as children
    ''' of the first existing root. That path needs tvw to already have a node at index 0; otherwise
    ''' the error handler logs the failure and returns False, and any nodes added before the failure
    ''' stay in the tree.
    ''' </summary>
    Private Function PopulateDomainTree(ByVal path As String, ByRef tvw As TreeView, ByRef blnExpand As Boolean, ByRef blnAppend As Boolean, ByRef strImageKey As String) As Boolean
        On Error GoTo errhandler
        ' ## Populates the given nodeless treeview with saved domain names.

        'Create a string object to store the domain names from XML.
        Dim DomainListFromXML As List(Of String) = New List(Of String)
        ' The result starts as True, and only the error handler changes it, so an empty domain
        ' list still counts as success.
        PopulateDomainTree = True


        Dim tdomainNode As TreeNode

        Dim dprofile As NTFSManagerDomainScanner.DomainProfile = New NTFSManagerDomainScanner.DomainProfile()
        ' The scanner is pointed at the application folder and its error log before the domain
        ' list is read.
        dprofile.Initialize(CurrentPath("", False), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "")
        dprofile.GetProfileDomainList(path, DomainListFromXML)

        For Each sValue As String In DomainListFromXML
            'Creates a root node with the domain name
            If blnAppend Then
                ' Nodes are added with an empty key, so a node's Name stays empty unless one of
                ' the branches below sets it.
                tdomainNode = tvw.Nodes(0).Nodes.Add("", sValue, strImageKey, strImageKey)
            Else
                tdomainNode = tvw.Nodes.Add("", sValue, strImageKey, strImageKey)
            End If

            ' When blnExpand is False, the node is left collapsed with a placeholder child. When
            ' it is True, the node is only named after its text.
            If Not blnExpand Then
                'Domain Node of the treeview is populated with dummy 
                'node to draw expand button of collapsed node. Dummy node will
                'be replaced with the real data in treeview_beforeexpand
                'event
                If Not tdomainNode.Nodes.ContainsKey("Searching computers...") Then

                    ' The placeholder key and text match, so the ContainsKey test above keeps a
                    ' node from getting two placeholders.
                    tdomainNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                End If

                ' Only the computer-chooser form prefixes the name with "D". For a domain "CORP",
                ' Name becomes "DCORP" there and stays empty on any other form.
                If tvw.FindForm().Name = "frmChooseComputers" Then
                    tdomainNode.Name = "D" & tdomainNode.Text
                End If
            Else
                tdomainNode.Name = tdomainNode.Text
            End If

        Next

exitfunc:
        Exit Function
errhandler:
        ' The log entry carries a routine name that differs from this function's name.
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetSavedProfileDomainsEx")
        PopulateDomainTree = False
        Resume exitfunc

    End Function

    ''' <summary>
    ''' Shows the apply dialog, which can change strProfileName through the ByRef argument. When a
    ''' non-empty name comes back, it is recorded as the applied profile and the tree view is
    ''' refreshed. An empty name leaves everything untouched.
    ''' </summary>
    Public Function ApplyDomainProfile(ByRef strProfileName As String, Optional ByVal blnCustomRefresh As Boolean = False) As Boolean

        ' ## Applies a domain profile

        Try
            Dim dprofile As NTFSManagerDomainScanner.DomainProfile = New NTFSManagerDomainScanner.DomainProfile()
            dprofile.Initialize(CurrentPath("", False), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), "")
            dprofile.ShowDomainProfileDialogForApply(strProfileName)
            dprofile = Nothing

            ' An empty or Nothing name is taken to mean no profile was chosen in the dialog.
            If Not String.IsNullOrEmpty(strProfileName) Then
                Call SetDomainProfileStatus(strProfileName)
                'Refresh us if not specified.
                If Not blnCustomRefresh Then
                    RefreshData(116, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ApplyDomainProfile")
        End Try

    End Function

    ''' <summary>
    ''' Empties the profile table in whichever back end is active, so GetDomainProfileStatus will
    ''' then find no rows and report that no profile is applied.
    ''' </summary>
    Public Sub ClearDomainProfile(Optional ByVal blnCustomRefresh As Boolean = False)

        ' ## Clears any existing domain profiles and marks the profile status as none.

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("[tblDomainScanProfileList]", CurrentPath("NTFSManagerInfo.src", True), "")
            Else
                ' On SQL the table lives in a per-machine database named from this computer's
                ' name, for example "NTFSSecurityManager-PC01".
                ZapSQLTable("[InfotblDomainScanProfileList]", "NTFSSecurityManager-" & _
                            My.Computer.Name, "")
            End If

            'Refresh us if not specified.

            If Not blnCustomRefresh Then
                ' This is the same RefreshData call ApplyDomainProfile makes, so clearing and
                ' applying redraw the same view.
                RefreshData(116, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ClearDomainProfile")
        End Try

    End Sub

    ''' <summary>
    ''' For ProfileName "Weekly" the label reads "Applied profile - [Weekly]". Any exception while
    ''' setting the text is ignored without logging.
    ''' </summary>
    Public Sub SetAppliedProfileStatus(ByVal ProfileName As String, ByRef tslStatus As ToolStripLabel)

        ' ## Used to set the status of the currently applied domain scan profile to
        ' the toolbar and form handlers

        Try
            If Not String.IsNullOrEmpty(ProfileName) Then
                tslStatus.Text = "Applied profile - " & "[" & ProfileName & "]"
            Else
                tslStatus.Text = "No profile applied"
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads every row of the profile table. It returns True if at least one row exists and leaves
    ''' the last row's "Profile Name" in strProfileName. With no rows it returns False, and
    ''' strProfileName keeps whatever the caller passed in.
    ''' </summary>
    Public Function GetDomainProfileStatus(ByRef strProfileName As String) As Boolean

        ' ## Used to test if the user has currently applied a profile.
        ' If the status is true, then the profile name is returned ByRef in strProfileName.

        Dim conn As Object = Nothing
        Dim rsDomainScanProfile As Object = Nothing
        Dim booRecSet As Boolean = False
        Dim blnConn As Boolean = False

        ' Both the MDB and SQL paths share one Try block, so its Finally runs on every exit,
        ' including the Exit Function below and the case where no connection opened.
        Try
            'Open the sequence file.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                conn = CreateObject("ADODB.Connection")
                rsDomainScanProfile = CreateObject("ADODB.Recordset")
                blnConn = OpenConnection(conn, CurrentPath("NTFSManagerInfo.src", True))
            Else
                blnConn = OpenDBConnectionEx(conn, "NTFSSecurityManager-" & _
                                My.Computer.Name)
            End If

            If blnConn Then

                'Execute ! !
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    booRecSet = OpenRecordSet(rsDomainScanProfile, "Select * from [tblDomainScanProfileList]", conn, CursorType.adOpenDynamic, LockType.adLockPessimistic)
                Else
                    booRecSet = OpenRecordsetEx(conn, rsDomainScanProfile, "Select * from [InfotblDomainScanProfileList]")
                End If
                If booRecSet Then
                    ' Each row overwrites strProfileName, so with rows "A" then "B" the caller
                    ' receives "B".
                    Do While Not rsDomainScanProfile.EOF
                        'Get the profile name
                        strProfileName = rsDomainScanProfile("Profile Name").Value
                        rsDomainScanProfile.MoveNext()
                        GetDomainProfileStatus = True
                    Loop

                    'Close rs and conn and clean up
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(rsDomainScanProfile, True)
                    Else
                        CloseRecordsetEx(rsDomainScanProfile)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(conn)
                Else
                    CloseDBConnectionEx(conn)
                End If
            End If
            ' Exit Function inside Try still runs the Finally block, so the close calls there also
            ' run after the ones just made.
            Exit Function

        Catch ex As Exception
            GetDomainProfileStatus = False
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetDomainProfileStatus")
        Finally
            'Close rs and conn and clean up
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(rsDomainScanProfile, True)
            Else
                CloseRecordsetEx(rsDomainScanProfile)
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(conn)
            Else
                CloseDBConnectionEx(conn)
            End If
        End Try

    End Function

#End Region


#Region "Code To Save Evaluation Computers name to ARKevn.dat file "

    ''' <summary>
    ''' Rewrites the evaluation computer table from EvalComputers: each key becomes "Server Name"
    ''' and its value becomes "Domain Name". The result is True once at least one row is written.
    ''' </summary>
    Public Function SaveEvaluationComputersName(ByVal EvalComputers As Dictionary(Of String, String)) As Boolean
        On Error GoTo errhandler
        Dim ConnectADOM As Object = Nothing
        Dim rsADOM As Object = Nothing
        Dim booRecSet As Boolean = False
        Dim Servname As String = String.Empty
        Dim keyComputer As String
        Dim varComputerList As String
        Dim blnConn As Boolean = False


        'Zap the object
        Zap("tblEvalComputerInfo", CurrentPathNew("ARKevn.dat", True), "")
        'Open the sequence file.

        If EvalComputers.Count > 0 Then

            ConnectADOM = CreateObject("ADODB.Connection")
            blnConn = OpenConnection(ConnectADOM, CurrentPathNew("ARKevn.dat", True))

            If blnConn Then
                rsADOM = CreateObject("ADODB.Recordset")
                ' The WHERE 1=2 filter opens an empty recordset with the table's columns, so
                ' AddNew can insert rows without reading existing data.
                booRecSet = OpenRecordSet(rsADOM, "SELECT * FROM [tblEvalComputerInfo] WHERE 1=2", ConnectADOM, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)

                For Each keyComputer In EvalComputers.Keys

                    EvalComputers.TryGetValue(keyComputer, varComputerList)

                    ' If the recordset failed to open, the loop still walks every key but writes
                    ' nothing, and the result stays False.
                    If booRecSet Then
                        rsADOM.AddNew()

                        rsADOM("Domain Name") = varComputerList
                        rsADOM("Server Name") = keyComputer
                        rsADOM.Update()
                        SaveEvaluationComputersName = True
                    End If

                Next
            End If

        End If

' Cleanup is tied to the MDB back-end setting, even though this routine always opens the MDB-style
' file connection.
exitfunc:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsADOM, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(ConnectADOM)
        End If
        Exit Function

errhandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveEvaluationComputersName")
        SaveEvaluationComputersName = False

        Resume exitfunc
    End Function

    ''' <summary>
    ''' Fills varEvaluationDomainList with a one-element array holding the first row's "Domain Name"
    ''' from tblEvalInfo. An empty table leaves it Nothing and still returns True, so callers must
    ''' check the array as well as the result.
    ''' </summary>
    Public Function GetAppEvalDomainList(ByRef varEvaluationDomainList As Object) As Boolean
        On Error GoTo errhandler

        Dim ConnectADOM As Object = Nothing
        Dim rsADOM As Object = Nothing
        Dim booRecSet As Boolean = False
        Dim iRowCount As Short
        Dim blnConn As Boolean = False
        Dim RetVal As Boolean

        RetVal = False
        ' Any incoming value is dropped first, so a failed open never leaves stale data in the
        ' caller's variable.
        If Not IsNothing(varEvaluationDomainList) Then
            varEvaluationDomainList = Nothing
        End If
        ConnectADOM = CreateObject("ADODB.Connection")
        blnConn = OpenConnection(ConnectADOM, CurrentPath("ARKevn.dat", True))

        If blnConn Then
            rsADOM = CreateObject("ADODB.Recordset")
            rsADOM.CursorLocation = CursorLocation.adUseClient
            booRecSet = OpenRecordSet(rsADOM, "SELECT * FROM [tblEvalInfo]", ConnectADOM, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)

            If booRecSet Then
                If (Not rsADOM.EOF) And (Not rsADOM.Bof) Then
                    ' The array is sized only when a row exists, which makes index 0 safe inside
                    ' the loop.
                    ReDim varEvaluationDomainList(0)
                End If
                iRowCount = 0
                ' The iRowCount < 1 bound stops the loop after one row, which matches the
                ' single-element array.
                Do While (Not rsADOM.EOF()) And iRowCount < 1
                    'Assign the name of the object to the new array element
                    varEvaluationDomainList(iRowCount) = Nvl(rsADOM("Domain Name").Value, Nothing)
                    iRowCount = iRowCount + 1

                    rsADOM.MoveNext()

                Loop

                'Close EVALINFO mdb
                RetVal = True
                GoTo exitfunc
            End If
        End If

exitfunc:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsADOM, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(ConnectADOM)
        End If
        GetAppEvalDomainList = RetVal
        Exit Function

errhandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetAppEvalDomainList")
        RetVal = False
        Resume exitfunc
    End Function

    ''' <summary>
    ''' Adds rows from tblEvalComputerInfo to the caller's dictionary, keyed by server name with the
    ''' domain name as value. The dictionary must already exist; a Nothing argument fails in
    ''' ContainsKey, and the error is logged and returns False.
    ''' </summary>
    Public Function GetAppEvalComputerList(ByRef EvaluationComputerList As Dictionary(Of String, String)) As Boolean
        On Error GoTo errhandler

        Dim ConnectADOM As Object = Nothing
        Dim rsADOM As Object = Nothing
        Dim booRecSet As Boolean = False
        Dim iRowCount As Short
        Dim blnConn As Boolean = False
        Dim RetVal As Boolean

        RetVal = False

        ConnectADOM = CreateObject("ADODB.Connection")
        blnConn = OpenConnection(ConnectADOM, CurrentPathNew("ARKevn.dat", True))

        If blnConn Then
            rsADOM = CreateObject("ADODB.Recordset")
            rsADOM.CursorLocation = CursorLocation.adUseClient
            booRecSet = OpenRecordSet(rsADOM, "SELECT * FROM [tblEvalComputerInfo]", ConnectADOM, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)

            If booRecSet Then
                iRowCount = 0

                ' The loop stops after three new entries are added. Duplicate server names, and
                ' names already in the dictionary, are skipped without counting toward that limit.
                Do While (Not rsADOM.EOF()) And iRowCount < 3

                    'Assign the name of the object to the new array element
                    If Not EvaluationComputerList.ContainsKey((rsADOM("Server Name").Value)) Then

                        ' Both values are passed as database fields. A row with a null server name
                        ' would fail here and end up in the error handler.
                        EvaluationComputerList.Add((rsADOM("Server Name").Value), (rsADOM("Domain Name").Value))
                        iRowCount = iRowCount + 1

                    End If

                    rsADOM.MoveNext()

                Loop

                'Close EVALINFO mdb
                RetVal = True
                GoTo exitfunc
            End If
        End If

exitfunc:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsADOM, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(ConnectADOM)
        End If
        GetAppEvalComputerList = RetVal
        Exit Function

errhandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetAppEvalComputerList")
        RetVal = False
        Resume exitfunc
    End Function

    ''' <summary>
    ''' Counts rows in tblEvalComputerInfo but stops at three. A table with five rows reports 3,
    ''' while empty or one-row tables report 0 or 1. Duplicate rows count separately here, so this
    ''' count can differ from what GetAppEvalComputerList adds.
    ''' </summary>
    Public Function GetAppEvalComputerListCount(ByRef giAppEvaluationcount As Short) As Boolean
        On Error GoTo errhandler

        Dim ConnectADOM As Object = Nothing
        Dim rsADOM As Object = Nothing
        Dim booRecSet As Boolean = False
        Dim iRowCount As Short
        Dim blnConn As Boolean = False
        Dim RetVal As Boolean

        RetVal = False

        ConnectADOM = CreateObject("ADODB.Connection")
        blnConn = OpenConnection(ConnectADOM, CurrentPathNew("ARKevn.dat", True))

        If blnConn Then
            rsADOM = CreateObject("ADODB.Recordset")
            rsADOM.CursorLocation = CursorLocation.adUseClient
            booRecSet = OpenRecordSet(rsADOM, "SELECT * FROM [tblEvalComputerInfo]", ConnectADOM, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)

            If booRecSet Then
                iRowCount = 0

                Do While (Not rsADOM.EOF()) And iRowCount < 3

                    iRowCount = iRowCount + 1
                    rsADOM.MoveNext()
                Loop


                'Close EVALINFO mdb
                RetVal = True
                ' The count is written back only when the recordset opened. Otherwise the caller's
                ' value is left unchanged and the result is False.
                giAppEvaluationcount = iRowCount
                GoTo exitfunc
            End If
        End If

exitfunc:
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rsADOM, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseConnection(ConnectADOM)
        End If
        GetAppEvalComputerListCount = RetVal
        Exit Function

errhandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetAppEvalComputerListCount")
        RetVal = False
        Resume exitfunc
    End Function

    Public Function LookupEvaluationComputerList(ByVal strComputerName As String) As Boolean
        On Error GoTo errhandler

        ' The function sets True without reading strComputerName or any stored data.
        LookupEvaluationComputerList = True

exitfunct:
        Exit Function

errhandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LookupEvaluationComputerList")
        Resume exitfunct
    End Function

    ''' <summary>
    ''' Returns True only if every key in ComputerNames is in NTFSManagerCommon.EvalComputers. An
    ''' empty ComputerNames returns False. Any missing name stops the loop with False.
    ''' </summary>
    Public Function LookupEvaluationListtoSelectedList(ByVal ComputerNames As Dictionary(Of String, String)) As Boolean
        On Error GoTo errhandler

        LookupEvaluationListtoSelectedList = False
        ' Rows are added to NTFSManagerCommon.EvalComputers without clearing it first, so entries
        ' from earlier calls remain.
        GetAppEvalComputerList(NTFSManagerCommon.EvalComputers)
        Dim strComputerList As String
        For Each strComputerList In ComputerNames.Keys
            If NTFSManagerCommon.EvalComputers.ContainsKey(strComputerList) Then
                LookupEvaluationListtoSelectedList = True
            Else
                LookupEvaluationListtoSelectedList = False
                Exit For
            End If
        Next
exitfunctionresult:
        Exit Function
errhandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LookupEvaluationListtoSelectedList")
        Resume exitfunctionresult

    End Function

    Public Function MakeFormattedEvalServerName() As String

        Dim varData As String = String.Empty
        Dim keyComputer As String
        Dim varComputerList As String

        Try

            ' Each entry is put in front of the text built so far, so the output lists entries in
            ' reverse order of the dictionary's enumeration. For example, {SRV1: DOM1, SRV2: DOM2}
            ' becomes "DOM2\SRV2 , DOM1\SRV1 , " before the trim.
            For Each keyComputer In NTFSManagerCommon.EvalComputers.Keys
                varComputerList = String.Empty

                NTFSManagerCommon.EvalComputers.TryGetValue(keyComputer, varComputerList)
                varData = varComputerList & "\" & keyComputer & " , " & varData
            Next
            ' The last entry appended sits at the end of the string and always leaves a trailing "
            ' , ", which is cut here. An empty dictionary returns an empty string.
            If varData.EndsWith(" , ") Then
                varData = varData.Remove(varData.Length - 3, 3)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "MakeFormattedEvalServerName")
        End Try

        MakeFormattedEvalServerName = varData
    End Function
#End Region


#Region "ConfigOptions"
    ''' <summary>
    ''' Picks the back end and the authentication mode from the SQL settings file, creating that
    ''' file first if it is missing. The values it sets in ADConnectionManager decide which branch
    ''' every MDB/SQL helper in this module takes.
    ''' </summary>
    Public Sub GetConfigOptions()
        Try

            If Not IO.File.Exists(IO.Path.Combine(CurrentPath("Settings", True), SQL_SERVER_SETTINGS)) Then
                ' The new file is seeded from ADConnectionManager's current server, user,
                ' authentication and enumeration values. The auth flag is True only under Windows
                ' authentication.
                Call CheckandCreateDatabaseSettings(IO.Path.Combine(CurrentPath("Settings", True), SQL_SERVER_SETTINGS), MDB_DATABASE, IIf(ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.EnumerationMode, 30, True)
            End If

            Dim linked As Boolean = False
            ' FindDatabase returns the configured database name and sets linked through its ByRef
            ' argument.
            Dim ldatabasename As String = StartupHelpers.FindDatabase(IO.Path.Combine(CurrentPath("Settings", True), SQL_SERVER_SETTINGS), linked, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName)
            ' Only an exact match with MDB_DATABASE selects the MDB back end; any other name,
            ' including an empty one, selects SQL.
            Select Case ldatabasename
                Case MDB_DATABASE
                    ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                Case Else
                    ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
            End Select

            ' When linked is False, SQL authentication is used and the password is fetched for the
            ' configured user name. When it is True, Windows authentication is used and the stored
            ' password is left as it was.
            If linked = False Then

                ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication
                ADConnectionManager.SQLServerUserPassword = (ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName))

            Else

                ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication

            End If
        Catch ex As Exception
            ' A failure at any step is only logged, so settings applied before it keep their new
            ' values.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetConfigOptions")
        End Try
    End Sub

#End Region

End Module
End Namespace
