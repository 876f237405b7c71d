' Helper routines for a Windows Forms security management tool: closing ADO connections and
' recordsets, searching grids and lists, resolving a computer's NetBIOS names, keeping a list of
' evaluation domains, and filling the domain tables. ADO and the NTFSManagerSupport.ARKInfo
' component are late bound through Object variables and CreateObject, so calls on them are
' resolved at run time. The evaluation-domain helpers share the module-level list
' gvarAppEvaluationDomainList and the count giAppEvaluationDomainCount; GetAppEvalDomainList fills
' the list from ARKevn.dat, and IsValidHostSelection and IsValidComboHostSelection check a chosen
' domain against it through LookupEvaluationDomainList. Most routines log errors through
' WriteToLog and report failure through a Boolean result rather than raising.
Imports VB = Microsoft.VisualBasic
Imports System.DirectoryServices
Imports Pelvera.Management.Security
Imports Pelvera.Windows.SharePermissionManagement
Partial Public Module mGlob
    
    ''' <summary>
    ''' Closes the connection only if its state is 1 (open), then releases the caller's reference
    ''' through ByRef; passing Nothing does nothing.
    ''' </summary>
    Sub CloseConnection(ByRef aObjCn As Object)

        On Error GoTo ErrHandler

        If aObjCn Is Nothing Then Exit Sub

        If aObjCn.state = 1 Then aObjCn.Close()

        aObjCn = Nothing

        Exit Sub
ErrHandler:
        ' Resume Next logs each failing statement and carries on, so the reference is still
        ' cleared even when Close fails.
        Call WriteToLog(Information.Err().Number, Information.Err().Description, "mGlob", "CloseConnection")
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes the recordset, and if it is still open, cancels any pending edit and closes it again;
    ''' abSetNothing = False closes it but leaves the caller's reference in place.
    ''' </summary>
    Sub CloseRecordset(ByRef aObjRs As Object, Optional ByRef abSetNothing As Boolean = True)

        On Error GoTo ErrHandler

        If aObjRs Is Nothing Then Exit Sub

        If aObjRs.state = 1 Then
            aObjRs.Close()
            If aObjRs.state = 1 Then
                aObjRs.CancelUpdate()
                aObjRs.Close()
            End If
        End If

        If abSetNothing Then aObjRs = Nothing

        Exit Sub
