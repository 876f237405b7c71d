' Maps resource names to table-name prefixes and per-machine SQL database names, and creates or
' seeds the tables that belong to a resource. A resource name of "." stands for the current
' resource held in GStr_Resource. Table names are built by concatenating a resource prefix with a
' fixed suffix such as tblError, so the prefix chosen by GetTableResName decides which set of
' tables later SQL touches. Statements run through ADO with option 128 (adExecuteNoRecords), since
' they return no rows.
Imports NTFSManagerCommon

Partial Public Class DataHandler

    Public Function GetTableResName(ByVal AStr_Resource As String) As String
        ' "." is replaced by the current resource before matching, so callers can ask about the
        ' active resource without knowing its name.
        If AStr_Resource = "." Then AStr_Resource = GStr_Resource

        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                GetTableResName = "Info"
            Case "DomainList", "ServerList"
                GetTableResName = "MainDB"
            Case "Domains"
                GetTableResName = "Dom"
            Case "Resources", "Shares and Resources"
                GetTableResName = "Resource"
            Case "Reports"
                GetTableResName = "BR"
            Case "TempScheduleInfo"
                GetTableResName = "Info"
            Case "Enumerator"
                GetTableResName = "Enumeration"
            Case "EvalSettings"
                GetTableResName = "Eval"
            Case "Archive"
                GetTableResName = "Archive"
            Case "Power Search"
                GetTableResName = "PowerSearch"
            Case "Permission Manager"
                GetTableResName = "PermissionManager"
            Case "ViewReport.dat"
                GetTableResName = "ViewReport"
            ' Unrecognised names yield an empty prefix, which makes concatenated names fall back
            ' to the bare table names such as tblError.
            Case Else
                GetTableResName = ""
        End Select

    End Function

    Public Sub MakeDefaultSQLTablesWithRes(ByRef ObjSqlConnection As Object, ByVal stDBName As String, ByVal strResourceName As String)
        ' The three tables are created in order inside one Try, so if one Create fails (for
        ' example because the table already exists) the later ones are skipped and only the error
        ' is logged.
        Try
            ObjSqlConnection.Execute("Create Table [" & strResourceName & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , 128)

            ObjSqlConnection.Execute("Create Table [" & strResourceName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , 128)

            ObjSqlConnection.Execute("Create Table [" & strResourceName & "tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , 128)

        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeDefaultSQLTablesWithRes")
        End Try
    End Sub

    ''' <summary>
    ''' Seeds default rows only when a settings table is empty, and leaves existing rows untouched.
    ''' </summary>
    Private Sub InitialiseTipSettings(ByRef ConC As Object, ByVal ByStrResName As String)

        Dim RS As Object = Nothing

        ' MDB back ends open the recordset directly with ADO; other back ends go through
        ' OpenRecordsetEx.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            RS = CreateObject("ADODB.Recordset")
            RS.Open("Select * from [" & ByStrResName & "tblTipSetting]", ConC, Data.DatabaseModule.CursorKind.adOpenForwardOnly, Data.DatabaseModule.LockKind.adLockOptimistic)
        Else
            Call mGlob.OpenRecordsetEx(ConC, RS, "Select * from [" & ByStrResName & "tblTipSetting]")
        End If

        ' EOF and BOF both true means the recordset has no rows.
        If RS.EOF And RS.bof Then
            ConC.execute("insert into [" & ByStrResName & "tblTipSetting] values ('Y')", , 128)
        End If
        RS.Close()

        'ClsCustomProperty
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            RS.Open("Select * from [" & ByStrResName & "tblCustomPropertySettings]", ConC, Data.DatabaseModule.CursorKind.adOpenForwardOnly, Data.DatabaseModule.LockKind.adLockOptimistic)
        Else
            Call mGlob.OpenRecordsetEx(ConC, RS, "Select * from [" & ByStrResName & "tblCustomPropertySettings]")
        End If
        ' The recordset is not reopened between these checks, so an empty table receives all five
        ' default settings, and a table with any row receives none.
        If RS.EOF And RS.bof Then
            ConC.execute("insert into [" & ByStrResName & "tblCustomPropertySettings] values ('ShowActionPane','Y')", , 128)
        End If
        If RS.EOF And RS.bof Then
            ConC.execute("insert into [" & ByStrResName & "tblCustomPropertySettings] values ('AutoHideMode','Y')", , 128)
        End If
        If RS.EOF And RS.bof Then
            ConC.execute("insert into [" & ByStrResName & "tblCustomPropertySettings] values ('ActionPaneAlertMSG','Y')", , 128)
        End If
        If RS.EOF And RS.bof Then
            ConC.execute("insert into [" & ByStrResName & "tblCustomPropertySettings] values ('ShowConfigPane','Y')", , 128)
        End If
        If RS.EOF And RS.bof Then
            ConC.execute("insert into [" & ByStrResName & "tblCustomPropertySettings] values ('Startup','Y')", , 128)
        End If
        RS.Close()
        RS = Nothing

    End Sub

    ''' <summary>
    ''' Returns a database name only for resources stored in the shared SQL database, otherwise an
    ''' empty string.
    ''' </summary>
    Public Function SingleSQLDbName(ByVal AStr_Resource As String) As String
        SingleSQLDbName = String.Empty

        If AStr_Resource = "." Then AStr_Resource = GStr_Resource

        Select Case AStr_Resource
            ' "Archive" and "ViewReport.dat" are not listed here, so they get an empty name even
            ' though GetTableResName maps them.
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Domains", "TempScheduleInfo", "Resources", "Shares and Resources", "Reports", "Enumerator", "EvalSettings", "Power Search", "Permission Manager"
                ' On a computer named PC1, resource "Filter" gives "NTFSSecurityManager-PC1".
                SingleSQLDbName = "NTFSSecurityManager"

        End Select

        'Appending Computer name to DB name
        If String.IsNullOrEmpty(SingleSQLDbName) = False Then SingleSQLDbName = SingleSQLDbName + "-" + My.Computer.Name

    End Function

    ''' <summary>
    ''' Reports whether any object in sys.objects has a name starting with the given prefix.
    ''' </summary>
    Private Function TableExistsForResource(ByVal ConC As Object, ByRef ByStrResourceName As String) As Boolean
        Dim RS As Object = Nothing
        Dim blnExists As Boolean
        Dim strSQL As String
        Try

            blnExists = False

            RS = CreateObject("ADODB.Recordset")
            ' The LIKE pattern with a trailing % matches every object whose name begins with the
            ' prefix, so prefix "Dom" matches any table name that starts with "Dom".
            strSQL = "Select count(*) as FldCount from sys.objects where name like " & Data.DatabaseModule.Quotes(ByStrResourceName & "%")
            RS = ConC.Execute(strSQL)

            ' The count is read only while the recordset is open; otherwise the result stays
            ' False.
            If RS.state Then
                If RS("FldCount").Value = 0 Then
                    blnExists = False    'Record not exists
                ElseIf RS("FldCount").Value > 0 Then
                    blnExists = True    'Record exists
                End If
                RS.Close()
            End If


        Catch ex As Exception
            Call NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ResourceTableExistsSQL")
        End Try
        ' On an error the result is False, because blnExists keeps its initial value.
        TableExistsForResource = blnExists
    End Function

End Class
