' Builds SQL text that reads collected domain data (summary, trust, shares, applications) from an
' Access or SQL Server back end, and runs a COM component that collects that data for one domain.
' Every query property switches on the handler's GStr_Tab and reads its domain and table
' time-stamp prefix, so the DataHandler must be set and its tab chosen before Fields, Tables,
' DefaultQuery or Query are read. Collect checks the saved report status, deletes the domain's old
' rows, hands the component empty SQL recordsets, runs it, then reads the status again.
' ShowWindowsConnectionDialog asks for network credentials through mpr.dll only when the remote
' registry cannot be opened.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCommon
Imports Data

''' <summary>
''' The ProgId attribute registers the class for COM as "Domain_NET.Domain". Option Strict Off at
''' the top lets the late-bound calls on the Object-typed COM component compile.
''' </summary>
<ProgId("Domain_NET.Domain")> Public Class Domain

    ''' <summary>
    ''' Starts as a default DataHandler. The GObj_DataHandler property replaces it, and every query
    ''' property and Collect read the tab, domain, collection key and table prefix from whichever
    ''' instance is current.
    ''' </summary>
    Private GObj_Handler As New DataHandler
    Private GObj_ConnectionManager As Object
    ''' <summary>
    ''' The ConnectAs credentials are only stored and returned here. Collect takes the user name and
    ''' password as separate parameters.
    ''' </summary>
    Private GStr_ConnectAsUserName As String
    Private GStr_ConnectAsUserPassword As String
    Private GInt_EnumMode As Integer

    ''' <summary>
    ''' Used as the dwType of the NETRESOURCE passed to WNetAddConnection3, so the connection
    ''' targets the server's disk resources.
    ''' </summary>
    Private Const RESOURCETYPE_DISK As Integer = &H1 'Selected for Display
    Private Const RESOURCEDISPLAYTYPE_SHARE As Integer = &H8 'Selectd For Display
    Private Const RESOURCEUSAGE_SHAREATTACH As Integer = &H10 'Selected for Display


    Private Const RESOURCE_CONNECTED As Integer = &H1    ' enumerate connected resources
    Private Const MPR_Error As Integer = 0 ' Win API error


    ''' <summary>
    ''' Sequential layout mirrors the field order of the Win32 NETRESOURCE structure. The four
    ''' strings are marshalled as LPTStr pointers, and CharSet.Auto picks the Unicode or ANSI form
    ''' to match the Auto entry points.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Private Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
    End Structure

    ' Win API network connection function
    <DllImport("mpr.dll", EntryPoint:="WNetAddConnection3", CharSet:=CharSet.Auto, SetLastError:=True)> Private Shared Function WNetAddConnection3(ByVal p0 As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef Anetresource As NETRESOURCE, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef APwd As String, <MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef AnewPwd As String, ByVal p4 As Integer) As Integer
    End Function

    ' Win API Connection Cancel Function
    <DllImport("mpr.dll", EntryPoint:="WNetCancelConnection2", CharSet:=CharSet.Auto, SetLastError:=True)> Private Shared Function WNetCancelConnection2(<MarshalAsAttribute(UnmanagedType.VBByRefStr)> ByRef localName As String, ByVal dwFlags As Integer, ByVal force As Boolean) As Integer
    End Function

    ''' <summary>
    ''' Mode of Enumeration
    ''' 0->Full Enumeration
    ''' 1->Servers Enumeration
    ''' 2->Disks Enumeration
    ''' 3->Security Enumeration
    ''' 4->Other Shares Enumeration 
    ''' 5->User Enumeration
    ''' 6->Groups Enumeration 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EnumMode() As Integer
        Get
            ' Get EnumMode Object Value
            EnumMode = GInt_EnumMode
        End Get
        Set(ByVal Value As Integer)
            ' Put EnumMode Object Value
            GInt_EnumMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set ConnectAsUserName object value 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ConnectAsUserName() As String
        Get
            ' Get ConnectAsUserName Object Value
            ConnectAsUserName = GStr_ConnectAsUserName
        End Get
        Set(ByVal Value As String)
            ' Put ConnectAsUserName Object Value
            GStr_ConnectAsUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set ConnectAsUserPassword Object Value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ConnectAsUserPassword() As String
        Get
            ConnectAsUserPassword = GStr_ConnectAsUserPassword
        End Get
        Set(ByVal Value As String)
            GStr_ConnectAsUserPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Put ConnectionMGRObject Object Value
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            ' Whatever object is passed is kept as is, with no type check, because the field is
            ' typed Object.
            GObj_ConnectionManager = Value
        End Set
    End Property

    ''' <summary>
    ''' This property is used to set the value for the Object of DataHandler
    '''  </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            ' Option Strict Off lets an Object be assigned to the DataHandler-typed field. A value
            ' of another type fails only at run time.
            GObj_Handler = Value
        End Set
    End Property

    ''' <summary>
    ''' This Property is used to return categories array for this class
    '''  </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Categories() As String()
        Get
            ' Builds a fresh one-element array on each read, so a caller that changes the returned
            ' array does not affect later reads.
            Return CType(VB6.CopyArray(New String() {"Shares"}), String())
        End Get
    End Property

    ''' <summary>
    ''' This Property is used to return companion-Category arrray for this class
    '''  </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CompCategories() As String()
        Get
            Return CType(VB6.CopyArray(New String() {"Trust"}), String())
        End Get
    End Property

    ''' <summary>
    ''' This function is used to determine the FROM clause of the query
    '''  </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property StrFROM() As String
        Get
            ' The returned text holds both the FROM and the WHERE part, already filtered on
            ' [Domain Name]. That is why Query joins any extra filter with " And " rather than "
            ' Where ". An unknown tab yields an empty string.
            Select Case GObj_Handler.GStr_Tab
                Case "Domains-Summary"
                    StrFROM = " From tblDomainSummary" & " Where [Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain)
                Case "Domains-Trust"
                    StrFROM = " From tblTrust" & " Where [Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain)
                Case "Domains-Shares"
                    ' Access keeps plain table names. The SQL branch qualifies each table with the
                    ' per-machine database and the time-stamped table name.
                    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                        StrFROM = " From tblDisk," & _
                        " tblDiskSecurity Where" & _
                        " tblDisk.[Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain) & _
                        " And tblDisk.[Domain Name] = tblDiskSecurity.[Domain Name]" & _
                        " And [Host Name] = [Server Name]" & _
                        " And [Share Name]= [SecShareName]"
                    Else
                        ' Example: with computer name PC1 and time stamp T1_, tblDisk becomes
                        ' [NTFSSecurityManager-PC1].dbo.[T1_tblDisk]. The join conditions on
                        ' host/server and share names stay unqualified.
                        StrFROM = " From " & "[" & "NTFSSecurityManager-" & My.Computer.Name & "]" & ".dbo.[" & GObj_Handler.Gstr_TableTimeStamp & "tblDisk]," & "[" & "NTFSSecurityManager-" & My.Computer.Name & "]" & ".dbo.[" & GObj_Handler.Gstr_TableTimeStamp & "tblDiskSecurity]" & _
                        " Where [" & "NTFSSecurityManager-" & My.Computer.Name & "]" & ".dbo.[" & GObj_Handler.Gstr_TableTimeStamp & "tblDisk].[Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain) & _
                     " And [" & "NTFSSecurityManager-" & My.Computer.Name & "]" & ".dbo.[" & GObj_Handler.Gstr_TableTimeStamp & "tblDisk].[Domain Name] =" & _
                     "[" & "NTFSSecurityManager-" & My.Computer.Name & "]" & ".dbo.[" & GObj_Handler.Gstr_TableTimeStamp & "tblDiskSecurity].[Domain Name]" & _
                     " And [Host Name] = [Server Name]" & _
                      " And [Share Name]= [SecShareName]"
                    End If
                Case "Domains-Applications"
                    StrFROM = " From tblApplicationSummary" & " where [Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain)
                Case Else
                    StrFROM = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' This Property is used to return Fields for the query of this class
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Fields() As String
        Get
            ' The column lists must name columns that exist in the tables StrFROM picks for the
            ' same tab. Query uses this list only when no custom column list is set.
            Select Case GObj_Handler.GStr_Tab
                   Case "Domains-Summary"
                       Fields = "[Host Name], [Attribute]"
                   Case "Domains-Trust"
                       Fields = "[Domain Names], [Trusted], [Trusting]"
                   Case "Domains-Shares"
                       Fields = "[Host Name],[Share Name], [Path], [User Name], [Security], [Maximum Uses], [Comment]"
                   Case "Domains-Applications"
                       Fields = "[Host Name], [Application Name], [Version], [Path], [Installed Date],[Publisher],[Readme],[Size (KB)]"
                   Case Else
                       Fields = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' This Property is used to return array of tables of the query for this class
    '''  </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tables() As String()
        Get
            ' Domains-Shares gives three tables, including tblOther, which StrFROM does not join.
            ' Each other listed tab gives one. Any other tab leaves the array Nothing, and then
            ' UBound in Collect raises a run-time error.
            Dim StrTables() As String = Nothing
            Select Case GObj_Handler.GStr_Tab
                   Case "Domains-Summary"
                       ReDim StrTables(0)
                       StrTables(0) = "tblDomainSummary"
                   Case "Domains-Trust"
                       ReDim StrTables(0)
                       StrTables(0) = "tblTrust"
                   Case "Domains-Shares"
                       ReDim StrTables(2)
                       ' SQL names carry the handler's time-stamp prefix but no database part,
                       ' because ZapSQLTable in Collect receives the database name separately.
                       ' Access names are bracketed without a prefix.
                       If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                           StrTables(0) = "[" & GObj_Handler.Gstr_TableTimeStamp & "tblDisk" & "]"
                           StrTables(1) = "[" & GObj_Handler.Gstr_TableTimeStamp & "tblDiskSecurity" & "]"
                           StrTables(2) = "[" & GObj_Handler.Gstr_TableTimeStamp & "tblOther" & "]"
                       Else
                           StrTables(0) = "[tblDisk]"
                           StrTables(1) = "[tblDiskSecurity]"
                           StrTables(2) = "[tblOther]"
                       End If
                   Case "Domains-Applications"
                       ReDim StrTables(0)
                       StrTables(0) = "tblApplicationSummary"
            End Select
            Tables = CType(VB6.CopyArray(StrTables), String())
        End Get
    End Property

    ''' <summary>
    ''' This property determines the custom columns of the query
    '''  </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property StrCustom() As String
        Get
            ' Delegates to GetCustom with the current handler. A non-empty result replaces Fields
            ' in Query.
            StrCustom = GetCustom(GObj_Handler)
        End Get
    End Property

    ''' <summary>
    ''' This property is used to determine the WHERE clause of the query
    '''  </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property StrWHERE() As String
        Get
            ' The filter text from GetFilter has no leading keyword. Query adds " And " because
            ' StrFROM already ends in a WHERE clause.
            StrWHERE = GetFilter(GObj_Handler)
        End Get
    End Property

    ''' <summary>
    ''' This property determines the query to be executed
    '''  </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DefaultQuery() As String
        Get
            ' Uses the fixed field list, with no custom columns, no extra filter and no ORDER BY.
            DefaultQuery = "Select  " & Fields & StrFROM
        End Get
    End Property

    ''' <summary>
    ''' This property determines the query to be executed
    '''  </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Query() As String
        Get
            ' Example: tab Domains-Summary with no custom columns and no filter gives "Select
            ' [Host Name], [Attribute] From tblDomainSummary Where [Domain Name]=" plus the quoted
            ' domain, then " order by [Host Name],[Attribute]".
            Dim StrFieldList As String
            Dim StrFilter As String

            StrFieldList = StrCustom
            If Len(StrFieldList) = 0 Then StrFieldList = Fields

            StrFilter = StrWHERE
            ' Len returns an Integer, which converts to True when it is non-zero, so the " And "
            ' prefix is added only when a filter exists.
            If Len(StrFilter) Then
                StrFilter = " And " & StrFilter
            End If

            ' For Domains-Trust, and for any other tab without a sort, OrderBy returns Nothing,
            ' and concatenating Nothing adds no text.
            Dim STR_ORDERBY As String = OrderBy()

            Query = "Select  " & StrFieldList & StrFROM & StrFilter & STR_ORDERBY

        End Get
    End Property

    ''' <summary>
    ''' This function is used to return the sort field of the query
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property OrderBy() As String
        Get
            ' Left as Nothing for tabs that have no sort. String concatenation in Query treats
            ' that as an empty string.
            Dim StrOrdBy As String = Nothing
            Select Case GObj_Handler.GStr_Tab
                Case "Domains-Shares"
                    StrOrdBy = " order by [Host Name],[Share Name]"
                Case "Domains-Applications"
                    StrOrdBy = " order by [Host Name],[Application Name],[Installed Date]"
                Case "Domains-Summary"
                    StrOrdBy = " order by [Host Name],[Attribute]"
            End Select
            OrderBy = StrOrdBy
        End Get
    End Property

    ''' <summary>
    ''' This function is used to test whether the current Query is filtered
    '''  </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsFiltered() As Boolean
        Get
            ' Calls GetFilter again rather than reading StrWHERE, with the same handler, so the
            ' result matches what Query would add.
            IsFiltered = (Len(GetFilter(GObj_Handler)) <> 0)
        End Get
    End Property

    ''' <summary>
    ''' This function is used to test whether the current Query is customized.
    '''  </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsCustomized() As Boolean
        Get
            IsCustomized = (Len(GetCustom(GObj_Handler)) <> 0)
        End Get
    End Property

    ''' <summary>
    ''' This function is used to collect domain data
    ''' </summary>
    ''' <param name="strUserName"></param>
    ''' <param name="strPassword"></param>
    ''' <param name="AStr_Status"></param>
    ''' <param name="ABForced"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Collect(ByVal strUserName As String, ByVal strPassword As String, ByRef AStr_Status As String, ByVal ABForced As Boolean, Optional ByRef AScanOption As Short = 0, Optional ByRef strScanProfileName As String = "", Optional ByRef GeneratedDate As String = Nothing) As Boolean
        ' Returns True when the status check ends early ("Error", "Done", or a non-interactive
        ' "Canceled") and after a completed collection. AStr_Status receives the report status
        ' read from the database.
        Dim iCtr As Short
        Dim Obj_ActiveXObject As Object
        Dim StrAnswer As MsgBoxResult
        Dim rsSQLConnct, rsSQLConSec, rsShareOthers, rsStatus, rsErrorInfo, rsEnumeration, Cnn_SQLCon As Object
        Dim AStr_ResourceName, str_CollKey As String
        Dim strEnumerationQuery As String = String.Empty
        Dim arrScanProfiles As Object() = Nothing
        On Error GoTo DomainDetailsError
        ' AStr_ResourceName and str_CollKey are read here, and AStr_DBName is derived from the
        ' resource below. The rest of the method reads the handler's values directly.
        AStr_ResourceName = GObj_Handler.GStr_Resource
        str_CollKey = GObj_Handler.CollectionKey
        ' AStr_DBName is set to Resource Database Name at first ,lateron it is initialised


        Dim AStr_DBName As String : AStr_DBName = GObj_Handler.DbName(AStr_ResourceName)
        Cnn_SQLCon = Nothing
        rsSQLConnct = Nothing
        rsSQLConSec = Nothing
        rsShareOthers = Nothing
        rsStatus = Nothing
        rsErrorInfo = Nothing
        rsEnumeration = Nothing

        ' Clears the grid's columns before any early exit, so stale columns are not shown.
        GObj_Handler.GGrid.ColumnCount = 0
        ' Set to True up front, so each early Exit Function below reports success unless it sets
        ' False first.
        Collect = True
        ' A forced run skips the saved-status check and always deletes old rows and collects
        ' again.
        If ABForced = False Then
            ' 0 if back end is Access and 1 if SQL Server
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                AStr_Status = GetReportStatus(GObj_Handler.GStr_Domain, GObj_Handler.CollectionKey, GObj_Handler.DbName("."), GObj_Handler.GStr_Interactive = "Y", GObj_Handler.GetTableResName("."), GeneratedDate)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                AStr_Status = GetReportStatusWithTableName(GObj_Handler.GStr_Domain, GObj_Handler.CollectionKey, "NTFSSecurityManager-" & My.Computer.Name, GObj_Handler.GStr_Interactive = "Y", GObj_Handler.Gstr_TableTimeStamp & "tblError", GObj_Handler.Gstr_TableTimeStamp & "tblStatus", GeneratedDate)
            End If
            If AStr_Status = "Error" Then
                Exit Function
            ElseIf AStr_Status = "Done" Then
                Exit Function
            ElseIf AStr_Status = "Canceled" Then
                If GObj_Handler.GStr_Interactive <> "Y" Then
                    Exit Function
                End If
                ' OkCancel (1) Or AbortRetryIgnore (2) equals 3, the Yes/No/Cancel style, so the
                ' three results tested below are the ones the box can return. Yes falls through
                ' and collects again, and No keeps the old data and returns True.
                StrAnswer = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, "NTFS Security Manager")
                ' Besides this Cancel branch, a failed recordset open or a runtime error sets
                ' Collect to False, after closing what is open.
                If StrAnswer = MsgBoxResult.Cancel Then
                    Collect = False
                    Exit Function
                ElseIf StrAnswer = MsgBoxResult.No Then
                    Exit Function
                ElseIf StrAnswer = MsgBoxResult.Yes Then
                End If
            End If
        End If
        ' Deletes only this domain's rows from each table in Tables, so data for other domains
        ' stays in place.
        For iCtr = 0 To UBound(Tables)
            'Empty Tables
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                DeleteTableRows(Tables(iCtr), GObj_Handler.DbName("."), "[Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                DatabaseModule.ZapSQLTable(Tables(iCtr), "NTFSSecurityManager-" & My.Computer.Name, "[Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain))
            End If
        Next iCtr
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' The status row is keyed by domain (Src) and collection key (ReportName). Deleting it
            ' means the status read after the collection reflects only this run.
            DeleteTableRows("tblStatus", GObj_Handler.DbName("."), "Src=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain) & " And ReportName=" & DatabaseModule.Quotes(GObj_Handler.CollectionKey))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            DatabaseModule.ZapSQLTable("[" & GObj_Handler.Gstr_TableTimeStamp & "tblStatus]", "NTFSSecurityManager-" & My.Computer.Name, "Src=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain) & " And ReportName=" & DatabaseModule.Quotes(GObj_Handler.CollectionKey))
        End If


        ' Late-bound COM component that does the actual collection. It gets the interactive flag
        ' and an error-log path built by appending the file name directly to GStr_Path.
        Obj_ActiveXObject = CreateObject("NTFSManagerSupport.ARKInfo")
        Obj_ActiveXObject.bstrInteractive = GObj_Handler.GStr_Interactive
        Obj_ActiveXObject.ErrorLogFileName = GObj_Handler.GStr_Path & "NTFSSecurityManagerErrorLog.Log"
        ' Each "where 1=2" query returns no rows but opens a recordset with the table's columns.
        ' These are handed to the component below. The same Cnn_SQLCon variable is passed ByRef to
        ' every call, and any failure jumps to CollectFailed.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            'CHECKERROR
            If GetSQLRecordSet(Cnn_SQLCon, rsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & GObj_Handler.Gstr_TableTimeStamp & "tblDisk] where 1=2") = False Then
                GoTo CollectFailed
            End If
            'CHECKERROR
            If GetSQLRecordSet(Cnn_SQLCon, rsSQLConSec, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & GObj_Handler.Gstr_TableTimeStamp & "tblDiskSecurity] where 1=2") = False Then
                GoTo CollectFailed
            End If
            'CHECKERROR
            If GetSQLRecordSet(Cnn_SQLCon, rsShareOthers, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & GObj_Handler.Gstr_TableTimeStamp & "tblOther] where 1=2") = False Then
                GoTo CollectFailed
            End If
            'CHECKERROR
            If GetSQLRecordSet(Cnn_SQLCon, rsStatus, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & GObj_Handler.Gstr_TableTimeStamp & "tblStatus] where 1=2") = False Then
                GoTo CollectFailed
            End If
            'CHECKERROR
            If GetSQLRecordSet(Cnn_SQLCon, rsErrorInfo, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [" & GObj_Handler.Gstr_TableTimeStamp & "tblError] where 1=2") = False Then
                GoTo CollectFailed
            End If

            ' Scan option 1 limits the run to the domain's host list, and option 2 to the computer
            ' list of the named scan profile. Zero opens no enumeration recordset, so
            ' rsEnumeration stays Nothing when handed to the component.
            If AScanOption > 0 Then
                If AScanOption = 1 Then
                    strEnumerationQuery = "Select * from [" & GObj_Handler.Gstr_TableTimeStamp & "tblDomainSummaryHostsList] where [Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain)
                ElseIf AScanOption = 2 Then
                    strEnumerationQuery = "Select * from [" & GObj_Handler.Gstr_TableTimeStamp & "tblProfileComputerList] where [Domain Name]=" & DatabaseModule.Quotes(GObj_Handler.GStr_Domain) & " AND [Profile Name]=" & DatabaseModule.Quotes(strScanProfileName)
                End If
                'CHECKERROR
                If GetSQLRecordSet(Cnn_SQLCon, rsEnumeration, "NTFSSecurityManager-" & My.Computer.Name, strEnumerationQuery) = False Then
                    GoTo CollectFailed
                End If
            End If
            Obj_ActiveXObject.IsMDB = False
            Obj_ActiveXObject.rsSQLConnct = rsSQLConnct
            Obj_ActiveXObject.rsSQLConSec = rsSQLConSec
            Obj_ActiveXObject.rsShareothers = rsShareOthers
            Obj_ActiveXObject.rsStatus = rsStatus
            Obj_ActiveXObject.rsErrorInfo = rsErrorInfo
            Obj_ActiveXObject.rsEnumeration = rsEnumeration
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            ' For Access no recordsets are opened. The component is told it works on an MDB and
            ' receives the database name through GetDomainDetails.
            Obj_ActiveXObject.IsMDB = True
        End If

        ' Runs synchronously. The status, error and data rows it writes are what the status read
        ' below and the queries above rely on.
        Call Obj_ActiveXObject.GetDomainDetails(GObj_Handler.GStr_Domain, strUserName, strPassword, GObj_Handler.CollectionKey, GObj_Handler.DbName("."), AScanOption, strScanProfileName)
        ' Recordsets and the connection are closed only after the component returns, because the
        ' component was given these recordset objects.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(rsSQLConnct)
            CloseRecordsetEx(rsSQLConSec)
            CloseRecordsetEx(rsShareOthers)
            CloseRecordsetEx(rsStatus)
            CloseRecordsetEx(rsErrorInfo)
            CloseRecordsetEx(rsEnumeration)
            CloseDBConnectionEx(Cnn_SQLCon)
        End If
        ' Reads the status again so the caller receives the outcome of this run rather than the
        ' state from before it.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            AStr_Status = GetReportStatus(GObj_Handler.GStr_Domain, GObj_Handler.CollectionKey, GObj_Handler.DbName("."), GObj_Handler.GStr_Interactive = "Y", GObj_Handler.GetTableResName("."), GeneratedDate)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            AStr_Status = GetReportStatusWithTableName(GObj_Handler.GStr_Domain, GObj_Handler.CollectionKey, "NTFSSecurityManager-" & My.Computer.Name, GObj_Handler.GStr_Interactive = "Y", GObj_Handler.Gstr_TableTimeStamp & "tblError", GObj_Handler.Gstr_TableTimeStamp & "tblStatus", GeneratedDate)
        End If
        Obj_ActiveXObject = Nothing
        Exit Function
' A runtime error shows its message and then falls straight into CollectFailed, so both paths
' return False and close the SQL objects.
DomainDetailsError:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Domain - Collect")
CollectFailed:
        Collect = False
        ' Closing runs for every recordset even if only some were opened. The earlier assignments
        ' to Nothing mean the unopened ones are still Nothing here.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(rsSQLConnct)
            CloseRecordsetEx(rsSQLConSec)
            CloseRecordsetEx(rsShareOthers)
            CloseRecordsetEx(rsStatus)
            CloseRecordsetEx(rsErrorInfo)
            CloseRecordsetEx(rsEnumeration)
            CloseDBConnectionEx(Cnn_SQLCon)
        End If
    End Function

    ''' <summary>
    ''' Used to Set The Network Credentials for the Server by showing Windows Connection Dialog
    ''' </summary>
    ''' <param name="handle"></param>
    ''' <param name="Servername"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ShowWindowsConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean

        ' Only dwType and lpRemoteName are filled, and the remote name is the server's UNC root
        ' "\\name".
        Dim objNetRes As NETRESOURCE
        objNetRes = New NETRESOURCE()

        ShowWindowsConnectionDialog = False
        Dim StrServerName As String = String.Empty
        Dim result As Integer
        Try

            StrServerName = "\\" + Servername
            objNetRes.dwType = RESOURCETYPE_DISK
            objNetRes.lpRemoteName = StrServerName
            Dim RegistryPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall" ' Registry Path must exist in both x86 and amd64    
            ' When the remote registry opens, the server is taken as already reachable with
            ' current credentials, and no dialog is shown.
            Dim AccessAllowed As Boolean = IsRegistryAccessAllowed(Servername, RegistryPath)
            If AccessAllowed = False Then
                ' Passing vbNullString for password and user name, with the owner window handle
                ' and the flags value, lets Windows prompt the user for credentials. A non-zero
                ' return becomes an exception in ThrowExceptionForError.
                result = WNetAddConnection3(CType(handle, IntPtr), objNetRes, vbNullString, vbNullString, &H9)
                ThrowExceptionForError(result)
                ShowWindowsConnectionDialog = True
            Else
                ShowWindowsConnectionDialog = True
            End If

        Catch ex As Exception

            ' Any failure removes a connection to the same UNC name, forcing it even if files are
            ' open. The return value is not checked, and the function reports False.
            result = WNetCancelConnection2(StrServerName, 0, True)
            ShowWindowsConnectionDialog = False
        End Try
        Return ShowWindowsConnectionDialog

    End Function

    ''' <summary>
    ''' Zero is the success code. Any other value becomes a Win32Exception whose message is the
    ''' system text for that code.
    ''' </summary>
    Private Sub ThrowExceptionForError(ByVal err As Integer)
        If Not (err = 0) Then
            Throw New Win32Exception(err)
        End If
    End Sub

    ''' <summary>
    ''' This function  is used to Check IsRegistryAccess Allowed or not
    ''' </summary>
    ''' <param name="strHostName"></param>
    ''' <param name="Registrypath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
        Dim AccessAllowed As Boolean = False
        Try
            ' OpenRemoteBaseKey connects to HKEY_LOCAL_MACHINE on the named host and throws when
            ' the host cannot be reached or access is refused. The Using block disposes the remote
            ' key either way.
            Using baseKey As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.RegistryKey.OpenRemoteBaseKey( _
            Microsoft.Win32.RegistryHive.LocalMachine, strHostName)
                ' Opened read-only. A missing subkey returns Nothing and is still counted as
                ' access allowed, because only an exception clears the flag.
                Dim localKey As Microsoft.Win32.RegistryKey = baseKey.OpenSubKey(Registrypath, False)
                If localKey IsNot Nothing Then localKey.Close()
            End Using
            AccessAllowed = True
            Return AccessAllowed
        Catch ex As Exception
            Dim errNumber As Long
            Dim errDescription As String
            errNumber = Err.Number
            errDescription = Err.Description
            ' Error number 5 gets a fixed access-denied message. Other errors have the host name
            ' appended to their own description.
            If Err.Number = 5 Then
                errDescription = "Access is Denied for" & Space(1) & strHostName
            Else
                errDescription = errDescription + strHostName
            End If
            AccessAllowed = False
            ' After logging, the function ends without a Return, so it returns the Boolean
            ' default, False.
            WriteToLog(errNumber, errDescription, "Domain", "IsRegistryAccessAllowed")

        End Try

    End Function

End Class