ErrHandler:
        Call WriteToLog(Information.Err().Number, Information.Err().Description, "mGlob", "CloseRecordset")
        Resume Next
    End Sub

    ''' <summary>
    ''' Compares each column header wrapped in square brackets with strFieldName, so "[Domain Name]"
    ''' matches a header of "Domain Name"; returns the first matching column index, or -1 when none
    ''' matches.
    ''' </summary>
    Function IsFieldPresentInGrid(ByRef objGrid As Object, ByVal strFieldName As String) As Short

        Dim iIndex As Short
        Dim iCounter As Short
        iIndex = -1

        For iCounter = 0 To objGrid.ColumnCount - 1
            If "[" & objGrid.Columns(iCounter).HeaderText & "]" = strFieldName Then
                iIndex = iCounter
                Exit For
            End If
        Next iCounter

        IsFieldPresentInGrid = iIndex

    End Function

    ''' <summary>
    ''' Finds an item by case-insensitive text comparison; the index is written back only when the
    ''' caller passes a non-Nothing varIndex, because the default of Nothing skips that step.
    ''' </summary>
    Function IsItemPresentInList(ByRef SourceControl As Object, ByVal strItem As String, Optional ByRef varIndex As Object = Nothing) As Boolean

        Dim iCounter As Short
        IsItemPresentInList = True

        For iCounter = 0 To SourceControl.Items.Count - 1

            If UCase(SourceControl.Items(iCounter).ToString) = UCase(strItem) Then
                If Not IsNothing(varIndex) Then
                    varIndex = iCounter
                End If
                Exit Function
            End If
        Next iCounter

        IsItemPresentInList = False

    End Function

    Function IsDomainResourceName(ByVal strResourceName As String) As Boolean

        ' A blank or whitespace-only name never reaches the comparison, so the result stays at its
        ' default of False.
        If Not ISEmpty(VB.Trim(strResourceName)) Then
            ' The match is exact and case-sensitive, so "domains" returns False.
            If strResourceName = "Domains" Or strResourceName = "Registrys" Or strResourceName = "EnvironmentInfos" Then
                IsDomainResourceName = True
            Else
                IsDomainResourceName = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns True when ARKInfo.GetNETBIOSName returns 0 and fills both NetBIOS names through
    ''' ByRef; otherwise it returns False with varErrorInfo set to a two-element array of error code
    ''' and description.
    ''' </summary>
    Function GetComputerDomainName(ByVal strComputerName As String, ByVal strUserName As String, ByVal strPassword As String, _
                                   ByVal blnShowConnectAsDlg As Boolean, ByVal lngHandletoWindow As Integer, _
                                   ByRef strNetbiosDomainName As String, ByRef strNetbiosComputerName As String, ByRef varErrorInfo As Object) As Boolean

        On Error GoTo ErrHandler

        Dim oARKInfo As Object
        Dim iResult As Integer
        Dim strErrDesc As String = ""

        'Create the ARKInfo object
        oARKInfo = CreateObject("NTFSManagerSupport.ARKInfo")

        'Set the path and name of the log file in which error messages will be stored
        oARKInfo.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)

        'Set the parent window's window handle for displaying the Connect As Dialog Box
        oARKInfo.WindowHWND = lngHandletoWindow

        'Get the NetBIOS name for the computer
        iResult = oARKInfo.GetNETBIOSName(strComputerName, strUserName, strPassword, blnShowConnectAsDlg, strNetbiosComputerName, _
                                          strNetbiosDomainName, strErrDesc)

        'If the result is ok then Return True
        If iResult = 0 Then
            GetComputerDomainName = True

        Else

            'If exception occurred then set the description appropriately
            If iResult = -1 Then
                ' A result of -1 from GetNETBIOSName gets a fixed description, replacing any text
                ' it returned in strErrDesc.
                strErrDesc = "An exception occurred."
            End If

            'Set the errors and return value
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = iResult

            ' Any other nonzero code with no description gets a generic message, so element 1 of
            ' varErrorInfo is never blank.
            If ISEmpty(strErrDesc) Then
                strErrDesc = "An unknown error occurred."
            End If

            varErrorInfo(1) = strErrDesc
            GetComputerDomainName = False
            Call WriteToLog(iResult, strErrDesc, "NTFSMANAGER-Main-mGlob", "GetComputerDomainName")
        End If

CleanUp:
        oARKInfo = Nothing
        Exit Function

ErrHandler:

        ' Runtime errors, including a failed CreateObject, are reported in the same two-element
        ' form, using the Err number and description.
        iResult = Information.Err().Number
        strErrDesc = Information.Err().Description

        'Set the errors and return value
        varErrorInfo = New Object(1) {}
        varErrorInfo(0) = iResult
        varErrorInfo(1) = strErrDesc

        GetComputerDomainName = False
        Call WriteToLog(iResult, strErrDesc, "NTFSMANAGER-Main-mGlob", "GetComputerDomainName")
        ' Resume CleanUp clears the error state and still releases the ARKInfo object.
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Compares strDomainName with every entry, ignoring case, and returns True if any entry
    ''' matches; a blank name or a Nothing list returns False.
    ''' </summary>
    Function LookupEvaluationDomainList(ByVal strDomainName As String, ByRef varEvalDomainList As Object) As Boolean

        On Error GoTo ErrHandler
        Dim vVarDomainListSplit As String
        Dim i As Short
        Dim strLookupItem As String
        LookupEvaluationDomainList = False

        If ISEmpty(VB.Trim(strDomainName)) Then GoTo CleanUp

        If Not IsNothing(varEvalDomainList) Then
            For i = 0 To UBound(varEvalDomainList)
                strLookupItem = LCase(strDomainName)

                vVarDomainListSplit = LCase(varEvalDomainList(i))
                If strLookupItem = vVarDomainListSplit Then
                    ' The loop does not stop at a match, so it always scans the whole list.
                    LookupEvaluationDomainList = True
                End If
            Next i
        End If

CleanUp:
        Exit Function

