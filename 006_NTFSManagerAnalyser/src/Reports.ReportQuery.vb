' Builds the FROM and WHERE part of a report query, chosen by the report tab currently selected in
' _dataHandler, and returns it as a string beginning with " From". Most report cases limit rows to
' the domains, servers, types and statuses stored in tblReportConfig subqueries, and keep rows
' whose name or type starts with "Error" so failed collections still show. The share, folder, file
' and search reports build two forms of their table names: names fully qualified with the
' machine's NTFSSecurityManager database and a table-name prefix for the SQL backend, and plain
' names otherwise. Folder and file reports also add a path filter from BuildFolderPathFilter.
' After the Select Case, the finished fragment is passed to GetADFromQuery whenever server
' enumeration is Active Directory.
Imports Microsoft.Win32
Imports Pelvera.Windows.Application
Imports System.IO
Imports System.Environment
Imports NTFSManagerCommon.VariableStore
Imports NTFSManagerAnalyser.TextFormatter
Imports NTFSManagerCommon.ADFeatureAdmin
Imports AssignPermManager.Common
Imports Pelvera.NTFSManager.Collector
Imports System.Runtime.InteropServices
Imports AssignPermManager.RegHandler
Imports Data

Imports NTFSManagerCommon
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Reports

    'Function for get the query for  Reports
    Friend Function BuildReportQuery(Optional ByVal ReportPath As String = "") As String

        Dim I As Short
        ' Where and strwhere1 collect the condition text built up inside a case. Report8 and
        ' Report10 use them for their error clauses, and the folder, file and search reports put
        ' the path filter in strwhere1.
        Dim Criterias() As String, Where As String = "", strwhere As String = "", strwhere1 As String = "", AccountNameOrStatus As String
        ' RepID holds two kinds of value. In Report8 it is the column name tested for error rows.
        ' In the folder and file reports it is the tab name without its "Reports-" prefix.
        Dim RepID As String = ""

        ' AccountNameOrStatus is only filled by the InheritanceMode branch of the search reports.
        AccountNameOrStatus = ""
        ' Inside this block, .GStr_Tab picks the report and .DbName(".") is the database that
        ' Report8 and Report10 check their criteria against.
        With _dataHandler
        ' Removing "Reports-" turns a tab such as "Reports-Report8" into "Report8". A tab without
        ' the prefix passes through unchanged and can still match a case or fall to Case Else.
        Select Case Replace(.GStr_Tab, "Reports-", "")
            Case "Report1"
                ' tblReportConfig rows carry different selections in different columns (detail1,
                ' name, detail). Each subquery therefore drops rows where its own column is null,
                ' leaving only the values the user selected for that column.
                BuildReportQuery = " From tblTrust Where DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
            Case "Report2"
                ' OS details are joined to tblDomainMaster on both DomainName and ServerName, so
                ' each OS row is matched to its own server record rather than to every server in
                ' the domain.
                BuildReportQuery = " From tblOSDetails,tblDomainMaster Where tblOSDetails.DomainName = tblDomainMaster.DomainName  And tblOSDetails.ServerName = tblDomainMaster.ServerName  And tblOSDetails.DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
            Case "Report3"
                ' The OSType like 'Error%' alternative keeps servers whose OS query failed, even
                ' though their OSType matches none of the selected OS names.
                BuildReportQuery = " From tblDomainMaster Where DomainName in (Select detail1 from tblReportConfig where detail1 is not null) And ( OSType in (select name from tblReportConfig where name is not null) or OSType like 'Error%')"
            Case "Report4"
                ' Three selections must all hold here: the domain (detail1), the server type
                ' (detail) and the OS type (name). OS errors still pass the last test.
                BuildReportQuery = " From tblDomainMaster Where DomainName in (Select detail1 from tblReportConfig where detail1 is not null) And servertype in (select detail from tblReportConfig where detail is not null) And  (ostype in (select name from tblReportConfig where name is not null) or ostype like 'Error%')"
            Case "Report5"
                ' The app-server rows need tblDomainMaster only for its OSType, which is why the
                ' join repeats the domain and server match used in Report2.
                BuildReportQuery = " From tblAppServers,tblDomainMaster Where tblAppServers.DomainName = tblDomainMaster.DomainName  And tblAppServers.ServerName = tblDomainMaster.ServerName  And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And tblAppServers.DomainName in  (Select detail1 from tblReportConfig Where detail1 is not null)"
            Case "Report6"
                BuildReportQuery = " From tblService,tblDomainMaster Where tblService.DomainName = tblDomainMaster.DomainName  And tblService.ServerName = tblDomainMaster.ServerName And ( OSType in (Select Name from tblReportConfig Where Name is not null) or OSType like 'Error%') And tblService.DomainName in (Select detail1 from tblReportConfig Where detail1 is not null)"
            Case "Report7"
                ' Audit rows pass either when their AuditStatus is in the detail selection or when
                ' the audit or OS lookup recorded an error. A separate clause then applies the OS
                ' filter with its own error exception.
                BuildReportQuery = " From tblAudit,tblDomainMaster Where tblAudit.DomainName = tblDomainMaster.DomainName And tblAudit.ServerName = tblDomainMaster.ServerName And tblAudit.DomainName in (Select detail1 from tblReportConfig Where detail1 is not null) And (Auditstatus in (Select detail from tblreportconfig where detail is not null) Or AuditStatus like 'Error%' or ostype like 'Error%') And (OSType in (Select name from tblreportconfig where name is not null) or ostype like 'Error%')"
            Case "Report8"
                ' Each criterion returned by GetCriteria1 is tested below. Only those also stored
                ' as a name in tblReportConfig (selected by the user) affect the error clause.
                Criterias = VB6.CopyArray(GetCriteria1)
                For I = 0 To UBound(Criterias)
                    ' HasData runs a lookup for this exact criterion name against the report
                    ' database and is true when a row comes back, meaning the criterion is
                    ' selected.
                    If DatabaseModule.HasData("Select name from tblreportconfig where name = " & DatabaseModule.Quotes(Criterias(I)), .DbName(".")) Then
                        ' The test looks for "User" before "Group", so a criterion containing both
                        ' words maps to UserName. One containing neither leaves RepID with the
                        ' value from the previous selected criterion.
                        If InStr(Criterias(I), "User") <> 0 Then
                            RepID = "UserName"
                        ElseIf InStr(Criterias(I), "Group") <> 0 Then
                            RepID = "GroupName"
                        End If
                        ' Duplicates are skipped. With two selected user criteria, the second
                        ' finds "UserName" already in Where and adds nothing more.
                        If InStr(Where, RepID) = 0 Then
                            ' For example, with a selected user criterion followed by a selected
                            ' group criterion, Where becomes "UserName like 'Error:%' or GroupName
                            ' like 'Error:%'".
                            Where = Where & IIf(Where = "", RepID & " like 'Error:%'", " or " & RepID & " like 'Error:%'")
                        End If
                    End If
                Next

                ' The extra error conditions are ORed with the type match inside one pair of
                ' parentheses. In the scope clause AND binds tighter than OR, so a row matches by
                ' DomainName, or by ServerName only when its DomainName is a single space.
                BuildReportQuery = " From tbluser where (type in (Select name from tblReportConfig where name is not null)" & IIf(Where = "", "", " or " & Where) & ") And ReportID = 'Report8' And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report9"
                ' Report9 has no per-criterion logic: any UserName error row passes, in addition
                ' to rows whose type is selected.
                BuildReportQuery = " From tbluser where (type in (Select name from tblReportConfig where name is not null) or UserName like 'Error:%') And ReportID = 'Report9' And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report10"
                ' Report10 repeats the Report8 selection check but collects type names instead of
                ' column names.
                Criterias = VB6.CopyArray(GetCriteria1)
                For I = 0 To UBound(Criterias)
                    If DatabaseModule.HasData("Select name from tblreportconfig where name = " & DatabaseModule.Quotes(Criterias(I)), .DbName(".")) Then
                        ' Each selected criterion gets " Info." appended before quoting. For
                        ' example, selected criteria A and B give the quoted forms of "A Info."
                        ' and "B Info." joined by a comma.
                        strwhere1 = strwhere1 & IIf(strwhere1 = "", DatabaseModule.Quotes(Criterias(I) & " Info."), "," & DatabaseModule.Quotes(Criterias(I) & " Info."))
                    End If
                Next
                ' The parentheses turn the comma list into an IN list. With no selected criteria,
                ' Where stays empty and no error clause is added below.
                Where = IIf(strwhere1 = "", "", "(" & strwhere1 & ")")

                ' A GroupName error row is kept only when its Type is one of the "... Info."
                ' values built above, so errors for unselected criteria stay hidden.
                BuildReportQuery = " From tbluser where (type in (Select name from tblReportConfig where name is not null)" & IIf(Where = "", "", " or (GroupName like 'Error%' and Type in " & Where & ")") & ") And ReportID = 'Report10' And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report11"
                ' Because AND binds tighter than OR, the condition reads as (type selected AND
                ' status selected) OR UserName is an error. Error rows therefore skip both the
                ' type and the status filters, but not the scope or ReportID.
                BuildReportQuery = " From tbluser where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') and (type in (Select name from tblReportConfig where name is not null) And Status in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%') And ReportID = 'Report11'"
            Case "Report12"
                ' This follows the same precedence as Report11, with AccountStatus taking the
                ' place of Status.
                BuildReportQuery = " From tbluser where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And (type in (Select name from tblReportConfig where name is not null) And AccountStatus in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%') And ReportID = 'Report12'"
            Case "Report13"
                ' There are two alternatives, each repeating the scope and ReportID test. The
                ' first keeps error rows of any type. The second keeps in-scope rows whose type
                ' and PwdStatus are both selected.
                BuildReportQuery = " From tbluser where (UserName like 'Error%' and ReportID = 'Report13' and (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or ((DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And type in (Select name from tblReportConfig where name is not null) And (PwdStatus in (Select detail from tblReportConfig where detail is not null) And ReportID = 'Report13'))"
            Case "Report114"
                ' There are three alternatives, and all of them require the trimmed GroupName to
                ' be in the detail selection. They cover the "No members found" placeholder rows,
                ' error rows, and ordinary member rows whose type is also selected. Trimming lets
                ' group names with surrounding spaces still match.
                BuildReportQuery = " From tbluser where (UserName = 'No members found' and ReportID = 'Report114' And trim(GroupName) in (Select detail from tblReportConfig where detail is not null) and (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or (UserName like 'Error%' and ReportID = 'Report114' And trim(GroupName) in (Select detail from tblReportConfig where detail is not null) and (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')) or ((DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And type in (Select name from tblReportConfig where name is not null) And (trim(GroupName) in (Select detail from tblReportConfig where detail is not null) And ReportID = 'Report114'))"
            Case "Report15"
                BuildReportQuery = " From tbluser where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ') And (type in (Select name from tblReportConfig where name is not null) And Privilege in (Select detail from tblReportConfig where detail is not null) or UserName like 'Error%') And ReportID = 'Report15'"
            Case "Report16"
                ' On the SQL backend every table is named through the machine-specific database
                ' and the Gstr_TableTimeStamp prefix. Other backends use the bare table names.
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    ' For example, with computer name SRV01 and Gstr_TableTimeStamp "T1_",
                    ' tblShare becomes [NTFSSecurityManager-SRV01].dbo.[T1_tblShare].
                    ' tblReportConfig is prefixed the same way, so the fragment reads the config
                    ' stored with the same prefix.
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare] where ([ShareType] in (Select [name] from [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where name is not null) or ShareName like 'Error:%') And (DomainName in (Select detail1 from [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where detail1 is not null) or ServerName in (Select detail1 from [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [detail1] is not null) and [DomainName] = ' ')"
                Else
                    ' This has the same filter as the SQL form: selected share types or ShareName
                    ' errors, within the domain or blank-domain server scope.
                    BuildReportQuery = " From tblShare where ([ShareType] in (Select name from tblReportConfig where name is not null) or ShareName like 'Error:%') And (DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"

                End If
            Case "Report17"
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then

                    ' Shares are joined to their security rows on DomainName, ServerName and
                    ' ShareName = SecShareName. The share type and scope filters apply to the
                    ' tblShare side.
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare],[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShareSecurity] where ([ShareType] in (Select [name] from [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [name] is not null) or [ShareName] like 'Error%') And ([NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].DomainName in (Select detail1 from [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where detail1 is not null) or [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] in (Select detail1 from [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where [detail1] is not null) and [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName ]= ' ') And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].DomainName =[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShareSecurity].[DomainName] And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].ServerName =[" & _dataHandler.Gstr_TableTimeStamp & "tblShareSecurity].ServerName And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[ShareName] =[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShareSecurity].[SecShareName]"
                Else
                    ' Because both tables share column names, the scope columns are qualified with
                    ' tblShare.
                    BuildReportQuery = " From tblShare,tblShareSecurity where ([ShareType] in (Select name from tblReportConfig where name is not null) or [ShareName] like 'Error%') And (tblShare.DomainName in (Select detail1 from tblReportConfig where detail1 is not null) or tblShare.ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and tblShare.DomainName = ' ') And tblShare.DomainName = tblShareSecurity.DomainName And tblShare.ServerName = tblShareSecurity.ServerName And tblShare.ShareName = tblShareSecurity.SecShareName"
                End If
            Case "Report222"

                ' Here RepID is "Report222". It restricts [User Name] to the accounts stored in
                ' tblAccountsList for this report.
                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' The path filter is built against [Folder Path] from the optional ReportPath.
                ' File reports pass [Folder/File Path] instead.
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder Path]")

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' A property row is paired with its security row by host name, sub-folder,
                    ' folder path and share name. The account subquery reads tblAccountsList from
                    ' the same prefixed database.
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders], [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName  And [User Name] in (Select [Account name] from [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & DatabaseModule.Quotes(RepID) & ")"
                Else
                    BuildReportQuery = " From [tblUserGroups-Folders], [tblUserGroups-FolderSecurity] Where [tblUserGroups-Folders].[Host Name] = [tblUserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName  And [User Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & DatabaseModule.Quotes(RepID) & ")"

                End If

                ' The filter is appended with " And " unless BuildFolderPathFilter returned
                ' Nothing.
                If Not IsNothing(strwhere1) Then
                    BuildReportQuery = BuildReportQuery & " And " & strwhere1
                End If
            Case "Report211"
                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' Unlike Report222, this report does not restrict accounts through
                ' tblAccountsList, so only the join and the path filter limit rows.
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder Path]")

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups], [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                Else
                    BuildReportQuery = " From [tblFolders-UserGroups], [tblFolders-UserGroups-FolderSecurity] Where [tblFolders-UserGroups].[Host Name] = [tblFolders-UserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                End If

                ' Here the path filter is skipped whenever DatabaseModule.ISEmpty reports it
                ' empty, not only when it is Nothing.
                If Not DatabaseModule.ISEmpty(strwhere1) Then
                    BuildReportQuery = BuildReportQuery & " And " & strwhere1
                End If

            Case "Report213"
                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' Report213 pairs folder permission rows with their security rows using the same
                ' host, sub-folder, path and share keys as the other folder reports.
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions], [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                Else
                    BuildReportQuery = " From [tblFolders-Users-FolderPermissions], [tblFolders-User-FolderPermissionsSecurity] Where [tblFolders-Users-FolderPermissions].[Host Name] = [tblFolders-User-FolderPermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                End If

                ' As in Report211, an empty filter adds nothing.
                If Not DatabaseModule.ISEmpty(strwhere1) Then
                    BuildReportQuery = BuildReportQuery & " And " & strwhere1

                End If
            Case "Report223"
                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' File reports filter on [Folder/File Path], the column their join also matches
                ' against [SecFolder/FilePath].
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    ' File rows are paired by host, [Folder/File Name], [Folder/File Path] and
                    ' share name. As in Report222, accounts are limited to this report's rows in
                    ' tblAccountsList.
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files], [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName]  And [User Name] in (Select [Account name] from [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblAccountsList] where [ReportID] = " & DatabaseModule.Quotes(RepID) & ")"
                Else
                    BuildReportQuery = " From [tblUserGroups-Files], [tblUserGroups-FileSecurity] Where [tblUserGroups-Files].[Host Name] = [tblUserGroups-FileSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path] = [SecFolder/FilePath] And [Share Name]=[SecShareName]  And [User Name] in (Select [Account name] from tblAccountsList where [ReportID] = " & DatabaseModule.Quotes(RepID) & ")"

                End If

                ' This single-line If spans two lines through the continuation character, so only
                ' the append below is conditional.
                If Not IsNothing(strwhere1) Then _
                BuildReportQuery = BuildReportQuery & " And " & strwhere1

            Case "Report212"

                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' Report212 uses the file join keys without the tblAccountsList restriction.
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder/File Path]")

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups], [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                Else
                    BuildReportQuery = " From [tblFiles-UserGroups], [tblFiles-UserGroups-FileSecurity] Where [tblFiles-UserGroups].[Host Name] = [tblFiles-UserGroups-FileSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"

                End If

                If Not IsNothing(strwhere1) Then
                    BuildReportQuery = BuildReportQuery & " And " & strwhere1
                End If

            Case "Report214"

                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' Effective-permission folder tables use the same folder join keys as Report211.
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder Path]")

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions],[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions].[Host Name] =[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                Else
                    BuildReportQuery = " From [tblFolders-Users-EffectivePermissions],[tblFolders-User-EffectivePermissionsSecurity] Where [tblFolders-Users-EffectivePermissions].[Host Name] =[tblFolders-User-EffectivePermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                End If

                If Not IsNothing(strwhere1) Then
                    BuildReportQuery = BuildReportQuery & " And " & strwhere1
                End If

            Case "Report224"

                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' The "Specific" effective-permission folder tables are filtered on [Folder Path]
                ' like the other folder reports.
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions],[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                Else
                    BuildReportQuery = " From [tblFolders-Specific-EffectivePermissions], [tblFolders-Specific-EffectivePermissionsSecurity] Where [tblFolders-Specific-EffectivePermissions].[Host Name] = [tblFolders-Specific-EffectivePermissionsSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName "
                End If

                If Not IsNothing(strwhere1) Then
                    BuildReportQuery = BuildReportQuery & " And " & strwhere1
                End If
            Case "Report215"

                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' Effective-permission file tables are joined on the file keys and filtered on
                ' [Folder/File Path].
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder/File Path]")
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions], [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"

                Else
                    BuildReportQuery = " From [tblFiles-Users-EffectivePermissions], [tblFiles-User-EffectivePermissionsSecurity] Where [tblFiles-Users-EffectivePermissions].[Host Name] = [tblFiles-User-EffectivePermissionsSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"

                End If

                If Not IsNothing(strwhere1) Then

                    BuildReportQuery = BuildReportQuery & " And " & strwhere1

                End If
            Case "Report225"


                RepID = Replace(.GStr_Tab, "Reports-", "")
                ' The "Specific" file tables follow the same pattern as Report215.
                strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder/File Path]")

                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions], [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                Else
                    BuildReportQuery = " From [tblFiles-Specific-EffectivePermissions], [tblFiles-Specific-EffectivePermissionsSecurity] Where [tblFiles-Specific-EffectivePermissions].[Host Name] = [tblFiles-Specific-EffectivePermissionsSecurity].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=[SecShareName]"
                End If

                ' The filter is appended unless it is Nothing, again using the continued
                ' single-line If.
                If Not IsNothing(strwhere1) Then _
                BuildReportQuery = BuildReportQuery & " And " & strwhere1

            Case "Report301"
                ' Reports 301 through 318 read one table each, with only the domain or
                ' blank-domain server scope applied. There are no type or error conditions.
                BuildReportQuery = " From tblLoggedOnUsers where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null)  or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report302"
                BuildReportQuery = " From tblPrinter where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null)  or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report303"
                BuildReportQuery = " From tblDrive where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null)  or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report304"
                BuildReportQuery = " From tblScheduledTasks where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null)  or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case "Report305"
                BuildReportQuery = " From tblInstalledApps where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null)  or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"

            Case "Report318"
                BuildReportQuery = " From tblPrivileges where (DomainName in (Select detail1 from tblReportConfig where detail1 is not null)  or ServerName in (Select detail1 from tblReportConfig where detail1 is not null) and DomainName = ' ')"
            Case Else
                ' Any other tab produces a query only when IsSearchReport is set. Otherwise the
                ' result is an empty string.
                If IsSearchReport Then
                    ' The search filter uses [Folder Path], whereas the join below matches on the
                    ' [Folder/File ...] columns.
                    strwhere1 = BuildFolderPathFilter(ReportPath, "[Folder Path]")
                    ' IsAuditReport chooses between the AuditPowerSearch and the PowerSearch pair
                    ' of tables. Both pairs are joined the same way.
                    If IsAuditReport = False Then
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            ' Security rows are limited to the search whose TaskName equals
                            ' ReportName. Property rows are then tied to them by TaskName and
                            ' host, so each search sees only its own results.
                            BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property],[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[TaskName]=" & DatabaseModule.Quotes(ReportName) & " And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property].[TaskName] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[TaskName] And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Property].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-PowerSearch-Security].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName "
                        Else
                            BuildReportQuery = " From [tblFolders-PowerSearch-Property],[tblFolders-PowerSearch-Security] Where [tblFolders-PowerSearch-Security].[TaskName]=" & DatabaseModule.Quotes(ReportName) & " And [tblFolders-PowerSearch-Property].[TaskName] = [tblFolders-PowerSearch-Security].[TaskName] And [tblFolders-PowerSearch-Property].[Host Name] = [tblFolders-PowerSearch-Security].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName "
                        End If
                    Else
                        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                            BuildReportQuery = " From [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property],[NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security] Where [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[TaskName]=" & DatabaseModule.Quotes(ReportName) & " And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property].[TaskName] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[TaskName] And [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Property].[Host Name] = [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-AuditPowerSearch-Security].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName "
                        Else
                            ' This is the non-SQL form of the audit search join, using bare table
                            ' names.
                            BuildReportQuery = " From [tblFolders-AuditPowerSearch-Property],[tblFolders-AuditPowerSearch-Security] Where [tblFolders-AuditPowerSearch-Security].[TaskName]=" & DatabaseModule.Quotes(ReportName) & " And [tblFolders-AuditPowerSearch-Property].[TaskName] = [tblFolders-AuditPowerSearch-Security].[TaskName] And [tblFolders-AuditPowerSearch-Property].[Host Name] = [tblFolders-AuditPowerSearch-Security].[Host Name]  And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]=[SecFolder/FilePath] And [Share Name]=SecShareName "
                        End If

                    End If

                    ' The path filter is appended unless it is Nothing, before any inheritance
                    ' condition.
                    If Not IsNothing(strwhere1) Then
                        BuildReportQuery = BuildReportQuery & " And " & strwhere1
                    End If
                    ' This is for the Inheritance mode
                    If InheritanceMode = 2 Then
                        ' When InheritanceMode is 2, a condition on [Permissions] is built from
                        ' SameAsParentLabel by BuildPermissionsSqlCondition.
                        AccountNameOrStatus = BuildPermissionsSqlCondition(SameAsParentLabel, "[Permissions]")
                        ' The condition is joined with "And" and no surrounding spaces, so the
                        ' spacing depends on the text BuildPermissionsSqlCondition returns.
                        BuildReportQuery = BuildReportQuery & "And" & AccountNameOrStatus
                    End If
                Else
                    ' An empty result also flows on to the Active Directory step after the Select.
                    BuildReportQuery = ""
                End If


        End Select
        End With
        'Get AD query for AD Features
        If EnumMode = mGlob.ServerEnumeration.ActiveDirectory Then _
            GetADFromQuery(BuildReportQuery)

    End Function

End Class
