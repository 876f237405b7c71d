' Adds captioned root nodes to a tree view, and runs a user-and-group enumeration for one server
' through a late-bound COM component. AddRootTreeNode turns a resource key into an "Enterprise -
' ..." caption and hands the new node back through a ByRef argument. Collect first looks in the
' backend's status table for an existing "Enumeration-UserGroups" row for the server. Only when
' none exists does it fetch the domain credentials, create the enumerator, attach empty SQL
' recordsets when SQL is the backend, and run the enumeration. Recordsets and the connection are
' closed in the Finally block.
Imports NTFSManagerCommon
Imports ShareSelection
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports System.ComponentModel


Namespace NTFSManagerDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    Public Delegate Sub AddNodeToTree(ByVal RefeNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)

    ''' <summary>
    ''' Returns True only when a tree view is given and the trimmed name is non-empty;
    ''' RootNodeReference is cleared first, so callers get Nothing whenever no node was added.
    ''' </summary>
    Public Function AddRootTreeNode(ByRef objTreeview As TreeView, ByVal strInternalResourceName As String, ByRef RootNodeReference As TreeNode, Optional ByVal strNodeImage As Object = "net") As Boolean
        Const PROC_NAME As String = "AddRootTreeNode"
        On Error GoTo ERROR_HANDLER
        RootNodeReference = Nothing
        AddRootTreeNode = False
        If Not objTreeview Is Nothing And Not NTFSManagerCommon.mGlob.ISEmpty(Trim(strInternalResourceName)) Then

            ' Keys are compared case-insensitively, and four known keys get fixed captions:
            ' "users" gives "Enterprise - USERS AND GROUPS". Any other key is upper-cased, so
            ' "printers" gives "Enterprise - PRINTERS". The node key is empty, and one image is
            ' used for both the normal and selected states.
            If UCase(strInternalResourceName) = UCase("SystemInfos") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("SystemInfo"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Registrys") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Registry"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Users") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Users and Groups"), strNodeImage, strNodeImage)
            ElseIf UCase(strInternalResourceName) = UCase("Resources") Then
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase("Shares and Resources"), strNodeImage, strNodeImage)
            Else
                RootNodeReference = objTreeview.Nodes.Add("", "Enterprise - " & UCase(strInternalResourceName), strNodeImage, strNodeImage)
            End If
            AddRootTreeNode = True
        End If
SUB_EXIT:
        Exit Function
ERROR_HANDLER:
        ' Any runtime error is logged under this procedure's name and the function reports False.
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, PROC_NAME)
        AddRootTreeNode = False
        Resume SUB_EXIT
    End Function

    ''' <summary>
    ''' Returns False only when a SQL recordset cannot be opened; exceptions are logged but leave
    ''' the result True.
    ''' </summary>
    Public Function Collect(ByRef varServers As String, ByRef strDomainName As String, ByVal AppDatapath As String, ByVal ErrorLogFilePath As String) As Boolean
        Dim objARKReg As Object
        Dim lngCntr As Short
        Dim mvarCntr As Short
        Dim arrMachines() As String
        Dim PasswordArr() As String
        Dim UsernameArr() As String
        Dim objConnection As Object
        Dim rsSQLConnct As Object
        Dim rsStatus As Object
        Dim rsErrorInfo As Object
        Dim TblCollectionStatus As String = String.Empty
        Try
            Dim UserName As String
            Dim PassWord As String
            Collect = True
            ' A value of -1 means no machine is queued; it stays -1 when a status row already
            ' exists, so the function leaves before creating the COM object.
            mvarCntr = -1

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                TblCollectionStatus = "[Enumerationtblstatus]"
            Else
                TblCollectionStatus = "[tblstatus]"
            End If

            ' Src is stored with a leading "\\", so server "FS01" is matched as "\\FS01". The
            ' second argument selects the data source: the enumeration file path for MDB, or a
            ' connection name built from the local machine name for SQL.
            If HasData("Select [ReportStatus] from " & TblCollectionStatus & " where [Src] = " & NTFSManagerCommon.mGlob.Quotes("\\" & varServers) & " And [ReportName] = " & NTFSManagerCommon.mGlob.Quotes("Enumeration-UserGroups"), IIf(ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB, CurrentPath(ENUMERATION, True), "NTFSSecurityManager-" & My.Computer.Name)) = False Then

                mvarCntr = mvarCntr + 1
                ReDim arrMachines(mvarCntr)
                ReDim UsernameArr(mvarCntr)
                ReDim PasswordArr(mvarCntr)

                arrMachines(mvarCntr) = varServers
                UserName = String.Empty
                PassWord = String.Empty
                ' Both values start empty and are filled by reference for the domain.
                ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, UserName, PassWord)
                UsernameArr(mvarCntr) = UserName
                PasswordArr(mvarCntr) = PassWord

            End If
            ' Jumping out of the Try still runs the Finally block before the function returns.
            If mvarCntr = -1 Then GoTo SUB_EXIT
            objARKReg = CreateObject("NTFSManagerSupport.ARKInfo")
            objARKReg.bstrInteractive = "Y"
            objARKReg.ErrorLogFileName = IIf(String.IsNullOrEmpty(ErrorLogFilePath), CurrentPath("NTFSSecurityManagerErrorLog.Log", True), ErrorLogFilePath)
            objARKReg.IsMDB = True

            If ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.SQL Then
                'Creating Recordset
                If Not GetSQLRecordSet(objConnection, rsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [EnumerationtblAllAccounts] where 1=2") Then Collect = False : GoTo SUB_EXIT

                If Not GetSQLRecordSet(objConnection, rsStatus, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [EnumerationtblStatus] where 1=2") Then Collect = False : GoTo SUB_EXIT

                If Not GetSQLRecordSet(objConnection, rsErrorInfo, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [EnumerationtblError] where 1=2") Then Collect = False : GoTo SUB_EXIT

                objARKReg.IsMDB = False

                objARKReg.rsSQLConnct = rsSQLConnct
                objARKReg.rsStatus = rsStatus
                objARKReg.rsErrorInfo = rsErrorInfo

            ElseIf ADConnectionManager.BackEndDatabase = NTFSManagerCommon.mGlob.DatabaseOption.MDB Then
                objARKReg.IsMDB = True
            End If

            ' The arrays hold at most one entry here, so this loop runs once for the queued
            ' server.
            For lngCntr = 0 To UBound(arrMachines)

                objARKReg.EnumerateObjectsEx(arrMachines(lngCntr), "Enumeration-UserGroups", CurrentPath(ENUMERATION, True), UsernameArr(lngCntr), PasswordArr(lngCntr))
            Next lngCntr

        Catch ex As Exception
            ' Inside the Catch, Err reflects the caught exception, so its number and text are
            ' logged.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
        Finally
            objARKReg = Nothing
            Erase arrMachines

            'close recordsets and connection
            If Not rsSQLConnct Is Nothing Then CloseRecordsetEx(rsSQLConnct)
            If Not rsStatus Is Nothing Then CloseRecordsetEx(rsStatus)
            If Not rsErrorInfo Is Nothing Then CloseRecordsetEx(rsErrorInfo)
            ' The connection is closed after the recordsets opened on it.
            If Not objConnection Is Nothing Then CloseDBConnectionEx(objConnection)
        End Try
SUB_EXIT:
    End Function

End Class
End Namespace