ErrHandler:
        WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-mGlob", "LookupEvaluationDomainList")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Appends the domain to the array, creating it with one element when it is Nothing, and then
    ''' stores the new length in the global count; blank names leave the array unchanged.
    ''' </summary>
    Function UpdateAppEvalDomainList(ByRef varAppEvaluationDomainList As Object, ByVal strDomainName As String) As Boolean

        Dim iUBound As Short
        If ISEmpty(VB.Trim(strDomainName)) Then Exit Function

        If IsNothing(varAppEvaluationDomainList) Then
            iUBound = 0
            ReDim varAppEvaluationDomainList(iUBound)
            varAppEvaluationDomainList(iUBound) = strDomainName
        Else
            iUBound = UBound(varAppEvaluationDomainList)
            ' ReDim Preserve grows the array by one and keeps the existing entries, so ("A")
            ' becomes ("A", strDomainName) with UBound 1 and the count becomes 2.
            ReDim Preserve varAppEvaluationDomainList(iUBound + 1)
            varAppEvaluationDomainList(iUBound + 1) = strDomainName
        End If
        If Not IsNothing(varAppEvaluationDomainList) Then
            SetAppEvalDomainCount(UBound(varAppEvaluationDomainList) + 1)
        End If

    End Function

    ''' <summary>
    ''' Counts of zero or less are rejected and leave giAppEvaluationDomainCount unchanged.
    ''' </summary>
    Public Function SetAppEvalDomainCount(ByVal iDomainCount As Short) As Boolean

        If iDomainCount > 0 Then
            giAppEvaluationDomainCount = iDomainCount
            SetAppEvalDomainCount = True
        Else
            SetAppEvalDomainCount = False
        End If

    End Function

    ''' <summary>
    ''' Inserts one row holding the domain name into tblEvalInfo in ARKevn.dat and returns True
    ''' after Update succeeds.
    ''' </summary>
    Public Function SaveEvaluationDomainName(ByVal strFlatDomainName As String) As Boolean

        On Error GoTo ErrHandler

        Dim oConnection As Object = Nothing
        Dim oRecordset As Object = Nothing
        Dim bResult As Boolean = False
        Dim bRSOpen As Boolean = False

        If ISEmpty(VB.Trim(strFlatDomainName)) Then GoTo CleanUp

        oConnection = CreateObject("ADODB.Connection")

        bResult = OpenConnection(oConnection, CurrentPath("ARKevn.dat", True))

        If bResult = False Then
            SaveEvaluationDomainName = False
            GoTo CleanUp
        End If
        oRecordset = CreateObject("ADODB.Recordset")

        ' WHERE 1=2 opens an empty recordset that still has the table's columns, so AddNew can run
        ' without loading any existing rows.
        bRSOpen = OpenRecordSet(oRecordset, "SELECT * FROM [tblEvalInfo] WHERE 1=2", oConnection, _
        CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
        If bRSOpen = False Then
            SaveEvaluationDomainName = False
            GoTo CleanUp
        End If

        oRecordset.AddNew()
        oRecordset("Domain Name") = strFlatDomainName

        oRecordset.Update()

        SaveEvaluationDomainName = True

CleanUp:
        ' The recordset and connection are closed only when ADConnectionManager.BackEndDatabase
        ' reports 0.
        If ADConnectionManager.BackEndDatabase = 0 Then
            CloseRecordset(oRecordset)
        End If
        If ADConnectionManager.BackEndDatabase = 0 Then
            CloseConnection(oConnection)
        End If
        Exit Function

' Any failure, including on AddNew or Update, is logged and returns False through CleanUp.
ErrHandler:
        Call WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-mGlob", "SaveEvaluationDomainName")
        SaveEvaluationDomainName = False
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Rebuilds the evaluation-domain list from tblEvalInfo, first discarding whatever the caller
    ''' passed in.
    ''' </summary>
    Function GetAppEvalDomainList(ByRef varEvaluationDomainList As Object) As Boolean

        On Error GoTo ErrHandler

        Dim oConnection As Object = Nothing
        Dim oRecordset As Object = Nothing
        Dim bResult As Boolean = False
        Dim bRSOpen As Boolean = False
        Dim iCounter As Short
        GetAppEvalDomainList = False

        If Not IsNothing(varEvaluationDomainList) Then
            varEvaluationDomainList = Nothing
        End If

        oConnection = CreateObject("ADODB.Connection")

        bResult = OpenConnection(oConnection, CurrentPath("ARKevn.dat", True))

        If bResult = False Then
            GetAppEvalDomainList = False
            GoTo CleanUp
        End If
        oRecordset = CreateObject("ADODB.Recordset")
        oRecordset.CursorLocation = 3 'Use Setting Const as ADODB is not referenced and thus ADODB Cons are not available

        bRSOpen = OpenRecordSet(oRecordset, "SELECT * FROM [tblEvalInfo]", oConnection, _
        CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
        If bRSOpen = False Then
            GetAppEvalDomainList = False
            GoTo CleanUp
        End If

        ' The array is dimensioned only when the table has rows; an empty table leaves the list
        ' Nothing while the function still returns True.
        If Not oRecordset.EOF And Not oRecordset.Bof Then
            ReDim varEvaluationDomainList(0)
        End If
        iCounter = 0
        ' The iCounter < 1 condition stops the loop after the first row, so the list holds at most
        ' one domain name.
        While (Not oRecordset.EOF) And (iCounter < 1)

            ' Nvl maps a database null in the Domain Name column to Nothing.
            varEvaluationDomainList(iCounter) = Nvl(oRecordset("Domain Name").Value, Nothing)
            iCounter = iCounter + 1
            oRecordset.MoveNext() ' fetch the next evaluation domain
        End While

        GetAppEvalDomainList = True

CleanUp:
        If ADConnectionManager.BackEndDatabase = 0 Then
            CloseRecordset(oRecordset)
        End If
        If ADConnectionManager.BackEndDatabase = 0 Then
            CloseConnection(oConnection)
        End If
        Exit Function

ErrHandler:
        Call WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-mGlob", "GetAppEvalDomainList")
        GetAppEvalDomainList = False
        Resume CleanUp
    End Function

    ''' <summary>
    ''' A "computers" node is taken to name a domain directly, and a "greencomputer" node takes its
    ''' domain from its parent's text; any other node, or Nothing, gives an empty name and a False
    ''' result.
    ''' </summary>
    Function IsValidHostSelection(ByRef objTreeNode As System.Windows.Forms.TreeNode) As Boolean

        Dim strDomainName As String = ""

        If objTreeNode IsNot Nothing Then
            If objTreeNode.ImageKey = "computers" Then
                strDomainName = objTreeNode.Text
            Else
                If objTreeNode.ImageKey = "greencomputer" Then
                    If objTreeNode.Parent IsNot Nothing Then
                        strDomainName = objTreeNode.Parent.Text
                    End If
                End If
            End If
        End If
        If Not ISEmpty(strDomainName) Then
            IsValidHostSelection = LookupEvaluationDomainList(strDomainName, gvarAppEvaluationDomainList)
        End If

    End Function
    ''' <summary>
    ''' A blank domain name returns False without searching the list.
    ''' </summary>
    Function IsValidComboHostSelection(ByRef strDomainName As String) As Boolean

        If Not ISEmpty(strDomainName) Then
            IsValidComboHostSelection = LookupEvaluationDomainList(strDomainName, gvarAppEvaluationDomainList)
        End If
    End Function

    ''' <summary>
    ''' Makes sure the domain table for the current back end and enumeration mode has data,
    ''' optionally clearing the domain and server tables first; the result is False whenever no
    ''' enumeration is started, including when data already exists.
    ''' </summary>
    Public Function GetDomainList(ByVal strDatabasePathName As String, ByVal blnRefreshList As Boolean) As Boolean

        On Error GoTo ErrHandler

        Dim objSupportDLL As Object
        Dim strSQL As String = String.Empty
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing

        GetDomainList = False

        If ISEmpty(strDatabasePathName) Then GoTo CleanUp


        'If the list is to be recreated then first erase the table
        If blnRefreshList Then
            ' The tables to clear depend on two settings: MDB or SQL back end, and browser-service
            ' or Active Directory enumeration, giving four pairs of tables.
            If ADConnectionManager.BackEndDatabase() = DatabaseOption.MDB Then
                If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                    Zap("tblDomains", strDatabasePathName, "")
                    Zap("tblServers", strDatabasePathName, "")
                Else
                    Zap("tblADDomains", strDatabasePathName, "")
                    Zap("tblADServers", strDatabasePathName, "")
                End If
            Else
                If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                    ZapSQLTable("[MainDBtblDomains]", strDatabasePathName, "")
                    ZapSQLTable("[MainDBtblServers]", strDatabasePathName, "")
                Else
                    ZapSQLTable("[MainDBtblADDomains]", strDatabasePathName, "")
                    ZapSQLTable("[MainDBtblADServers]", strDatabasePathName, "")
                End If
            End If
        End If

        If ADConnectionManager.BackEndDatabase = DatabaseOption.MDB Then
            If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                strSQL = NTFS_MDB_DOMAIN_QUERY
            Else
                strSQL = "Select * from [tblADDomains]"
            End If
        ElseIf ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then
            If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                strSQL = "Select * from [MainDBtblDomains]"
            Else
                strSQL = "Select * from [MainDBtblADDomains]"
            End If
        End If


        ' Existing rows end the call here, before ARKInfo is created, which leaves the result
        ' False.
        If HasData(strSQL, strDatabasePathName) Then
            GoTo CleanUp
        End If
        'CreateObject the ARKInfo
        objSupportDLL = CreateObject("NTFSManagerSupport.ARKInfo")

        'Set the path and name of the log file in which error messages will be stored
        objSupportDLL.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)

        If ADConnectionManager.BackEndDatabase() = DatabaseOption.MDB Then
            objSupportDLL.IsMDB = True
        ElseIf ADConnectionManager.BackEndDatabase() = DatabaseOption.SQL Then
            objSupportDLL.IsMDB = False
            If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
                ' For SQL in browser-service mode, an empty recordset from the SQL domain table
                ' (WHERE 1=2) is given to ARKInfo through rsSQLConnct.
                If Not GetSQLRecordSet(objConn, objRs, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") Then
                    Exit Function
                End If
                objSupportDLL.rsSQLConnct = objRs
            End If
        End If
        ' Browser-service enumeration runs in ARKInfo.GetDomainList against the database path;
        ' Active Directory enumeration goes through
        ' ADConnectionManager.ShowStatusForDomainEnumeration instead.
        If ADConnectionManager.EnumerationMode = ServerEnumeration.BrowserService Then
            'Call the GetDomainList method of ARKInfo
            objSupportDLL.GetDomainList(strDatabasePathName)
        Else
            ADConnectionManager.ShowStatusForDomainEnumeration()
        End If
        GetDomainList = True


CleanUp:
        ' Runs on every path that reaches CleanUp, whether or not the SQL recordset was opened.
        CloseRecordsetEx(objRs)
        CloseDBConnectionEx(objConn)
        objSupportDLL = Nothing
        Exit Function

ErrHandler:
        Call WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-mGlob", "GetDomainList")
        Resume CleanUp
    End Function
    ''' <summary>
    ''' Takes the text between the leading "\\" and the next backslash; for "\\SERVER01\share",
    ''' InStr from position 3 finds the backslash at 11, and Mid(path, 3, 8) gives "SERVER01".
    ''' </summary>
    Function GetComputerNameFromUncPath(ByVal strUncpath As String, ByRef strComputerName As String) As Boolean

        'Copy computername from uncpath
        Dim iIndex As Short

        iIndex = InStr(3, strUncpath, "\")

        ' With no backslash after the host, such as "\\SERVER01", strComputerName is left
        ' unchanged and the result is False.
        If iIndex > 0 Then
            strComputerName = VB.Mid(strUncpath, 3, iIndex - 3)
            GetComputerNameFromUncPath = True
        End If
CleanUp:
        Exit Function

ErrHandler:
        WriteToLog(Information.Err().Number, Information.Err().Description, "NTFSMANAGER-Main-mGlob", "GetServerNameFromUncPath")
        GetComputerNameFromUncPath = False
        Resume CleanUp
    End Function
    ''' <summary>
    ''' Treats Nothing, "" and whitespace-only strings as empty, because VB.Trim turns Nothing into
    ''' "".
    ''' </summary>
    Function ISEmpty(ByVal strName As String) As Boolean
        If VB.Trim(strName) = "" Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If
    End Function
End Module
