Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.Windows.Application
Imports NTFSManagerCommon
Imports Data

Partial Public Class Reports
    'Variable Declarations
    Public Sub CollectBuiltinReports(ByVal strReportID As String, ByRef WndHandle As Integer, ByVal ABForced As Boolean, Optional ByRef varDomains As Object = Nothing, Optional ByRef varDomainsUserName As Object = Nothing, Optional ByRef VarDomainPassword As Object = Nothing, Optional ByRef varServers As Object = Nothing, Optional ByRef varServerUserName As Object = Nothing, Optional ByRef VarServerPassword As Object = Nothing)
        On Error Resume Next
        'Local variable declarations
        Dim cnt As Short, cnt1 As Short, NoPath As Short, cnt2 As Short
        Dim vSql As String
        Dim strPeriod As String
        Dim varTempDBO() As Object = Nothing
        Dim varTempDOSU() As Object = Nothing
        Dim varTempSU() As Object = Nothing
        Dim varTempADLDP() As Object = Nothing
        Dim varDBOServer As String
        Dim varSUServer As String
        With _dataHandler
            .GGrid.ColumnCount = 0

            NoPath = 0
            cnt1 = 0
            'Executing Collection every time when 'forced' option is selected by the user

            If strReportID = "Report114" Then
            Else
                If ABForced = True Then
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        'Deleting Domain and Local Share Information
                        If Not (IsNothing(varServers)) And IsArray(varServers) Then

                            For cnt = 0 To UBound(varServers)
                                If Trim(varServers(cnt)) <> "" Then
                                    For cnt2 = 0 To UBound(Tables)
                                        varDBOServer = String.Empty
                                        varDBOServer = varServers(cnt)
                                        If varDBOServer.StartsWith("\\") Then
                                            varDBOServer = varDBOServer.Replace("\\", "").Trim
                                        End If
                                        vSql = "DomainName = ' ' And ServerName = " & DatabaseModule.Quotes(Replace(varDBOServer, "\", "")) & BuildReportIdCondition(strReportID)
                                        DeleteTableRows(Tables(cnt2), .DbName("."), vSql)
                                        DeleteTableRows("tblStatus", .DbName("."), "Src=" & DatabaseModule.Quotes(varServers(cnt)) & " And ReportName Like " & DatabaseModule.Quotes(strReportID & "%"))
                                    Next
                                End If
                            Next
                        End If
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        'Deleting Domain and Local Share Information
                        If Not (IsNothing(varServers)) And IsArray(varServers) Then
                            For cnt = 0 To UBound(varServers)
                                If Trim(varServers(cnt)) <> "" Then
                                    For cnt2 = 0 To UBound(Tables)
                                        varSUServer = String.Empty
                                        varSUServer = varServers(cnt)
                                        If varSUServer.StartsWith("\\") Then
                                            varSUServer = varSUServer.Replace("\\", "").Trim
                                        End If
                                        vSql = "DomainName = ' ' And ServerName = " & DatabaseModule.Quotes(Replace(varSUServer, "\", "")) & BuildReportIdCondition(strReportID)
                                        DatabaseModule.ZapSQLTable(Tables(cnt2), "NTFSSecurityManager-" & My.Computer.Name, vSql)
                                        DatabaseModule.ZapSQLTable("[BRtblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "Src=" & DatabaseModule.Quotes(varServers(cnt)) & " And ReportName Like " & DatabaseModule.Quotes(strReportID & "%"))
                                    Next
                                End If
                            Next
                        ElseIf Not (IsNothing(varDomains)) And IsArray(varDomains) Then
                            'Deleting Report information
                            DeleteDomainShareCollection(varDomains, strReportID)
                        End If
                    End If
                End If
            End If
            If strReportID = "Report16" Or strReportID = "Report17" Then
                strPeriod = String.Empty
                strPeriod = VB6.Format(Today, " dd mmm yyyy") & " " & CStr(TimeOfDay)
                GatherReportShares(strReportID, WndHandle, strPeriod, varDomains, varServers, varDomainsUserName, VarDomainPassword, varServerUserName, VarServerPassword)
                Exit Sub
            Else
                'Collecting Domain and Local Share Information
                If Not (IsNothing(varServers)) And IsArray(varServers) Then
                    For cnt = 0 To UBound(varServers)
                        If Trim(varServers(cnt)) <> "" Then
                            If Not DatabaseModule.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseModule.Quotes(varServers(cnt)) & "And ReportName=" & DatabaseModule.Quotes(strReportID), .DbName(".")) Then
                                NoPath = NoPath + 1
                                ReDim Preserve varTempDBO(NoPath)
                                varTempDBO(NoPath - 1) = varServers(cnt)
                            End If
                        End If
                    Next
                End If
            End If
        End With
        varTempDBO = Nothing
        varTempSU = Nothing
        varTempADLDP = Nothing
    End Sub

End Class
