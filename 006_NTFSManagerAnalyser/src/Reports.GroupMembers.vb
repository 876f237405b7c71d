' Refreshes group-membership report data for one report ID. It can first delete the old rows and
' status entries for each group and source. Then, for each non-blank group, it collects the
' servers and domains that have no matching status row and passes them with the group to a COM
' report object that fetches the members. Before each fetch, ResolveGroupScopes strips the group's
' two-character prefix and derives the group's type from it. Afterwards a status row is written
' for each source, so later runs skip that source. Servers are processed before domains, and both
' passes share one COM object, database name and report ID.
Imports Data
Imports NTFSManagerCommon

Partial Public Class Reports
    '//Declaring variables
    '//Function to handle reports for Group With Members

    Private Sub SyncReportAccess(ByRef reportId As String, ByRef windowHandle As Integer, ByRef clearExisting As Boolean, Optional ByRef domains As Object = Nothing, Optional ByRef servers As Object = Nothing, Optional ByRef groups As Object = Nothing)


        Dim sourceIndex As Short
        Dim memberIndex As Short
        Dim domainCount As Short
        Dim serverCount As Short
        Dim groupIndex As Short
        Dim tableIndex As Short
        Dim usersGroups As Object

        Dim condition As String
        Dim statusName As String

        Dim domainList() As Object
        Dim groupList() As Object
        Dim groupTypes() As Object

        Dim serverList() As Object = Nothing
        domainList = Nothing
        groupList = Nothing
        groupTypes = Nothing

        With _dataHandler


            ' Clearing runs before any fetch. Without it, the status check below would skip every
            ' source that was already reported for these groups.
            If clearExisting = True Then
                If Not IsNothing(servers) And IsArray(servers) Then
                    For groupIndex = 0 To UBound(groups)
                        If Trim(groups(groupIndex)) <> "" Then
                            For sourceIndex = 0 To UBound(servers)
                                If Trim(servers(sourceIndex)) <> "" Then
                                    For tableIndex = 0 To UBound(Tables)
                                        ' Server rows are matched by a blank DomainName and by the
                                        ' server name with backslashes removed, so \\FS01 becomes
                                        ' FS01. The status row keeps the raw server string, and
                                        ' the group name drops its two-character prefix.
                                        condition = "DomainName = ' ' And GroupName = " & DatabaseModule.Quotes(Mid(groups(groupIndex), 3)) & " And ServerName = " & DatabaseModule.Quotes(Replace(servers(sourceIndex), "\", "")) & BuildReportIdCondition(reportId)
                                        DeleteTableRows(Tables(tableIndex), .DbName("."), condition)
                                        DeleteTableRows("tblStatus", .DbName("."), "Src=" & DatabaseModule.Quotes(servers(sourceIndex)) & " And ReportName = " & DatabaseModule.Quotes(reportId & "-" & groups(groupIndex)))
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
                If Not IsNothing(domains) And IsArray(domains) Then
                    For groupIndex = 0 To UBound(groups)
                        If Trim(groups(groupIndex)) <> "" Then
                            For sourceIndex = 0 To UBound(domains)
                                If Trim(domains(sourceIndex)) <> "" Then
                                    For tableIndex = 0 To UBound(Tables)
                                        ' Domain rows are matched on DomainName instead of
                                        ' ServerName. The status row is keyed by the source and by
                                        ' 'reportId-group', with the group prefix kept.
                                        condition = "DomainName = " & DatabaseModule.Quotes(domains(sourceIndex)) & " And GroupName = " & DatabaseModule.Quotes(Mid(groups(groupIndex), 3)) & BuildReportIdCondition(reportId)
                                        DeleteTableRows(Tables(tableIndex), .DbName("."), condition)
                                        DeleteTableRows("tblStatus", .DbName("."), "Src=" & DatabaseModule.Quotes(domains(sourceIndex)) & " And ReportName = " & DatabaseModule.Quotes(reportId & "-" & groups(groupIndex)))
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            ' The shared grid loses all its columns before new report data is fetched.
            .GGrid.ColumnCount = 0

            serverCount = 0
            domainCount = 0

            ' A late-bound COM object is created by ProgID, so every call on it is resolved at run
            ' time.
            usersGroups = CreateObject("ARKRpt70.UsersGroups")

            usersGroups.WndHandle = windowHandle
            ' The error log file sits in the application path held by the data handler.
            usersGroups.ErrorLogFileName = _dataHandler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"

            'Setups
            usersGroups.DBFileName = .DbName(".")
            usersGroups.ReportID = reportId

            If Not IsNothing(servers) And IsArray(servers) Then


                For groupIndex = 0 To UBound(groups)
                    If Trim(groups(groupIndex)) <> "" Then
                        serverCount = 0
                        For sourceIndex = 0 To UBound(servers)
                            If Trim(servers(sourceIndex)) <> "" Then
                                ' A source is kept only when no tblStatus row for it matches
                                ' reportId, then anything, then the prefixed group name, then
                                ' anything. Sources finished in an earlier run are therefore not
                                ' fetched again.
                                If DatabaseModule.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseModule.Quotes(servers(sourceIndex)) & "And ReportName Like " & DatabaseModule.Quotes(reportId & "%" & groups(groupIndex) & "%"), .DbName(".")) <> True Then
                                    serverCount = serverCount + 1
                                    ' ReDim Preserve sizes the array to count+1 elements, so the
                                    ' list always ends with one unused slot. For example, two
                                    ' servers give serverList(0..2) with index 2 empty, which is
                                    ' why the status loop skips blank entries.
                                    ReDim Preserve serverList(serverCount)
                                    serverList(serverCount - 1) = servers(sourceIndex)
                                End If
                            End If
                        Next
                        If serverCount > 0 Then
                            ' groupList gets two slots with only the first filled.
                            ' ResolveGroupScopes rewrites it in place to the unprefixed name and
                            ' sizes groupTypes to match.
                            ReDim groupList(1)
                            groupList(0) = groups(groupIndex)
                            ResolveGroupScopes(groupList, groupTypes)

                            ' The last argument is False in this server pass and True in the
                            ' domain pass below.
                            usersGroups.GetGroupMembers(serverList, groupList, groupTypes, False)

                            statusName = reportId & "-" & groups(groupIndex)
                            For memberIndex = 0 To UBound(serverList)
                                ' Status goes to the MDB file name when that backend is selected,
                                ' and to the SQL database name otherwise. It is stored under
                                ' 'reportId-group' with the prefix kept, which is what the Like
                                ' check above looks for.
                                If Trim(serverList(memberIndex)) <> "" Then SetStatus(serverList(memberIndex), statusName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), Nothing, Nothing)
                            Next
                        End If
                    End If
                    ' These are reset for every group, blank or not, so the next group's ReDim
                    ' Preserve starts from an empty list instead of appending to this one.
                    serverList = Nothing
                    groupList = Nothing
                    groupTypes = Nothing
                Next
            End If

            If Not IsNothing(domains) And IsArray(domains) Then
                For groupIndex = 0 To UBound(groups)
                    If Trim(groups(groupIndex)) <> "" Then
                        domainCount = 0
                        For sourceIndex = 0 To UBound(domains)
                            If Trim(domains(sourceIndex)) <> "" Then
                                ' Same skip rule as for servers: a domain is fetched only while no
                                ' status row exists for it and this group.
                                If DatabaseModule.HasData("Select ReportStatus from tblStatus Where Src=" & DatabaseModule.Quotes(domains(sourceIndex)) & "And ReportName Like " & DatabaseModule.Quotes(reportId & "%" & groups(groupIndex) & "%"), .DbName(".")) <> True Then
                                    domainCount = domainCount + 1
                                    ReDim Preserve domainList(domainCount)
                                    domainList(domainCount - 1) = domains(sourceIndex)
                                End If
                            End If
                        Next
                        If domainCount > 0 Then
                            ReDim groupList(1)
                            groupList(0) = groups(groupIndex)
                            ResolveGroupScopes(groupList, groupTypes)

                            ' True marks these sources as domains rather than servers.
                            usersGroups.GetGroupMembers(domainList, groupList, groupTypes, True)

                            statusName = reportId & "-" & groups(groupIndex)
                            For memberIndex = 0 To UBound(domainList)
                                If Trim(domainList(memberIndex)) <> "" Then SetStatus(domainList(memberIndex), statusName, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, .DbName("."), .SingleSQLDbName(".")), Nothing, Nothing)
                            Next
                        End If
                    End If
                    domainList = Nothing
                    groupList = Nothing
                    groupTypes = Nothing
                Next

            End If

        End With
        ' The COM object is released only after both passes have used it.
        usersGroups = Nothing

    End Sub

    '//Function to get the type of the group member that belongs to other Domain

    Private Sub ResolveGroupScopes(ByRef groupNames() As Object, ByRef groupTypes() As Object)


        Dim index As Short

        ' groupTypes gets the same bounds as groupNames. Because both arrays are passed ByRef, the
        ' caller's arrays are changed.
        ReDim groupTypes(UBound(groupNames))
        For index = 0 To UBound(groupNames)
            ' A '..' prefix means the type comes from the name itself. For example, '..Domain
            ' Users' becomes 'Domain Users' typed Global, while '..Backup Operators' is typed
            ' Local.
            If Left(groupNames(index), 2) = ".." Then
                groupNames(index) = Mid(groupNames(index), 3)
                'Global Groups Considered as Local Groups so we need to check whether the group is in the predefined list
                Select Case groupNames(index)
                    Case "Domain Admins", "Domain Guests", "Domain Users", "Domain Computers", "Domain Controllers", "Enterprise Admins", "Schema Admins", "Pre-Windows 2000 Compatible Access"
                        groupTypes(index) = "Global"
                    Case Else
                        groupTypes(index) = "Local"
                End Select
            Else
                ' Any other entry takes its type from its second character: L gives CustomLocal, G
                ' gives CustomGlobal, and anything else gives CustomUser. For example, 'xGSales'
                ' becomes 'Sales' typed CustomGlobal.
                groupTypes(index) = "Custom" & IIf(Mid(groupNames(index), 2, 1) = "L", "Local", IIf(Mid(groupNames(index), 2, 1) = "G", "Global", "User"))
                groupNames(index) = Mid(groupNames(index), 3)
            End If
        Next

    End Sub


End Class
