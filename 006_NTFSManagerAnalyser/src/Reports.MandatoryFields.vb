' Builds, for the report screens, the SQL text, table names and grid column headers for each
' report, and answers which inputs a report needs. Query, OrderByClause, ExtraFilter, Tables and
' GetGridHeader choose their case from _dataHandler.GStr_Tab after removing "Reports-"; Query also
' takes its Select list and From/Where tail from Fields and BuildReportQuery. The public Is...
' functions compare the bare report id that the caller passes in, with no prefix removed. On the
' SQL Server backend, Tables puts a prefix inside each bracketed table name; other backends use
' the bare names. The members only read shared state and keep none of their own, so they can be
' called in any order.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSManagerAnalyser.Constants
Imports NTFSManagerCommon


Partial Public Class Reports


#Region " Mandatory Fields for Reports "

#Region " Fields "

    ''' <summary>
    ''' Gives the ORDER BY tail that Query appends last. Matching is on the tab with "Reports-"
    ''' removed, so tab "Reports-Report214" takes the Report214 branch and sorts by [Sub-Folders],
    ''' then [User/Group Name]. Each branch string begins with a space so that it joins straight
    ''' onto the text before it.
    ''' </summary>
    Private ReadOnly Property OrderByClause() As String
        Get
            Dim sortFields As String = Nothing
            Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")

                Case "Report212"
                    sortFields = " ORDER BY [SNo], [Folder/File Type] DESC"

                Case "Report223"
                    sortFields = " ORDER BY  [User Name], [SNo], [Folder/File Type] DESC"

                ' Each paired id (214 with 224, 215 with 225) shares one sort order, since one
                ' Case lists both values.
                Case "Report214", "Report224"
                    sortFields = " ORDER BY [Sub-Folders], [User/Group Name]"

                Case "Report215", "Report225"
                    sortFields = " ORDER BY [Folder/File Name],[Folder/File Type],[User/Group Name]"

                ' Tabs not listed above are sorted only when IsSearchReport is true.
                Case Else

                    If IsSearchReport Then
                        sortFields = " ORDER BY [Folder/File Name], [User/Group Name]"
                    Else
                        ' Query joins this with &, which treats Nothing as empty text, so the
                        ' query ends with no ORDER BY at all.
                        sortFields = Nothing
                    End If

            End Select
            Return sortFields

        End Get
    End Property

    ''' <summary>
    ''' Adds no characters to the query for any tab. Report222 and Report223 leave sFields at its
    ''' default of Nothing, which &amp; joins as empty text, and every other tab sets String.Empty.
    ''' </summary>
    Private ReadOnly Property ExtraFilter() As String
        Get
            Dim sFields As String
            Select Case Replace(_dataHandler.GStr_Tab, "Reports-", "")


                Case "Report222"

                Case "Report223"

                Case Else
                    sFields = String.Empty
            End Select

            Return sFields

        End Get
    End Property

#End Region

    ''' <summary>
    ''' The parts are joined in a fixed order so that ORDER BY always ends the statement, after
    ''' every condition. For example, with tab "Reports-Report212" and ReportId "Report212" the
    ''' ReportID condition and ExtraFilter add nothing, and the text ends with " ORDER BY [SNo],
    ''' [Folder/File Type] DESC".
    ''' </summary>
    Public ReadOnly Property Query() As String
        Get
            ' BuildReportIdCondition takes its argument ByRef, so it is given this local copy
            ' instead of the ReportId property itself.
            Dim strCriteria1 As String = ReportId
            ' The ReportID condition is chosen from ReportId, while ExtraFilter and OrderByClause
            ' are chosen from _dataHandler.GStr_Tab. The condition text starts with " And ", so
            ' it extends the From/Where tail BuildReportQuery gives for the tab and the folder path.
            Dim strQuery As String = "Select  " & Fields & BuildReportQuery(ReportId) & BuildReportIdCondition(strCriteria1) & ExtraFilter & OrderByClause

            Return strQuery
        End Get
    End Property
