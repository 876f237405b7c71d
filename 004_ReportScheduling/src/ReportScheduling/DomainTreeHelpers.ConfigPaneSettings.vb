' Reads configuration-pane settings from the custom property table. It then uses them, together
' with an enumeration mode read from a settings file, to set the connection manager's enumeration
' mode and the startup wizard's radio buttons. GetConfigPaneSetting branches on the back-end
' database option: the MDB path uses late-bound ADODB objects, and the other path uses the Ex
' helpers with a resolved table-name prefix. InitializeEnumSettings calls GetConfigPaneSetting and
' FindEnumMode before deciding anything. GetTables builds bracketed table names and adds a prefix
' only for the SQL back end.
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


    ''' <summary>
    ''' Prefix placed inside the brackets of table names when the back end is SQL.
    ''' </summary>
    Public Const DOM_DB As String = "Dom"
    Public ReadOnly Property GetTables(ByVal tabname As String) As Object

        Get
            Dim strTableNames() As String = Nothing
            ' Stays empty for every other back end, so the prefix then adds nothing.
            Dim strDbName As Object = String.Empty
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strDbName = DOM_DB
            End If

            ' Only "Domains-Summary" is handled; any other name leaves strTableNames as Nothing.
            ' On SQL it yields "[DomtblDomainSummary]", otherwise "[tblDomainSummary]".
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
    ''' Returns True only when at least one property row was read; an exception gives False. Each
    ''' ByRef string keeps the caller's value if its property row is absent.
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
                ' The MDB back end resolves the database file through DbName("Filter"), while the
                ' other back end uses SingleSQLDbName.
                isOpen = OpenConnection(cn, StartupHelpers.GObj_DataHandler.DbName("Filter"))
            Else
                isOpen = OpenDBConnectionEx(cn, StartupHelpers.GObj_DataHandler.SingleSQLDbName("Filter"))
            End If
            If isOpen Then

                If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then

                    ConnStatus = OpenRecordSet(rst, "Select * from tblCustomPropertySettings", cn, CursorType.adOpenDynamic, LockType.adLockPessimistic)
                Else
                    ' On the non-MDB back end, the table name is prefixed with
                    ' GetTableResName("Filter") inside the brackets.
                    ConnStatus = OpenRecordsetEx(cn, rst, "Select * from [" & StartupHelpers.GObj_DataHandler.GetTableResName("Filter") & "tblCustomPropertySettings]")
                End If

                If ConnStatus Then

                    While Not rst.EOF
                        ' Rows with any other property name are skipped. The EnumMode row fills
                        ' strAutoHideMode.
                        Select Case rst("Property Name").Value
                            Case "ShowConfigPane"

                                strShowActionPane = rst("Property Value").Value

                            Case "EnumMode"

                                strAutoHideMode = rst("Property Value").Value


                        End Select

                        rst.MoveNext()
                        ' Set inside the loop, so an empty table leaves retval False even though
                        ' the query succeeded.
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
            ' The Finally block repeats the close calls so the recordset and connection are
            ' released on every exit path, including after an exception.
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
            ' The return value is ignored. Both strings start empty, so a missing ShowConfigPane
            ' row leads to the Else branch.
            GetConfigPaneSetting(strShowActionPane, strAutoHideMode)

            ' Fills mode from the SQL server settings file in the Settings path. Mode 0 keeps
            ' EnumerationMode 0 and any other value becomes 1; for example, mode 2 gives 1.
            StartupHelpers.FindEnumMode(Path.Combine(NTFSManagerCommon.mGlob.CurrentPath("Settings", True), SQL_SERVER_SETTINGS), mode)

            ' Both branches set the mode and radio button the same way. Only the "Y" branch also
            ' calls ShowEnumerationSettings("enumeration").
            If strShowActionPane = "Y" Then

                If mode = 0 Then
                    NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0
                Else
                    NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1
                End If

                If NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0 Then
                    ' The wizard's default instance is checked before its radio button is set;
                    ' mode 0 selects NetBrowserRadio.
                    If Not My.Forms.frmStartupWizard Is Nothing Then
                        My.Forms.frmStartupWizard.NetBrowserRadio.Checked = True
                    End If

                ElseIf NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1 Then
                    ' Mode 1 selects AdRadio.
                    If Not My.Forms.frmStartupWizard Is Nothing Then
                        My.Forms.frmStartupWizard.AdRadio.Checked = True
                    End If

                End If

                ShowEnumerationSettings("enumeration")

            Else


                If mode = 0 Then
                    NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0
                Else
                    NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1
                End If

                If NTFSManagerCommon.ADConnectionManager.EnumerationMode = 0 Then

                    If Not My.Forms.frmStartupWizard Is Nothing Then
                        My.Forms.frmStartupWizard.NetBrowserRadio.Checked = True
                    End If
                ElseIf NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1 Then

                    If Not My.Forms.frmStartupWizard Is Nothing Then
                        My.Forms.frmStartupWizard.AdRadio.Checked = True
                    End If
                End If

            End If
        Catch ex As Exception
            ' Failures are written to the log with Err's number and description, and are not
            ' rethrown to the caller.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "InitializeEnumSettings")
        End Try


    End Sub


#End Region
End Module
End Namespace
