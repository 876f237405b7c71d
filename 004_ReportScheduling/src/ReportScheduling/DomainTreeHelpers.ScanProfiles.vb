' Reads and writes the scan-profile data that reports and schedules depend on: the host-input
' settings row of a report, the profile type, and the computer and domain lists of a profile. The
' database comes from ADConnectionManager.BackEndDatabase (MDB or SQL) and from a schedule flag
' that picks TempScheduleInfo or Schedule. SaveReportHostInputOption clears the settings rows and
' calls SetReportHostInputOption to write a new row when the option comes from a scan profile.
' Each profile query creates a ScanProfile wrapper, initializes it and then makes one call.
' SaveComputerListForScanProfile chains the type and list queries before writing rows. Late
' binding on the ADO objects and on the source form depends on Option Strict Off.
Option Strict Off
Option Explicit On

Imports NTFSManagerDomainScanner
Imports NTFSManagerCommon

Namespace ReportScheduling
    Partial Module DomainTreeHelpers
        ''' <summary>
        ''' Deletes the matching host-input settings rows, then appends one new row through an empty
        ''' recordset. SaveReportHostInputOption calls it only when the option comes from a scan
        ''' profile.
        ''' </summary>
        Public Sub SetReportHostInputOption( _
ByVal strReportName As String, _
ByVal strTaskName As String, _
ByVal blnFromSchedule As Boolean, _
ByVal HostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, _
ByVal strProfileName As String, _
ByVal ProfileType As NTFSManagerCommon.ScanProfileTypeEnum _
)
            ' Any runtime error jumps to ReportError, which logs it and resumes at ErrorHandler so
            ' the close calls still run.
            On Error GoTo ReportError
            Dim objConn As Object
            Dim objRS As Object
            Dim strSQLStatement As String
            Dim blnOpenConnection As Boolean
            Dim blnOpenRecordset As Boolean
            Dim strReportHostInputSettingsTableName As String
            Dim strDBName As String
            Dim strResName As String = String.Empty

            objConn = Nothing
            objRS = Nothing
            blnOpenConnection = False
            blnOpenRecordset = False

            ' The MDB back end takes the file name from DbName. The SQL back end takes
            ' SingleSQLDbName plus a table resource name that is used as a prefix below.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If blnFromSchedule Then
                    strDBName = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
                Else
                    strDBName = StartupHelpers.GObj_DataHandler.DbName("Schedule")
                End If
            Else
                If blnFromSchedule Then
                    strDBName = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                    strResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
                Else
                    strDBName = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")
                    strResName = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
                End If
            End If

            ' strResName is filled only on the SQL path, so a resource name X gives
            ' [XtblReportHostInputSettings], while MDB uses [tblReportHostInputSettings] with no
            ' prefix.
            strReportHostInputSettingsTableName = "[" & strResName & "tblReportHostInputSettings]"
            'It wiil delete all the previous setting from database when Create New Report and Run the Same Report
            '   the Report Host Input Option must delete for the time
            strSQLStatement = "Delete from " & strReportHostInputSettingsTableName & " WHERE " _
            & "[Report Name] = " & Quotes(strReportName)
            ' A non-empty task name narrows the delete whether or not the call comes from a
            ' schedule. SaveReportHostInputOption differs here, because outside a schedule it
            ' ignores the task name and always tests IS NULL.
            If Not ISEmpty(strTaskName) Then
                strSQLStatement = strSQLStatement & " And [TaskName] = " & Quotes(strTaskName)
            ElseIf Not blnFromSchedule Then
                strSQLStatement = strSQLStatement & " AND [TaskName] IS NULL"
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConn = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(objConn, strDBName)

                If blnOpenConnection Then
                    objRS = CreateObject("ADODB.Recordset")
                    ' WHERE 1=2 matches no rows, so the recordset opens empty and serves only as a
                    ' target for AddNew with the table's columns.
                    blnOpenRecordset = OpenRecordSet(objRS, "SELECT * FROM " & strReportHostInputSettingsTableName & " WHERE 1=2", objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                End If
            Else
                blnOpenConnection = OpenDBConnectionEx(objConn, strDBName)

                If blnOpenConnection Then
                    ' Same empty-recordset trick on the SQL path, opened through the Ex helpers
                    ' that match OpenDBConnectionEx.
                    blnOpenRecordset = OpenRecordsetEx(objConn, objRS, "SELECT * FROM " & strReportHostInputSettingsTableName & " WHERE 1=2")
                End If
            End If
            ' The delete and the insert both depend on the connection. If it does not open, no row
            ' is removed or added and nothing is logged here.
            If blnOpenConnection Then
                ' Option 128 is adExecuteNoRecords. The delete runs before the insert so each
                ' report and task name keep a single settings row. When the task name is empty the
                ' delete covers every row of the report from a schedule, and otherwise only rows
                ' with a null TaskName.
                objConn.Execute(strSQLStatement, , mGlob.adExecuteNoRecords)

                If blnOpenRecordset Then
                    ' The insert also needs the recordset. When only the connection opened, the
                    ' delete above still runs and no new row is added.
                    objRS.AddNew()

                    objRS("Report Name") = strReportName
                    objRS("Host Input Option") = HostInputOption
                    ' TaskName is assigned only for a non-empty task name. Otherwise the row is
                    ' added without setting that column.
                    If Not ISEmpty(strTaskName) Then
                        objRS("TaskName") = strTaskName
                    End If
                    objRS("Profile Name") = strProfileName
                    objRS("Profile Type") = ProfileType

                    objRS.Update()

                    ' Each close helper matches the back end that opened the object. The same
                    ' pairing repeats at ErrorHandler.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objRS, True)
                    Else
                        CloseRecordsetEx(objRS)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConn)
                Else
                    CloseDBConnectionEx(objConn)
                End If
            End If

' Reached by falling through after a normal run as well as by Resume from ReportError. The close
' helpers here therefore run on both paths, including when objRS or objConn was never created.
ErrorHandler:
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRS, True)
            Else
                CloseRecordsetEx(objRS)
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConn)
            Else
                CloseDBConnectionEx(objConn)
            End If


            Exit Sub

ReportError:
            ' Logs under the module name "mGlob", while the other routines here use
            ' "NTFSMANAGER-Main-mGlob".
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetReportHostInputOption")
            Resume ErrorHandler
        End Sub


        '--------------------Start NSM 1.5---------------------------------------
        'Function Name      :   GetScanProfileType
        'Inputs             :   strProfileName - Name of Profile
        '                       ProfileType - Return Profile Type
        'Output             :   True if successful
        'Purpose            :   Gets the Profile's type
        '----------------------------------------------------------------------

        Public Function GetScanProfileType(ByVal strProfileName As String, ByRef ProfileType As NTFSManagerCommon.ScanProfileTypeEnum) As Boolean
            On Error GoTo ReportError

            Dim blnResult As Boolean
            Dim objCScanProfileWrapper As NTFSManagerDomainScanner.ScanProfile
            Dim strPath As String

            ' Reset before anything can fail, so the caller gets spTypeUnknown when Initialize
            ' returns False or an error occurs before the lookup.
            ProfileType = NTFSManagerCommon.ScanProfileTypeEnum.spTypeUnknown

            blnResult = False

            objCScanProfileWrapper = New NTFSManagerDomainScanner.ScanProfile

            With objCScanProfileWrapper
                strPath = mGlob.CurrentPath()
                ' Every ScanProfile wrapper in this module is initialized with the application
                ' path, the error log path in that folder and the same fixed string. The query
                ' runs only if Initialize returns True, and otherwise the function returns False.
                If .Initialize(strPath, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log"), "2.2.00") Then
                    blnResult = objCScanProfileWrapper.GetProfileType(strProfileName, ProfileType)
                End If
            End With
' Reached on success and after errors. The wrapper reference is dropped, and blnResult, still
' False on any failure, becomes the return value.
ErrorHandler:
            objCScanProfileWrapper = Nothing
            GetScanProfileType = blnResult

            Exit Function

ReportError:
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetScanProfileType")
            Resume ErrorHandler

        End Function
        '--------------------End NSM 1.5-----------------------------------------

        '--------------------Start NSM 1.5---------------------------------------
        'Function Name      :   GetComputerListForScanProfile
        'Inputs             :   strProfileName - Name of Profile
        '                       varComputerList - List of Computers (vararray)
        '                       varEntriesRead - Count of Rows in varComputerList
        'Output             :   True if successful
        'Purpose            :   Gets the Computer List from a defined profile
        '----------------------------------------------------------------------
        Public Function GetComputerListForScanProfile( _
        ByVal strProfileName As String, _
        ByVal strDomainName As String, _
        ByRef varComputerList As Object, _
        ByRef varEntriesRead As Object) As Boolean

            On Error GoTo ReportError

            Dim blnResult As Boolean
            Dim objCScanProfileWrapper As NTFSManagerDomainScanner.ScanProfile
            Dim strPath As String
            Dim strErrorLogFilename As String


            blnResult = False

            objCScanProfileWrapper = New NTFSManagerDomainScanner.ScanProfile

            With objCScanProfileWrapper
                strPath = mGlob.CurrentPath()
                strErrorLogFilename = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log")
                ' varComputerList and varEntriesRead are passed through by reference, so the
                ' wrapper fills the caller's own variables. If Initialize fails, they keep
                ' whatever the caller passed in.
                If .Initialize(strPath, strErrorLogFilename, "2.2.00") Then
                    blnResult = objCScanProfileWrapper.GetProfileComputerList(strProfileName _
                    , strDomainName _
                    , varComputerList _
                    , varEntriesRead)
                End If
            End With
ErrorHandler:
            ' Runs on both paths, so the wrapper reference is released even after a logged error.
            objCScanProfileWrapper = Nothing

            GetComputerListForScanProfile = blnResult

            Exit Function

ReportError:
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetComputerListForScanProfile")
            Resume ErrorHandler

        End Function
        '--------------------End NSM 1.5-----------------------------------------

        '--------------------Start NSM 1.5---------------------------------------
        'Function Name      :   GetDomainListForScanProfile
        'Inputs             :   strProfileName - Name of Profile
        '                       varDomainList - List of domains (vararray)
        '                       varEntriesRead - Count of Rows in varDomainList
        'Output             :   True if successful
        'Purpose            :   Gets the Domain names from a defined profile
        '----------------------------------------------------------------------
        Public Function GetDomainListForScanProfile( _
        ByVal strProfileName As String, _
        ByRef varDomainList As Object, _
        ByRef varEntriesRead As Object) As Boolean

            On Error GoTo ReportError

            Dim blnResult As Boolean
            Dim objCScanProfileWrapper As NTFSManagerDomainScanner.ScanProfile
            Dim strPath As String
            Dim strErrorLogFilename As String


            blnResult = False

            objCScanProfileWrapper = New NTFSManagerDomainScanner.ScanProfile

            With objCScanProfileWrapper
                strPath = mGlob.CurrentPath()
                strErrorLogFilename = mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log")
                ' Same shape as GetComputerListForScanProfile but with no domain argument. The
                ' results come back through varDomainList and varEntriesRead.
                If .Initialize(strPath, strErrorLogFilename, "2.2.00") Then
                    blnResult = objCScanProfileWrapper.GetProfileDomainList(strProfileName _
                    , varDomainList _
                    , varEntriesRead)
                End If
            End With
ErrorHandler:
            objCScanProfileWrapper = Nothing

            GetDomainListForScanProfile = blnResult

            Exit Function

ReportError:
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetDomainListForScanProfile")
            Resume ErrorHandler

        End Function
        '--------------------End NSM 1.5-----------------------------------------


        '--------------------Start NSM 1.5---------------------------------------
        'Function Name      :   SaveComputerListForScanProfile
        'Inputs             :   strDatabaseName - Path to the database
        '                       strProfileName - Name of the profile
        '                       strDomainName - Name of the domain
        'Output             :   True if successful
        'Purpose            :   Saves the computer list of a profile to the database
        '----------------------------------------------------------------------
        Public Function SaveComputerListForScanProfile(ByVal strDatabaseName As String, _
        ByVal strProfileName As String, _
        ByVal strDomainName As String) As Boolean

            ' Filled by GetScanProfileType and written into every row saved below.
            Dim ProfileType As NTFSManagerCommon.ScanProfileTypeEnum
            On Error GoTo ReportError

            Dim intIndex As Integer
            Dim varComputerList As Object
            Dim varEntriesRead As Object
            Dim wblnResult As Boolean
            Dim objConn As Object
            Dim objRS As Object

            varComputerList = Nothing
            varEntriesRead = Nothing
            objConn = Nothing
            objRS = Nothing
            wblnResult = False

            ' A name made only of spaces counts as empty, so nothing is removed or saved and the
            ' function returns False.
            If Not ISEmpty(Trim(strProfileName)) Then
                ' Zap runs with the profile-name criteria before the type and list lookups, so it
                ' happens even when those lookups fail and no new rows follow.
                Zap("tblProfileComputerList", strDatabaseName, "[Profile Name] = " & Quotes(strProfileName))
                If GetScanProfileType(strProfileName, ProfileType) Then
                    ' Both lookups must return True. A Nothing list after a True return still
                    ' leaves wblnResult False.
                    If GetComputerListForScanProfile(strProfileName, strDomainName, varComputerList, varEntriesRead) Then
                        If Not IsNothing(varComputerList) Then
                            objConn = CreateObject("ADODB.Connection")
                            If OpenConnection(objConn, strDatabaseName) Then
                                objRS = CreateObject("ADODB.Recordset")
                                ' WHERE 1=2 opens an empty recordset used only to append rows.
                                If OpenRecordSet(objRS, "SELECT * FROM tblProfileComputerList WHERE 1=2", objConn, CursorType.adOpenForwardOnly, LockType.adLockOptimistic) Then
                                    ' UBound gives the last index, so three hosts write rows 0, 1
                                    ' and 2. Each row repeats the profile name, type and domain
                                    ' and differs only in Host Name. The loop bound comes from
                                    ' UBound, not from varEntriesRead.
                                    For intIndex = 0 To UBound(varComputerList)
                                        objRS.AddNew()
                                        objRS("Profile Name") = strProfileName
                                        objRS("Profile Type") = ProfileType
                                        objRS("Domain Name") = strDomainName
                                        objRS("Host Name") = varComputerList(intIndex)
                                        objRS.Update()
                                    Next
                                    ' Set only after every row has been updated without an error,
                                    ' so a failure partway through returns False with the earlier
                                    ' rows already written.
                                    wblnResult = True
                                    CloseRecordset(objRS, True)
                                End If
                                CloseConnection(objConn)
                            End If
                        End If
                    End If
                End If
            Else
                'do not process.
            End If


' The checks test only for Nothing, so these close calls run on the success path too. After an
' error, they are the only close.
ErrorHandler:
            If Not objRS Is Nothing Then
                CloseRecordset(objRS, True)
            End If
            If Not objConn Is Nothing Then
                CloseConnection(objConn)
            End If

            SaveComputerListForScanProfile = wblnResult

            Exit Function

ReportError:
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "SaveComputerListForScanProfile")
            Resume ErrorHandler

        End Function
        '--------------------End NSM 1.5-----------------------------------------

        '********************** Procedure Header ******************************
        'Procedure Name     :   LoadSelectedScanProfile
        'Inputs             :   strProfileName  - Name of the profile to be selected.
        '                       ScanProfilesComboBox - Combolist control holding the profile names.
        '
        'Outputs            :   Nothing
        'Function Calls     :   ISEmpty, Quotes, IsItemPresentInList
        '
        'Purpose            :   To select a particular scan profile in
        '                       the scan profile comboBox.
        '********************** End Function Header ****************************
        Public Sub LoadSelectedScanProfile(ByVal strProfileName As String, _
         ByRef ScanProfilesComboBox As System.Windows.Forms.ComboBox)
            ' Filled through the third argument of IsItemPresentInList.
            Dim lngIndex As Short
            On Error GoTo ReportError

            Dim blnItemFoundInList As Boolean
            ' Blank or space-only names do nothing and show no message.
            If Not ISEmpty(Trim(strProfileName)) Then
                blnItemFoundInList = IsItemPresentInList(ScanProfilesComboBox, strProfileName, lngIndex)
                If blnItemFoundInList Then
                    ' The text is set only when the item is found with an index of 0 or more. A
                    ' found item with a negative index changes nothing and shows no message.
                    If lngIndex >= 0 Then
                        ScanProfilesComboBox.Text = strProfileName
                    End If
                Else
                    ' A missing profile is reported to the user in a message box rather than
                    ' logged.
                    MsgBox("The Profile " & Quotes(strProfileName) & " was not found.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                End If
            Else
                'not profile is selected. This may happen when user selects "*Create New Scan Profile*"
            End If

ErrorHandler:

            Exit Sub

ReportError:
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSelectedScanProfile")
            Resume ErrorHandler

        End Sub
        '--------------------Start NSM 1.5---------------------------------------

        '************ SUB HEADER ************************************************
        '* SUB NAME:       SaveReportHostInputOption
        '* PURPOSE:        Clears the stored host input option of a report and
        '*                 stores it again when it comes from a scan profile.
        '*
        '* OUTPUTS:       None
        '************************************************************************
        Public Sub SaveReportHostInputOption( _
                            ByRef strReportName As String, _
                            ByRef strTaskName As String, _
                            ByRef blnFromSchedule As Boolean, _
                            ByRef ReportHostInputOption As NTFSManagerCommon.ReportHostInputOptionEnum, _
                            ByRef strProfileName As String, _
                            ByRef ScanProfileType As NTFSManagerCommon.ScanProfileTypeEnum _
        )
            ' All parameters are ByRef, but none is changed here. There is no On Error in this
            ' sub, so any error raised here goes to the caller, unlike the routines around it.
            Dim strDBName As String
            Dim strSQLCriteria As String

            Dim strReportHostInputSettingsTableName As String
            Dim strResName As String = String.Empty

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If blnFromSchedule Then
                    strDBName = StartupHelpers.GObj_DataHandler.DbName("TempScheduleInfo")
                Else
                    strDBName = StartupHelpers.GObj_DataHandler.DbName("Schedule")
                End If
            Else
                If blnFromSchedule Then
                    strResName = StartupHelpers.GObj_DataHandler.GetTableResName("TempScheduleInfo")
                    strDBName = StartupHelpers.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                Else
                    strResName = StartupHelpers.GObj_DataHandler.GetTableResName("Schedule")
                    strDBName = StartupHelpers.GObj_DataHandler.SingleSQLDbName("Schedule")
                End If
            End If

            ' Same table-name rule as SetReportHostInputOption: the resource prefix is used only
            ' on the SQL back end.
            strReportHostInputSettingsTableName = "[" & strResName & "tblReportHostInputSettings]"

            ' From a schedule, task T adds [TaskName] = T, and an empty task leaves only the
            ' report-name test. Outside a schedule the filter always adds [TaskName] IS NULL, even
            ' when a task name was passed.
            strSQLCriteria = "[Report Name] = " & Quotes(strReportName)
            If blnFromSchedule Then
                If Not ISEmpty(strTaskName) Then
                    strSQLCriteria = strSQLCriteria & " And [TaskName] = " & Quotes(strTaskName)
                End If
            Else
                strSQLCriteria = strSQLCriteria & " AND [TaskName] IS NULL"
            End If

            ' Each back end uses its own clearing helper, given the bracketed table name, the
            ' database name and the criteria built above.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap(strReportHostInputSettingsTableName, strDBName, strSQLCriteria)
            Else
                ZapSQLTable(strReportHostInputSettingsTableName, strDBName, strSQLCriteria)
            End If

            ' Only the scan-profile option is written back, so for any other option the matching
            ' rows are cleared and nothing is added. SetReportHostInputOption then builds and runs
            ' its own delete before inserting.
            If ReportHostInputOption = NTFSManagerCommon.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                SetReportHostInputOption(strReportName, strTaskName, blnFromSchedule, ReportHostInputOption, strProfileName, ScanProfileType)
            End If

        End Sub

        '********************** Procedure Header ******************************
        'Procedure Name     :   PreviewScanProfile
        'Inputs             :   strProfileName
        'Outputs            :   Nothing
        'Purpose            :   Show the Preview of ScanProfile
        'Example Call       :   PreviewScanProfile
        '********************** End Function Header ****************************
        Public Sub PreviewScanProfile(ByVal strProfileName As String)
            On Error GoTo ReportError

            Dim CScanProfileWrapper As NTFSManagerDomainScanner.ScanProfile

            CScanProfileWrapper = New NTFSManagerDomainScanner.ScanProfile

            With CScanProfileWrapper
                ' The preview is shown only when Initialize returns True. A False result ends the
                ' sub with no message.
                If .Initialize(mGlob.CurrentPath(), mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log"), "2.2.00") Then
                    CScanProfileWrapper.ShowPreview(strProfileName)
                End If
            End With

ErrorHandler:
            CScanProfileWrapper = Nothing
            Exit Sub

ReportError:
            ' Err.Number and Err.Description are copied into locals so the same values go to both
            ' the log and the message box. Unlike the other routines here, this error is also
            ' shown to the user.
            Dim erCode As Integer
            Dim erText As String

            erCode = Err.Number
            erText = Err.Description

            mGlob.WriteToLog(erCode, erText, "NTFSMANAGER-Main-mGlob", "PreviewScanProfile")
            MsgBox("The following error occurred previewing the profile: " & vbNewLine & erText, MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Resume ErrorHandler
        End Sub

        '********************** Procedure Header ******************************
        'Procedure Name     :   ApplyScanProfileToTree
        'Inputs             :   objSourceWindow - Form of the filterring source
        '                       objTreeview - TreeView control to load the nodes
        '                       strCurrentScanProfileName - Profile Name
        '                       strNewScanProfileName - New Profile Name
        '                       blnForceRefreshProfile - Reapply the profile even if unchanged
        '                       strAppliedProfileName - Returns the applied profile name
        'Purpose            :   Apply Profile To Tree View
        '********************** End Function Header ****************************
        Public Function ApplyScanProfileToTree(ByRef objSourceWindow As Object, _
        ByRef objTreeview As Windows.Forms.TreeView, _
        ByVal strCurrentScanProfileName As String, _
        ByVal strNewScanProfileName As String, _
        ByVal blnForceRefreshProfile As Boolean, _
        ByRef strAppliedProfileName As String _
        ) As Boolean
            On Error GoTo ReportError

            Dim blnRefreshTree As Boolean
            Dim blnResult As Boolean

            ' The applied name stays empty unless a refresh is triggered, so a caller can tell
            ' from it whether anything changed.
            strAppliedProfileName = ""

            blnRefreshTree = False
            blnResult = False

            If Not objTreeview Is Nothing Then
                ' UCase makes the comparison ignore case. Current "Default" and new "DEFAULT"
                ' without the force flag cause no refresh, while the force flag refreshes even for
                ' identical names. A Nothing tree view skips this check entirely.
                If UCase(strCurrentScanProfileName) <> UCase(strNewScanProfileName) Or blnForceRefreshProfile Then
                    strAppliedProfileName = strNewScanProfileName
                    ' objSourceWindow is late bound and must expose a ScanProfileName property. A
                    ' missing member raises a runtime error, which is logged and makes the
                    ' function return False.
                    objSourceWindow.ScanProfileName = strAppliedProfileName
                    blnRefreshTree = True
                End If
            End If

            If blnRefreshTree Then
                ' objTreeview is not passed to RefreshData. The tree view only decides whether the
                ' refresh happens.
                RefreshData(116, NTFSManagerCommon.SourceControlEnum.SourceControlTreeView)
            End If

            ' True means no error occurred, whether or not a refresh happened.
            blnResult = True

ErrorHandler:
            ApplyScanProfileToTree = blnResult

            Exit Function

ReportError:
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ApplyScanProfileToTree")
            Resume ErrorHandler
        End Function


        '********************** Procedure Header ******************************
        'Procedure Name     :   CreateScanProfileFromFavorites
        'Outputs            :   Nothing
        'Function Calls     :   CreateProfileFromComputerList
        'Purpose            :   Transfer favorites to scan profile
        '************************************************************************
        Public Function CreateScanProfileFromFavorites() As Boolean
            Dim intCounter As Integer
            On Error GoTo ReportError
            Dim objConn As Object
            Dim objRS As Object
            Dim listComputerName() As String
            Dim blnhasItem As Boolean
            Dim blnSuccessfulTask As Boolean
            Dim strDBName As String
            Dim strSource As String
            Dim ScanProfile As NTFSManagerDomainScanner.ScanProfile

            objConn = Nothing
            objRS = Nothing
            listComputerName = Nothing
            blnSuccessfulTask = False
            blnhasItem = False

            ' Favorites are read from NTFSManagerInfo.src in the application path.
            strDBName = mGlob.CurrentPath("NTFSManagerInfo.src")

            objConn = CreateObject("ADODB.Connection")
            If OpenConnection(objConn, strDBName) Then
                objRS = CreateObject("ADODB.Recordset")
                ' A client-side cursor makes RecordCount report the real row count, which sizes
                ' the array below. A forward-only server cursor in ADO would report -1 instead.
                objRS.CursorLocation = CursorLocation.adUseClient
                If OpenRecordSet(objRS, "SELECT [Host Name] from [tblFavorites]", objConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                    If Not objRS.EOF Then
                        ' Three favorite rows give ReDim listComputerName(2), so the loop fills
                        ' indices 0 to 2 in read order.
                        ReDim listComputerName(objRS.recordcount - 1)
                        blnhasItem = True
                        intCounter = 0
                    End If
                    While Not objRS.EOF
                        listComputerName(intCounter) = objRS("Host Name").Value()
                        intCounter = intCounter + 1
                        objRS.MoveNext()
                    End While
                End If
            End If
            If blnhasItem Then
                ScanProfile = New NTFSManagerDomainScanner.ScanProfile
                With ScanProfile
                    strSource = mGlob.CurrentPath()
                    If .Initialize(strSource, mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log"), "2.2.00") Then
                        ' The collected host names go to the wrapper under the fixed profile name
                        ' Favorites.
                        blnSuccessfulTask = ScanProfile.CreateProfileFromComputerList("Favorites", 2, 1, listComputerName)
                    End If
                End With
                ' Zap runs on tblFavorites whenever rows were read, whether or not the profile was
                ' created.
                Zap("tblFavorites", strDBName, "")
            End If
ErrorHandler:
            ' Runs on both paths. CloseConnection and CloseRecordset are called even when the
            ' objects were never created.
            CloseConnection(objConn)
            CloseRecordset(objRS, True)
            ScanProfile = Nothing
            If blnhasItem Then
                listComputerName = Nothing
            End If
            ' False when there were no favorites, the database or recordset did not open,
            ' Initialize failed, or an error was logged.
            CreateScanProfileFromFavorites = blnSuccessfulTask
            Exit Function
ReportError:
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CreateScanProfileFromFavorites")
            Resume ErrorHandler
        End Function

        '********************** Procedure Header ******************************
        'Procedure Name     :   IsDomainResourceName
        'Purpose            :   Checks given string is the name of a domain resource
        '********************** End Function Header ****************************
        Public Function IsDomainResourceName( _
                        ByVal strResourceName As String _
                        ) As Boolean
            ' Only the three listed names return True. For an empty or space-only name the return
            ' value is never assigned, so the function returns the Boolean default, False.
            If Not ISEmpty(Trim(strResourceName)) Then
                If (strResourceName = "Domains" Or _
                strResourceName = "Registrys" Or _
                strResourceName = "EnvironmentInfos") Then
                    IsDomainResourceName = True
                Else
                    IsDomainResourceName = False
                End If
            Else
                'No resource name
                'do not process.
            End If
        End Function


    End Module
End Namespace