#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns the bracketed table names behind the current tab. Report16 and Report17 give one
    ''' name. Every other listed report gives two: element 0 holds the main table and element 1
    ''' holds the table whose name ends in "Security". For a tab with no Case, arrtables is still
    ''' Nothing when it is passed to Support.CopyArray.
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get

            ' Starts as Nothing and is sized only inside a matching Case.
            Dim arrtables() As String = Nothing

            Select Case (Replace(_dataHandler.GStr_Tab, "Reports-", ""))
                Case "Report16"
                    ' ReDim arrtables(0) makes one slot (index 0); the later ReDim arrtables(1)
                    ' calls make two slots (indexes 0 and 1), and both are filled in every branch.
                    ReDim arrtables(0)
                    ' On the SQL Server backend each table name gets the Gstr_TableTimeStamp prefix
                    ' inside the brackets, so a stamp S gives "[StblShare]". Other backends use
                    ' the bare table name.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblShare]"
                    Else
                        arrtables(0) = "[tblShare]"
                    End If

                Case "Report17"
                    ReDim arrtables(0)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblShareSecurity]"
                    Else
                        arrtables(0) = "[tblShareSecurity]"
                    End If

                Case "Report222"
                    ' Report222 reads the folder pair of user/group tables. Report223 further down
                    ' reads the matching file pair, in the same order: main table first, then the
                    ' security table.
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity]"
                    Else
                        arrtables(0) = "[tblUserGroups-Folders]"
                        arrtables(1) = "[tblUserGroups-FolderSecurity]"
                    End If


                Case "Report211"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity]"
                    Else
                        arrtables(0) = "[tblFolders-UserGroups]"
                        arrtables(1) = "[tblFolders-UserGroups-FolderSecurity]"
                    End If
                Case "Report223"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity]"
                    Else
                        arrtables(0) = "[tblUserGroups-Files]"
                        arrtables(1) = "[tblUserGroups-FileSecurity]"
                    End If


                Case "Report212"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]"
                    Else
                        arrtables(0) = "[tblFiles-UserGroups]"
                        arrtables(1) = "[tblFiles-UserGroups-FileSecurity]"
                    End If


                Case "Report213"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity]"
                    Else
                        arrtables(0) = "[tblFolders-Users-FolderPermissions]"
                        arrtables(1) = "[tblFolders-User-FolderPermissionsSecurity]"
                    End If

                Case "Report214"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity]"
                    Else
                        arrtables(0) = "[tblFolders-Users-EffectivePermissions]"
                        arrtables(1) = "[tblFolders-User-EffectivePermissionsSecurity]"
                    End If

                Case "Report224"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity]"
                    Else
                        arrtables(0) = "[tblFolders-Specific-EffectivePermissions]"
                        arrtables(1) = "[tblFolders-Specific-EffectivePermissionsSecurity]"
                    End If

                Case "Report215"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity]"
                    Else
                        arrtables(0) = "[tblFiles-Users-EffectivePermissions]"
                        arrtables(1) = "[tblFiles-User-EffectivePermissionsSecurity]"
                    End If

                Case "Report225"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions]"
                        arrtables(1) = "[" & _dataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity]"
                    Else
                        arrtables(0) = "[tblFiles-Specific-EffectivePermissions]"
                        arrtables(1) = "[tblFiles-Specific-EffectivePermissionsSecurity]"
                    End If

                Case "Report255"
                    ReDim arrtables(1)
                    ' The PowerSearch reports use the fixed "PowerSearch" prefix on SQL Server rather
                    ' than Gstr_TableTimeStamp.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[PowerSearchtblFolders-PowerSearch-Property]"
                        arrtables(1) = "[PowerSearchtblFolders-PowerSearch-Security]"
                    Else
                        arrtables(0) = "[tblFolders-PowerSearch-Property]"
                        arrtables(1) = "[tblFolders-PowerSearch-Security]"
                    End If

                ' Report256 follows the same rule as Report255: the fixed "PowerSearch" prefix on
                ' SQL Server and bare names otherwise, but with the audit tables.
                Case "Report256"
                    ReDim arrtables(1)
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                        arrtables(0) = "[PowerSearchtblFolders-AuditPowerSearch-Property]"
                        arrtables(1) = "[PowerSearchtblFolders-AuditPowerSearch-Security]"
                    Else
                        arrtables(0) = "[tblFolders-AuditPowerSearch-Property]"
                        arrtables(1) = "[tblFolders-AuditPowerSearch-Security]"
                    End If
            End Select

            ' The array goes through Support.CopyArray, and CType casts the result back to
            ' String() to match the property type.
            Return CType(Support.CopyArray(arrtables), String())

        End Get
    End Property

    ''' <summary>
    ''' Gives the tab-separated column captions for the grid of the current tab. Each header begins
    ''' with vbTab, so its first field is empty. For example, Report3 gives four fields: empty,
    ''' "Domain", "Server Name" and "OS Type". Reports 1, 2, 5 and 6 hand their fixed part and an
    ''' array of extra captions to BuildTabColumnList and return its result; the other cases return
    ''' the literal text unchanged.
    ''' </summary>
    Public ReadOnly Property GetGridHeader() As String
        Get
            Dim sGridReportHeader As String
            Dim ArrHeader() As String
            Select Case (Replace(_dataHandler.GStr_Tab, "Reports-", ""))

                Case "Report1"
                    sGridReportHeader = vbTab & "Domain Name" & vbTab & "Domain Name(T)"
                    ' Report1 has no extra captions, so it passes Nothing as the array.
                    Return BuildTabColumnList(sGridReportHeader, Nothing)

                Case "Report2"
                    ' ReDim ArrHeader(3) makes four slots (indexes 0 to 3), filled here in order
                    ' from "OS Type" to "Build Number".
                    ReDim ArrHeader(3)
                    ArrHeader(0) = "OS Type"
                    ArrHeader(1) = "Server Type"
                    ArrHeader(2) = "Service Pack"
                    ArrHeader(3) = "Build Number"
                    sGridReportHeader = vbTab & "Domain" & vbTab & "Server Name"
                    Return BuildTabColumnList(sGridReportHeader, ArrHeader)

                Case "Report3"
                    sGridReportHeader = vbTab & "Domain" & vbTab & "Server Name" & vbTab & "OS Type"
                    Return sGridReportHeader

                Case "Report4"
                    sGridReportHeader = vbTab & "Domain" & vbTab & "DC Name" & vbTab & "DC Type" & vbTab & "OS Type"
                    Return sGridReportHeader

                Case "Report5"
                    ReDim ArrHeader(3)
                    ArrHeader(0) = "IIS Server"
                    ArrHeader(1) = "Exchange Server"
                    ArrHeader(2) = "SQL Server"
                    sGridReportHeader = vbTab & "Domain" & vbTab & "Server Name" & vbTab & "OS Type"
                    Return BuildTabColumnList(sGridReportHeader, ArrHeader)

                Case "Report6"
                    ' Report6 makes three slots (indexes 0 to 2), one for each service caption.
                    ReDim ArrHeader(2)
                    ArrHeader(0) = "TCP/IP Service"
                    ArrHeader(1) = "TELNET Service"
                    ArrHeader(2) = "FTP Service"
                    sGridReportHeader = vbTab & "Domain" & vbTab & "Server Name" & vbTab & "OS Type"
                    Return BuildTabColumnList(sGridReportHeader, ArrHeader)

                Case "Report7"
                    sGridReportHeader = vbTab & "Domain" & vbTab & "Server Name" & vbTab & "OS Type" & vbTab & "Audit Enabled"
                    Return sGridReportHeader

                Case "Report9"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "User Name" & vbTab & "Description"
                    Return sGridReportHeader

                Case "Report11", "Report12", "Report13"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "User Name" & vbTab & "Description" & vbTab & "Status"
                    Return sGridReportHeader

                Case "Report10", "Report8"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Account Name" & vbTab & "Description"
                    Return sGridReportHeader

                Case "Report114"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Group Name" & vbTab & "Member Name" & vbTab & "Member Type"
                    Return sGridReportHeader

                Case "Report15"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Account Name" & vbTab & "Type" & vbTab & "Privilege"
                    Return sGridReportHeader

                Case "Report16"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Share Name" & vbTab & "Path" & vbTab & "Maximum Uses" & vbTab & "Comment"
                    Return sGridReportHeader

                Case "Report17"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Share Name" & vbTab & "Path" & vbTab & "User Name" & vbTab & "Security" & vbTab & "Maximum Uses" & vbTab & "Comment"
                    Return sGridReportHeader

                Case "Report301"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "User Name"
                    Return sGridReportHeader

                Case "Report302"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Printer Name" & vbTab & "Share Name" & vbTab & "Port Name" & vbTab & "Driver Name" & vbTab & "Comment"
                    Return sGridReportHeader

                Case "Report303"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Drive" & vbTab & "Capacity (MB)" & vbTab & "Space Used (MB)" & vbTab & "Space Free (MB)"
                    Return sGridReportHeader

                Case "Report304"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Task Name" & vbTab & "Application" & vbTab & "Run As" & vbTab & "Schedule Description" & vbTab & "Status"
                    Return sGridReportHeader

                Case "Report305"
                    sGridReportHeader = vbTab & "Domain/Server" & vbTab & "Application Name" & vbTab & "Version" & vbTab & "Path" & vbTab & "Installed Date"
                    Return sGridReportHeader

                Case "Report318"
                    sGridReportHeader = vbTab & "Privilege" & vbTab & "Domain/Server" & vbTab & "Account Name"
                    Return sGridReportHeader

                ' Any tab not listed, including the Report2xx permission reports, gets an empty
                ' header.
                Case Else
                    Return ""

            End Select

        End Get
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Returns True only for Report222, Report223, Report224 and Report225. The id is compared as
    ''' given, so "Report224" returns True but "Reports-Report224" returns False. Or evaluates every
    ''' comparison, and the result is the same as a short-circuit test would give.
    ''' </summary>
    Public Function IsUsersListSelectionRequired(ByVal strReportID As String) As Boolean
        Dim isRequired As Boolean
        isRequired = (strReportID = "Report222" Or strReportID = "Report223" _
                      Or strReportID = "Report224" _
                      Or strReportID = "Report225")
        Return isRequired
    End Function

    ''' <summary>
    ''' Returns True for nine ids: Report211 to Report215 and Report222 to Report225. These include
    ''' all four ids from IsUsersListSelectionRequired, so any report that needs a user list also
    ''' needs a share list.
    ''' </summary>
    Public Function IsSharesListSelectionRequired(ByVal strReportID As String) As Boolean
        Dim isRequired As Boolean
        isRequired = (strReportID = "Report222" Or strReportID = "Report223" _
                      Or strReportID = "Report211" Or strReportID = "Report212" _
                      Or strReportID = "Report213" Or strReportID = "Report214" _
                      Or strReportID = "Report215" Or strReportID = "Report224" _
                      Or strReportID = "Report225")
        Return isRequired
    End Function

    ''' <summary>
    ''' Returns True for every id not in this list of 22, including an empty or unknown id. Report4
    ''' to Report7, Report11 to Report13, Report114, Report15 and Report213 therefore need the
    ''' second criterion. Report213 is the only id from the share-list set that needs it.
    ''' </summary>
    Public Function IsCriteria2Required(ByVal strReportID As String) As Boolean
        Dim isRequired As Boolean
        ' Not turns the match into "required": "Report16" matches the list and gives False, while
        ' "Report5" matches nothing and gives True.
        isRequired = Not (strReportID = "Report1" Or strReportID = "Report2" _
                      Or strReportID = "Report3" Or strReportID = "Report8" _
                      Or strReportID = "Report9" Or strReportID = "Report10" _
                      Or strReportID = "Report16" Or strReportID = "Report17" _
                      Or strReportID = "Report301" Or strReportID = "Report302" _
                      Or strReportID = "Report303" Or strReportID = "Report304" _
                      Or strReportID = "Report305" Or strReportID = "Report318" _
                      Or strReportID = "Report222" Or strReportID = "Report211" _
                      Or strReportID = "Report223" Or strReportID = "Report212" _
                      Or strReportID = "Report214" _
                      Or strReportID = "Report215" Or strReportID = "Report224" _
                      Or strReportID = "Report225")
        Return isRequired
    End Function

    ''' <summary>
    ''' Returns True for exactly seven ids, Report1 to Report7; "Report8" gives False. The argument
    ''' is ByRef but is never assigned, so the caller's variable stays unchanged.
    ''' </summary>
    Public Function IsOnlyDomainReport(ByRef strReportID As String) As Boolean
        Dim blnIsOnlyDomainsRpt As Boolean
        blnIsOnlyDomainsRpt = (strReportID = "Report1" Or strReportID = "Report2" _
                                Or strReportID = "Report3" Or strReportID = "Report4" _
                                Or strReportID = "Report5" Or strReportID = "Report6" _
                                Or strReportID = "Report7")
        Return blnIsOnlyDomainsRpt

    End Function

    ''' <summary>
    ''' Adds a ReportID equality test for the eight ids that share one source and are told apart by
    ''' that column. Any other id returns "", which leaves the query unchanged.
    ''' </summary>
    Private Function BuildReportIdCondition(ByRef strReportID As String) As String
        Dim sCriteria As String = ""
        Select Case strReportID
            ' For "Report114" the text is " And ReportID = " followed by whatever
            ' Data.DatabaseModule.Quotes returns for "Report114".
            Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report114", "Report15"
                sCriteria = " And ReportID = " & Data.DatabaseModule.Quotes(strReportID)

            ' The empty Case Else keeps sCriteria at "" for every other id.
            Case Else

        End Select
        Return sCriteria

    End Function

#End Region

    End Class
