Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Text
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.IO
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms.ListView
Imports NTFSManagerCommon.mVariables

Imports System.Security.AccessControl
Imports System.Security.Principal

Partial Public Module mGlob

    Private Function ConvertString(ByVal strText As String, ByVal conversion As mVariables.ConversionEnum) As String
        Dim strResult As String
        If conversion = mVariables.ConversionEnum.TOLowerCase Then
            strResult = strText.ToLower()
        ElseIf conversion = mVariables.ConversionEnum.ToUpperCase Then
            strResult = strText.ToUpper()
        Else
            Dim convertedBytes As Byte()
            If conversion = mVariables.ConversionEnum.ToUnicode Then
                Dim unicodeBytes As Byte() = Encoding.Unicode.GetBytes(strText)
                convertedBytes = Encoding.Convert(Encoding.Default, Encoding.Unicode, unicodeBytes)
                strResult = Encoding.Unicode.GetString(convertedBytes)
            ElseIf conversion = mVariables.ConversionEnum.FromUniCode Then
                convertedBytes = Encoding.GetEncoding(1252).GetBytes(strText)
                strResult = Encoding.Unicode.GetString(convertedBytes)
            Else
                strResult = Nothing
            End If
        End If
        Return strResult
    End Function

#Region "FUNCTION RetrieveDataFromInstallState....Function to read the installation path of the application."
    Function RetrieveDataFromInstallState(ByVal propertyName As String) As String
        Dim RetrieveData As String
        Dim retDestDir As String = String.Empty
        Try
            RetrieveData = String.Empty
            retDestDir = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), NTFS_AUDITOR_APP_PATH)
            Dim installstatepath As String = System.IO.Path.Combine(Application.StartupPath, "NTFSAUDITORInstaller.InstallState")
            If File.Exists(installstatepath) Then
                Dim fileStream As Stream = Nothing
                Dim propertyFound As Boolean = False
                Dim soapFormatter As SoapFormatter
                Dim STstateInfo As Hashtable
                Try
                    Dim nestedSavedStates As IDictionary()
                    Dim nestedSavedState As IDictionary
                    fileStream = New FileStream(installstatepath, FileMode.Open, FileAccess.Read, FileShare.None)
                    soapFormatter = New SoapFormatter
                    STstateInfo = CType(soapFormatter.Deserialize(fileStream), Hashtable)

                    If Not STstateInfo Is Nothing And STstateInfo.ContainsKey("_reserved_nestedSavedStates") Then
                        nestedSavedStates = CType(STstateInfo("_reserved_nestedSavedStates"), IDictionary())
                        If Not nestedSavedStates Is Nothing Then
                            For Each nestedSavedState In nestedSavedStates
                                If nestedSavedState.Contains(propertyName) Then
                                    retDestDir = nestedSavedState(propertyName).ToString()
                                    propertyFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If propertyFound = False Then

                        RetrieveData = String.Format("The INSTALLSTATE file '{0}' does not contain '{1}' information.", installstatepath, propertyName)
                    End If
                Catch ex As Exception
                    RetrieveData = ex.Message
                    retDestDir = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), NTFS_AUDITOR_APP_PATH)
                Finally
                    If Not fileStream Is Nothing Then
                        fileStream.Flush()
                        fileStream.Close()
                        fileStream = Nothing
                    End If
                    soapFormatter = Nothing
                    STstateInfo = Nothing
                End Try
            Else

                RetrieveData = String.Format("The INSTALLSTATE file '{0}' is not found in the installation folder.", installstatepath)
                retDestDir = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), NTFS_AUDITOR_APP_PATH)
            End If
        Catch ex As Exception
            RetrieveData = ex.Message
            retDestDir = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), NTFS_AUDITOR_APP_PATH)
        End Try
        Return retDestDir
    End Function
