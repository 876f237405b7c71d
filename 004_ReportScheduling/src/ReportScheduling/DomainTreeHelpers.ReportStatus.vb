Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    Private Function EscapeIdentifierPart(ByVal value As String) As String
        Return If(value, String.Empty).Replace("]", "]]")
    End Function


    Public Sub GetSearchReportStatus(ByRef strFolderPath As String, ByRef strReportID As String, ByRef strReportDBName As String, ByRef strStatus As String, ByVal strResName As String, ByRef ReportDate As String)
        Dim strSQL As String
        Dim objConnection As Object
        Dim objRecordset As Object

        Try
            'Initialize
            objConnection = Nothing
            objRecordset = Nothing
            strStatus = String.Empty
            ReportDate = String.Empty


            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strSQL = "Select [ReportStatus],[ReportDate] from tblStatus where [TaskName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

                ''Create the Connection Object
                objConnection = CreateObject("ADODB.Connection")

                '' Create The RecordSet Object
                objRecordset = CreateObject("ADODB.Recordset")

                If (OpenConnection(objConnection, strReportDBName) = True) Then
                    'Open the recordset with appropriate parameter
                    If OpenRecordSet(objRecordset, strSQL, objConnection, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) Then
                        If Not objRecordset.Eof Then
                            strStatus = objRecordset("ReportStatus").value
                            ReportDate = objRecordset("ReportDate").value
                        End If
                    End If
                    'Close The Recordset Object
                    CloseRecordset(objRecordset, True)
                End If
                ''Close The Connection Object
                CloseConnection(objConnection)
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSQL = "Select [ReportStatus],[ReportDate] from [" + EscapeIdentifierPart(strResName) + "tblStatus] where [TaskName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

                If (OpenDBConnectionEx(objConnection, strReportDBName) = True) Then
                    'Open the recordset with appropriate parameter
                    If OpenRecordsetEx(objConnection, objRecordset, strSQL) Then
                        If Not objRecordset.Eof Then
                            strStatus = objRecordset("ReportStatus").value
                            ReportDate = objRecordset("ReportDate").value
                        End If
                    End If
                    'Close The Recordset Object
                    CloseRecordsetEx(objRecordset)
                End If
                ''Close The Connection Object
                CloseDBConnectionEx(objConnection)
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "modglob", "GetSearchReportStatus")
        Finally
            'CLeanup
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If objConnection IsNot Nothing Then
                    CloseConnection(objConnection)
                End If

                If objRecordset IsNot Nothing Then
                    CloseRecordset(objRecordset, True)
                End If
            Else
                If objConnection IsNot Nothing Then
                    CloseDBConnectionEx(objConnection)
                End If

                If objRecordset IsNot Nothing Then
                    CloseRecordsetEx(objRecordset)
                End If
            End If
        End Try
    End Sub

    Public Sub GetBuiltinReportStatus_ORG(ByRef strFolderPath As String, ByRef strReportID As String, ByRef strReportDBName As String, ByRef strStatus As String)
        On Error GoTo L1
        Dim strSQL As String
        Dim objConnection As Object
        Dim objRecordset As Object

        ''Initialize
        objConnection = Nothing
        objRecordset = Nothing
        strStatus = ""

        strSQL = "Select [ReportStatus] from tblStatus where [ReportName]=" & Quotes(strReportID) & " and [Folder Path]=" & Quotes(strFolderPath)

        ''Create the Connection Object
        objConnection = CreateObject("ADODB.Connection")

        '' Create The RecordSet Object
        objRecordset = CreateObject("ADODB.Recordset")

        If (OpenConnection(objConnection, strReportDBName) = True) Then
            'Open the recordset with appropriate parameter
            If OpenRecordSet(objRecordset, strSQL, objConnection, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) Then
                If Not objRecordset.Eof Then
                    strStatus = objRecordset("ReportStatus").value
                End If
            End If
            'Close The Recordset Object
            CloseRecordset(objRecordset, True)
        End If
        ''Close The Connection Object
        CloseConnection(objConnection)

