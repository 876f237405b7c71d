Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerCommon
Imports Data

Partial Public Class Reports


    Public Sub Collect(ByVal strReportID As String, ByRef WndHandle As Integer, ByVal ABForced As Boolean, Optional ByRef varDomains As Object = Nothing, Optional ByRef varServers As Object = Nothing, Optional ByRef varGroups As Object = Nothing, Optional ByRef varSharedFolders As Object = Nothing, Optional ByRef collectionstatus As String = Nothing, Optional ByVal TaskName As String = Nothing, Optional ByVal IsPowerSearch As Boolean = False)

        On Error Resume Next

        Dim ix As Int16
        Dim switch As Int16

        '------added for batch collection-----------

        Dim strcond As String
        Dim varServerVariant() As Object = Nothing
        Dim varDomainVariant() As Object = Nothing
        Dim varComputerDomain() As Object = Nothing
        Dim varComputer() As Object = Nothing
        Dim i As Int16
        Dim lngcount As Long
        Dim servername As String
        Dim arrControlPath As String
        Dim UnionServername As String
        Dim strServerName As String


        With _dataHandler.GGrid
            .ColumnCount = 0
        End With

        Dim objCollector As Object

        ix = 0
        switch = 0

        If strReportID = "Report222" Or strReportID = "Report211" _
        Or strReportID = "Report213" Or strReportID = "Report214" Or _
        strReportID = "Report224" Then

            CollectSharedPermissions(strReportID, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFolders, varSharedFolders, collectionstatus)
            Exit Sub

        ElseIf IsPowerSearch = True And strReportID = "Report255" Then

            RunBuiltinReport(ReportName, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFolders, varSharedFolders, collectionstatus)
            Exit Sub

        ElseIf IsPowerSearch = True And strReportID = "Report256" Then

            SearchSharedFolderPermissions(ReportName, WndHandle, ABForced, collectionstatus)
            Exit Sub

        ElseIf strReportID = "Report223" Or strReportID = "Report212" Or _
        strReportID = "Report215" Or strReportID = "Report225" Then

            CollectSharedPermissions(strReportID, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFiles, varSharedFolders, collectionstatus)
            Exit Sub

        ElseIf strReportID <> "Report114" Then

            If ABForced = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then

                    '------------------------------------------------------------

                    If Not IsNothing(varServers) And IsArray(varServers) Then

                        For serverscount As Int16 = 0 To UBound(varServers)

                            If Not Trim(varServers(serverscount)) = "" Then

                                For newSharedPathIndex As Int16 = 0 To UBound(Tables)

                                    strServerName = String.Empty

                                    strServerName = varServers(serverscount)

                                    If strServerName.StartsWith("\\") Then
                                        strServerName = strServerName.Replace("\\", "").Trim()
                                    End If

                                    strcond = "DomainName = ' ' And ServerName = " & DatabaseModule.Quotes(Replace(strServerName, "\", "")) & BuildReportIdCondition(strReportID)

                                    DeleteTableRows(Tables(newSharedPathIndex), _dataHandler.DbName("."), strcond)

                                    DeleteTableRows("tblStatus", _dataHandler.DbName("."), "Src=" & DatabaseModule.Quotes(varServers(serverscount)) & " And ReportName Like " & DatabaseModule.Quotes(strReportID & "%"))

                                Next 'newSharedPath

                            End If

                        Next 'server

                    End If
                    '------------------------------------------------------------
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    '------------------------------------------------------------

                    If Not IsNothing(varServers) And IsArray(varServers) Then

                        For serverscount As Int16 = 0 To UBound(varServers)

                            If Not Trim(varServers(serverscount)) = "" Then

                                For newSharedPathIndex As Int16 = 0 To UBound(Tables)

                                    strServerName = String.Empty

                                    strServerName = varServers(serverscount)

                                    If strServerName.StartsWith("\\") Then
                                        strServerName = strServerName.Replace("\\", "").Trim()
                                    End If

                                    strcond = "DomainName = ' ' And ServerName = " & DatabaseModule.Quotes(Replace(strServerName, "\", "")) & BuildReportIdCondition(strReportID)

                                    DatabaseModule.ZapSQLTable(Tables(newSharedPathIndex), "NTFSSecurityManager-" & System.Environment.MachineName, strcond)

                                    DatabaseModule.ZapSQLTable("[BRtblStatus]", "NTFSSecurityManager-" & System.Environment.MachineName, "Src=" & DatabaseModule.Quotes(varServers(serverscount)) & " And ReportName Like " & DatabaseModule.Quotes(strReportID & "%"))

                                Next 'newSharedPathIndex

                            End If

                        Next 'serverscount

                    ElseIf Not IsNothing(varDomains) And IsArray(varDomains) Then

                        DeleteDomainShareCollection(CType(varDomains, Object()), strReportID)

                    End If

                End If
                '------------------------------------------------------------
            End If

        End If

        '-------- Added for Batch collection ,28-09------------

        If strReportID = "Report114" Then
            SyncReportAccess(strReportID, WndHandle, ABForced, varDomains, varServers, varGroups)
            Exit Sub

        ElseIf strReportID = "Report16" Or strReportID = "Report17" Then
            UnionServername = String.Empty
            UnionServername = VB6.Format(Today(), " dd mmm yyyy") & " " & TimeOfDay()
            Call GatherReportShares(strReportID, WndHandle, UnionServername, varDomains, varServers, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Else
            If Not IsNothing(varServers) And IsArray(varServers) Then

                For serverscount As Int16 = 0 To UBound(varServers)

                    If Not Trim(varServers(serverscount)) = "" Then

                        strcond = "Select ReportStatus from tblStatus Where Src=" & DatabaseModule.Quotes(varServers(serverscount)) & "And ReportName=" & DatabaseModule.Quotes(strReportID)

                        If Not DatabaseModule.HasData(strcond, _dataHandler.DbName(".")) Then
                            ix = ix + 1
                            ReDim Preserve varServerVariant(ix)
                            varServerVariant(ix - 1) = varServers(serverscount)
                        End If

                    End If

                Next 'serverscount

            End If
        End If

        '-------------------------------------------------------


        If EnumMode = 1 Then

            If strReportID = "Report2" Or strReportID = "Report3" Or _
               strReportID = "Report5" Or strReportID = "Report6" Or _
               strReportID = "Report7" Then

                lngcount = 0
                For serverscount As Int16 = 0 To UBound(varServers)

                    servername = String.Empty
                    arrControlPath = String.Empty
                    UnionServername = String.Empty

                    If Not Trim(varServers(serverscount)) = "" Then

                        UnionServername = varServers(serverscount)

                        If InStr(UnionServername, "\") Then

                            servername = Mid(UnionServername, InStr(UnionServername, "\") + 1)
                            servername = "\\" & servername
                            arrControlPath = Mid(UnionServername, 1, InStr(UnionServername, "\") - 1)

                        End If

                        strcond = "Select ReportStatus from tblStatus Where Src=" & DatabaseModule.Quotes(servername) & "And ReportName=" & DatabaseModule.Quotes(strReportID)

                        If Not DatabaseModule.HasData(strcond, _dataHandler.DbName(".")) Then

                            lngcount = lngcount + 1
                            ReDim Preserve varComputer(lngcount)
                            ReDim Preserve varComputerDomain(lngcount)
                            varComputer(lngcount - 1) = servername
                            varComputerDomain(lngcount - 1) = arrControlPath

                        End If
                    End If

                Next 'serverscount

            End If
        End If


        If Not IsNothing(varDomains) And IsArray(varDomains) Then

            For domaincount As Int16 = 0 To UBound(varDomains)

                If Not Trim(varDomains(domaincount)) = "" Then

                    strcond = "Select ReportStatus from tblStatus Where Src=" & DatabaseModule.Quotes(varDomains(domaincount)) & "And ReportName=" & DatabaseModule.Quotes(strReportID)

                    If Not DatabaseModule.HasData(strcond, _dataHandler.DbName(".")) Then
                        switch = switch + 1
                        ReDim Preserve varDomainVariant(switch)
                        varDomainVariant(switch - 1) = varDomains(domaincount)
                    End If

                End If

            Next

        End If

        If ix = 0 And switch = 0 Then
            Exit Sub
        End If

        Err.Clear()
        Select Case strReportID

            Case "Report1"

                objCollector = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")
                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetTrustDetails(varDomainVariant)
                End If
                objCollector = Nothing

            Case "Report2"

                objCollector = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call objCollector.GetADHostInfo(varComputer, varComputerDomain, False)
                    End If
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetHostsInfo(varDomainVariant)
                End If

                objCollector = Nothing

            Case "Report3"

                objCollector = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call objCollector.GetADOSType(varComputer, varComputerDomain, False)
                    End If
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetOSType(varDomainVariant)
                End If

                objCollector = Nothing

            Case "Report4"

                objCollector = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")
                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetDomainInfo(varDomainVariant)
                End If
                objCollector = Nothing

            Case "Report5"

                objCollector = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call objCollector.GetADApplicationServers(varComputer, varComputerDomain, False)
                    End If
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetApplicationServers(varDomainVariant)
                End If
                objCollector = Nothing

            Case "Report6"

                objCollector = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call objCollector.GetADServiceInfo(varComputer, varComputerDomain, False)
                    End If
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetServiceInfo(varDomainVariant)
                End If

                objCollector = Nothing

            Case "Report7"

                objCollector = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If EnumMode = 1 Then
                    If Not IsNothing(varServers) And IsArray(varServers) Then
                        Call objCollector.GetADAuditStatus(varComputer, varComputerDomain, False)
                    End If
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetAuditStatus(varDomainVariant)
                End If

                objCollector = Nothing

            Case "Report8"

                objCollector = CreateObject("ARKRpt70.UsersGroups")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")
                objCollector.ReportID = strReportID

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetServerUsers(varServerVariant, False)
                    Call objCollector.GetServerGroups(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetServerUsers(varDomainVariant, True)
                    Call objCollector.GetServerGroups(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report9", "Report11", "Report12"

                objCollector = CreateObject("ARKRpt70.UsersGroups")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")
                objCollector.ReportID = strReportID

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetServerUsers(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetServerUsers(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report13"

                objCollector = CreateObject("ARKRpt70.UsersGroups")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")
                objCollector.ReportID = strReportID

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetPasswordSettings(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetPasswordSettings(varDomainVariant, True)
                End If


                objCollector = Nothing

            Case "Report10"

                objCollector = CreateObject("ARKRpt70.UsersGroups")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")
                objCollector.ReportID = strReportID

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetServerGroups(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetServerGroups(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report15"

                objCollector = CreateObject("ARKRpt70.UsersGroups")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")
                objCollector.ReportID = strReportID

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetSplLogonUsers(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetSplLogonUsers(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report301"

                objCollector = CreateObject("ARKRpt70.UsersGroups")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")
                objCollector.ReportID = strReportID

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetLoggedOnUsers(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetLoggedOnUsers(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report302"

                objCollector = CreateObject("NTFSSecurityManagerRPT.Resources")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetPrinters(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetPrinters(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report303"

                objCollector = CreateObject("NTFSSecurityManagerRPT.Resources")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetDrives(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetDrives(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report304"

                objCollector = CreateObject("NTFSSecurityManagerRPT.Resources")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetScheduledTasks(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetScheduledTasks(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report305"

                objCollector = CreateObject("ARKRpt70.SystemInfo")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetApplications(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetApplications(varDomainVariant, True)
                End If

                objCollector = Nothing

            Case "Report318"

                objCollector = CreateObject("ARKRpt70.UsersGroups")
                objCollector.WndHandle = WndHandle
                objCollector.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
                objCollector.DBFileName = _dataHandler.DbName(".")

                If Not IsNothing(varServers) And IsArray(varServers) Then
                    Call objCollector.GetPrivileges(varServerVariant, False)
                End If

                If Not IsNothing(varDomains) And IsArray(varDomains) Then
                    Call objCollector.GetPrivileges(varDomainVariant, True)
                End If

                objCollector = Nothing


        End Select
        ' A collector that could not be made or failed leaves its sources without a status row.
        If Err.Number <> 0 Then Exit Sub

        If EnumMode <> 1 Then
            If ix > 0 Then
                If strReportID <> "Report114" Then
                    For i = 0 To ix - 1
                        If Not Trim(varServerVariant(i)) = "" Then
                            Call SetStatus(varServerVariant(i), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _dataHandler.DbName("."), _dataHandler.SingleSQLDbName(".")), Nothing, Nothing)
                        End If
                    Next i
                End If
            End If
            If switch > 0 Then
                If strReportID <> "Report114" Then
                    For i = 0 To switch - 1
                        If Not Trim(varDomainVariant(i)) = "" Then
                            Call SetStatus(varDomainVariant(i), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _dataHandler.DbName("."), _dataHandler.SingleSQLDbName(".")), Nothing, Nothing)
                        End If
                    Next i
                End If
            End If

        Else
            If strReportID = "Report2" Or strReportID = "Report3" Or _
               strReportID = "Report5" Or strReportID = "Report6" Or _
               strReportID = "Report7" Then
                If lngcount > 0 Then
                    If strReportID <> "Report114" Then
                        For i = 0 To lngcount - 1
                            If Not Trim(varComputer(i)) = "" Then
                                Call SetStatus(varComputer(i), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _dataHandler.DbName("."), _dataHandler.SingleSQLDbName(".")), Nothing, Nothing)
                            End If

                        Next i
                    End If
                End If
            Else
                If ix > 0 Then
                    If strReportID <> "Report114" Then
                        For i = 0 To ix - 1
                            If Not Trim(varServerVariant(i)) = "" Then
                                Call SetStatus(varServerVariant(i), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _dataHandler.DbName("."), _dataHandler.SingleSQLDbName(".")), Nothing, Nothing)
                            End If
                        Next i
                    End If
                End If

                If switch > 0 Then
                    If strReportID <> "Report114" Then
                        For i = 0 To switch - 1
                            If Not Trim(varDomainVariant(i)) = "" Then
                                Call SetStatus(varDomainVariant(i), strReportID, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _dataHandler.DbName("."), _dataHandler.SingleSQLDbName(".")), Nothing, Nothing)
                            End If
                        Next i
                    End If
                End If

            End If
        End If

        varServerVariant = Nothing
        varDomainVariant = Nothing
        varComputer = Nothing

        Exit Sub

    End Sub

End Class