#End Region

    Public Function CheckSQLExistence(ByVal strServerName As String, ByVal DatabaseName As String, Optional ByVal iAuthMode As Integer = 0, Optional ByVal strUserName As String = Nothing, Optional ByVal strPassword As String = Nothing) As Boolean
        Dim strMDF As String = String.Empty
        Dim strLDF As String = String.Empty
        CheckSQLExistence = False
        Dim objConnection As Object = Nothing
        Try
            objConnection = CreateObject("ADODB.Connection")
            If iAuthMode = 1 Then
                objConnection.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;User ID=" & strUserName & ";Password=" & strPassword
            ElseIf iAuthMode = 0 Then
                objConnection.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;Integrated Security=SSPI"
            End If

            objConnection.open()
            CheckSQLExistence = True
            objConnection.Close()
        Catch exp As Exception
            Dim intErrNumber As Integer
            Dim strErrDescription As String
            intErrNumber = Err.Number
            strErrDescription = Err.Description
            CheckSQLExistence = False
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CheckSQLExistence")
            MessageBox.Show("Error occured while opening connection " & vbNewLine & CStr(intErrNumber) & vbNewLine & strErrDescription, "NTFSSecurityManager", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Function
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean
        Dim connectionString As String = String.Empty
        OpenSQLConnection = False
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then
                If ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                    connectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                    connectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
                End If
                objConnectionObject = New SqlConnection(connectionString)
                objConnectionObject.Open()
                OpenSQLConnection = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "OpenSQLConnection")
            OpenSQLConnection = False
        Finally

        End Try
    End Function

    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean
        CloseSQLConnection = False
        Try
            If Not objConnectionObject Is Nothing Then
                If objConnectionObject.State = ConnectionState.Open Then
                    objConnectionObject.Close()
                    CloseSQLConnection = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CloseSQLConnection")
            CloseSQLConnection = False
        Finally
            If SetNothing = True Then
                objConnectionObject = Nothing
            End If
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------
    'Function Name            : ZapSQLTable
    'Properties               : Astr_TableName
    '                           Astr_DbName
    '                           astrCondition (Optional)
    'Creation Date            : 05/04/2008
    'Purpose                  : Deleting rows of a table based upon specified condition
    'Input parameters         : Table Name (Required), Databasename (Required), Condition (optional)
    'Output parameters        : Boolean. (True if the delete operation is successful)
    '------------------------------------------------------------------------------------------------------------
    Public Function ZapSQLTable(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        Dim Conn As Object = Nothing
        Dim i_Nstring As String = String.Empty
        Try
            If OpenDBConnectionEx(Conn, Astr_DbName) Then
                Conn.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , mGlob.adExecuteNoRecords)
                ZapSQLTable = True
            End If
            CloseDBConnectionEx(Conn)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ZapSQLTable")
            CloseDBConnectionEx(Conn)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------
    'Function Name            : OpenDBConnectionEx
    'Properties               : objCnSrc
    '                           strDestDBId
    'Creation Date            : 05/04/2008
    'Purpose                  : To Open database connection
    'Input parameters         : Connection , Dbname
    'Output parameters        : True or false
    '------------------------------------------------------------------------------------------------------------
    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean
        Dim intErrNumber As Integer

        Dim strErrDescription As String
        Dim strMDF As String = String.Empty
        Dim strLDF As String = String.Empty
        Dim strFileName As String
        strFileName = String.Empty
        OpenDBConnectionEx = False
        objCnSrc = Nothing
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then

                objCnSrc = CreateObject("ADODB.Connection")
                If ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";Integrated Security=SSPI"
                End If

                objCnSrc.open()
                OpenDBConnectionEx = True
            End If
        Catch exp As Exception
            intErrNumber = Err.Number
            strErrDescription = Err.Description
            OpenDBConnectionEx = False
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "OpenDBConnectionEx")
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------
    'Function Name            : CloseDBConnectionEx
    'Properties               : objCnSrc
    'Creation Date            : 05/04/2008
    'Purpose                  : To Close database connection
    'Input parameters         : Connection Object
    '------------------------------------------------------------------------------------------------------------
    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)
        On Error GoTo errhappened

        If ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then

            Err.Clear()
            If objCnSrc IsNot Nothing Then
                Err.Clear()
                If objCnSrc.state = 1 Then
                    objCnSrc.Close()
                End If
                Err.Clear()
                objCnSrc = Nothing
            End If
        End If
        Exit Sub
