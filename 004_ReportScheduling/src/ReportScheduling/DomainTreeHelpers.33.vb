Imports Pelvera.Windows.Application
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSManager.Common
Imports System.IO
Imports System.Data.SqlClient
Imports Pelvera.Windows.Management
Imports Pelvera.DirectoryServices
Imports Microsoft.VisualBasic.Compatibility

Namespace ReportScheduling
Partial Module DomainTreeHelpers


    Public Const DOM_DB As String = "Dom"
    ''' <summary>
    ''' Only the SQL Server back end gets the "Dom" prefix, so "Domains-Summary" becomes
    ''' "[DomtblDomainSummary]" there and "[tblDomainSummary]" otherwise.
    ''' </summary>
    Public ReadOnly Property GetTables(ByVal tabname As String) As Object

        Get
            Dim strTableNames() As String = Nothing
            Dim strDbName As Object = String.Empty
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strDbName = DOM_DB
            End If

            ' Any other table name leaves the array as Nothing.
            Select Case tabname
                Case "Domains-Summary"

                    ReDim strTableNames(0)

                    strTableNames(0) = "[" & strDbName & "tblDomainSummary]"


            End Select
            Return VB6.CopyArray(strTableNames)
        End Get

    End Property

#Region "SQL Server Details"


    ''' <summary>
    ''' Returns True only if at least one settings row was read. An empty table, a failed open or an
    ''' exception all return False and leave both ByRef strings unchanged.
    ''' </summary>
    Public Function GetConfigPaneSetting(Optional ByRef strShowActionPane As String = "", Optional ByRef strAutoHideMode As String = "") As Boolean
        Dim rst, cn As Object
        Dim retval As Boolean
        Dim isOpen As Boolean
        Dim ConnStatus As Boolean = False
        cn = Nothing
        rst = Nothing
        isOpen = False

        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                cn = CreateObject("ADODB.Connection")
                rst = CreateObject("ADODB.Recordset")
                isOpen = OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Filter"))
            Else
                isOpen = OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter"))
            End If
            If isOpen Then

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                    ConnStatus = OpenRecordSet(rst, "Select * from tblCustomPropertySettings", cn, CursorType.adOpenDynamic, LockType.adLockPessimistic)
                Else
                    ConnStatus = OpenRecordsetEx(cn, rst, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings]")
                End If

                If ConnStatus Then

                    ' If a property name appears more than once, the last row read wins.
                    While Not rst.EOF
                        Select Case rst("Property Name").Value
                            Case "ShowConfigPane"

                                strShowActionPane = rst("Property Value").Value

                            Case "EnumMode"

                                strAutoHideMode = rst("Property Value").Value


                        End Select

                        rst.MoveNext()
                        retval = True
                    End While

                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        CloseRecordset(rst, True)
                    Else
                        CloseRecordsetEx(rst)
                    End If
                End If

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                    CloseConnection(cn)
                Else
                    CloseDBConnectionEx(cn)
                End If


            End If
        Catch ex As Exception
            retval = False
        Finally
            ' The Finally block calls the close helpers on every path, including when opening or
            ' reading threw before the explicit closes above.
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseRecordset(rst, True)
            Else
                CloseRecordsetEx(rst)
            End If

            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                CloseConnection(cn)
            Else
                CloseDBConnectionEx(cn)
            End If

        End Try

        GetConfigPaneSetting = retval

    End Function
    Public Sub InitializeEnumSettings()
        Try


            Dim strShowActionPane As String = String.Empty
            Dim strAutoHideMode As String = String.Empty
            Dim mode As Integer
            ' The result is ignored. If the read fails, strShowActionPane stays empty and the
            ' non-"Y" branch runs.
            GetConfigPaneSetting(strShowActionPane, strAutoHideMode)

            ' The enumeration mode comes from the settings file, not from the EnumMode value
            ' returned above. mode starts at 0.
            StartupHelpers.FindEnumMode(Path.Combine(NTFSManagerCommon.mGlob.CurrentPath("Settings", True), SQL_SERVER_SETTINGS), mode)

            If strShowActionPane = "Y" Then

                ' Any nonzero mode is stored as 1, so 2 becomes automatic enumeration.
                If mode = 0 Then
                    NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0
                Else
                    NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1
                End If

                If NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0 Then
                    If Not My.Forms.frmConfigurationSettings Is Nothing Then
                        My.Forms.frmConfigurationSettings.optManualEnum.Checked = True
                    End If

                ElseIf NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1 Then
                    If Not My.Forms.frmConfigurationSettings Is Nothing Then
                        My.Forms.frmConfigurationSettings.optAutoEnum.Checked = True
                    End If

                End If

                ' Only the "Y" setting shows the enumeration settings. Both branches apply the
                ' mode to the form the same way.
                ShowEnumerationSettings("enumeration")

            Else


                If mode = 0 Then
                    NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0
                Else
                    NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1
                End If

                If NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0 Then

                    If Not My.Forms.frmConfigurationSettings Is Nothing Then
                        My.Forms.frmConfigurationSettings.optManualEnum.Checked = True
                    End If
                ElseIf NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1 Then

                    If Not My.Forms.frmConfigurationSettings Is Nothing Then
                        My.Forms.frmConfigurationSettings.optAutoEnum.Checked = True
                    End If
                End If

            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "InitializeEnumSettings")
        End Try


    End Sub
    ''' <summary>
    ''' This only tests that the server accepts a login to master. With iAuthMode 0 the configured
    ''' server name is used and strServerName is ignored. Any other iAuthMode leaves the connection
    ''' string empty, so the open fails.
    ''' </summary>
    Public Function CheckSQLExistence(ByVal strServerName As String, ByVal DatabaseName As String, Optional ByVal iAuthMode As Integer = 0, Optional ByVal strUserName As String = Nothing, Optional ByVal strPassword As String = Nothing) As Boolean
        Dim strConnString As String = String.Empty
        Dim strCompareQuery As String = String.Empty
        CheckSQLExistence = False
        Dim cn = Nothing
        Try
            cn = CreateObject("ADODB.Connection")
            If iAuthMode = 1 Then

                cn.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;" & "User ID=" & strUserName & ";Password=" & strPassword
            ElseIf iAuthMode = 0 Then
                cn.ConnectionString = "Provider=sqloledb;Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";Initial Catalog=Master " & """;Integrated Security=SSPI"
            End If
            cn.open()
            CheckSQLExistence = True
        Catch ex As Exception
            Dim intErrorNumber As Integer
            Dim strDescription As String
            intErrorNumber = Err.Number
            strDescription = Err.Description
            CheckSQLExistence = False
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CheckSQLExistence")
            ' Failures are shown to the user as well as logged, so call this from the UI thread.
            Windows.Forms.MessageBox.Show("Error occured while opening connection " & vbCrLf & intErrorNumber & vbCrLf & strDescription, NTFS_AUDITOR, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
        End Try
    End Function

    ''' <summary>
    ''' Returns False without touching objConnectionObject unless the back end is SQL Server. The
    ''' caller owns the opened connection and should release it with CloseSQLConnection.
    ''' </summary>
    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean

        OpenSQLConnection = False
        Dim strConnString As String = String.Empty

        Try
            If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL) Then
                ' If the auth mode is neither of these, the connection string stays empty and Open
                ' throws. That is logged and returns False.
                If (NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication) Then
                    strConnString = "Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserName & ";Password=" & NTFSManagerCommon.ADConnectionManager.SQLServerUserPassword
                ElseIf (NTFSManagerCommon.ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication) Then
                    strConnString = "Data Source=" & NTFSManagerCommon.ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
                End If
                objConnectionObject = New SqlConnection(strConnString)
                objConnectionObject.Open()
                OpenSQLConnection = True
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "OpenSQLConnection")
            OpenSQLConnection = False
        Finally


        End Try
    End Function

    ''' <summary>
    ''' Returns True only when this call closed an open connection. Nothing or an already closed
    ''' connection gives False.
    ''' </summary>
    Public Function CloseSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean

        CloseSQLConnection = False
        Try

            If Not (objConnectionObject Is Nothing) Then
                If (objConnectionObject.State = ConnectionState.Open) Then
                    objConnectionObject.Close()
                    CloseSQLConnection = True
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CloseSQLConnection")
            CloseSQLConnection = False
        Finally
            ' The caller's reference is cleared even if Close threw.
            If SetNothing = True Then
                objConnectionObject = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' astrCondition is appended after " Where " as given and must not include the keyword itself.
    ''' An empty condition deletes every row. Returns False if the connection cannot be opened or
    ''' the delete fails.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean

        Dim cn = Nothing
        Dim strQuery As String = String.Empty
        Try
            If OpenDBConnectionEx(cn, Astr_DbName) Then
                ' 128 is ADO's adExecuteNoRecords option, so no recordset is built for the delete.
                cn.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , CShort(128))
                ZapSQLTable = True
            End If
            CloseDBConnectionEx(cn)
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "ZapSQLTable")
        End Try
    End Function


#End Region
End Module
End Namespace
