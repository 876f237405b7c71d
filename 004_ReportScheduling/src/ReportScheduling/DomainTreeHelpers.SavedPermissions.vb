' Loads a saved report task's settings from the "Power Search" database. These are its selected
' common, basic and advanced permission names, its tblSearchReports row and its shared folder
' paths. Every method checks ADConnectionManager.BackEndDatabase, opens either an ADODB connection
' (MDB) or an Ex connection (other back ends), opens a recordset filtered on the task name and
' copies columns into ByRef outputs. It then closes the recordset before the connection, using the
' helper family that matches the back end. Exceptions are logged, not rethrown, so a caller sees
' whatever the outputs held when the failure happened.
Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Friend Module DomainTreeHelpers


    ''' <summary>
    ''' Default for the ReportType parameter of GetReportDetails, so an omitted argument reads
    ''' "DACL" unless a stored row overwrites it.
    ''' </summary>
    Public Const DACL = "DACL"


    ''' <summary>
    ''' Appends each distinct Name from the task's tblSelectedCommonPermissions rows to
    ''' lstSelectedAllowPerm, in recordset order. The list must already exist. Entries already in it
    ''' are kept and also count as duplicates, so a second call with the same list adds nothing new.
    ''' Nothing is added if the connection or recordset fails to open.
    ''' </summary>
    Public Sub GetSelectedCommonPermissions(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        ' The handles are late-bound objects. The two flags record whether each open succeeded,
        ' and the reads and closes below run only when the matching flag is True.
        Dim objConnection = Nothing, objSavedObjects = Nothing, blnOpened As Boolean = False, blnObjRecOpen As Boolean = False
        Try
            ' The same back-end test is repeated before every open and close, so each object is
            ' opened and closed by helpers of the same family.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                ' The MDB path needs a connection object created first and opens it against the
                ' file named by DbName; the other path lets OpenDBConnectionEx fill objConnection
                ' itself.
                blnOpened = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                blnOpened = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnOpened = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objSavedObjects = CreateObject("ADODB.Recordset")
                    ' The task name passes through Quotes before being joined into the filter. A
                    ' forward-only cursor suffices because rows are read once, in order.
                    blnObjRecOpen = OpenRecordSet(objSavedObjects, "Select * from [tblSelectedCommonPermissions] where [TaskName]=" & Quotes(strTaskName), objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    ' The GetTableResName prefix is placed inside the brackets, so the table
                    ' resolves as prefix followed by tblSelectedCommonPermissions.
                    blnObjRecOpen = OpenRecordsetEx(objConnection, objSavedObjects, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") + "tblSelectedCommonPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If
                If blnObjRecOpen = True Then
                    Dim strSelAccCode As String
                    Do While Not objSavedObjects.Eof
                        If Not IsDBNull(objSavedObjects("Type").value.ToString) Then
                            strSelAccCode = objSavedObjects("Type").value.ToString
                            ' A linear Contains check keeps the list free of repeats, so rows
                            ' named A, B, A add A then B.
                            If lstSelectedAllowPerm.Contains(objSavedObjects("Name").value.ToString) = False Then
                                lstSelectedAllowPerm.Add(objSavedObjects("Name").value.ToString)
                            End If
                        End If
                        ' Advancing runs for every row, including ones not added, so the Eof loop
                        ' can end.
                        objSavedObjects.Movenext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        ' The recordset is closed before the connection it was opened on.
                        CloseRecordset(objSavedObjects)
                    Else
                        CloseRecordsetEx(objSavedObjects)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' The logged number and text come from the VB Err object, not from ex.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedCommonPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as GetSelectedCommonPermissions against tblSelectedBasicPermissions.
    ''' Names already in lstSelectedAllowPerm are kept and are not added again.
    ''' </summary>
    Public Sub GetSelectedBasicPermissions(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        Dim objConnection = Nothing, objSavedObjects = Nothing, blnOpened As Boolean = False, blnObjRecOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnOpened = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                blnOpened = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnOpened = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objSavedObjects = CreateObject("ADODB.Recordset")
                    blnObjRecOpen = OpenRecordSet(objSavedObjects, "Select * from [tblSelectedBasicPermissions] where [TaskName]=" & Quotes(strTaskName), objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnObjRecOpen = OpenRecordsetEx(objConnection, objSavedObjects, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") + "tblSelectedBasicPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If
                If blnObjRecOpen = True Then
                    Dim strSelAccCode As String
                    Do While Not objSavedObjects.Eof
                        If Not IsDBNull(objSavedObjects("Type").value.ToString) Then
                            strSelAccCode = objSavedObjects("Type").value.ToString
                            ' A name already present, whether from an earlier row or from before
                            ' the call, is skipped.
                            If lstSelectedAllowPerm.Contains(objSavedObjects("Name").value.ToString) = False Then
                                lstSelectedAllowPerm.Add(objSavedObjects("Name").value.ToString)
                            End If
                        End If
                        objSavedObjects.Movenext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objSavedObjects)
                    Else
                        CloseRecordsetEx(objSavedObjects)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedBasicPermissions")
        End Try
    End Sub


    ''' <summary>
    ''' Follows the same steps as the other two permission readers against
    ''' tblSelectedAdvancedPermissions. DctSelectedAllowPerm is a List of names and gains only names
    ''' it does not already contain.
    ''' </summary>
    Public Sub GetSelectedAdvancedPermissions(ByVal strTaskName As String, ByRef DctSelectedAllowPerm As List(Of String))
        Dim objConnection = Nothing, objSavedObjects = Nothing, blnOpened As Boolean = False, blnObjRecOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnOpened = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                blnOpened = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnOpened = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objSavedObjects = CreateObject("ADODB.Recordset")
                    blnObjRecOpen = OpenRecordSet(objSavedObjects, "Select * from [tblSelectedAdvancedPermissions] where [TaskName]=" & Quotes(strTaskName), objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnObjRecOpen = OpenRecordsetEx(objConnection, objSavedObjects, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") + "tblSelectedAdvancedPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If
                If blnObjRecOpen = True Then
                    Dim strSelAccCode As String
                    Do While Not objSavedObjects.Eof
                        If Not IsDBNull(objSavedObjects("Type").value.ToString) Then
                            strSelAccCode = objSavedObjects("Type").value.ToString
                            If DctSelectedAllowPerm.Contains(objSavedObjects("Name").value.ToString) = False Then
                                DctSelectedAllowPerm.Add(objSavedObjects("Name").value.ToString)
                            End If
                        End If
                        objSavedObjects.Movenext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objSavedObjects)
                    Else
                        CloseRecordsetEx(objSavedObjects)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSelectedAdvancedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the report settings from the current row of a tblSearchReports query on TaskName.
    ''' Optional ByRef parameters let callers omit fields they do not need, but every column is
    ''' still read. The flag columns become True only for the exact text "Y".
    ''' </summary>
    Public Sub GetReportDetails(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef iInheritanceMode As Integer, ByRef UserProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True, Optional ByRef ReportType As String = DACL, Optional ByRef IsBasic As String = Nothing)
        Dim objConnection = Nothing, objReports = Nothing, blnOpened As Boolean = False, blnObjRecOpen As Boolean = False, strIsAllUsers As String = String.Empty, strUser As String = String.Empty, strLocalGroup As String = String.Empty, strGlobalGroup As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnOpened = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                blnOpened = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnOpened = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objReports = CreateObject("ADODB.Recordset")
                    blnObjRecOpen = OpenRecordSet(objReports, "Select * from [tblSearchReports] where [TaskName]=" & Quotes(ReportName), objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnObjRecOpen = OpenRecordsetEx(objConnection, objReports, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") + "tblSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If
                ' Only the current row is read and there is no Eof test before the reads, so a
                ' matching row is expected. When several rows share the task name, the first one
                ' returned is used.
                If blnObjRecOpen = True Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' Assignments happen one by one, so a failure partway leaves earlier
                        ' outputs updated and later ones unchanged.
                        Description = objReports("Description").value.ToString
                        strIsAllUsers = objReports("Type").value.ToString
                        UserProfileName = objReports("UserProfile").value.ToString
                        ' CInt converts the text, so "2" gives 2. An empty or non-numeric value
                        ' throws and jumps to the catch block. By then Description and
                        ' UserProfileName are already set, but blnIsAllUsers and the later outputs
                        ' keep their prior values.
                        iInheritanceMode = CInt(objReports("Inheritance Mode").value.ToString)
                        ' The Type column drives the all-users flag. "Y" gives True, while "N", an
                        ' empty field or any other text gives False.
                        blnIsAllUsers = IIf(strIsAllUsers = "Y", True, False)
                        ' User, LocalGroup and GlobalGroup follow the same rule: only "Y" maps to
                        ' True, so a stored blank turns off a default of True.
                        strUser = objReports("User").value.ToString
                        User = IIf(strUser = "Y", True, False)
                        strLocalGroup = objReports("LocalGroup").value.ToString
                        strGlobalGroup = objReports("GlobalGroup").value.ToString
                        LocalGroup = IIf(strLocalGroup = "Y", True, False)
                        GlobalGroup = IIf(strGlobalGroup = "Y", True, False)
                        ' Overwrites the DACL default with whatever is stored, even an empty
                        ' string.
                        ReportType = objReports("ReportType").value.ToString
                        ' IsBasic is returned as raw text, not converted to a Boolean.
                        IsBasic = objReports("IsBasic").value.ToString
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objReports)
                    Else
                        CloseRecordsetEx(objReports)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetReportDetails")
            ' Unlike the other methods, this catch block passes both objects and both open flags
            ' to CloseReportDbObjects to release them.
            CloseReportDbObjects(objConnection, objReports, blnOpened, blnObjRecOpen)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the Folder Path values from the task's tblSharedFoldersList rows into lstItems,
    ''' starting at index 0. When no row matches, the array is left exactly as passed in.
    ''' </summary>
    Public Sub GetSavedShareFolderList(ByVal strTaskName As String, ByRef lstItems() As Object)
        Dim objConnection = Nothing, objEffectivity = Nothing, blnOpened As Boolean = False, blnObjRecOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                blnOpened = OpenConnection(objConnection, StartupHelpers.GObj_DataHandler.DbName("Power Search"))
            Else
                blnOpened = OpenDBConnectionEx(objConnection, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnOpened = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    objEffectivity = CreateObject("ADODB.Recordset")
                    blnObjRecOpen = OpenRecordSet(objEffectivity, "Select * from [tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), objConnection, CursorType.adOpenForwardOnly, LockType.adLockOptimistic)
                Else
                    blnObjRecOpen = OpenRecordsetEx(objConnection, objEffectivity, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Power Search") + "tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnObjRecOpen = True Then
                    ' Err is not cleared here, so this test reflects whatever error state is
                    ' current at this point.
                    If Err.Number = 0 Then
                        ' iCount counts rows read so far and sets the array's upper bound on each
                        ' pass.
                        Dim iCount As Object = 0
                        Do While Not objEffectivity.Eof
                            iCount = iCount + 1
                            ' VB's ReDim sets the upper bound, not the length, so after n rows the
                            ' array holds n+1 elements. With two rows, indices 0 and 1 hold paths
                            ' and index 2 is Nothing. Preserve keeps the entries already written.
                            ReDim Preserve lstItems(iCount)
                            ' A null Folder Path leaves its slot unassigned, so positions stay
                            ' aligned with row order. For the first row that slot keeps whatever
                            ' the passed array held at index 0.
                            If Not IsDBNull(objEffectivity("Folder Path").value) Then
                                lstItems(iCount - 1) = objEffectivity("Folder Path").value.ToString
                            End If
                            objEffectivity.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        CloseRecordset(objEffectivity)
                    Else
                        CloseRecordsetEx(objEffectivity)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Logs under this method's name with the Err object's number and description. Paths
            ' written before the failure remain in lstItems.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedShareFolderList")
        End Try
    End Sub

End Module
End Namespace
