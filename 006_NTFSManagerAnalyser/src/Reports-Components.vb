Imports NTFSManagerCommon
Imports Pelvera.Windows.NTFSManager
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Reports

    '*********************************************************************
    ' Supporting functions
    '*********************************************************************

    '*********************************************************************
    'Name           :   GetCriteria1
    'Purpose        :   Returning of the array required for display on report settings form.
    '   
    'Input Params   :   None
    'Output Params  :   None
    'Results        :   None
    '**********************************************************************

    Public ReadOnly Property GetCriteria1() As String()
        Get
            ' Stays Nothing for any report name not tested below; Report14, for example, has
            ' no branch.
            Dim strReturn() As String = Nothing
            Dim stringReportName As String

            ' Replace drops every "Reports-" and, by default, compares case-sensitively, so
            ' "Reports-Report4" becomes "Report4". The result is compared for exact equality,
            ' so "Report11" and "Report114" stay distinct.
            stringReportName = Replace(_dataHandler.GStr_Tab, "Reports-", "")

            ' ReDim n gives n+1 elements, indexed 0 to n, so the bound must equal the last
            ' index assigned. For example, ReDim strReturn(8) holds the nine OS names.
            If stringReportName = "Report1" Then


                'Returning the array required for Report1 - Domains and Trusts Relationship

                ReDim strReturn(1)
                strReturn(0) = "Trusted"
                strReturn(1) = "Trusting"

            ElseIf stringReportName = "Report2" Then

                'Returning the array required for Report2 - Computers and Computer Memberships

                ReDim strReturn(3)
                strReturn(0) = "OS type (e.g. Windows 2000 Server)"
                strReturn(1) = "Server type (e.g. Domain Controller, Member Server)"
                strReturn(2) = "Service Pack"
                strReturn(3) = "Build Number"

            ElseIf stringReportName = "Report3" Then

                'Returning the array required for Report3 - Computers by Operating System
                ReDim strReturn(8)
                strReturn(0) = "Windows 2008 Server"
                strReturn(1) = "Windows 2003 Server"
                strReturn(2) = "Windows 2000 Server"
                strReturn(3) = "Windows NT Server"
                strReturn(4) = "Windows Vista"
                strReturn(5) = "Windows 7 Enterprise"
                strReturn(6) = "Windows 2000 Professional"
                strReturn(7) = "Windows XP Professional"
                strReturn(8) = "Windows NT Workstation"
            ElseIf stringReportName = "Report4" Then

                'Returning the array required for Report4 - Domain and Domain Controllers

                ReDim strReturn(3)
                strReturn(0) = "Windows 2008 Server"
                strReturn(1) = "Windows 2003 Server"
                strReturn(2) = "Windows 2000 Server"
                strReturn(3) = "Windows NT Server"

            ElseIf stringReportName = "Report5" Then

                'Returning the array required for Report5 - Application Servers

                ReDim strReturn(3)
                strReturn(0) = "Windows 2008 Server"
                strReturn(1) = "Windows 2003 Server"
                strReturn(2) = "Windows 2000 Server"
                strReturn(3) = "Windows NT Server"

            ElseIf stringReportName = "Report6" Then

                'Returning the array required for Report6 - TCP/IP, FTP and Print Services
                ReDim strReturn(8)
                strReturn(0) = "Windows 2008 Server"
                strReturn(1) = "Windows 2003 Server"
                strReturn(2) = "Windows 2000 Server"
                strReturn(3) = "Windows NT Server"
                strReturn(4) = "Windows Vista"
                strReturn(5) = "Windows 7 Enterprise"
                strReturn(6) = "Windows 2000 Professional"
                strReturn(7) = "Windows XP Professional"
                strReturn(8) = "Windows NT Workstation"

            ElseIf stringReportName = "Report7" Then

                'Returning the array required for Report7 - System/Group Policy Actions/Events Audit
                ReDim strReturn(8)
                strReturn(0) = "Windows 2008 Server"
                strReturn(1) = "Windows 2003 Server"
                strReturn(2) = "Windows 2000 Server"
                strReturn(3) = "Windows NT Server"
                strReturn(4) = "Windows Vista"
                strReturn(5) = "Windows 7 Enterprise"
                strReturn(6) = "Windows 2000 Professional"
                strReturn(7) = "Windows XP Professional"
                strReturn(8) = "Windows NT Workstation"

            ElseIf stringReportName = "Report8" Then

                'Returning the array required for Report8 - All Domain Accounts

                ReDim strReturn(3)
                strReturn(0) = "Built-in User"
                strReturn(1) = "Custom User"
                strReturn(2) = "Local Group"
                strReturn(3) = "Global Group"

            ElseIf stringReportName = "Report9" Then

                'Returning the array required for Report9 - All Users

                ReDim strReturn(1)
                strReturn(0) = "Built-in User"
                strReturn(1) = "Custom User"

            ElseIf stringReportName = "Report10" Then

                'Returning the array required for Report10 - All Groups

                ReDim strReturn(1)
                strReturn(0) = "Local Group"
                strReturn(1) = "Global Group"

            ElseIf stringReportName = "Report11" Then

                'Returning the array required for Report11 - Active/Disabled Users

                ReDim strReturn(1)
                strReturn(0) = "Built-in User"
                strReturn(1) = "Custom User"

            ElseIf stringReportName = "Report12" Then

                'Returning the array required for Report12 - Locked Out/Not Locked Out Users

                ReDim strReturn(1)
                strReturn(0) = "Built-in User"
                strReturn(1) = "Custom User"

            ElseIf stringReportName = "Report13" Then

                'Returning the array required for Report13 - Password Policy

                ReDim strReturn(1)
                strReturn(0) = "Built-in User"
                strReturn(1) = "Custom User"

            ElseIf stringReportName = "Report15" Then

                'Returning the array required for Report15 - User Rights Policy
                ReDim strReturn(1)
                strReturn(0) = "User"
                strReturn(1) = "Group"

            ElseIf stringReportName = "Report16" Then

                'Returning the array required for Report16 - All Domain Shares
                ReDim strReturn(1)
                strReturn(0) = "Folder Share"
                strReturn(1) = "Admin Share"


            ElseIf stringReportName = "Report17" Then

                'Returning the array required for Report17 - All Domain Shares with Permissions
                ReDim strReturn(1)
                strReturn(0) = "Folder Share"
                strReturn(1) = "Admin Share"

            ElseIf stringReportName = "Report114" Then

                'Returning the array required for Report114 - Local Or Domain Group members
                ReDim strReturn(1)
                strReturn(0) = "User"
                strReturn(1) = "Group"

            End If
            ' The array is built anew on each read, so a caller that changes it does not alter
            ' later results.
            GetCriteria1 = VB6.CopyArray(strReturn)
        End Get
    End Property

    '*********************************************************************
    'Name           :   GetCriteria2
    'Purpose        :   Returning of the array required for display on report settings form
    '   
    'Input Params   :   None
    'Output Params  :   None
    'Results        :   None
    '**********************************************************************

    Public ReadOnly Property GetCriteria2() As String()

        Get
            ' Stays Nothing for reports that have no second criteria list: Report1 to Report3,
            ' Report8 to Report10, Report16 and Report17.
            Dim strReturn() As String = Nothing
            Dim stringReportName As String

            stringReportName = Replace(_dataHandler.GStr_Tab, "Reports-", "")

            ' The reports listed here must match those given a caption in GetCriteria2Caption,
            ' so that each second list has its caption.
            If stringReportName = "Report4" Then

                'Returning the array required for Report4 - Domain and Domain Controllers

                ReDim strReturn(1)
                strReturn(0) = "Primary Domain Controller"
                strReturn(1) = "Backup Domain Controller"

            ElseIf stringReportName = "Report5" Then

                'Returning the array required for Report5 - Application Servers

                ReDim strReturn(2)
                strReturn(0) = "IIS Server"
                strReturn(1) = "Exchange Server"
                strReturn(2) = "SQL Server"

            ElseIf stringReportName = "Report6" Then

                'Returning the array required for Report6 - TCP/IP, FTP and Print Servieces

                ReDim strReturn(2)
                strReturn(0) = "TCP/IP Services"
                strReturn(1) = "Telnet Services"
                strReturn(2) = "FTP Servcies"

            ElseIf stringReportName = "Report7" Then

                'Returning the array required for Report7 - System/Group Policy Actions/Events Audit

                ReDim strReturn(1)
                strReturn(0) = "Enabled"
                strReturn(1) = "Disabled"

            ElseIf stringReportName = "Report11" Then

                'Returning the array required for Report11 - Active/Disabled Users
                ReDim strReturn(1)
                strReturn(0) = "Disabled"
                strReturn(1) = "Active"

            ElseIf stringReportName = "Report12" Then

                'Returning the array required for Report12 - Locked Out/Not Locked Out Users
                ReDim strReturn(1)
                strReturn(0) = "Locked Out"
                strReturn(1) = "Not Locked Out"

            ElseIf stringReportName = "Report13" Then

                'Returning the array required for Report13 - Password Policy
                ReDim strReturn(2)
                strReturn(0) = "Password never expires"
                strReturn(1) = "User must change password at next logon"
                strReturn(2) = "User cannot change password"

            ElseIf stringReportName = "Report114" Then

                'Returning the array required for Report114 - Local Or Domain Group members
                ReDim strReturn(16)
                strReturn(0) = "Administrators"
                strReturn(1) = "Account Operators"
                strReturn(2) = "Backup Operators"
                strReturn(3) = "Domain Admins"
                strReturn(4) = "Domain Computers"
                strReturn(5) = "Domain Controllers"
                strReturn(6) = "Domain Guests"
                strReturn(7) = "Domain Users"
                strReturn(8) = "Enterprise Admins"
                strReturn(9) = "Guests"
                strReturn(10) = "Power Users"
                strReturn(11) = "Pre-Windows 2000 Compatible Access"
                strReturn(12) = "Print Operators"
                strReturn(13) = "Replicator"
                strReturn(14) = "Schema Admins"
                strReturn(15) = "Server Operators"
                strReturn(16) = "Users"

            ElseIf stringReportName = "Report15" Then

                'Returning the array required for Report15 - User Rights Policy
                ReDim strReturn(2)
                strReturn(0) = "Log on locally"
                strReturn(1) = "Log on as a service"
                strReturn(2) = "Log on as a batch job"

            End If
            GetCriteria2 = VB6.CopyArray(strReturn)
        End Get
    End Property

    '*********************************************************************
    'Name           :   GetCriteria1Caption
    'Purpose        :  To retrieve the caption for first criteria.
    '   
    'Input Params   :   None
    'Output Params  :   None
    'Results        :   None
    '**********************************************************************

    Public ReadOnly Property GetCriteria1Caption() As String
        Get
            Dim strReturn As String
            Dim stringReportName As String

            ' The reports named here must match those in GetCriteria1, so that each first list
            ' has its caption.
            stringReportName = Replace(_dataHandler.GStr_Tab, "Reports-", "")

            'Returning the caption for first criteria
            If stringReportName = "Report1" Then

                strReturn = "Trusted/Trusting Domains:" 'Returning the caption for Report1 - Domains and Trusts Relationship

            ElseIf stringReportName = "Report2" Then

                strReturn = "Properties:" 'Returning the caption for Report2 - Computers and Computer Memberships

            ElseIf stringReportName = "Report3" Then

                strReturn = "OS Type:" 'Returning the caption for Report3 - Computers by Operating System

            ElseIf stringReportName = "Report4" Then

                strReturn = "OS Type:" 'Returning the caption for Report4 - Domain and Domain Controllers

            ElseIf stringReportName = "Report5" Then

                strReturn = "OS Type:" 'Returning the caption for Report5 - Application Servers

            ElseIf stringReportName = "Report6" Then

                strReturn = "OS Type:" 'Returning the caption for Report6 - TCP/IP, FTP and Print Services

            ElseIf stringReportName = "Report7" Then

                strReturn = "OS Type:" 'Returning the caption for Report7 - System/Group Policy Actions/Events Audit

            ElseIf stringReportName = "Report8" Then

                strReturn = "Account Type:" 'Returning the caption for Report8 - All Domain Accounts

            ElseIf stringReportName = "Report9" Then

                strReturn = "User Type:" 'Returning the caption for Report9 - All Users

            ElseIf stringReportName = "Report10" Then

                strReturn = "Group Type:" 'Returning the caption for Report10 - All Groups

            ElseIf stringReportName = "Report11" Then

                strReturn = "User Type:" 'Returning the caption for Report11 - Active/Disabled Users

            ElseIf stringReportName = "Report12" Then

                strReturn = "User Type:" 'Returning the caption for Report12 - Locked Out/Not Locked Out Users

            ElseIf stringReportName = "Report13" Then

                strReturn = "User Type:" 'Returning the caption for Report13 - Password Policy

            ElseIf stringReportName = "Report114" Then

                strReturn = "Account Type:" 'Returning the caption for Report114 - Local Or Domain Group members

            ElseIf stringReportName = "Report15" Then

                strReturn = "Account Type:" 'Returning the caption for Report15 - User Rights Policy

            ElseIf stringReportName = "Report16" Then

                strReturn = "Share Type:" 'Returning the caption for Report16 - All Domain Shares

            ElseIf stringReportName = "Report17" Then

                strReturn = "Share Type:"  'Returning the caption for Report17 - All Domain Shares with Permissions

            Else
                ' Unknown reports get an empty caption, while GetCriteria1 gives Nothing for
                ' the same names.
                strReturn = ""
            End If
            GetCriteria1Caption = strReturn
        End Get
    End Property

    '*********************************************************************
    'Name           :   GetCriteria2Caption
    'Purpose        :  To retrieve the caption for second criteria
    '   
    'Input Params   :   None
    'Output Params  :   None
    'Results        :   None
    '**********************************************************************

    Public ReadOnly Property GetCriteria2Caption() As String
        Get
            ' Starts as an empty string, so reports without a second list get "" with no Else
            ' branch needed.
            Dim strReturn As String = ""
            Dim stringReportName As String

            stringReportName = Replace(_dataHandler.GStr_Tab, "Reports-", "")

            'Returning the caption for second criteria
            If stringReportName = "Report4" Then

                strReturn = "Domain Controller type:" 'Returning the caption for Report4 - Domain and Domain Controllers

            ElseIf stringReportName = "Report5" Then

                strReturn = "Application Server Type:" 'Returning the caption for Report5 - Application Server

            ElseIf stringReportName = "Report6" Then

                strReturn = "Running Service:" 'Returning the caption for Report6 - TCP/IP, FTP and Print Services

            ElseIf stringReportName = "Report7" Then

                strReturn = "Audit Setting:" 'Returning the caption for Report7 - Group Policy Actions/Events Audit

            ElseIf stringReportName = "Report11" Then

                strReturn = "Account Status:" 'Returning the caption for Report11 - Active/Disabled Users

            ElseIf stringReportName = "Report12" Then

                strReturn = "Account Status:" 'Returning the caption for Report12 - Locked Out/Not Locked Out Users

            ElseIf stringReportName = "Report13" Then

                strReturn = "Password Settings:" 'Returning the caption for Report13 - Password Policy

            ElseIf stringReportName = "Report114" Then

                strReturn = "Groups:" 'Returning the caption for Report114 - Local Or Domain Group members

            ElseIf stringReportName = "Report15" Then

                strReturn = "Rights:" 'Returning the caption for Report15 - User Rights Policy

            End If
            GetCriteria2Caption = strReturn
        End Get
    End Property

    ''' <summary>
    ''' Returns the column list for the selected report as one comma-separated string, ready for
    ''' a SELECT list. For the share reports it depends on the back-end database. For Report211,
    ''' 212, 222 and 223 it depends on IncludeMembership and IncludeSID. For the remaining
    ''' search reports it depends on the permission and audit selections.
    ''' </summary>
    Public ReadOnly Property Fields() As String
        Get
            ' Stays Nothing only in the audit fallback when there is no
            ' AuditReportInfoSelection.
            Dim strReturn As String = Nothing

            ' The same prefix removal as in the criteria properties is used here, so each Case
            ' must match the stripped name exactly.
            Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")

                Case "Report16" 'Report16 - All Domain Shares
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        ' Access SQL has no CASE expression, so iif makes the domain-or-server
                        ' choice and & joins the strings.
                        strReturn = "iif([DomainName] =' ', [ServerName] , [DomainName] & '\' & [ServerName]), [ShareName],[Path], [MaximumUses], [Comment]"
                    Else
                        ' The CASE yields the server alone when DomainName is empty, otherwise
                        ' the domain and server joined by a backslash. For example, CORP and
                        ' FS1 give CORP\FS1, and an empty domain with FS1 gives FS1. T-SQL
                        ' joins strings with +, so this branch and the Access branch must be
                        ' edited together.
                        strReturn = "(Select Case when ([DomainName]='') THEN [ServerName] else [DomainName] + '\'+ [ServerName] END )as [Domain/Server], [ShareName],[Path], [MaximumUses], [Comment]"
                    End If


                Case "Report17" 'Report17 - All Domain Shares with Permissions
                    If (NTFSManagerCommon.ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB) Then
                        ' The Access form of the Report17 list ties DomainName and ServerName
                        ' to tblShare, as the SQL Server form does, and leaves the other
                        ' columns bare. Its iif expression has no alias, while the SQL Server
                        ' form names it [Domain/Server].
                        strReturn = "iif(tblShare.[DomainName] =' ', tblShare.[ServerName] , tblShare.[DomainName] & '\' & tblShare.[ServerName]), [ShareName],[Path], [UserName], [Security], [MaximumUses], [Comment]"
                    Else
                        ' The SQL Server form names the share table by database, schema and
                        ' table. The database is "NTFSSecurityManager-" plus this machine's
                        ' name, and the table is the timestamp prefix plus "tblShare". On a
                        ' machine named PC1 with prefix T_ the table is
                        ' [NTFSSecurityManager-PC1].dbo.[T_tblShare]. Only DomainName and
                        ' ServerName are qualified, so the other columns are left bare and
                        ' each must name a column found in only one table of the query.
                        strReturn = " (Select Case when ([NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName]='') THEN [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] else [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName] + '\'+ [NTFSSecurityManager-" & My.Computer.Name & "].dbo.[" & _dataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] END )as [Domain/Server], [ShareName],[Path], [UserName], [Security], [MaximumUses], [Comment]"
                    End If

                Case "Report222"
                    ' Each flag adds one column at a fixed place. IncludeSID puts [SID] after
                    ' [Owner], and IncludeMembership puts [Member of] before [Access Type].
                    ' Both flags give 11 columns and neither gives 9. The other columns keep
                    ' their order in all four lists.
                    If IncludeMembership And IncludeSID Then
                        strReturn = "[User Name], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Member of],[Access Type], [Inherited], [Security], [Apply To]"
                    ElseIf IncludeMembership Then
                        strReturn = "[User Name], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Member of],[Access Type], [Inherited], [Security], [Apply To]"
                    ElseIf IncludeSID Then
                        strReturn = "[User Name], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Access Type], [Inherited], [Security], [Apply To]"
                    Else
                        strReturn = "[User Name], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Access Type], [Inherited], [Security], [Apply To]"
                    End If


                Case "Report211"
                    ' In this report [SID] follows [User Name] and [Member of] precedes
                    ' [Access Type]. Both flags give 11 columns and neither gives 9.
                    If IncludeMembership And IncludeSID Then
                        strReturn = "[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
                    ElseIf IncludeMembership Then
                        strReturn = "[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
                    ElseIf IncludeSID Then
                        strReturn = "[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
                    Else
                        strReturn = "[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
                    End If


                Case "Report223"
                    ' In this report [SID] follows [Owner] and [Member of] comes after [Access
                    ' Type]. Both flags give 12 columns and neither gives 10.
                    If IncludeMembership And IncludeSID Then
                        strReturn = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type],[Member of], [Inherited],[Security], [Apply To]"
                    ElseIf IncludeMembership Then
                        strReturn = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type],[Member of], [Inherited],[Security], [Apply To]"
                    ElseIf IncludeSID Then
                        strReturn = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
                    Else
                        strReturn = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
                    End If


                Case "Report212"
                    ' In this report [SID] follows [User Name] and [Member of] comes after
                    ' [Access Type]. Both flags give 12 columns and neither gives 10.
                    If IncludeMembership And IncludeSID Then
                        strReturn = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type] ,[Access Type],[Member of],[Inherited], [Security], [Apply To]"
                    ElseIf IncludeMembership Then
                        strReturn = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Member of],[Inherited], [Security], [Apply To]"
                    ElseIf IncludeSID Then
                        strReturn = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
                    Else
                        strReturn = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
                    End If
                Case "Report213"
                    strReturn = "[Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To],[Type(Inherited & Explicit)]"
                Case "Report214"
                    strReturn = "[Folder Path], [Sub-Folders], [Owner], [User/Group Name],[Type (Inherited & Explicit)],[Effective Permissions]"

                ' Report224 uses the same list as Report214, and Report225 the same as
                ' Report215. A change to one report of a pair is not carried to the other.
                Case "Report224"
                    strReturn = "[Folder Path], [Sub-Folders], [Owner], [User/Group Name],[Type (Inherited & Explicit)],[Effective Permissions]"
                Case "Report215"
                    strReturn = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Type (Inherited & Explicit)],[Effective Permissions]"
                Case "Report225"
                    strReturn = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Type (Inherited & Explicit)],[Effective Permissions]"
                Case Else
                    If IsSearchReport Then
                        ' Search reports choose columns in this order of precedence: advanced
                        ' permissions, then basic, then common, then the IsBasic/audit
                        ' fallback. Without ExactPermissions some lists add a second
                        ' permissions column, which is [Additional Permissions], [Special
                        ' Extra Permissions] or [Extra Permissions]. With ExactPermissions
                        ' every list has the same nine columns.
                        If Not ExactPermissions Then
                            If AdvancedPermissions.Count > 0 Then
                                ' AuditReportInfoSelection may be Nothing, so it is tested
                                ' before its Permissions are read. AdvancedPermissions,
                                ' BasicPermissions and CommonPermissions are read with no such
                                ' test and must be set whenever IsSearchReport is true, or the
                                ' Count read fails.
                                If Not AuditReportInfoSelection Is Nothing Then
                                    If AuditReportInfoSelection.Permissions.Count > 0 Then
                                        strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Additional Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    Else
                                        strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    End If

                                Else
                                    strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Special Permissions],[Special Extra Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                End If

                            ElseIf BasicPermissions.Count > 0 Then
                                strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Extra Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                            Else
                                If CommonPermissions.Count > 0 Then
                                    strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                Else


                                    ' This test and the next one split on IsAuditReport, so at
                                    ' most one of them applies. An audit report whose
                                    ' AuditReportInfoSelection is Nothing matches neither, and
                                    ' Fields then returns its initial Nothing rather than
                                    ' String.Empty.
                                    If Not IsAuditReport Then
                                        If IsBasic Then
                                            strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        Else
                                            strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        End If
                                    End If
                                    If IsAuditReport AndAlso (Not AuditReportInfoSelection Is Nothing) Then
                                        If AuditReportInfoSelection.Permissions.Count > 0 Then

                                            strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Additional Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        Else
                                            strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"

                                        End If
                                    End If
                                End If
                            End If
                        Else

                            ' Every branch of the exact block yields the same nine columns.
                            ' The only difference is the fourth column, which is [Special
                            ' Permissions] instead of [Permissions] in two cases: advanced
                            ' permissions with no audit selection, and the fallback when
                            ' IsBasic is false.
                            If AdvancedPermissions.Count > 0 Then
                                If Not AuditReportInfoSelection Is Nothing Then
                                    If AuditReportInfoSelection.Permissions.Count > 0 Then
                                        strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    Else
                                        strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    End If

                                Else
                                    strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                End If
                            Else
                                If BasicPermissions.Count > 0 Then
                                    strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                Else
                                    If CommonPermissions.Count > 0 Then
                                        strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    Else


                                        ' As in the non-exact block, an audit report with no
                                        ' AuditReportInfoSelection matches neither test and
                                        ' leaves the result Nothing.
                                        If Not IsAuditReport Then
                                            If IsBasic Then

                                                strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                            Else
                                                strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                            End If
                                        End If

                                        If IsAuditReport AndAlso (Not AuditReportInfoSelection Is Nothing) Then
                                            If AuditReportInfoSelection.Permissions.Count > 0 Then
                                                strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                            Else
                                                strReturn = "[Folder/File Path],[Object Type] ,[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Else
                        ' Reports with no Case above that are not search reports get
                        ' String.Empty. Nothing can come only from the audit fallback.
                        strReturn = String.Empty
                    End If
            End Select
            Fields = strReturn
        End Get
    End Property
End Class
