' Checks whether the domain of a logon account and the domain of the server behind a UNC share
' trust each other, and declares the value types that hold share lists and share permission
' entries. CheckUserAndShareDomain resolves the server, both domains and a controller for each,
' then passes the four names to CheckTrustRelationship. That method opens an Active Directory
' context against each controller through OpenContext and compares the trust direction each domain
' reports towards the other. Failures are logged through mGlob.WriteToLog and turned into False.
' The collection types grow their arrays by one element per add and keep their own counters.
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob
Imports NTFSManagerCommon.NativeMethods
Imports NTFSManagerCommon.NativeConstants
Imports NTFSManagerCommon.NativeStructs
Imports Microsoft.Win32

Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Management.Automation

Imports NTFSSecurityManagerRPT
Imports NTFSManagerDataCom.CredentialManager

Imports System.Security
Imports System.IO

Partial Public Class PermissionManager

    ''' <summary>
    ''' Returns True when the trust check passes or when any of the four names is blank, and False
    ''' when the check fails or an exception is thrown. The share-server domain comes from the UNC
    ''' path and usedc from the logon account; usedc is later passed as the user domain.
    ''' </summary>
    Private Function CheckUserAndShareDomain(ByVal FolderName As String, ByVal LogOnUser As String) As Boolean

        Dim ServerRole As Integer
        Dim Inputfile As String = String.Empty
        Dim ShareDomain As String = String.Empty
        Dim sharedc As String = String.Empty
        Dim usedc As String = String.Empty
        Dim userdc As String = String.Empty
        Dim sharedomaindc As String = String.Empty

        Dim objServerDetails As Object = Nothing

        Dim objSrch As Object

        Try

            GetComputerNameFromUncPath(FolderName, Inputfile)

            GetComputerDomainName(Inputfile, vbNullString, vbNullString, True, ServerRole, ShareDomain, sharedc, objServerDetails)
            usedc = GetServerNameFromAccount(LogOnUser)

            ' The COM object is created late-bound by ProgID, so its members resolve at run time
            ' and any failure to create or call it ends in the Catch below.
            objSrch = CreateObject("NTFSSecurityManagerRPT.ARKStandardReports")
            objSrch.WndHandle = 0
            objSrch.GetDCName(usedc, " ", userdc)
            objSrch.GetDCName(ShareDomain, " ", sharedomaindc)

            ' Removes every "\\" pair, so a name such as \\DC01 becomes DC01 before it is used as
            ' the server of a directory context.
            userdc = userdc.Replace("\\", "").Trim()
            sharedomaindc = sharedomaindc.Replace("\\", "").Trim()

            objSrch = Nothing
            ' All four names must be non-blank for the trust check to run; if any is blank the
            ' method returns True rather than blocking. And, not AndAlso, is used, so every test
            ' runs, but none of them can throw.
            If Not String.IsNullOrWhiteSpace(userdc) And Not String.IsNullOrWhiteSpace(sharedomaindc) And Not String.IsNullOrWhiteSpace(usedc) And Not String.IsNullOrWhiteSpace(ShareDomain) Then
                'if function is true
                If CheckTrustRelationship(usedc, userdc, ShareDomain, sharedomaindc) = True Then
                    Return True

                Else
                    Return False
                End If


            Else
                Return True
            End If


        Catch ex As Exception
            ' Err.Number and Err.Description describe the caught exception here, since Visual
            ' Basic fills the Err object when a Catch block is entered.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckUserandShareDomainName")
            Return False

        Finally
            Inputfile = Nothing
            ShareDomain = Nothing
            sharedc = Nothing
            userdc = Nothing
            sharedomaindc = Nothing
            objServerDetails = Nothing
            ServerRole = 0
            objSrch = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns True for only two pairings of the directions each domain reports for the other:
    ''' Bidirectional from both sides, or Inbound from the user domain matched by Outbound from the
    ''' share domain. Any other direction, including Outbound from the user domain, gives False. Any
    ''' exception, such as a lookup of a trust that does not exist, is logged and gives False.
    ''' </summary>
    Public Function CheckTrustRelationship(ByVal UserDomain As String, ByVal UserDC As String, ByVal ShareDomain As String, ByVal ShareDC As String) As Boolean

        Dim UdomainContext As System.DirectoryServices.ActiveDirectory.DirectoryContext
        Dim strLogUserName As String = String.Empty 'login information to use with ctx object (optional)

        Dim strtrust As String = String.Empty
        Dim userPassword As String = String.Empty

        UdomainContext = Nothing
        Dim objTrustInfo As System.DirectoryServices.ActiveDirectory.TrustRelationshipInformation = Nothing
        Dim boolFlag As Boolean = False
        'object for Domain
        Dim oDomain As System.DirectoryServices.ActiveDirectory.Domain
        Dim oDomainNew As System.DirectoryServices.ActiveDirectory.Domain

        Dim oTrustInfo As System.DirectoryServices.ActiveDirectory.TrustRelationshipInformation
        Dim sDomain As System.DirectoryServices.ActiveDirectory.Domain
        Dim oTrustInfoNew As System.DirectoryServices.ActiveDirectory.TrustRelationshipInformation

        Try

            ' If userPassword is still empty after this lookup, OpenContext builds the context
            ' with the current login instead of explicit credentials.
            ADConnectionManager.GetUserNamePasswordForDomain(UserDomain, strLogUserName, userPassword)
            OpenContext(DirectoryContextType.DirectoryServer, UserDC, strLogUserName, userPassword, UdomainContext)
            'create a object of  DomainContext
            oDomain = System.DirectoryServices.ActiveDirectory.Domain.GetDomain(UdomainContext)

            ' Reads the trust as the user domain's controller sees it, with ShareDomain as the
            ' target.
            objTrustInfo = oDomain.GetTrustRelationship(ShareDomain)

            If (objTrustInfo.TrustDirection = TrustDirection.Bidirectional) Then
                ' For a two-way trust the other side is checked too: it connects to the share
                ' domain's controller with that domain's credentials and reads its trust back to
                ' UserDomain.
                ADConnectionManager.GetUserNamePasswordForDomain(ShareDomain, strLogUserName, userPassword)
                OpenContext(DirectoryContextType.DirectoryServer, ShareDC, strLogUserName, userPassword, UdomainContext)

                oDomainNew = System.DirectoryServices.ActiveDirectory.Domain.GetDomain(UdomainContext)

                oTrustInfo = oDomainNew.GetTrustRelationship(UserDomain)

                If (oTrustInfo.TrustDirection = TrustDirection.Bidirectional) Then
                    boolFlag = True
                End If

            ElseIf (objTrustInfo.TrustDirection = TrustDirection.Inbound) Then

                ' The user name, password and context are cleared before the share-domain lookup,
                ' so the second connection starts from empty values.
                strLogUserName = String.Empty
                userPassword = String.Empty
                UdomainContext = Nothing
                ADConnectionManager.GetUserNamePasswordForDomain(ShareDomain, strLogUserName, userPassword)
                OpenContext(DirectoryContextType.DirectoryServer, ShareDC, strLogUserName, userPassword, UdomainContext)
                sDomain = System.DirectoryServices.ActiveDirectory.Domain.GetDomain(UdomainContext)

                oTrustInfoNew = sDomain.GetTrustRelationship(UserDomain)

                ' From the share domain's side the same trust must read Outbound, so both
                ' controllers agree on a single one-way trust.
                If (oTrustInfoNew.TrustDirection = TrustDirection.Outbound) Then
                    boolFlag = True
                End If


            Else
                boolFlag = False
            End If

            Return boolFlag

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckTrustRelationship")
            Return False
        Finally
            strLogUserName = Nothing
            userPassword = Nothing
            strtrust = Nothing
            UdomainContext = Nothing
            objTrustInfo = Nothing
            ' Each Domain object obtained holds a directory connection and is disposed here,
            ' whether the check succeeded or threw.
            If oDomain IsNot Nothing Then oDomain.Dispose()
            If oDomainNew IsNot Nothing Then oDomainNew.Dispose()
            If sDomain IsNot Nothing Then sDomain.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Every parameter is ByRef, and ctx is the output, replaced with a new DirectoryContext. Only
    ''' the password picks the constructor: a non-empty password selects explicit credentials even
    ''' with an empty user name, and an empty or null password selects the caller's own login.
    ''' Returns False, with ctx left untouched, only if the constructor throws.
    ''' </summary>
    Public Function OpenContext(ByRef ctxType As DirectoryContextType, ByRef strDCName As String, ByRef strConnectAsUserName As String, ByRef strConnectAsPassword As String, ByRef ctx As Object) As Boolean
        'purpose: open a DirectoryServices.DirectoryContext with either default or non-default login credentials
        Dim ex As Exception
        Try
            'create an AD context object
            If Not String.IsNullOrEmpty(strConnectAsPassword) Then
                ctx = New DirectoryContext(ctxType, strDCName, strConnectAsUserName, strConnectAsPassword) 'non-default login credentials
            Else
                ctx = New DirectoryContext(ctxType, strDCName) 'default login credentials
            End If
            OpenContext = True
        Catch ex
            mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "OpenContext")
            OpenContext = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the same DirectoryInfo reference it is given.
    ''' </summary>
    Private Shared Function PassThroughFolder(ByVal folder As DirectoryInfo) As DirectoryInfo
        PassThroughFolder = folder
    End Function

    ''' <summary>
    ''' Growable list of ShareDescendents, each a path with a flag for whether it contains
    ''' descendants; ShareDetailCount counts the calls to add.
    ''' </summary>
    Public Class shareDescendentscollections
        Public Descendentdetails() As ShareDescendents
        Public ShareDetailCount As Integer

        Public Sub Clear()
            ' Erase sets the array to Nothing, so the next add starts again with a one-element
            ' array at index 0.
            Erase Descendentdetails
        End Sub
        Public Sub add(ByVal iscontain As Boolean, ByVal Path As String)
            If Descendentdetails Is Nothing Then

                ReDim Descendentdetails(0)
                Descendentdetails(0).iscontaindescendents = iscontain
                Descendentdetails(0).path = Path

            Else

                ' The new upper bound equals the old length, so the array grows by exactly one.
                ' With 2 entries, ReDim Preserve to 2 gives 3 elements and the new item goes to
                ' index 2. Each add copies the whole array.
                ReDim Preserve Descendentdetails(Descendentdetails.Length)
                Descendentdetails(Descendentdetails.Length - 1).iscontaindescendents = iscontain
                Descendentdetails(Descendentdetails.Length - 1).path = Path

            End If

            ShareDetailCount = ShareDetailCount + 1

        End Sub


    End Class

    ' Structure for Getting the list of Shares
    Structure ShareType
        Dim Name As String
        Dim Path As String
        ''' <summary>
        ''' Share type code; ShareCollection.Add compares it with NativeConstants.STYPE_DISKTREE.
        ''' </summary>
        Dim Type As Int32
        Dim Remark As String
        ''' <summary>
        ''' -1 unless a limit is passed to ShareCollection.Add.
        ''' </summary>
        Dim MaxUses As Int32
    End Structure
    Structure ShareDescendents
        Dim iscontaindescendents As Boolean
        Dim path As String
    End Structure

    ''' <summary>
    ''' A Structure, so Add and Clear change only the instance they are called on; called on a copy
    ''' returned from a property or function, they leave the stored value unchanged.
    ''' </summary>
    Structure ShareCollection
        Dim Shares() As ShareType
        Dim ShareCount As Int32
        ''' <summary>
        ''' Resets both the array and the disk-share counter.
        ''' </summary>
        Sub Clear()
            Erase Shares
            ShareCount = 0
        End Sub

        Sub Add(ByVal Name As String, ByVal Path As String, ByVal Type As Int32, ByVal Remark As String, Optional ByVal MaxUses As Int32 = -1)
            If Shares Is Nothing Then
                ReDim Shares(0)
                Shares(0).Name = Name
                Shares(0).Path = Path
                Shares(0).Type = Type
                Shares(0).Remark = Remark
                Shares(0).MaxUses = MaxUses
            Else
                ' Grows by one in the same way as shareDescendentscollections.add; every share is
                ' stored, whatever its type.
                ReDim Preserve Shares(Shares.Length)
                Shares(Shares.Length - 1).Name = Name
                Shares(Shares.Length - 1).Path = Path
                Shares(Shares.Length - 1).Type = Type
                Shares(Shares.Length - 1).Remark = Remark
                Shares(Shares.Length - 1).MaxUses = MaxUses
            End If
            ' Only disk-tree shares are counted, so ShareCount can be smaller than Shares.Length:
            ' one disk share plus one of another type leaves Length 2 and ShareCount 1.
            If Type = NativeConstants.STYPE_DISKTREE Then ShareCount = ShareCount + 1

        End Sub
    End Structure

    ''' <summary>
    ''' Sequential layout with LPWStr strings makes the fields line up with the native level-1 share
    ''' record, so their order and types must stay as they are.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Structure SHARE_INFO_1
        <MarshalAs(UnmanagedType.LPWStr)> Dim netname As String
        Dim ShareType As Int32
        <MarshalAs(UnmanagedType.LPWStr)> Dim Remark As String
    End Structure
    ''' <summary>
    ''' The same rule holds for the level-2 record, whose fields follow the native order through to
    ''' the path and password pointers.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Structure SHARE_INFO_2
        <MarshalAs(UnmanagedType.LPWStr)> Dim shi2_netname As String
        Dim shi2_type As Int32
        <MarshalAs(UnmanagedType.LPWStr)> Dim shi2_remark As String
        Dim shi2_permissions As Int32
        Dim shi2_max_uses As Int32
        Dim shi2_current_uses As Int32
        <MarshalAs(UnmanagedType.LPWStr)> Dim shi2_path As String
        <MarshalAs(UnmanagedType.LPWStr)> Dim shi2_passwd As String
    End Structure
    ''' <summary>
    ''' One permission entry on a share path: the account, its FileSystemRights, access type,
    ''' inheritance and propagation flags held as Int16 values, and whether the entry was inherited.
    ''' </summary>
    Structure ShareEnumType
        Dim Index As Integer
        Dim sharepath As String
        Dim AccountName As String
        Dim Permissions As Security.AccessControl.FileSystemRights
        Dim AccessType As Int16
        Dim inheritanceflag As Int16
        Dim Propagationflag As Int16
        Dim Isinherited As Boolean
    End Structure

End Class