L0:
        If Not objConnection Is Nothing Then
            CloseConnection(objConnection)
        End If

        If Not objRecordset Is Nothing Then
            CloseRecordset(objRecordset, True)
        End If
        Exit Sub
L1:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportStatus")
        Resume L0
    End Sub

    Public Sub GetFolderPermReportLevelOptions_ORG(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean)
        On Error GoTo L0
        Dim objConnection As Object
        Dim objRecordset As Object

        blnHideIdenticalPermissions = False
        ''Create the Connection Object
        objConnection = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFullPath)

        If objConnection.State Then
            'Create the RecordSet Object
            objRecordset = CreateObject("ADODB.Recordset")
            objRecordset.open("SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [ReportID] = " & Quotes(strReportID), objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            If objRecordset.state Then
                If Not objRecordset.EOF Then
                    blnHideIdenticalPermissions = IIf(objRecordset("Hide Identical Permissions").Value = "Y", True, False)
                End If
                objRecordset.close
            End If
            objConnection.Close
        End If
L0:
        If (Not objRecordset Is Nothing) Then
            If objRecordset.State Then
                objRecordset.Close
            End If
        End If
        If (Not objConnection Is Nothing) Then
            If objConnection.State Then
                objConnection.Close
            End If
        End If

        objConnection = Nothing
        objRecordset = Nothing
    End Sub

    Public Sub GetFolderPermReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String)
        On Error GoTo L0
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim objSqlCommand As SqlCommand
        Dim objSqlConnection As New SqlConnection

        blnHideIdenticalPermissions = False
        'Create the Connection Object
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objConnection = CreateObject("ADODB.Connection")
            If OpenConnection(objConnection, strDBFullPath) Then
                'Create the RecordSet Object
                objRecordset = CreateObject("ADODB.Recordset")
                If OpenRecordSet(objRecordset, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE [ReportID] = " & Quotes(strReportID), objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly) Then
                    If Not objRecordset.EOF Then
                        blnHideIdenticalPermissions = IIf(objRecordset("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    CloseRecordset(objRecordset, True)
                End If
                CloseConnection(objConnection)
            End If
        Else
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                If OpenDBConnectionEx(objConnection, strDBFullPath) Then
                    If OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [" + EscapeIdentifierPart(strResName) + "tblFolderPermReportLevelOptions] WHERE [ReportID] = " & Quotes(strReportID)) Then
                        If Not objRecordset.EOF Then
                            blnHideIdenticalPermissions = IIf(objRecordset("Hide Identical Permissions").Value = "Y", True, False)
                        End If
                        CloseRecordsetEx(objRecordset)
                    End If
                    CloseDBConnectionEx(objConnection)
                End If
            End If
        End If
L0:
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If (Not objRecordset Is Nothing) Then
                If objRecordset.State Then
                    objRecordset.Close()
                End If
            End If
            If (Not objConnection Is Nothing) Then
                If objConnection.State Then
                    objConnection.Close()
                End If
            End If

            objConnection = Nothing
            objRecordset = Nothing
        Else
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(objRecordset)
                CloseDBConnectionEx(objConnection)
                objSqlCommand = Nothing
            End If
        End If
    End Sub

    Public Sub GetBuiltinReportDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        On Error GoTo L1
        Dim strSQL As String
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim fullPath As String

        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            'Initialize
            strStatus = ""

            strSQL = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)

            'Create the Connection Object
            objConnection = CreateObject("ADODB.Connection")

            'Create The RecordSet Object
            objRecordset = CreateObject("ADODB.Recordset")
            fullPath = "NTFSManagerBR.ark"

            If (OpenConnection(objConnection, NTFSManagerCommon.mGlob.CurrentPath(fullPath, True)) = True) Then
                'Open the recordset with appropriate parameter
                If OpenRecordSet(objRecordset, strSQL, objConnection, CursorType.adOpenForwardOnly, LockType.adLockBatchOptimistic) Then
                    If Not objRecordset.Eof Then
                        strStatus = objRecordset("ReportStatus").value
                    End If
                End If
                'Close The Recordset Object
                CloseRecordset(objRecordset, True)
            End If
            ''Close The Connection Object
            CloseConnection(objConnection)
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            If OpenDBConnectionEx(objConnection, "NTFSSecurityManager-" + My.Computer.Name) Then
                strStatus = ""

                strSQL = "Select [ReportStatus] from [BRtblStatus] where [CurrentWindowHandle]=" & Quotes(windowhandle)

                If OpenRecordsetEx(objConnection, objRecordset, strSQL) = True Then
                    If Not objRecordset.Eof Then
                        strStatus = objRecordset("ReportStatus").value
                    End If
                End If
                CloseRecordsetEx(objRecordset)
            End If
            CloseDBConnectionEx(objConnection)
        End If

L0:
        If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            If Not objConnection Is Nothing Then
                CloseConnection(objConnection)
            End If

            If Not objRecordset Is Nothing Then
                CloseRecordset(objRecordset, True)
            End If
        ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(objRecordset)
            CloseDBConnectionEx(objConnection)
        End If
        Exit Sub
L1:
        NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportDataCollectionStatus")
        Resume L0
    End Sub

    Public Sub GetFolderOptionsForSharedFolder(ByRef varSharedFolder As Object, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnIncludeSubFolderOption As Boolean, ByRef iSubFolderLevelOption As Short, ByVal strResName As String)
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim strSQL As String = String.Empty

        Try

            blnIncludeSubFolderOption = False
            iSubFolderLevelOption = 0

            'Create the Connection Object
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objConnection = CreateObject("ADODB.Connection")
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFullPath)
                If objConnection.State Then
                    'Create the RecordSet Object
                    objRecordset = CreateObject("ADODB.Recordset")
                    objRecordset.open("SELECT * FROM [tblSharedFoldersList] WHERE [Folder Path] = " & Quotes(varSharedFolder) & " AND [ReportID] = " & Quotes(strReportID), objConnection, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
                    If objRecordset.state Then
                        If Not objRecordset.EOF Then
                            blnIncludeSubFolderOption = objRecordset("Include subFolders").Value
                            iSubFolderLevelOption = objRecordset("Folder Level").Value
                        End If
                        objRecordset.Close()
                    End If
                    objConnection.Close()
                End If
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                strSQL = "SELECT * FROM [" + EscapeIdentifierPart(strResName) + "tblSharedFoldersList] WHERE [Folder Path] = " & Quotes(varSharedFolder) & " AND [ReportID] = " & Quotes(strReportID)

                    If OpenDBConnectionEx(objConnection, strDBFullPath) Then
                        If OpenRecordsetEx(objConnection, objRecordset, strSQL) Then
                            If Not objRecordset.EOF Then
                                blnIncludeSubFolderOption = objRecordset("Include subFolders").Value
                                iSubFolderLevelOption = objRecordset("Folder Level").Value
                            End If
                            CloseRecordsetEx(objRecordset)
                        End If
                        CloseDBConnectionEx(objConnection)
                End If

            End If
        Catch ex As Exception
            If NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                If Not objRecordset Is Nothing Then
                    If objRecordset.State Then
                        objRecordset.Close()
                    End If
                End If
                If Not objConnection Is Nothing Then
                    If objConnection.State Then
                        objConnection.Close()
                    End If
                End If

                objConnection = Nothing
                objRecordset = Nothing
            ElseIf NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                CloseRecordsetEx(objRecordset)
                CloseDBConnectionEx(objConnection)
            End If
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetFolderOptionsForSharedFolder")
        End Try
    End Sub

End Module

End Namespace
