' Lists the groups and user accounts held by a directory server over LDAP and writes each one,
' with its resolved account name, into an accounts table of the enumeration store, which is an
' Access file or a database depending on BackEndDatabase. CollectObjects saves the server, domain
' and credentials in fields, builds a ReportProgressController and its dialog, and passes this
' object to it as the data collector. PrepareReport relies on that dialog, so CollectObjects must
' run first; it then calls EnumerateObjects and records a report status. EnumerateObjects may
' replace the saved credentials with ones from the connection manager, then runs EnumerateGroups
' and EnumerateUsers, which read the shared credential fields and the cancel flag set by the
' dialog's cancel event. Each binary SID is turned into a DOMAIN\name string by
' TranslateAccountSidWithoutType.
Imports System.runtime.InteropServices
Imports System.Security.Principal
Imports System.DirectoryServices
Imports NTFSManagerCommon
Imports AppConstants

Public Class ADObjectEnumeration
    Const CLASS_NAME As String = "ADObjectEnumeration"
    Const REPORT_NAME As String = "Enumeration-UserGroupsDC"
    ''' <summary>
    ''' Stored in place of the name when the lookup gives an empty domain and an empty account name.
    ''' </summary>
    Const UK_ACC As String = "Unknown Account"

    Private mstrAppPath As String
    Private mstrErrorLogFileName As String = String.Empty
    ''' <summary>
    ''' Shared by EnumerateGroups and EnumerateUsers to choose the LDAP bind; EnumerateObjects may
    ''' overwrite them with the credentials held by the connection manager.
    ''' </summary>
    Private mstrUserName, mstrPassword As String
    ''' <summary>
    ''' Holds the domain name passed to CollectObjects, which PrepareReport later passes on as the
    ''' domain argument.
    ''' </summary>
    Private mstrDataBaseName As String
    Private mintComputerId As Integer
    ''' <summary>
    ''' Set by the dialog's cancel event and checked before and after each search result in both
    ''' enumeration loops.
    ''' </summary>
    Private mblnCanceled As Boolean
    ''' <summary>
    ''' Becomes True in PrepareReport when collection was not canceled, and then selects status "D"
    ''' instead of "C".
    ''' </summary>
    Private mblnADRead As Boolean
    ''' <summary>
    ''' Declared WithEvents so the cancel handler at the end of the class receives the controller's
    ''' cancel event.
    ''' </summary>
    Private WithEvents objProcessingDlg As ReportProgressController
    ''' <summary>
    ''' Holds a string flag; only the value "Y" selects the interactive credential path in
    ''' EnumerateObjects.
    ''' </summary>
    Private mblnIsInteractive As String = String.Empty
    ''' <summary>
    ''' Updated whenever HasRights runs, either directly or as part of EnumerateObjects.
    ''' </summary>
    Private mblnHasRights As Boolean = False
    Private mobjApp As Object
    Private mobjConnectionMGR As Object
    ''' <summary>
    ''' Stored as Long but exposed through an Integer property; it is handed to ConnectToComputer.
    ''' </summary>
    Private mlngMainWindowHandle As Long
    Private mstrServer As String = String.Empty
    ''' <summary>
    ''' Selects the branch in PrepareReport; CollectObjects sets it to "DCGROUPS", which is the only
    ''' case handled.
    ''' </summary>
    Private mstrDCEnumerationType As String = String.Empty
    Private Const NET_INFO_LEVEL As Long = 1

    ''' <summary>
    ''' ANSI form of the lookup; TranslateAccountSidWithoutType calls it twice, first to learn the
    ''' buffer sizes and then to fill the buffers.
    ''' </summary>
    Public Declare Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String, ByVal psid() As Byte, ByVal accountName As String, ByRef cbAccount As Integer, ByVal domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal p0 As String, ByVal p1 As String, ByVal p2 As IntPtr, ByRef p3 As Integer, ByVal p4 As String, ByRef p5 As Integer, ByRef p6 As Integer) As Boolean
    Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" _
                        (ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean

    Private Declare Auto Function NetGroupGetUsers Lib "Netapi32.dll" _
    (<MarshalAs(UnmanagedType.LPWStr)> ByVal ComputerName As String, _
    <MarshalAs(UnmanagedType.LPWStr)> ByVal GroupName As String, ByVal level As Integer, ByRef bufptr As IntPtr, _
    ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef _
    totalentries As Integer, ByVal ResumeHandle As IntPtr) As Integer

    Private Declare Auto Function DsGetDcName Lib "Netapi32.dll" _
        (ByVal ComputerName As String, ByVal NewComputerName As String, _
        ByVal DomainGuid As Integer, ByVal DomainName As String, ByVal Flags As DsFlags, _
        ByRef BufferPointer As IntPtr) As Integer

    Private Declare Auto Function NetUserGetLocalGroups Lib "Netapi32.dll" _
    (ByVal servername As String, ByVal Username As String, _
    ByVal level As Integer, ByVal flags As Integer, ByRef bufptr As IntPtr, _
    ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef _
    totalentries As Integer) As Integer

    '   This Api used to free the ponter which is allocated by other netapi32.dll
    '    api calls.
    Private Declare Auto Function NetApiBufferFree Lib "Netapi32.dll" _
    (ByVal bufptr As IntPtr) As Integer

    ''' <summary>
    ''' Bit flags for DsGetDcName; values can be combined with Or.
    ''' </summary>
    Private Enum DsFlags
        DS_FLAGS_NONE = 0
        DS_FORCE_REDISCOVERY = &H1
        DS_DIRECTORY_SERVICE_REQUIRED = &H10
        DS_DIRECTORY_SERVICE_PREFERRED = &H20
        DS_GC_SERVER_REQUIRED = &H40
        DS_PDC_REQUIRED = &H80
        DS_BACKGROUND_ONLY = &H100
        DS_IP_REQUIRED = &H200
        DS_KDC_REQUIRED = &H400
        DS_TIMESERV_REQUIRED = &H800
        DS_WRITABLE_REQUIRED = &H1000
        DS_GOOD_TIMESERV_PREFERRED = &H2000
        DS_AVOID_SELF = &H4000
        DS_ONLY_LDAP_NEEDED = &H8000
        DS_IS_FLAT_NAME = &H10000
        DS_IS_DNS_NAME = &H20000
        DS_RETURN_DNS_NAME = &H40000000
        DS_RETURN_FLAT_NAME = &H80000000
    End Enum

    Private Enum DomainControllerAddressType2 As UInteger
        DS_INET_ADDRESS = 1
        DS_NETBIOS_ADDRESS = 2
    End Enum

    ''' <summary>
    ''' To hold the DomainControllers information.
    '''  Refer Msdn site for the same.
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure DomainControllerInfo
        ''' <summary>
        ''' These fields follow the native DOMAIN_CONTROLLER_INFO layout, so their order and marshal
        ''' types must stay as they are for the record to be read correctly from a native pointer.
        ''' </summary>
        <MarshalAsAttribute(UnmanagedType.LPWStr)> _
        Public DomainControllerName As String
        <MarshalAsAttribute(UnmanagedType.LPWStr)> _
        Public DomainControllerAddress As String
        <MarshalAsAttribute(UnmanagedType.U4)> _
        Public DomainControllerAddressType As DomainControllerAddressType2
        Public DomainGuid As Guid
        <MarshalAsAttribute(UnmanagedType.LPWStr)> _
        Public DomainName As String
        <MarshalAsAttribute(UnmanagedType.LPWStr)> _
        Public DnsForestName As String
        <MarshalAsAttribute(UnmanagedType.U4)> _
        Public Flags As DsFlags
        <MarshalAsAttribute(UnmanagedType.LPWStr)> _
        Public DcSiteName As String
        <MarshalAsAttribute(UnmanagedType.LPWStr)> _
        Public ClientSiteName As String
    End Structure

    ''' <summary>
    ''' Unicode layout with a single string pointer, matching the native level-3 local group member
    ''' record.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure LOCALGROUP_MEMBERS_INFO_3
        Public strname As String
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure LOCALGROUP_USERS_INFO_0
        Public GroupName As String
    End Structure

    ' The function lookups the account name on the system specified
    ' by the first argument.
    ' If the system name is not specified, the local system is used.

    ' The sid type enumeration returned by the LookupAccountName/LookupAccountSid
    ' function.
    Public Enum SID_USE
        ''' <summary>
        ''' Counting starts at 1 and each following member takes the next value, so SidTypeComputer
        ''' is 9, matching the account type codes returned by the lookup functions.
        ''' </summary>
        SidTypeUser = 1
        SidTypeGroup
        SidTypeDomain
        SidTypeAlias
        SidTypeWellKnownGroup
        SidTypeDeletedAccount
        SidTypeInvalid
        SidTypeUnknown
        SidTypeComputer
    End Enum

    Public Property AppPath() As String
        Get
            AppPath = mstrAppPath
        End Get
        Set(ByVal Value As String)
            mstrAppPath = Value
            ' Setting the path also updates the global application path used by shared helpers.
            AppDefinitions.gstrAppPath = Value
        End Set
    End Property

    Public Property MainWindowHandle() As Integer
        Get
            MainWindowHandle = mlngMainWindowHandle
        End Get
        Set(ByVal Value As Integer)
            mlngMainWindowHandle = Value
        End Set
    End Property

    Public Property IsInteractive() As String
        Get
            IsInteractive = mblnIsInteractive
        End Get
        Set(ByVal Value As String)
            mblnIsInteractive = Value
        End Set
    End Property

    ''This property will be used to set the error log filename
    Public WriteOnly Property ErrorLogFileName() As String
        Set(ByVal Value As String)
            mstrErrorLogFileName = Value
        End Set
    End Property

    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            mobjConnectionMGR = Value
        End Set
    End Property

    ''' <summary>
    ''' Resolves a string SID to "DOMAIN\name" and returns it through ByRefTrustees; the function's
    ''' own result is False on every path. For example, if the lookup gives domain "CORP" and
    ''' account "Admins", the result is "CORP\Admins". If the domain is empty, as with "Everyone",
    ''' the leading backslash is dropped. If parsing the SID fails, ByRefTrustees keeps the value it
    ''' had on entry.
    ''' </summary>
    Private Function TranslateAccountSidWithoutType(ByVal vstrAccountStringSid As String, ByVal vstrServerName As String, ByRef ByRefTrustees As String) As Boolean
        ' A 101-byte buffer, which is larger than any binary SID, so GetBinaryForm always fits.
        Dim pByteArray(100) As Byte, slDomName As Integer
        Dim ret As Long, sAcctType As Long
        Dim SrvName As String = ""
        ret = 0
        Dim MSDN_Domain As String
        Dim pAcctName As String = String.Empty
        MSDN_Domain = String.Empty
        Dim objSID As SecurityIdentifier
        Dim slAcctName As Integer = 0
        slDomName = 0

        Try
            objSID = New SecurityIdentifier(vstrAccountStringSid)
            ' Cleared before the lookups so a failure after this point leaves an empty name rather
            ' than the caller's previous value.
            ByRefTrustees = ""
            objSID.GetBinaryForm(pByteArray, 0)
            'Lookup the account name and domain name by converting from binary form
            ret = LookupAccountSid(vstrServerName, pByteArray, pAcctName, slAcctName, MSDN_Domain, slDomName, sAcctType)
            'If the buffers aren't large enough, increase them to the required size
            pAcctName = StrDup(slAcctName + 1, " ")
            MSDN_Domain = StrDup(slDomName + 1, " ")

            'Call LookupAccountSid again to get the Correct name.

            ret = LookupAccountSid(vstrServerName, pByteArray, pAcctName, slAcctName, MSDN_Domain, slDomName, sAcctType)
            ' After the second call the two lengths hold the characters actually written, so
            ' Substring cuts away the space padding.
            SrvName = MSDN_Domain.Substring(0, slDomName) & "\" & pAcctName.Substring(0, slAcctName)

            ' A string that starts with a backslash means the domain was empty; removing the
            ' backslashes leaves only the account name.
            If SrvName.StartsWith("\") Then
                SrvName = Trim(SrvName.Replace("\", ""))
            End If

            ' This branch is taken when both parts were empty: "\" becomes "" after the replace
            ' and is reported as "Unknown Account".
            If String.IsNullOrEmpty(SrvName) Then
                ByRefTrustees = UK_ACC
            Else
                ByRefTrustees = SrvName
            End If

        Catch ex As Exception
            ' The error is logged; ByRefTrustees stays empty if the failure came after it was
            ' cleared.
            Call WriteToLog(Err.Number, Err.Description, "ADObjectEnumeration", "TranslateAccountSidwithouttype")
            SrvName = ""
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Saves the target and credentials for PrepareReport and shows a progress dialog with no
    ''' progress bar and no cancel button; this object is passed as the controller's data collector.
    ''' </summary>
    Public Sub CollectObjects(ByVal strServerName As String, _
                                    ByVal strDomainName As String, _
                                    ByVal strUserName As String, _
                                    ByVal strPassword As String)
        On Error GoTo EH
        mstrServer = strServerName
        mstrDataBaseName = strDomainName
        mstrUserName = strUserName
        mstrPassword = strPassword
        ' Makes PrepareReport run the group and user enumeration.
        mstrDCEnumerationType = "DCGROUPS"

        objProcessingDlg = New ReportProgressController

        Dim objfrmDCDetails As ProgressDialog
        objfrmDCDetails = New ProgressDialog

        With objfrmDCDetails
            .Text = "Working"
        End With

        objProcessingDlg.ProgressDialog = objfrmDCDetails
        objProcessingDlg.ShowProgressBar(False)
        ' Gives the controller a reference back to this object for the collection run.
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.ShowDialog()

        Exit Sub
EH:
        Call WriteToLog(Err.Number, Err.Description, "ADObjectEnumeration", "CollectObjects")

    End Sub

    ''' <summary>
    ''' Needs objProcessingDlg from CollectObjects; if it is missing, the first call fails and
    ''' control jumps to the error handler.
    ''' </summary>
    Public Sub PrepareReport()

        On Error GoTo EH

        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.SetReportDescription("Preparing to collect data...")

        ' Shows the arrow cursor while collecting; ExitHere switches it to the wait cursor on both
        ' the normal and the error path.
        Cursor.Current = Cursors.Arrow


        Select Case mstrDCEnumerationType

            Case "DCGROUPS"

                EnumerateObjects(mstrServer, mstrDataBaseName, mstrUserName, mstrPassword)

        End Select

        objProcessingDlg.CloseDialog()
        ' Canceling leaves mblnADRead unchanged, so a canceled run reports "C" and a finished one
        ' reports "D".
        If mblnCanceled = False Then mblnADRead = True

        Dim strRet As String

        If mblnADRead = False Then
            strRet = "C"
        Else
            strRet = "D"
        End If


        ' The status goes to the same store the rows were written to: the Enumeration.ark path for
        ' an Access backend, or "NTFSSecurityManager-" plus this machine's name for a database
        ' backend.
        SetReportStatusForEnumeration("\\" & mstrServer, "", REPORT_NAME, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("Enumeration.ark", True), ("NTFSSecurityManager-" & My.Computer.Name)), strRet)

ExitHere:
        Cursor.Current = Cursors.WaitCursor


        Exit Sub
EH:
        Call WriteToLog(Err.Number, Err.Description, "ADObjectEnumeration", "PrepareReport")
        ' Resuming at ExitHere resets the cursor even when reporting the status fails.
        Resume ExitHere

    End Sub

    ''' <summary>
    ''' Settles which credentials to use, then enumerates groups and users into the current store.
    ''' The enumeration methods read the credential fields, not the parameters; PrepareReport passes
    ''' those same fields.
    ''' </summary>
    Public Sub EnumerateObjects(ByVal strServerName As String, _
                                       ByVal strDomainName As String, _
                                        ByVal strUserName As String, _
                                       ByVal strPassword As String)

        Dim blnOutOfProcess As Boolean
        Dim blnADCreated As Boolean = False
        Dim blnIsSchemaLoaded As Boolean
        Dim objCMObject As Object
        Dim objConnectionServer As Object = Nothing
        objCMObject = Nothing
        blnOutOfProcess = False
        Dim objApp As Object = Nothing
        Try

            Dim enumAccountStatus As AppDefinitions.ConnectionStatus = AppDefinitions.ConnectionStatus.ConMGRConnectionStatusNotConnected
            blnADCreated = True

            ' In non-interactive mode only the rights check runs. In interactive mode, the
            ' connection manager is consulted only when the current identity has no LDAP access
            ' and no credentials were given.
            If IsInteractive = "Y" Then
                ' The operator is And, not AndAlso, so HasRights always runs and always updates
                ' mblnHasRights.
                If Not HasRights(strServerName) And (String.IsNullOrEmpty(strUserName) And String.IsNullOrEmpty(strPassword)) Then

                    Dim vobjErrorCode As Object
                    vobjErrorCode = mobjConnectionMGR.GetConnectionStatus(strDomainName)
                    Dim objCMObject1 As Object
                    objCMObject1 = Nothing
                    ' Takes the credentials stored for this domain in the connection manager, if
                    ' it has a connection object for it.
                    If mobjConnectionMGR.GetConnectionObject(strDomainName, objCMObject1) Then
                        mstrUserName = objCMObject1.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                        mstrPassword = objCMObject1.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                        objCMObject1 = Nothing
                    End If

                    ' Skips the connection attempt when the manager's status for the domain
                    ' matches the login-canceled value.
                    If Not vobjErrorCode = AppDefinitions.ConnectionProperty.ConMGRPropertyLoginCanceled Then
                        blnOutOfProcess = ConnectToComputer(mobjConnectionMGR, strDomainName, strServerName, "root\cimv2", _
                                                     mstrUserName, _
                                                     mstrPassword, _
                                                     objConnectionServer, _
                                                     blnADCreated, _
                                                     MainWindowHandle, enumAccountStatus, blnIsSchemaLoaded, objApp)

                        ' Once the connection reports its schema as loaded, the credentials are
                        ' read again from the manager so that the LDAP binds below use what it now
                        ' holds.
                        If blnIsSchemaLoaded Then
                            If mobjConnectionMGR.GetConnectionObject(strDomainName, objCMObject) Then
                                mstrUserName = objCMObject.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyUserName)
                                mstrPassword = objCMObject.GetInfo(AppDefinitions.ConnectionProperty.ConMGRPropertyPassword)
                                objCMObject = Nothing
                                Dim TempUtility As New Utilities
                                Dim pstrHost As String = String.Empty
                                Dim pstrDomain As String = String.Empty
                                Dim DomListUsedForAuth As String = String.Empty
                                TempUtility.GetNetBiosName(strServerName, mstrUserName, mstrPassword, pstrHost, DomListUsedForAuth, pstrDomain)
                            End If
                        End If
                    End If
                Else
                    blnOutOfProcess = True
                End If
            Else
                mblnHasRights = HasRights(strServerName) '   Else Condition added to check the running combitibility for hosted application.
            End If

            ' Groups are written before users. Both go to the same store and domain, and both
            ' compute the target path with the same expression PrepareReport uses.
            EnumerateGroups(strServerName, _
                            IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("Enumeration.ark", True), ("NTFSSecurityManager-" & My.Computer.Name)), strDomainName)
            'Enumerate Users
            EnumerateUsers(strServerName, _
                           IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, CurrentPath("Enumeration.ark", True), ("NTFSSecurityManager-" & My.Computer.Name)), strDomainName)

        Catch ex As Exception

            ' An exception while settling credentials skips both enumerations. Errors inside them
            ' are absorbed by their own On Error Resume Next.
            Call WriteToLog(Err.Number, Err.Description, "ADObjectEnumeration", "EnumerateObjects")

        End Try

    End Sub

    ''' <summary>
    ''' Gets all groups in a group container
    ''' </summary>
    ''' <remarks></remarks>
    Public Function EnumerateGroups(ByVal mstrHostName As String, ByVal strDataBaseName As String, _
                       ByVal strDomainName As String) As Boolean
        ' Any failing statement is skipped and execution continues with the next one. A bad row or
        ' failed lookup therefore does not stop the loop; it can leave groupName holding an
        ' earlier value.
        On Error Resume Next

        Dim mblnIsOpen As Boolean
        Dim cmd As Object = Nothing
        Dim entry As DirectoryEntry
        Dim mypropertyobject As Object
        Dim ADOrs As Object = Nothing
        Dim src As DirectorySearcher
        Dim groupsToFilter(0) As String
        Dim mblnRecSetOpen As Boolean
        Dim typeSID As String = String.Empty
        Dim Servername As String = String.Empty
        Dim groupName As String
        Dim SID As String
        Dim propertyName As String = String.Empty
        Dim sr As SearchResult

        mypropertyobject = Nothing
        groupName = String.Empty
        SID = String.Empty
        mblnIsOpen = False
        mblnRecSetOpen = False
        objProcessingDlg.SetTitle("Collecting data ...")
        objProcessingDlg.EnableCancelButton(False)

        ' Written to the ServerName column in UNC form, for example "\\dc01".
        Servername = "\\" & mstrHostName


        ' With both credential fields empty the bind uses the current identity; if either one is
        ' set, explicit credentials are used.
        If String.IsNullOrEmpty(mstrUserName) And String.IsNullOrEmpty(mstrPassword) Then
            entry = New DirectoryEntry("LDAP://" & mstrHostName)
        Else
            entry = New DirectoryEntry("LDAP://" & mstrHostName, mstrUserName, mstrPassword)
        End If

        ' Only the SID attribute is requested, which keeps each search result small.
        groupsToFilter(0) = "ObjectSID"
        src = New DirectorySearcher(entry, "(objectclass=group)", groupsToFilter)
        src.CacheResults = False
        ' A page size turns on paged searching, so results beyond the server's per-query limit are
        ' still returned. Not caching results keeps memory flat over large directories.
        src.PageSize = 1000
        objProcessingDlg.EnableCancelButton(False)
        For Each sr In src.FindAll()
            If mblnCanceled Then Exit For

            ' A connection is opened and closed again for every search result, so each account is
            ' written with its own connection and recordset.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mblnIsOpen = DataAccessHelpers.OpenConnection(cmd, strDataBaseName)
            Else
                mblnIsOpen = DataAccessHelpers.OpenDBConnectionEx(cmd, strDataBaseName)
            End If
            If mblnIsOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    ' WHERE 1=2 matches no rows, giving an empty recordset that has the table's
                    ' columns and can be used only for appending.
                    typeSID = "SELECT * FROM [tblDCAllAccounts] " & _
                       "WHERE 1=2"
                    mblnRecSetOpen = DataAccessHelpers.OpenRecordSet(ADOrs, typeSID, cmd, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer)
                Else
                    typeSID = "SELECT * FROM [EnumerationtblDCAllAccounts] " & _
                       "WHERE 1=2"
                    mblnRecSetOpen = DataAccessHelpers.OpenRecordsetEx(cmd, ADOrs, typeSID)
                End If
                If mblnRecSetOpen Then
                    ' The property name is compared without regard to case, because the directory
                    ' may return the attribute name in a different case from the one requested.
                    For Each propertyName In sr.Properties.PropertyNames
                        If String.Equals(propertyName, "ObjectSID", StringComparison.InvariantCultureIgnoreCase) Then

                            Dim tempcopy As Object = sr.Properties("ObjectSID").Item(0)
                            Dim objsid(100) As Byte
                            Dim FileSid(100) As Object
                            ' The SID bytes are copied through an Object array into a 101-byte
                            ' buffer. SecurityIdentifier reads the length from the SID header, so
                            ' the trailing zero bytes are ignored.
                            sr.Properties("ObjectSID")(0).CopyTo(FileSid, 0)
                            FileSid.CopyTo(objsid, 0)
                            Dim objSecId As New Security.Principal.SecurityIdentifier(objsid, 0)
                            SID = objSecId.ToString


                            Dim TempUtility As New Utilities
                            Dim pstrHost As String = String.Empty
                            Dim pstrDomain As String = String.Empty
                            Dim DomListUsedForAuth As String = String.Empty
                            TempUtility.GetNetBiosName(mstrHostName, mstrUserName, mstrPassword, pstrHost, DomListUsedForAuth, pstrDomain)

                            ' groupName receives "DOMAIN\name", "Unknown Account", or an empty
                            ' string when the lookup throws.
                            TranslateAccountSidWithoutType(SID, mstrHostName, groupName)
                        End If
                    Next

                    objProcessingDlg.SetReportDescription("Collecting :" & Space(1) & groupName)
                    ADOrs.AddNew()
                    ' A row is filled and saved only when a name was resolved; the Account Type
                    ' column marks it as a group.
                    If Not String.IsNullOrEmpty(groupName) Then
                        ADOrs("DomainName") = strDomainName
                        ADOrs("ServerName") = Servername
                        ADOrs("Account Name") = groupName
                        ADOrs("Account Type") = "Group"
                        ADOrs.Update()
                    End If

                    objProcessingDlg.SetReportDescription("Collecting data for group:" & Space(1) & groupName)
                    If mblnCanceled Then Exit For
                End If
                ' The recordset is closed for each result, before the connection is closed.
                DataAccessHelpers.CloseRecordset(ADOrs)
            End If
            DataAccessHelpers.CloseConnection(cmd)
        Next
        If cmd IsNot Nothing Then
            cmd = Nothing
        End If
        If ADOrs IsNot Nothing Then
            ADOrs = Nothing
        End If
        entry = Nothing
        src = Nothing
        typeSID = Nothing
        Servername = Nothing
        propertyName = Nothing
        mypropertyobject = Nothing
        groupName = Nothing
        SID = Nothing

    End Function

    ''' <summary>
    ''' Works like EnumerateGroups but searches objectclass=user, which in Active Directory also
    ''' matches computer accounts because their class derives from user. Rows are stored with
    ''' Account Type "User".
    ''' </summary>
    Public Function EnumerateUsers(ByVal mstrHostName As String, ByVal strDataBaseName As String, _
                   ByVal strDomainName As String) As Boolean
        ' As in EnumerateGroups, failing statements are skipped so one bad account does not end
        ' the loop.
        On Error Resume Next

        Dim mblnIsOpen As Boolean
        Dim cmd As Object = Nothing
        Dim entry As DirectoryEntry
        Dim mypropertyobject As Object
        Dim ADOrs As Object = Nothing
        Dim src As DirectorySearcher
        Dim groupsToFilter(0) As String
        Dim mblnRecSetOpen As Boolean
        Dim typeSID As String = String.Empty
        Dim Servername As String = String.Empty
        Dim groupName As String
        Dim SID As String
        Dim propertyName As String = String.Empty
        Dim sr As SearchResult

        mypropertyobject = Nothing
        groupName = String.Empty
        SID = String.Empty
        mblnIsOpen = False
        mblnRecSetOpen = False
        objProcessingDlg.SetTitle("Collecting data ...")
        objProcessingDlg.EnableCancelButton(False)

        Servername = "\\" & mstrHostName


        If String.IsNullOrEmpty(mstrUserName) And String.IsNullOrEmpty(mstrPassword) Then
            entry = New DirectoryEntry("LDAP://" & mstrHostName)
        Else
            entry = New DirectoryEntry("LDAP://" & mstrHostName, mstrUserName, mstrPassword)
        End If

        ' The lower-case attribute name is requested, but the loop below compares names without
        ' regard to case, so "ObjectSID" still matches.
        groupsToFilter(0) = "objectSid"
        src = New DirectorySearcher(entry, "(objectclass=user)", groupsToFilter)
        src.CacheResults = False
        src.PageSize = 1000
        objProcessingDlg.EnableCancelButton(False)
        For Each sr In src.FindAll()
            If mblnCanceled Then Exit For

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                mblnIsOpen = DataAccessHelpers.OpenConnection(cmd, strDataBaseName)
            Else
                mblnIsOpen = DataAccessHelpers.OpenDBConnectionEx(cmd, strDataBaseName)
            End If
            If mblnIsOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                    typeSID = "SELECT * FROM [tblDCAllAccounts] " & _
                       "WHERE 1=2"
                    mblnRecSetOpen = DataAccessHelpers.OpenRecordSet(ADOrs, typeSID, cmd, AppDefinitions.CursorType.adOpenForwardOnly, AppDefinitions.RecordLockType.adLockOptimistic, AppDefinitions.CursorLocation.adUseServer)
                Else
                    typeSID = "SELECT * FROM [EnumerationtblDCAllAccounts] " & _
                       "WHERE 1=2"
                    mblnRecSetOpen = DataAccessHelpers.OpenRecordsetEx(cmd, ADOrs, typeSID)
                End If
                If mblnRecSetOpen Then
                    For Each propertyName In sr.Properties.PropertyNames
                        If String.Equals(propertyName, "ObjectSID", StringComparison.InvariantCultureIgnoreCase) Then

                            Dim tempcopy As Object = sr.Properties("ObjectSID").Item(0)
                            Dim objsid(100) As Byte
                            Dim FileSid(100) As Object
                            sr.Properties("ObjectSID")(0).CopyTo(FileSid, 0)
                            FileSid.CopyTo(objsid, 0)
                            Dim objSecId As New Security.Principal.SecurityIdentifier(objsid, 0)
                            SID = objSecId.ToString


                            Dim TempUtility As New Utilities
                            Dim pstrHost As String = String.Empty
                            Dim pstrDomain As String = String.Empty
                            Dim DomListUsedForAuth As String = String.Empty
                            TempUtility.GetNetBiosName(mstrHostName, mstrUserName, mstrPassword, pstrHost, DomListUsedForAuth, pstrDomain)

                            TranslateAccountSidWithoutType(SID, mstrHostName, groupName)
                        End If
                    Next

                    objProcessingDlg.SetReportDescription("Collecting :" & Space(1) & groupName)
                    ' Here AddNew is called only after a name is known, so no row is started for
                    ' an unresolved SID.
                    If Not String.IsNullOrEmpty(groupName) Then
                        ADOrs.AddNew()
                        ADOrs("DomainName") = strDomainName
                        ADOrs("ServerName") = Servername
                        ADOrs("Account Name") = groupName
                        ADOrs("Account Type") = "User"
                        ADOrs.Update()
                    End If
                    objProcessingDlg.SetReportDescription("Collecting data for user:" & Space(1) & groupName)
                    If mblnCanceled Then Exit For
                End If
                DataAccessHelpers.CloseRecordset(ADOrs)
            End If
            ' The connection is closed once per search result, whether or not a row was written.
            DataAccessHelpers.CloseConnection(cmd)
        Next
        If cmd IsNot Nothing Then
            cmd = Nothing
        End If
        If ADOrs IsNot Nothing Then
            ADOrs = Nothing
        End If
        entry = Nothing
        src = Nothing
        typeSID = Nothing
        Servername = Nothing
        propertyName = Nothing
        mypropertyobject = Nothing
        groupName = Nothing
        SID = Nothing

    End Function

    ' Determine whether we have read right to this machine
    Public Function HasRights(ByVal strServerName As String) As Boolean
        Dim objGroupEntry As DirectoryEntry

        Dim blnReadRight As Boolean = False
        Dim strGroup As String = String.Empty
        Dim objException As Exception

        Try
            objGroupEntry = New DirectoryEntry("LDAP://" & strServerName)
            ' DirectoryEntry binds lazily, so reading Guid is what actually contacts the server;
            ' any failure there, such as access denied or an unreachable host, leads to False.
            strGroup = objGroupEntry.Guid.ToString()
            blnReadRight = True
            mblnHasRights = True
        Catch objException
            blnReadRight = False
            mblnHasRights = False
        Finally
            objGroupEntry = Nothing
        End Try
        HasRights = blnReadRight
    End Function

    ''' <summary>
    ''' Raised by the progress controller; the enumeration loops check the flag and stop at the next
    ''' result.
    ''' </summary>
    Private Sub objProcessingDlg_onReportCollectionCanceled() Handles objProcessingDlg.onReportCollectionCanceled
        mblnCanceled = True
    End Sub

End Class