errhappened:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CloseDBConnectionEx")
        Resume Next
    End Sub
    '------------------------------------------------------------------------------------------------------------
    'Function Name            : CloseRecordsetEx
    'Properties               : objRsSrc
    'Creation Date            : 05/04/2008
    'Purpose                  : To Close Recordset object.
    'Input parameters         : Recordset object
    '------------------------------------------------------------------------------------------------------------
    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)
        On Error GoTo errhappened
        If ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then

            Err.Clear()
            If objRsSrc IsNot Nothing Then
                Err.Clear()
                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If
                Err.Clear()
                objRsSrc = Nothing
            End If
        End If
        Exit Sub
errhappened:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CloseRecordsetEx")
        Resume Next
    End Sub
    ' Closes a recordset, then its connection, with the helpers of the chosen back end:
    ' CloseRecordset/CloseConnection for Access, CloseRecordsetEx/CloseDBConnectionEx for SQL
    ' Server. blnOpenExec = False skips the recordset, blnResult = False the connection.
    Public Sub CloseReportDbObjects(ByRef objConn As Object, ByRef objRs As Object, Optional ByVal blnResult As Boolean = True, Optional ByVal blnOpenExec As Boolean = True)
        If blnOpenExec = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseRecordset(objRs, True) 'CloseRecordset
            Else
                CloseRecordsetEx(objRs)
            End If
        End If
        If blnResult = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                CloseConnection(objConn) 'Close connection 
            Else
                CloseDBConnectionEx(objConn) 'Close connection 
            End If
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------------
    'Function Name            : OpenRecordsetEx
    'Properties               : objRsSrc
    'Creation Date            : 05/04/2008
    'Purpose                  : To open Recordset object
    'Input parameters         : Connection object, recordset object and query
    'Output parameters        : True or false
    '------------------------------------------------------------------------------------------------------------
    Public Function OpenRecordsetEx(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String) As Boolean
        OpenRecordsetEx = False
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then

                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                End If
                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If
                Err.Clear()
                objRsSrc.open(strQuery, objCnSrc, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                OpenRecordsetEx = True
            End If
        Catch exp As Exception
            OpenRecordsetEx = False
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "OpenRecordsetEx")
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------
    'Function Name            : OpenRecordsetExWithLocation
    'Properties               : objRsSrc
    'Creation Date            : 05/04/2008
    'Purpose                  : To open Recordset object with location.
    'Input parameters         : Reference of Connection object, recordset object , Query string and db location
    'Output parameters        : True or false
    '------------------------------------------------------------------------------------------------------------
    Public Function OpenRecordsetExWithLocation(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String, ByVal Location As CursorLocationEnum) As Boolean
        OpenRecordsetExWithLocation = False
        Try
            If ADConnectionManager.BackEndDatabase = DatabaseOption.SQL Then
                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                    objRsSrc.CursorLocation = Location
                End If
                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If
                Err.Clear()
                objRsSrc.open(strQuery, objCnSrc, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                OpenRecordsetExWithLocation = True
            End If
        Catch ex As Exception
            OpenRecordsetExWithLocation = False
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "OpenRecordsetExWithLocation")
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------
    'Function Name            : GetSQLRecordSet
    'Properties               : objCnSRC
    'Creation Date            : 05/04/2008
    'Purpose                  : To get table rows based upon the query
    'Input parameters         : Connection Object, Record set object database name and query.
    'Output parameters        : True or false
    '------------------------------------------------------------------------------------------------------------
    Public Function GetSQLRecordSet(ByRef objCnSRC As Object, ByRef objSQLRS As Object, ByVal strSQLDatabaseName As String, ByVal strQuery As String) As Boolean
        GetSQLRecordSet = False
        Try
            If OpenDBConnectionEx(objCnSRC, strSQLDatabaseName) Then
                GetSQLRecordSet = OpenRecordsetEx(objCnSRC, objSQLRS, strQuery)
                If Not GetSQLRecordSet Then CloseDBConnectionEx(objCnSRC)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSQLRecordSet")
        End Try
    End Function
End Module
