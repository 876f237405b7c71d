' Wraps netapi32 enumeration calls that list the domains on the network, the servers or domain
' controllers of a domain, and the shares of a server as string arrays. Each public function fills
' a ByRef array supplied by the caller and returns 0 on success or an error number, and the array
' is touched only when the API call itself succeeds. Domain-scoped lookups go through
' GetServersInDomain_Internal with different server-type masks. Every path walks an API-allocated
' buffer of fixed-size records by pointer arithmetic, marshals each record into a private
' structure, and frees the buffer with NetApiBufferFree in a Finally block.
Option Explicit On
Imports System
Imports System.Runtime.InteropServices
Public Class Network
    'Private Structure for the information provided by the win32 API
    Private Structure ServerInfo100
        Public sv100_platform_id As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public sv100_name As String
    End Structure
    ''' <summary>
    ''' This is the level-101 record layout. GetServersInDomain_Internal reads only the name but
    ''' steps by the full size, so dropping any field here would misalign every record after the
    ''' first.
    ''' </summary>
    Private Structure ServerInfo101
        Public sv101_platform_id As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public sv101_name As String
        Public sv101_version_major As Integer
        Public sv101_version_minor As Integer
        Public sv101_Type As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public sv101_commment As String
    End Structure

    Private Const SV_TYPE_SERVER As Integer = &H2
    Private Const SV_TYPE_DOMAIN_ENUM As Integer = &H80000000
    Private Const SV_TYPE_DOMAIN_CTRL As Integer = &H8
    Private Const SV_TYPE_DOMAIN_BAKCTRL As Integer = &H10
    Private Const ERROR_MORE_DATA As Integer = 234
    Private Const ERROR_SUCCESS As Integer = &H0
    ' The following declarations are for shares in a server:

    Private Declare Auto Function NetShareEnum _
                 Lib "netapi32.dll" ( _
                ByVal lpServerName As String, _
                ByVal lLevel As Integer, _
                ByRef lpBuffer As IntPtr, _
                ByVal lPrefMaxLen As Integer, _
                ByRef lpEntriesRead As Integer, _
                ByRef lpTotalEntries As Integer, ByRef resume_handle As Integer) As Integer

    ''' <summary>
    ''' Two overloads exist, and the calls in this class pass an IntPtr, so overload resolution
    ''' picks this one.
    ''' </summary>
    Private Declare Auto Function NetApiBufferFree Lib "netapi32.dll" (
                  ByVal lpBuffer As IntPtr) As Long

    Private Declare Auto Function NetApiBufferFree Lib "Netapi32.dll" (
                ByVal lpBuffer As Integer) As Integer

    Private Declare Auto Function lstrcpy Lib "kernel32" Alias _
        "lstrcpyA" (ByVal RetVal As String, ByVal PtrVal As Integer) As Integer
    'Structure to store the information returned from the win32 API
    Private Structure ShareInfo2
        ''' <summary>
        ''' Mirrors the level-1 share record of name, type and remark that GetSharesInServer
        ''' requests; the stride between records is Marshal.SizeOf of this structure.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public netname As String
        Public FShareType As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Public Remark As String
    End Structure
    'Enumeration to provide options for type of shared
    'folders we are interested in
    Public Enum ShareFolderType
        ''' <summary>
        ''' GetSharesInServer maps these values onto type filters, and SHARES_VISIBLE, SHARES_HIDDEN
        ''' and SHARES_VISIBLE_HIDDEN all select the same disk-type shares.
        ''' </summary>
        SHARES_ALL = 0
        SHARES_VISIBLE = 1
        SHARES_HIDDEN = 2
        SHARES_ADMIN = 3
        SHARES_SPECIAL = 4
        SHARES_VISIBLE_HIDDEN = 5
        SHARES_VISIBLE_HIDDEN_ADMIN = 6
        SHARES_VISIBLE_HIDDEN_ADMIN_SPECIAL = 7
    End Enum

    ''' <summary>
    ''' Declared Unicode with pointer arguments for the server and domain names. Callers therefore
    ''' pass unmanaged string pointers, such as one from Marshal.StringToHGlobalAuto, or
    ''' IntPtr.Zero.
    ''' </summary>
    Private Declare Unicode Function NetServerEnum Lib "netapi32" (ByVal servername As IntPtr, ByVal level As Integer, ByRef bufptr As IntPtr, ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer, ByVal servertype As Integer, ByVal domain As IntPtr, ByVal resume_handle As IntPtr) As Integer

    ''' <summary>
    ''' Lists domain names into DomainNames using level 100 and the domain-enumeration type mask,
    ''' and returns 0, the API status, or an Err number.
    ''' </summary>
    Public Function GetDomains(ByRef DomainNames As String()) As Integer
        Dim NetServerEnumBuf As IntPtr = Nothing
        Dim EntriesRead As Integer
        Dim TotalEntries As Integer
        Dim ResumeHandle As IntPtr
        Dim pNetServerEnumBuf As IntPtr
        Dim i As Integer
        ' A value of -1 asks the API to allocate a buffer large enough for all entries in one
        ' call, so no resume loop is used.
        Const PreferedMaxLength As Integer = -1
        Dim nRetValNetServerEnum As Integer
        Dim nFunctionErrorCode As Integer = ERROR_SUCCESS
        Try
            NetServerEnumBuf = Nothing
            nRetValNetServerEnum = NetServerEnum(ResumeHandle, 100, NetServerEnumBuf, PreferedMaxLength, EntriesRead, TotalEntries, SV_TYPE_DOMAIN_ENUM, ResumeHandle, IntPtr.Zero)
            If nRetValNetServerEnum = ERROR_SUCCESS OrElse nRetValNetServerEnum = ERROR_MORE_DATA Then
                Try
                    ' With EntriesRead = 0 the upper bound is -1, which yields an empty array
                    ' rather than an error. Preserve keeps earlier contents up to the new length.
                    ReDim Preserve DomainNames(EntriesRead - 1)
                    pNetServerEnumBuf = NetServerEnumBuf
                    For i = 0 To EntriesRead - 1
                        Dim serverInfo As ServerInfo100

                        serverInfo = CType(Marshal.PtrToStructure(pNetServerEnumBuf, GetType(ServerInfo100)), ServerInfo100)
                        DomainNames(i) = serverInfo.sv100_name
                        ' Steps to the next record. In a 64-bit process ServerInfo100 marshals as
                        ' a 4-byte int padded to 8 plus an 8-byte pointer, so entry 2 starts at
                        ' buffer + 2 * 16.
                        pNetServerEnumBuf =
                            New IntPtr(pNetServerEnumBuf.ToInt64 +
                                       Marshal.SizeOf(serverInfo))
                    Next

                Catch e As Exception
                    ' An exception while walking the buffer leaves DomainNames already resized and
                    ' filled up to the failing entry.
                    nFunctionErrorCode = Err.Number
                End Try
            Else
                nFunctionErrorCode = nRetValNetServerEnum
            End If

        Catch e As Exception
            nFunctionErrorCode = Err.Number
        Finally
            ' The buffer is freed on every path, including exceptions, but only when the API
            ' actually allocated one.
            If IntPtr.Zero <> NetServerEnumBuf Then
                Call NetApiBufferFree(NetServerEnumBuf)
            End If
        End Try
        Return nFunctionErrorCode

    End Function
    ''' <summary>
    ''' Returns the names of machines advertising the server type in DomainName; the result code
    ''' comes straight from the internal helper.
    ''' </summary>
    Public Function GetServersInDomain(ByVal DomainName As String, ByRef ServerNames As String()) As Integer
        Dim nFunctionErrorCode As Integer = ERROR_SUCCESS
        Try
            Dim nReturnValue As Integer = GetServersInDomain_Internal(DomainName, SV_TYPE_SERVER, ServerNames)
            If nReturnValue <> ERROR_SUCCESS Then
                nFunctionErrorCode = nReturnValue
            End If
        Catch EX As Exception
            nFunctionErrorCode = Err.Number
        End Try
        Return nFunctionErrorCode
    End Function
    ''' <summary>
    ''' Shared worker for domain lookups. intServerType is a bit mask of server types, and a machine
    ''' is listed when it matches any of the set bits.
    ''' </summary>
    Private Function GetServersInDomain_Internal(ByVal strDomainName As String, ByVal intServerType As Integer, ByRef ServerNames As String()) As Integer
        Dim NetServerEnumBuf As IntPtr = Nothing
        Dim EntriesRead As Integer
        Dim TotalEntries As Integer
        Dim ResumeHandle As IntPtr
        Dim pNetServerEnumBuf As IntPtr
        Dim i As Integer
        Dim pDomainName As IntPtr = IntPtr.Zero
        Const PreferedMaxLength As Integer = -1
        Dim nRetValNetServerEnum As Integer
        Dim nFunctionErrorCode As Integer = ERROR_SUCCESS
        Try
            NetServerEnumBuf = Nothing
            ' The domain name is copied to unmanaged memory because NetServerEnum takes a pointer,
            ' and the Finally block releases it with FreeHGlobal.
            pDomainName = Marshal.StringToHGlobalAuto(strDomainName)
            nRetValNetServerEnum = NetServerEnum(ResumeHandle, 101, NetServerEnumBuf, PreferedMaxLength, EntriesRead, TotalEntries, intServerType, pDomainName, IntPtr.Zero)
            ' ERROR_MORE_DATA is treated like success, and only the EntriesRead records actually
            ' returned are read.
            If nRetValNetServerEnum = 0 OrElse nRetValNetServerEnum = ERROR_MORE_DATA Then
                Try
                    ReDim Preserve ServerNames(EntriesRead - 1)
                    pNetServerEnumBuf = NetServerEnumBuf
                    For i = 0 To EntriesRead - 1
                        Dim serverInfo As ServerInfo101
                        serverInfo = CType(Marshal.PtrToStructure(pNetServerEnumBuf, GetType(ServerInfo101)), ServerInfo101)
                        ServerNames(i) = serverInfo.sv101_name.ToString
                        pNetServerEnumBuf =
                            New IntPtr(pNetServerEnumBuf.ToInt64 +
                                       Marshal.SizeOf(serverInfo))
                    Next
                Catch e As Exception
                    ' On an exception here, ServerNames keeps whatever entries were filled before
                    ' the failure, and the error number is returned instead of 0.
                    nFunctionErrorCode = Err.Number
                End Try
            Else
                nFunctionErrorCode = nRetValNetServerEnum
            End If
        Catch e As Exception
            nFunctionErrorCode = Err.Number
        Finally
            If IntPtr.Zero <> NetServerEnumBuf Then
                Call NetApiBufferFree(NetServerEnumBuf)
            End If
            Marshal.FreeHGlobal(pDomainName)
        End Try
        GetServersInDomain_Internal = nFunctionErrorCode
    End Function
    ''' <summary>
    ''' Ors the primary and backup controller flags, &amp;H8 Or &amp;H10 = &amp;H18, so both kinds
    ''' of controller are listed together.
    ''' </summary>
    Public Function GetDomainControllersInDomain(ByVal DomainName As String, ByRef ServerNames As String()) As Integer


        Dim nFunctionErrorCode As Integer = ERROR_SUCCESS
        Try
            Dim nReturnValue As Integer = GetServersInDomain_Internal(DomainName, SV_TYPE_DOMAIN_CTRL Or SV_TYPE_DOMAIN_BAKCTRL, ServerNames)
            If nReturnValue <> ERROR_SUCCESS Then
                nFunctionErrorCode = nReturnValue
            End If
        Catch EX As Exception
            nFunctionErrorCode = Err.Number
        End Try
        Return nFunctionErrorCode
    End Function

    ''' <summary>
    ''' Lists the share names of ServerName, filtered by SharedType, into ShareColl, and returns 0,
    ''' the NetShareEnum status, or an Err number.
    ''' </summary>
    Public Function GetSharesInServer(ByVal ServerName As String, ByVal SharedType As ShareFolderType, ByRef ShareColl As String()) As Integer
        Const ERROR_SUCCESS As Integer = &H0
        Const INFO_SVR_LEVEL_ONE As Integer = 1
        Const MAX_PREFERRED_LENGTH As Integer = -1
        Const SHARE_DISK As Integer = &H0
        Const SHARE_ADMIN As Long = &H80000000
        Const SHARE_SPECIAL As Integer = &H80000003

        Dim entriesRead As Integer
        Dim totalEntries As Integer
        Dim shiStruct As ShareInfo2

        Dim resumeHandle As Integer = 0
        Dim bufPtr As IntPtr = IntPtr.Zero
        Dim level As Integer = INFO_SVR_LEVEL_ONE
        Dim sharesRead As Integer
        Dim retVal As Integer
        Dim nFunctionErrorCode As Integer = ERROR_SUCCESS
        Dim ShareCollection As List(Of String)
        Try
            ' Call the NetShareEnum function to determine the shares on the server.
            retVal = NetShareEnum(ServerName, level, bufPtr, MAX_PREFERRED_LENGTH, entriesRead, totalEntries,
                resumeHandle)
            ' If the return code is either ERROR_SUCCESS or
            ' ERROR_MORE_DATA, then some shares were returned.
            ' Note that ERROR_MORE_DATA is actually not an error.
            If retVal = ERROR_SUCCESS OrElse retVal = ERROR_MORE_DATA Then
                Dim iter As IntPtr

                ' Set up variables for pointer arithmetic.
                Dim iterPos As Long
                Dim shiType As Type = GetType(ShareInfo2)
                Dim size As Integer = Marshal.SizeOf(shiType)
                iterPos = bufPtr.ToInt64()
                ' Matching names are gathered in a list first, because their count is known only
                ' after every record has been checked.
                ShareCollection = New List(Of String)
                ' Copy the share names into the collection.
                While sharesRead < entriesRead

                    ' Get an iterator pointing to the structure in the buffer.
                    iter = New IntPtr(iterPos)
                    shiStruct = CType(Marshal.PtrToStructure(iter, shiType), ShareInfo2)
                    ' Filters by SharedType. For example, a record of type &H80000003 is kept for
                    ' SHARES_SPECIAL and for the two catch-all options, but dropped for
                    ' SHARES_VISIBLE_HIDDEN_ADMIN, which keeps every other type.
                    If SharedType = ShareFolderType.SHARES_ALL Or SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN_ADMIN_SPECIAL Then
                        ShareCollection.Add(shiStruct.netname)
                    ElseIf SharedType = ShareFolderType.SHARES_VISIBLE Or SharedType = ShareFolderType.SHARES_HIDDEN Or SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN Then
                        If shiStruct.FShareType = SHARE_DISK Then
                            ShareCollection.Add(shiStruct.netname)
                        End If
                    ElseIf SharedType = ShareFolderType.SHARES_ADMIN And shiStruct.FShareType = SHARE_ADMIN Then
                        ShareCollection.Add(shiStruct.netname)
                    ElseIf SharedType = ShareFolderType.SHARES_SPECIAL And shiStruct.FShareType = SHARE_SPECIAL Then
                        ShareCollection.Add(shiStruct.netname)
                    ElseIf SharedType = ShareFolderType.SHARES_VISIBLE_HIDDEN_ADMIN And shiStruct.FShareType <> SHARE_SPECIAL Then
                        ShareCollection.Add(shiStruct.netname)
                    End If
                    ' Increment the counter.
                    sharesRead += 1

                    ' Increment the pointer.
                    iterPos += size
                End While
                ' Resize followed by CopyTo replaces the caller's array with one exactly as long
                ' as the matches, and no matches gives an empty array.
                Array.Resize(ShareColl, ShareCollection.Count)
                ShareCollection.CopyTo(ShareColl)
            Else
                nFunctionErrorCode = retVal

            End If

        Catch e As Exception
            nFunctionErrorCode = Err.Number

        Finally
            ' Freed in Finally so that an exception while reading records does not leak the API
            ' buffer.
            If IntPtr.Zero <> bufPtr Then
                Call NetApiBufferFree(bufPtr)
            End If


        End Try
        Return nFunctionErrorCode
    End Function
End Class
