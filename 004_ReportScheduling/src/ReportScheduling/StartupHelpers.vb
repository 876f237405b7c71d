' Runs the start-up checks and initialization: it confirms that required COM components can be
' created, that data access works end to end on a throwaway Jet database, and that the local and
' optional SQL Server table sets exist. Initialize and InitializeForAppChanges both replace the
' shared GObj_DataHandler, clear the cached domain and server tables, refill the domain list
' through a late-bound information object, probe for printers and then create any missing tables.
' Settings come from XML files in the Settings folder under the path built by mGlob.CurrentPath.
' InitializeForAppChanges reads DatabaseDetails.xml first, because the back end and SQL
' credentials it places in ADConnectionManager decide every later SQL branch. Progress text is
' shown on frmSplash while these steps run.
Imports System.IO
Imports NTFSManagerCommon
Namespace ReportScheduling
Module StartupHelpers
    Private Const MODULE_NAME As String = "NTFSMANAGER-mMain"
#Region "Public Properties"
    ''' <summary>
    ''' Bit values of the Win32 file-attribute flags, so a GetFileAttributes result can be tested
    ''' with And; for example a value of 34 has both the archive (32) and hidden (2) bits set.
    ''' </summary>
    Public Const FILE_ATTRIBUTE_ARCHIVE As Short = 32
    Public Const FILE_ATTRIBUTE_HIDDEN As Short = 2
    Public Const FILE_ATTRIBUTE_READONLY As Short = 1
    Public Const FILE_ATTRIBUTE_SYSTEM As Short = 4
    Public Const GB_EnableCompareTool As Boolean = False
    ''' <summary>
    ''' Shared data handler for the start-up routines; Initialize and InitializeForAppChanges
    ''' replace it with a fresh instance, so anything still holding the old reference keeps the old
    ''' object.
    ''' </summary>
    Public GObj_DataHandler As NTFSManagerAnalyser.DataHandler = New NTFSManagerAnalyser.DataHandler
    Public iEnumerationMode As Integer = 0
    Public giCheckEval As Short
    Public gblnSortColumn2 As Boolean
#End Region

    ''' <summary>
    ''' These are the ANSI entry points of the Win32 API, so the String arguments are marshalled as
    ''' ANSI. GetFileAttributes returns -1 when the file cannot be found or read.
    ''' </summary>
    Public Declare Function GetFileAttributes Lib "kernel32" Alias "GetFileAttributesA" (ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Returns the number of characters copied into lpBuffer, or 0 on failure.
    ''' </summary>
    Private Declare Function GetSystemWindowsDirectory Lib "kernel32" Alias "GetSystemWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Declare Function GetEnvironmentVariable Lib "kernel32" Alias "GetEnvironmentVariableA" (ByVal lpName As String, ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' ShellExecute returns a value greater than 32 on success and 32 or less as an error code;
    ''' nShowCmd takes values such as SW_SHOWNORMAL.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Public Const SW_SHOWNORMAL As Short = 1
    Private Const SW_SHOWDEFAULT As Short = 10

    ''' <summary>
    ''' Shows the dialog modally and only then reads the evaluation type, so any change made inside
    ''' the dialog is reflected in the result.
    ''' </summary>
    Public Function AskForRegister() As Boolean
        AboutForm.ShowDialog()
        ' Clearing the default form instance means the next reference to AboutForm creates a new
        ' form instead of reusing the closed one.
        AboutForm = Nothing
        ' True whenever mGlob.gVssEvalType is non-zero after the dialog has closed.
        Return (NTFSManagerCommon.mGlob.gVssEvalType <> 0)
    End Function

    ''' <summary>
    ''' Same procedure as CheckRequiredDlls below, run against a different list of ProgIDs and with
    ''' different file names in the log text.
    ''' </summary>
    Public Function CheckRequiredDlls_tmp() As Boolean
        '############################################
        ' Checks for all dependent DLL files.
        ' Returns : 0 if error
        '					1 on success
        '############################################
        On Error Resume Next
        'used for loops
        Dim i As Short
        ' Starts True and is cleared only by a failed CreateObject in the loop.
        Dim bDllCheck As Boolean = True
        Dim ObjTmp
        Dim nFile As Short
        'Text to be written to logfile
        Dim sLogTxt As String
        'Stores the dll name, 
        'Any changes done to the dll names also has to be done here

        Dim RequiredDLLs As Object = New Object() {"ADODB.Connection", "ADOX.Catalog", "ADODB.Recordset", "NTFSManagerSupport.ARKInfo", _
            "NTFSSecAudScheduleMgr.JobScheduler", "VssARK70Lic.Vss_ARK70Evaluation", "NTFSAuditorUtility.PingUtil"}
        sLogTxt = "Date: " & Now & vbCrLf & "The following dll(s)/ocx(s) not found/not registered properly" & vbCrLf & vbCrLf
        'Check for the dlls
        For i = 0 To UBound(RequiredDLLs)
            ' Clearing first keeps an error left from the previous ProgID from being reported
            ' against this one.
            Err.Clear()
            ' Creating each ProgID on the local machine (empty server name) is the test itself:
            ' under On Error Resume Next a missing or unregistered component leaves a non-zero
            ' Err.Number instead of throwing.
            ObjTmp = CreateObject(RequiredDLLs(i), "")
            If Err.Number <> 0 Then
                bDllCheck = False
                If RequiredDLLs(i) <> "VSSUserCtrl.VSSProgBar" Then
                    ' Left up to and including the first dot turns the ProgID into a file-style
                    ' name: for ADODB.Connection InStr returns 6, Left gives ADODB. and the line
                    ' reads ADODB.dll - followed by the hex error number and the description.
                    sLogTxt = sLogTxt & Left((RequiredDLLs(i)), InStr(RequiredDLLs(i), ".")) & "dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
                Else
                    sLogTxt = sLogTxt & Left((RequiredDLLs(i)), InStr(RequiredDLLs(i), ".")) & "OCX - " & Err.Number & " - " & Err.Description & vbCrLf
                End If
            End If
            ' Releasing ObjTmp also matters to the checks after the loop, which rely on it being
            ' Nothing when the New below fails.
            ObjTmp = Nothing
        Next

        'check for the analyser
        ObjTmp = New NTFSManagerAnalyser.DataHandler
        ' Under On Error Resume Next a constructor failure skips the assignment, so ObjTmp stays
        ' Nothing from the release above and Err still holds that failure.
        If ObjTmp Is Nothing Then
            sLogTxt = sLogTxt & "NTFSAuditorManager.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        ObjTmp = Nothing

        'Check for the domain scanner 
        ObjTmp = New NTFSManagerDomainScanner.ScanProfile
        If ObjTmp Is Nothing Then
            sLogTxt = sLogTxt & "ARKDomainScanner70.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        ObjTmp = Nothing

        ' The analyser and domain scanner checks only append text and never clear bDllCheck, so
        ' their lines are written out only when at least one ProgID has also failed.
        If Not bDllCheck Then
            nFile = FreeFile
            ' The error log is appended to and never overwritten; FreeFile supplies an unused file
            ' number for the FileOpen, PrintLine and FileClose sequence.
            FileOpen(nFile, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), OpenMode.Append)
            PrintLine(nFile, sLogTxt)
            FileClose(nFile)

            MsgBox(sLogTxt, vbOKOnly, "NTFSSecurityManager - Error")
        End If
        Return bDllCheck
    End Function

    ''' <summary>
    ''' Checks that each required COM component can be instantiated, then that the analyser and
    ''' domain scanner classes can be constructed. On any ProgID failure it appends a dated report
    ''' to the error log, shows the same text in a message box and returns False; otherwise it
    ''' returns True.
    ''' </summary>
    Public Function CheckRequiredDlls() As Boolean
        '############################################
        ' Checks for all dependent DLL files.
        ' Returns : 0 if error
        '					1 on success
        '############################################
        On Error Resume Next
        'used for loops
        Dim i As Short
        Dim bDllCheck As Boolean = True
        Dim ObjTmp
        Dim nFile As Short
        'Text to be written to logfile
        Dim sLogTxt As String
        'Stores the dll name, 
        'Any changes done to the dll names also has to be done here

        Dim RequiredDLLs As Object = New Object() {"ADODB.Connection", "ADOX.Catalog", "ADODB.Recordset", _
                              "NTFSManagerSupport.ARKInfo", "NTFSManagerDomainScannerHelper.ScanProfileHelper", _
                              "NTFSManagerUtility.PingUtil"}
        sLogTxt = "Date: " & Now & vbCrLf & "The following dll(s)/ocx(s) not found/not registered properly" & vbCrLf & vbCrLf
        'Check for the dlls
        For i = 0 To UBound(RequiredDLLs)
            Err.Clear()
            ObjTmp = CreateObject(RequiredDLLs(i), "")
            If Err.Number <> 0 Then
                bDllCheck = False
                If RequiredDLLs(i) <> "VSSUserCtrl.VSSProgBar" Then
                    sLogTxt = sLogTxt & Left((RequiredDLLs(i)), InStr(RequiredDLLs(i), ".")) & "dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
                Else
                    sLogTxt = sLogTxt & Left((RequiredDLLs(i)), InStr(RequiredDLLs(i), ".")) & "OCX - " & Err.Number & " - " & Err.Description & vbCrLf
                End If
            End If
            ObjTmp = Nothing
        Next

        'check for the analyser
        ObjTmp = New NTFSManagerAnalyser.DataHandler
        If ObjTmp Is Nothing Then
            sLogTxt = sLogTxt & "Pelvera.NTFSManager.Analyser.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        ObjTmp = Nothing

        'Check for the domain scanner 
        ObjTmp = New NTFSManagerDomainScanner.ScanProfile
        If ObjTmp Is Nothing Then
            sLogTxt = sLogTxt & "Pelvera.NTFSManager.DomainScanner.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
            ' Only the domain scanner failure is also sent to mGlob.WriteToLog with the raw Err
            ' values, in addition to the text meant for the error log file.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "check domain scanner", "test")
        End If
        ObjTmp = Nothing

        If Not bDllCheck Then
            nFile = FreeFile
            FileOpen(nFile, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), OpenMode.Append)
            PrintLine(nFile, sLogTxt)
            FileClose(nFile)

            MsgBox(sLogTxt, vbOKOnly, "NTFSSecurityManager - Error")
        End If
        Return bDllCheck
    End Function
    ''' <summary>
    ''' Returns the full paths of the grid OCX files missing from the system directory, one per
    ''' line. It returns an empty string when both files exist or when the directory cannot be
    ''' determined.
    ''' </summary>
    Public Function CheckOtherOcx() As String
        '############################################
        ' Function to check if VSFlexGrid is shipped with VB
        ' Return : Paths of the OCXs that are not found
        '############################################

        On Error Resume Next
        Dim i As Short
        Dim TmpStr As String
        Dim sAddOn As String
        Dim sTmp As String
        Dim DllFiles
        Dim strVSFlexErr As String
        Dim Rtnstr As New Compatibility.VB6.FixedLengthString(255)
        TmpStr = ""
        sTmp = ""
        sAddOn = ""
        DllFiles = New Object() {"MSFLXGRD.OCX", "MSHFLXGD.OCX"}
        strVSFlexErr = ""
        sTmp = ""

        ' The system Windows directory from the API is tried first and the SystemRoot environment
        ' variable is the fallback; only an empty fallback value triggers the warning message.
        If GetSysWinDir(TmpStr) Then
            TmpStr = TmpStr & "\System32\"
        Else
            If GetEnvVariable("SystemRoot", TmpStr) Then
                If Len(Trim(TmpStr)) = 0 Then
                    MsgBox("Unable to retrieve the Windows Directory for checking existence of Windows System files." & vbCrLf & _
                        "NTFSSecurityManager may not work properly.", vbInformation, "NTFSSecurityManager - Error")
                    ' An empty return here looks the same to the caller as all files being
                    ' present.
                    Return strVSFlexErr
                End If
                TmpStr = TmpStr & "\System32\"
            Else
                Return strVSFlexErr
            End If
        End If


        'Check for the existence of the DLLs

        sTmp = ""
        For i = 0 To UBound(DllFiles)
            ' Dir returns the file name when the file exists, and the ReadOnly, Hidden and System
            ' flags let it also match files with those attributes; an empty result marks the file
            ' as missing. For example, with a Windows directory of C:\Windows and only
            ' MSHFLXGD.OCX absent, the result is C:\Windows\System32\MSHFLXGD.OCX followed by a
            ' line break.
            If Len(Dir(TmpStr & DllFiles(i), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                sTmp = sTmp & TmpStr & DllFiles(i) & vbCrLf
            End If
        Next
        If Len(sTmp) > 0 Then
            strVSFlexErr = sTmp
        End If
        Return strVSFlexErr
    End Function

#Region "To check the existence of the System32 directory"
    ''' <summary>
    ''' Reads an environment variable into Path through the ANSI API with a 255-character buffer. It
    ''' returns True when at least one character was copied, False when the variable is absent or
    ''' empty, and False with a log entry if an exception occurs.
    ''' </summary>
    Private Function GetEnvVariable(ByVal VariableName As Object, ByRef Path As String) As Boolean
        '############################################
        ' Function to retrieve the Environment variable
        ' Accepts: VariableName, the variable to be checked
        '					 Path, Path of the Variable is copied to path
        ' Returns: 1 on success
        '					0 on Error
        '############################################

        On Error GoTo Cleanup
        Dim NumCharCopied As Integer
        Dim WinPath As New Compatibility.VB6.FixedLengthString(255)
        ' Assigning the function name sets the return value in advance, and the Exit Function
        ' below returns it as True.
        GetEnvVariable = True
        Path = ""
        NumCharCopied = GetEnvironmentVariable(VariableName, WinPath.Value, 255)

        If NumCharCopied > 0 Then
            ' Null characters are stripped from the buffer, including the terminator the API
            ' writes after the value.
            Path = Replace(WinPath.Value, vbNullChar, "")
        Else
            Path = ""
            Return False
        End If
        Exit Function
Cleanup:
        mGlob.WriteToLog(Err.Number, Err.Description, "mMain", "GetEnvVariable")
        ' Return 0 converts to False for this Boolean function.
        Return 0
    End Function
    ''' <summary>
    ''' Copies the system Windows directory into strPath through a 255-character buffer. It returns
    ''' True when the API copied characters, False with an empty strPath when the API returned 0,
    ''' and False after logging if an exception occurs.
    ''' </summary>
    Public Function GetSysWinDir(ByRef strPath As String) As Boolean
        '############################################
        ' Function to retrieve the System's Window Directory
        ' Accepts: strPath, Location if the System Windows Directory is copied to str Path
        ' Returns: 1 on success
        '					0 on Error
        '############################################
        On Error GoTo Cleanup
        Dim i As Integer
        Dim WinPath As New Compatibility.VB6.FixedLengthString(255)
        GetSysWinDir = True

        ' The API result is a character count, so any positive value is taken as success.
        i = GetSystemWindowsDirectory(WinPath.Value, 255)

        If i > 0 Then
            strPath = Replace(WinPath.Value, vbNullChar, "")
        Else
            strPath = ""
            Return False
        End If
        Exit Function
Cleanup:
        mGlob.WriteToLog(Err.Number, Err.Description, "mMain", "GetSysWinDir")
        Return 0
    End Function
#End Region
    ''' <summary>
    ''' Verifies that data access works by creating, filling and deleting a throwaway Jet database.
    ''' It then makes sure the local tables exist, and the SQL tables too when the SQL back end is
    ''' usable. Each failure in the database test shows a message and ends the whole process with
    ''' End.
    ''' </summary>
    Public Sub CheckMDAC()
        '############################################
        ' Function to check MDAC installation
        '############################################
        On Error Resume Next
        frmSplash.Lbldbcheck.Text = "Removing old information"
        frmSplash.Refresh()
        'For cleanup
        Kill(mGlob.CurrentPath("*.ldb", True))
        Kill(mGlob.CurrentPath("*.ark", True))
        Kill(mGlob.CurrentPath("*.mdb", True))

        Dim oCatalog, TestDBCon
        Dim oDataHandler As NTFSManagerAnalyser.DataHandler

        ' Errors from the Kill calls are expected when nothing matches, so they are cleared here
        ' and not mistaken for a failure in the steps below.
        Err.Clear()
        frmSplash.Lbldbcheck.Text = "Checking data access components..."
        frmSplash.Refresh()

        'create a catalog object
        oCatalog = CreateObject("ADOX.Catalog")
        ' A failure here means ADOX cannot be created; End stops the application at once and runs
        ' no further code.
        If Err.Number <> 0 Then
            MsgBox("Unable to create MDAC component." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            End
        End If

        'create a new access database
        oCatalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source =" & mGlob.CurrentPath("Test.mdb", True))
        ' Checks the Create call just above, which builds Test.mdb with the Jet 4.0 OLE DB
        ' provider.
        If Err.Number <> 0 Then
            MsgBox("Unable to create test database." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            ' Deletes any partly created test file; an error from this cleanup is ignored.
            Kill(mGlob.CurrentPath("test.mdb", True))
            oCatalog = Nothing
            End
        End If

        ' The catalog is released before the connection opens the same file.
        oCatalog = Nothing
          
        'next - open a connection - to the database
        TestDBCon = CreateObject("ADODB.Connection")
        If Err.Number <> 0 Then
            MsgBox("Unable to create MDAC component." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            End
        End If

        ' DoEvents between the steps keeps the splash screen responsive while the test runs.
        System.Windows.Forms.Application.DoEvents()

        'open the connection we created
        If mGlob.OpenConnection(TestDBCon, mGlob.CurrentPath("Test.mdb", True)) <> True Then
            ' OpenConnection reports failure through its return value, so Err.Description here
            ' shows whatever error was raised last.
            MsgBox("Unable to open the test database." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            mGlob.CloseConnection(TestDBCon)
            Kill(mGlob.CurrentPath("test.mdb", True))
            End
        End If

        System.Windows.Forms.Application.DoEvents()
          
        'create a table in the database
        TestDBCon.Execute("Create table [test table] ([field one] text(12), [field two] integer, [field three] logical, [field four] Memo)")
        ' The test table has text, integer, logical and memo columns, so type mapping is exercised
        ' as well as plain table creation.
        If Err.Number <> 0 Then
            MsgBox("Unable to create table." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            mGlob.CloseConnection(TestDBCon)
            Kill(mGlob.CurrentPath("test.mdb", True))
            End
        End If

        System.Windows.Forms.Application.DoEvents()
          
        'put some test data in
        TestDBCon.Execute("insert into [test table] values ('one', 2, true,'Test')")
        If Err.Number <> 0 Then
            MsgBox("Unable to insert data.", MsgBoxStyle.Critical)
            mGlob.CloseConnection(TestDBCon)
            Kill(mGlob.CurrentPath("test.mdb", True))
            End
        End If

        'close the connection and delete the test database
        mGlob.CloseConnection(TestDBCon)
        ' Reached only when every step succeeded; the test file is removed so that no empty
        ' database stays behind.
        Kill(mGlob.CurrentPath("test.mdb", True))

        Err.Clear()		 'clean up our errors

        'mdac seems ok so continue..

        frmSplash.Lbldbcheck.Text = "Checking default databases...."
        frmSplash.Refresh()

        Err.Clear()		 'clean up our errors

        ' Constructing the analyser's data handler is the dependency check: under Resume Next a
        ' failure leaves oDataHandler as Nothing and sets Err.
        oDataHandler = New NTFSManagerAnalyser.DataHandler
        If Err.Number <> 0 Then
            MsgBox("The dependency file, NTFSAuditorManager.dll is missing", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "NTFS Security Manager")
            End
        End If
          
        'Check for the main database
        With oDataHandler
            ' The path is set before the CheckDb calls, in the same order used by the initializers
            ' below.
            .GStr_Path = mGlob.CurrentPath("", True)
            .CheckDb("DomainList")
            .CheckDb("Filter")
            .CheckDb("TempScheduleInfo")
            ' SQL tables are checked only when the back end is SQL and IsValidDBInputs accepts the
            ' server, the Windows-authentication flag, the user name and the password; the IIf
            ' yields True for Windows authentication.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If DomainTreeHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                    .CheckSQLDBTables("DomainList")
                    .CheckSQLDBTables("Filter")
                End If
            End If
        End With

        oDataHandler = Nothing
    End Sub

    ''' <summary>
    ''' Prepares the application at start: it creates folders, a new connection manager and data
    ''' handler, refills the domain list, sets the printer flag and checks the local and SQL tables.
    ''' On Error Resume Next keeps it running past individual failures, but a failed SQL recordset
    ''' fetch exits early and skips every step after it.
    ''' </summary>
    Public Sub Initialize()
        '############################################
        '	Function to initialize required information
        ' upon starting the application
        '############################################

        On Error Resume Next
        Dim objArkInfo As Object
        Dim ConSQL As Object = Nothing : Dim rs As Object = Nothing

        ' The Export and Settings folders are created under the application path when missing;
        ' existing folders are left as they are.
        If Not Directory.Exists(mGlob.CurrentPath("Export", True)) Then
            MkDir(mGlob.CurrentPath("Export", True))
        End If
        If Not Directory.Exists(mGlob.CurrentPath("Settings", True)) Then
            MkDir(mGlob.CurrentPath("Settings", True))
        End If

        ' A new ConnectionManager replaces any previous one held in NTFSManagerCommon.
        NTFSManagerCommon.gobjConnectionMGR = New NTFSManagerCommon.ConnectionManager

        'Create the scan profile from favorites
        DomainTreeHelpers.CreateScanProfileFromFavorites()

        'Check the Database tables
        GObj_DataHandler = New NTFSManagerAnalyser.DataHandler
        frmSplash.Refresh()

        'Clear the Treeview List and retrieve again
        mGlob.Zap("tblDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        ' All four cached tables in NTFSManagerMain.lst are emptied before GetDomainList fills the
        ' list again below.
        mGlob.Zap("tblServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        mGlob.Zap("tblADDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        mGlob.Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DomainTreeHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                frmSplash.Lbldbcheck.Text = "Creating SQL databases..."
                frmSplash.Refresh()
                ' Four SQL table sets are checked here; Filter and DomainList are also checked
                ' locally later with CheckDb.
                GObj_DataHandler.CheckSQLDBTables("DomainList")
                GObj_DataHandler.CheckSQLDBTables("Filter")
                GObj_DataHandler.CheckSQLDBTables("EvalSettings")
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If

        'Intialise time to scan tree to 'Now'
        mGlob.TreeLastRefreshed = Now

        'create the main information class to retrieve info from MDB datsource
        objArkInfo = CreateObject("NTFSManagerSupport.ARKInfo")

        ' objArkInfo is late bound, so its members are resolved at run time, and under Resume Next
        ' a missing member only sets Err.
        objArkInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
        ' MDB mode reads the domain list directly, SQL mode first hands the object a recordset,
        ' and any other back-end value reads nothing.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objArkInfo.IsMDB = True

            'Read Domains list from main database
            Call objArkInfo.GetDomainList(mGlob.CurrentPath("NTFSManagerMain.lst", True))
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If DomainTreeHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                    objArkInfo.IsMDB = False
                    GObj_DataHandler.CheckSQLDBTables("DomainList")
                    ' The where 1=2 query returns no rows, only the column layout of
                    ' MainDBtblDomains, and that recordset is passed to objArkInfo as rsSQLConnct.
                    ' A False result leaves the whole Sub, so the printer check, the local tables
                    ' and the SQL table clearing below are all skipped.
                    If DomainTreeHelpers.GetSQLRecordSet(ConSQL, rs, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") = False Then Exit Sub
                    objArkInfo.rsSQLConnct = rs
                    'Read Domains list from main database
                    Call objArkInfo.GetDomainList(mGlob.CurrentPath("NTFSManagerMain.lst", True))
                End If
            End If
        End If


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordsetEx(rs)
            mGlob.CloseDBConnectionEx(ConSQL)
        End If

        objArkInfo = Nothing

        If mGlob.gVssEvalType = 1 Then 'if it is 30 day eval then only
        End If


        frmSplash.Lbldbcheck.Text = "Checking connected printers..."
        frmSplash.Refresh()
        ' The flag is reset before HasPrinter runs, because HasPrinter can only set it to True.
        MainForm.ISPrinterAvailable = False
        HasPrinter()

        With GObj_DataHandler
            .GStr_Path = mGlob.CurrentPath("", True)
            .CheckDb("Filter")
        End With
        frmSplash.Lbldbcheck.Text = "Creating databases..."
        frmSplash.Refresh()

        ' The local table checks run in every back-end mode, after GStr_Path has been set just
        ' above.
        GObj_DataHandler.CheckDb("DomainList")
        GObj_DataHandler.CheckDb("Enumerator")
        GObj_DataHandler.CheckDb("Power Search")

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DomainTreeHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                ' In SQL mode the four MainDB tables are cleared for the connection named after
                ' this computer, after the domain list step above.
                mGlob.ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets MainForm.ISPrinterAvailable to True when at least one printer is installed; with none
    ''' it leaves the flag unchanged, so callers reset it first.
    ''' </summary>
    Public Sub HasPrinter()
        On Error Resume Next
        Dim pkInstalledPrinters As Object
        ' The loop body never uses the printer name; entering the loop once is enough to set the
        ' flag.
        For Each pkInstalledPrinters In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            MainForm.ISPrinterAvailable = True
        Next
    End Sub

    ''' <summary>
    ''' Makes sure the error log file exists and, when the file is new, writes a header block with
    ''' the computer name and the operating system reported by GObj_DataHandler.
    ''' </summary>
    Public Sub InitLog()
        '############################################
        '	Function to create a log file to log errors
        ' Accepts: None
        ' Returns: None
        '############################################

        On Error Resume Next
        Dim IsNew As Boolean
        Dim nLogFile As Short
        nLogFile = FreeFile
        ' Existence is tested before FileOpen because opening in Append mode creates the file,
        ' after which it would never look new.
        IsNew = (Len(Dir(mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), FileAttribute.Normal)) = 0)
        FileOpen(nLogFile, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True), OpenMode.Append)

        If IsNew Then
            PrintLine(nLogFile, Space(24) & "NTFS Security Manager v2.2" & Space(1) & "Error Log")
            PrintLine(nLogFile, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(nLogFile, "Copyright © 2012-2013 Pelvera. All Rights Reserved.")
            PrintLine(nLogFile, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(nLogFile, "Current Computer   : " & Environ("COMPUTERNAME"))
            ' Under Resume Next a failing GetOs call only skips this line of the header.
            PrintLine(nLogFile, "Operating System : " & GObj_DataHandler.GetOs(Environ("COMPUTERNAME")))
            PrintLine(nLogFile, "-----------------------------------------------------------------------------------------------------------")
        End If
        FileClose(nLogFile)
    End Sub

    ''' <summary>
    ''' Loads the saved domain connection profiles from an XML file into
    ''' ADConnectionManager.ConnectionTable. A missing file, or a file with no tables, leaves the
    ''' current table as it is.
    ''' </summary>
    Public Sub ReadExistingConnection(ByVal strFilePath As String)
        '########################################################
        'Purpose: To read the existing connection details
        'Parameters: strFilePath - file path
        'Date Created: 20 Feb 2009
        '########################################################
        Dim DSConnection As New DataSet("CONNECTIONPROFILE")
        Dim dr As System.Data.DataRow()


        Try
            If Not File.Exists(strFilePath) Then Exit Sub

            DSConnection.ReadXml(strFilePath)

            If DSConnection.Tables.Count <= 0 Then Exit Sub

            If (DSConnection.Tables.Count > 0) Then

                ' If the file has no Profile Details table this yields Nothing, and the
                ' NullReferenceException on the next line is caught and logged.
                ADConnectionManager.ConnectionTable = DSConnection.Tables("Profile Details")

                If ADConnectionManager.ConnectionTable.Columns.Contains("Domain Name") Then
                    ' Keying the table on Domain Name lets rows be looked up by domain; if the
                    ' file holds two rows with the same domain, this assignment throws and the
                    ' Catch logs it.
                    ADConnectionManager.ConnectionTable.PrimaryKey = New System.Data.DataColumn() {ADConnectionManager.ConnectionTable.Columns("Domain Name")}

                End If


                Dim BIsCredential As Boolean
                Dim BLog As Boolean
                Dim drRow As System.Data.DataRow
                For Each drRow In ADConnectionManager.ConnectionTable.Rows()
                    ' CBool converts the stored True or False text. A row keeps its saved status
                    ' only when both flags are True; otherwise it is marked Not Connected. For
                    ' example, LogonContext True with no saved credential gives Not Connected.
                    BLog = CBool(drRow("Is LogonContext"))
                    BIsCredential = CBool(drRow("Is Credential Saved"))
                    If BLog = False Or BIsCredential = False Then
                        drRow("Connection Status") = "Not Connected"
                    End If
                Next

            End If

            If ADConnectionManager.ConnectionTable.Rows.Count <= 0 Then Exit Sub

        Catch ex As Exception
            ' Inside a Catch block the VB Err object also holds the exception, so Err.Number and
            ' Err.Description describe it.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "LoadExistingConnection")
        Finally
            dr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Saves ADConnectionManager.ConnectionTable over the XML file, replacing its contents; it
    ''' writes only when the file already exists, so a missing file is not created here.
    ''' </summary>
    Public Sub WriteExistingConnection(ByVal strFilePath As String)
        '########################################################
        'Purpose: To write the existing connection details
        'Parameters: strFilePath - file path
        'Date Created: 20 Feb 2009
        '########################################################
        Try

            If Not File.Exists(strFilePath) Then Exit Sub
            ADConnectionManager.ConnectionTable.WriteXml(strFilePath)
            

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "WriteExistingConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same loading steps as ReadExistingConnection, but for the forest profiles, which
    ''' are keyed on DC Name and stored in ADConnectionManager.ForestConnectionTable.
    ''' </summary>
    Public Sub ReadExistingForestConnection(ByVal strFilePath As String)
        '########################################################
        'Purpose: To read the existing connection details
        'Parameters: strFilePath - file path
        'Date Created: 20 Feb 2009
        '########################################################
        Dim DSConnection As New DataSet("FORESTPROFILE")
        Dim dr As System.Data.DataRow()
        
        Try
            If Not File.Exists(strFilePath) Then Exit Sub

            DSConnection.ReadXml(strFilePath)

            'This is to check if there are tables in the ds. If the xml is empty, 
            ' then the columns would not be there hence no need to skip the things
            If DSConnection.Tables.Count <= 0 Then Exit Sub
           
            If (DSConnection.Tables.Count > 0) Then

                ADConnectionManager.ForestConnectionTable = DSConnection.Tables("Profile Details")

                If ADConnectionManager.ForestConnectionTable.Columns.Contains("DC Name") Then
                    ' A duplicate DC Name in the file makes this assignment throw, and the Catch
                    ' logs the exception.
                    ADConnectionManager.ForestConnectionTable.PrimaryKey = New System.Data.DataColumn() {ADConnectionManager.ForestConnectionTable.Columns("DC Name")}

                End If


                Dim BIsCredential As Boolean
                Dim BLog As Boolean
                Dim drRow As System.Data.DataRow
                For Each drRow In ADConnectionManager.ForestConnectionTable.Rows()
                    BLog = CBool(drRow("Is LogonContext"))
                    BIsCredential = CBool(drRow("Is Credential Saved"))
                    If BLog = False Or BIsCredential = False Then
                        drRow("Connection Status") = "Not Connected"
                    End If
                Next

            End If

            If ADConnectionManager.ForestConnectionTable.Rows.Count <= 0 Then Exit Sub

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "ReadExistingForestConnection")
        Finally
            dr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes ForestConnectionTable over an existing file; a missing file is not created.
    ''' </summary>
    Public Sub WriteExistingForestConnection(ByVal strFilePath As String)
        '########################################################
        'Purpose: To write the existing connection details
        'Parameters: strFilePath - file path
        'Date Created: 20 Feb 2009
        '########################################################
        Try

            If Not File.Exists(strFilePath) Then Exit Sub
            ADConnectionManager.ForestConnectionTable.WriteXml(strFilePath)
            

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "WriteExistingForestConnection")
        End Try
    End Sub


    ''' <summary>
    ''' Reads SQL Server settings from the first table of the XML file into ADConnectionManager by
    ''' column position: 0 is the server name, 1 the user name and 2 the SQL authentication flag.
    ''' </summary>
    Public Sub ReadExistingSettingsInfo(ByVal strFilePath As String)
        '########################################################
        'Purpose: To read the existing SQL Server settings
        'Parameters: strFilePath - file path
        'Date Created: 20 Feb 2009
        '########################################################
        Dim DSSQLServerSettingsInfo As New DataSet("SQLServerPROFILE")

        Dim dt As DataTable
        Dim dr As DataRow()

        Try
            If Not File.Exists(strFilePath) Then Exit Sub

            DSSQLServerSettingsInfo.ReadXml(strFilePath)
            If DSSQLServerSettingsInfo.Tables.Count <= 0 Then Exit Sub

            If (DSSQLServerSettingsInfo.Tables.Count > 0) Then

                dt = DSSQLServerSettingsInfo.Tables(0)
                If dt Is Nothing Then Exit Sub

                Dim drRow As System.Data.DataRow
                ' Each row overwrites the same properties, so when there are several rows the last
                ' one wins.
                For Each drRow In dt.Rows()
                    ADConnectionManager.SQLServerName = drRow(0).ToString
                    ' Only the text true, in any letter case, selects SQL authentication; any
                    ' other value, including an empty one, selects Windows authentication. A row
                    ' of SRV01, admin, TRUE therefore sets SQLAuthentication.
                    If String.Equals(CStr(drRow(2)), "true", StringComparison.InvariantCultureIgnoreCase) Then
                        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                    Else
                        ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
                    End If

                    ADConnectionManager.SQLServerUserName = drRow(1).ToString
                Next

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "ReadExistingSettingsInfo")
        Finally
            dr = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns the DATABASE value of the first Database Details row that passes the filter and
    ''' copies that row's Iswindows, SQLServerName and SQLServerUserName into the ByRef arguments. A
    ''' missing file, no tables or no matching row gives an empty string and leaves the arguments
    ''' unchanged. Errors are logged, and whatever was read up to that point is returned.
    ''' </summary>
    Public Function FindDatabase(ByVal FilePath As String, ByRef blnIsWindows As Boolean, ByRef strSQLServerName As String, ByRef strSQlServerUserName As String) As String
        Dim strDatabaseName As String = String.Empty
        Dim DSDatabaseInfo As New DataSet("DATABASEPROFILE")
       
        Dim dr() As System.Data.DataRow

        Try
            If Not File.Exists(FilePath) Then Return strDatabaseName

            DSDatabaseInfo.ReadXml(FilePath)
            If DSDatabaseInfo.Tables.Count <= 0 Then Return strDatabaseName

            dr = DSDatabaseInfo.Tables("Database Details").Select("[DATABASE]<>" + mGlob.Quotes(""))
            For Each drow As System.Data.DataRow In dr
                strDatabaseName = drow("DATABASE").ToString
                ' The Iswindows text is converted to Boolean on assignment, so True or False
                ' strings work; any other text throws into the Catch after strDatabaseName has
                ' already been set.
                blnIsWindows = drow("Iswindows").ToString
                strSQLServerName = drow("SQLServerName").ToString
                strSQlServerUserName = drow("SQLServerUserName").ToString
                ' Exit For keeps only the first matching row.
                Exit For
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-mMain", "FindDatabase")
        End Try

        Return strDatabaseName
    End Function
    ''' <summary>
    ''' Reads the last-logon filter days and whether to include that filter from the first matching
    ''' Database Details row; it returns True only when both values were read.
    ''' </summary>
    Public Function FindLastlogonFilterDate(ByVal FilePath As String, ByRef LastlogonFilterDate As Integer, ByRef IncludeLastlogonFilterDate As Boolean) As Boolean
        Dim strDatabaseName As String = String.Empty
        Dim DSDatabaseInfo As New DataSet("DATABASEPROFILE")
        
        Dim blnFound As Boolean = False
        Dim dr() As System.Data.DataRow

        Try
            If Not File.Exists(FilePath) Then Return blnFound

            DSDatabaseInfo.ReadXml(FilePath)
            If DSDatabaseInfo.Tables.Count <= 0 Then Return blnFound

            dr = DSDatabaseInfo.Tables("Database Details").Select("[DATABASE]<>" + mGlob.Quotes(""))
            For Each drow As System.Data.DataRow In dr
                strDatabaseName = drow("DATABASE").ToString
                ' A non-numeric value throws before blnFound is set, so the function returns
                ' False; if only the second read fails, LastlogonFilterDate has already been
                ' updated.
                LastlogonFilterDate = CInt(drow("LastlogonFilterDate"))
                IncludeLastlogonFilterDate = drow("IncludeLastlogonFilterDate")
                blnFound = True
                Exit For
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-mMain", "FindLastlogonFilterDate")
        End Try

        Return blnFound
    End Function

    ''' <summary>
    ''' Reads EnumMode from the first matching Database Details row and returns True once it has
    ''' been converted; otherwise EnumMode is left unchanged and False is returned.
    ''' </summary>
    Public Function FindEnumMode(ByVal FilePath As String, ByRef EnumMode As Integer) As Boolean
        Dim strDatabaseName As String = String.Empty
        Dim DSDatabaseInfo As New DataSet("DATABASEPROFILE")
        
        Dim blnfound As Boolean = False
        Dim dr() As System.Data.DataRow

        Try
            If Not File.Exists(FilePath) Then Return blnfound

            DSDatabaseInfo.ReadXml(FilePath)
            If DSDatabaseInfo.Tables.Count <= 0 Then Return blnfound

            dr = DSDatabaseInfo.Tables("Database Details").Select("[DATABASE]<>" + mGlob.Quotes(""))
            For Each drow As System.Data.DataRow In dr
                strDatabaseName = drow("DATABASE").ToString
                EnumMode = CInt(drow("EnumMode"))
                blnfound = True
                Exit For
            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-mMain", "FindEnumMode")
        End Try

        Return blnfound
    End Function

    ''' <summary>
    ''' Start-up path that first restores the database settings, then repeats the Initialize steps
    ''' with more tables and the evaluation computer count, and finally loads the saved connection
    ''' profiles.
    ''' </summary>
    Public Sub InitializeForAppChanges()
        '############################################
        '	Function to initialize required information
        ' upon starting the application
        '############################################

        On Error Resume Next
        Dim bIsMDB As Boolean
        Dim objArkInfo As Object
        Dim ConSQL As Object = Nothing : Dim rs As Object = Nothing
        Dim strdbType As String
        If Not Directory.Exists(mGlob.CurrentPath("Export", True)) Then
            MkDir(mGlob.CurrentPath("Export", True))
        End If
        If Not Directory.Exists(mGlob.CurrentPath("Settings", True)) Then
            MkDir(mGlob.CurrentPath("Settings", True))
        End If
        ' On a first run it writes a default DatabaseDetails.xml that selects MDB, with the
        ' current enumeration mode, 30 and True as the remaining settings, and marks the load as a
        ' first-time load.
        If Not File.Exists(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "DatabaseDetails.xml")) Then
            DomainTreeHelpers.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "DatabaseDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, 30, True)
            mGlob.IsFirstTimeLoad = True
        End If
        bIsMDB = False
        ' SQLServerName and SQLServerUserName are passed ByRef, so FindDatabase writes straight
        ' into ADConnectionManager; they keep their old values when no row is found.
        strdbType = FindDatabase(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "DatabaseDetails.xml"), bIsMDB, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName)
        ' Only the exact text MDB selects the Jet back end; any other value, including the empty
        ' string returned for a missing file, selects SQL.
        Select Case strdbType
            Case "MDB"
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
            Case Else
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL
        End Select

        ' bIsMDB receives the Iswindows column. False selects SQL authentication and loads the
        ' password stored for that user name through ProfileManagment; True selects Windows
        ' authentication without a password.
        If bIsMDB = False Then
            ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
            ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
        Else
            ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If bIsMDB = False Then
                ' With SQL authentication, an empty server name, user name or password marks this
                ' as a first-time load.
                If System.String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Or System.String.IsNullOrEmpty(ADConnectionManager.SQLServerUserName) Or System.String.IsNullOrEmpty(ADConnectionManager.SQLServerUserPassword) Then
                    mGlob.IsFirstTimeLoad = True
                End If
            End If
        End If

        mGlob.CheckEval(False)
        'Create the scan profile from favorites
        DomainTreeHelpers.CreateScanProfileFromFavorites()

        'Check the Database tables
        GObj_DataHandler = New NTFSManagerAnalyser.DataHandler

        'Clear the Treeview List and retrieve again
        mGlob.Zap("tblDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        mGlob.Zap("tblServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        mGlob.Zap("tblADDomains", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")
        mGlob.Zap("tblADServers", mGlob.CurrentPath("NTFSManagerMain.lst", True), "")

        ' Compared with Initialize, TempScheduleInfo is also checked here, and Enumerator is not
        ' checked on the SQL side.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DomainTreeHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                With GObj_DataHandler
                    .CheckSQLDBTables("DomainList")
                    .CheckSQLDBTables("Filter")
                    .CheckSQLDBTables("TempScheduleInfo")
                    .CheckSQLDBTables("EvalSettings")
                End With
            End If
        End If


        'Intialise time to scan tree to 'Now'
        mGlob.TreeLastRefreshed = Now

        'create the main information class to retrieve info from MDB datsource
        objArkInfo = CreateObject("NTFSManagerSupport.ARKInfo")

        objArkInfo.ErrorLogFileName = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objArkInfo.IsMDB = True

            'Read Domains list from main database
            Call objArkInfo.GetDomainList(mGlob.CurrentPath("NTFSManagerMain.lst", True))
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If DomainTreeHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                    objArkInfo.IsMDB = False
                    GObj_DataHandler.CheckSQLDBTables("DomainList")
                    ' As in Initialize, a failed fetch of the empty schema recordset exits at
                    ' once. That skips the evaluation count, the printer check, the local tables,
                    ' the SQL clearing and the connection profile load.
                    If DomainTreeHelpers.GetSQLRecordSet(ConSQL, rs, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") = False Then Exit Sub
                    objArkInfo.rsSQLConnct = rs
                    'Read Domains list from main database
                    Call objArkInfo.GetDomainList(mGlob.CurrentPath("NTFSManagerMain.lst", True))
                End If
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            mGlob.CloseRecordsetEx(rs)
            mGlob.CloseDBConnectionEx(ConSQL)
        End If

        objArkInfo = Nothing

        ' Only evaluation type 1 fetches the evaluation computer count into
        ' giAppEvaluationComputerCount.
        If mGlob.gVssEvalType = 1 Then 'if it is 30 day eval then only
            DomainTreeHelpers.GetAppEvalComputerListCount(NTFSManagerCommon.giAppEvaluationComputerCount)
        End If

        'Check for the Printers 
        MainForm.ISPrinterAvailable = False
        HasPrinter()

        With GObj_DataHandler
            .GStr_Path = mGlob.CurrentPath("", True)
            .CheckDb("Filter")
        End With
        ' Eight local table sets are checked here in total, Filter included, against four in
        ' Initialize.
        GObj_DataHandler.CheckDb("DomainList")
        GObj_DataHandler.CheckDb("Schedule")
        GObj_DataHandler.CheckDb("Enumerator")
        GObj_DataHandler.CheckDb("TempScheduleInfo")
        GObj_DataHandler.CheckDb("Reports")
        GObj_DataHandler.CheckDb("Power Search")
        GObj_DataHandler.CheckDb("ViewReport")


        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If DomainTreeHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                mGlob.ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblADDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                mGlob.ZapSQLTable("[MainDBtblADServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
            End If
        End If
        ' Connection profiles are read last, after the tables exist; ReadExistingConnection does
        ' nothing if ConnectionDetails.xml is absent.
        ReadExistingConnection(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"))
    End Sub
End Module
End Namespace
