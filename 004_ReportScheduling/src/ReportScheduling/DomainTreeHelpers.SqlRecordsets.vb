' Stores per-report options for the built-in folder permission report and opens ADO recordsets
' against the SQL back end. Each routine opens its own connection or recordset through shared
' helpers and logs errors instead of raising them. Saving builds the new row on an empty
' recordset, clears older rows for that report, then commits, so the report ends with one options
' row.
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.ADConnectionManager

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQL(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByVal blnIncludeMemberShip As Boolean, ByVal blnIncludeSID As Boolean)

        On Error GoTo ErrCode

        Dim conADO1 As Object
        Dim rs1 As Object
        Dim lngReportID As Long
        Dim strIncludeMemberShip As String = String.Empty
        Dim strIncludeSID As String = String.Empty

        ' Nothing is written unless both the database path and report ID are non-empty; each flag
        ' is stored as "Y" or "N", so hiding identical permissions writes "Y".
        If Not ISEmpty(strDBFullPath) And Not ISEmpty(strReportID) Then
            If OpenDBConnectionEx(conADO1, strDBFullPath) Then
                'Fix for 413 Code Review: Query formation crashes if the value contains single/double quotes like reports saved with name as AD's and NTFS's
                If OpenRecordsetEx(conADO1, rs1, "SELECT * FROM [BRtblFolderPermReportLevelOptions] WHERE 1=2") Then
                    'Insert Current Report
                    Dim strHide As String
                    strHide = IIf(blnHideIdenticalPermissions, "Y", "N")
                    strIncludeMemberShip = IIf(blnIncludeMemberShip = True, "Y", "N")
                    strIncludeSID = IIf(blnIncludeSID = True, "Y", "N")
                    ' The WHERE 1=2 query returns no rows, so this recordset serves only as a
                    ' template for adding one row.
                    rs1.AddNew()
                    rs1("ReportID").Value = strReportID
                    rs1("Hide Identical Permissions").Value = strHide
                    rs1("Include Membership").Value = strIncludeMemberShip
                    rs1("Include SID").Value = strIncludeSID
                    'Delete Existing
                    ZapSQLTable("[BRtblFolderPermReportLevelOptions]", strDBFullPath, "[ReportID] = " & Quotes(strReportID))
                    ' Committing only after the delete means the delete cannot remove the row
                    ' being added; in the reverse order the report would be left with no options
                    ' row.
                    rs1.Update()
                    CloseRecordsetEx(rs1)
                End If
                CloseDBConnectionEx(conADO1)
            End If
        End If
' Both the success and the error paths reach this point, so the recordset and connection are
' closed here whatever happened earlier.
lets_return:
        If Not rs1 Is Nothing Then
            CloseRecordsetEx(rs1)
        End If

        If Not conADO1 Is Nothing Then
            CloseDBConnectionEx(conADO1)
        End If
        Exit Sub
ErrCode:
        WriteToLog(Err.Number, Err.Description, "mGlob", "SaveFolderPermBuiltinReportLevelOptionsSQL")
        ' The error is logged and cleanup resumes, so callers get no error and no sign that the
        ' save failed.
        Resume lets_return

    End Sub

    ''' <summary>
    ''' Returns True only when the back end is SQL and the query opens; for any other back end it
    ''' returns False without touching the objects.
    ''' </summary>
    Public Function OpenRecordsetEx_WithLocation(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String, ByVal Location As CursorLocation) As Boolean

        OpenRecordsetEx_WithLocation = False

        Try
            If BackEndDatabase = mGlob.DatabaseOption.SQL Then

                ' Only a newly created recordset gets the cursor location; a reused one keeps its
                ' existing location.
                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                    ' Need to set the Location property to Client, "From MicroSoft" 
                    ' this can reduce the memory usage
                    objRsSrc.CursorLocation = Location
                End If

                ' State 1 is the ADO open state; closing first lets an open recordset be reused
                ' for the new query.
                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If

                Err.Clear()
                ' A keyset cursor with optimistic locking lets callers edit and add rows, locking
                ' only at Update.
                objRsSrc.open(strQuery, objCnSrc, CursorType.adOpenKeyset, LockType.adLockOptimistic)

                OpenRecordsetEx_WithLocation = True

            End If

        Catch ex As Exception

            OpenRecordsetEx_WithLocation = False


            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "OpenRecordsetExWithLocation")
        End Try
    End Function

    ''' <summary>
    ''' An exception is logged and leaves the result False.
    ''' </summary>
    Public Function GetSQLRecordSet(ByRef objCnSRC As Object, ByRef objSQLRS As Object, ByVal strSQLDatabaseName As String, ByVal strQuery As String) As Boolean

        GetSQLRecordSet = False

        ' Fix for ETA-1046 
        Try

            ' True means that both the connection and the recordset opened. If the recordset
            ' fails to open, the connection is closed and False is returned.
            If (OpenDBConnectionEx(objCnSRC, strSQLDatabaseName)) Then
                GetSQLRecordSet = OpenRecordsetEx(objCnSRC, objSQLRS, strQuery)
                If Not GetSQLRecordSet Then
                    CloseDBConnectionEx(objCnSRC)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSQLRecordSet")
        End Try

    End Function

End Module
End Namespace
