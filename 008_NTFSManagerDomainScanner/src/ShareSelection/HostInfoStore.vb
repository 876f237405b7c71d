' Keeps HostInfoItem records in a keyed Collection and counts how many of them carry a nonzero
' error number. AddIPAddress and AddHost insert a record only when its key is absent. SetInfo
' rewrites an existing record and moves the error count when its error switches between zero and
' nonzero. Enumeration starts with OpenHostInfoEnum, which stores a time-derived offset in
' m_handle. Each GetNextHostInfoItem call decodes the caller's handle into a 1-based position,
' returns a copy of that record and hands back the next encoded handle.
Namespace ShareSelection

    Friend Class HostInfoStore

        ''' <summary>
        ''' A 1-based keyed Collection; when it is Nothing, every public method takes its do-nothing
        ''' branch.
        ''' </summary>
        Dim m_hostList As Collection

        ''' <summary>
        ''' Offset used to encode enumeration handles, where 0 means no enumeration is open; opening
        ''' a new enumeration replaces it, so only one runs at a time.
        ''' </summary>
        Dim m_handle As Short
        ''' <summary>
        ''' Counts records with a nonzero ErrorNumber, kept in step by the add methods, SetInfo and
        ''' RemoveAll.
        ''' </summary>
        Dim m_errorItemsCount As Integer
        Dim m_totalItemsCount As Integer

        Public Function GetValidEntriesCount() As Integer
            ' For example, 10 records with 3 errors give 7.
            Return m_totalItemsCount - m_errorItemsCount
        End Function

        Public ReadOnly Property ErrorItemsCount() As Integer
            Get
                Return m_errorItemsCount
            End Get
        End Property

        Public ReadOnly Property TotalItemsCount() As Integer
            Get
                Return m_totalItemsCount
            End Get
        End Property

        ''' <summary>
        ''' Returns True only when a new record was added; an existing key returns False and leaves
        ''' that record unchanged.
        ''' </summary>
        Public Function AddIPAddress(ByVal strIPaddress As String, ByVal strDomainName As String, ByVal strHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String) As Boolean

            ' Resume Next lets a lookup of a missing key show up in Err.Number instead of
            ' throwing.
            On Error Resume Next

            Dim bErrorOccured As Boolean
            Dim strKey As String
            Dim objHostInfo As HostInfoItem

            If Not (m_hostList Is Nothing) Then

                ' Only a Nothing IP falls back to the name key, so "CORP" and "Srv1" give
                ' "corp\srv1"; IP keys are not lowercased.
                If Not IsNothing(strIPaddress) Then
                    strKey = strIPaddress
                Else
                    strKey = LCase$(strDomainName & "\" & strHostName)
                End If

                ' Clearing first makes Err.Number reflect this lookup alone.
                Err.Clear()
                objHostInfo = CType(m_hostList(strKey), HostInfoItem)
                bErrorOccured = CBool(Err.Number)

                If (bErrorOccured) Then

                    objHostInfo = New HostInfoItem
                    objHostInfo.IPAddress = strIPaddress

                    objHostInfo.DomainName = strDomainName
                    objHostInfo.HostName = strHostName

                    ' Only a nonzero error number counts as an error, the same rule SetInfo
                    ' applies.
                    If Not (lngErrorNumber = 0) Then
                        objHostInfo.ErrorNumber = lngErrorNumber
                        m_errorItemsCount += 1
                    End If

                    If Not IsNothing(strErrorMessage) Then
                        ' Line breaks are stripped so the stored message stays on one line.
                        strErrorMessage = Replace$(strErrorMessage, vbCrLf, Nothing)
                        objHostInfo.ErrorMessage = strErrorMessage
                    End If

                    m_hostList.Add(objHostInfo, strKey)

                    AddIPAddress = True
                    m_totalItemsCount += 1
                Else
                    AddIPAddress = False
                End If
            End If

            Err.Clear()

        End Function

        ''' <summary>
        ''' strObjectKey must match the key used when adding; a missing key returns False and leaves
        ''' the counters untouched.
        ''' </summary>
        Public Function SetInfo(ByVal strObjectKey As String, ByVal strDomainName As String, ByVal strHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String) As Boolean

            On Error Resume Next

            Dim bErrorOccured As Boolean
            Dim objHostInfo As HostInfoItem

            If (Not m_hostList Is Nothing) Then

                If Not IsNothing(Trim(strObjectKey)) Then

                    Err.Clear()
                    objHostInfo = CType(m_hostList(strObjectKey), HostInfoItem)
                    bErrorOccured = CBool(Err.Number)

                    If Not (bErrorOccured) Then

                        objHostInfo.DomainName = strDomainName
                        objHostInfo.HostName = strHostName

                        ' The error count drops when an entry's error is cleared and rises when one is set.
                        If ((lngErrorNumber = 0) And (Not (objHostInfo.ErrorNumber = 0))) Then

                            m_errorItemsCount -= 1

                        ElseIf ((Not (lngErrorNumber = 0)) And (objHostInfo.ErrorNumber = 0)) Then

                            m_errorItemsCount += 1

                        End If

                        ' Unlike the add methods, the error number and message are always
                        ' overwritten and the message keeps any line breaks.
                        objHostInfo.ErrorNumber = lngErrorNumber
                        objHostInfo.ErrorMessage = strErrorMessage

                        SetInfo = True
                    Else
                        SetInfo = False
                    End If

                End If
            End If

            Err.Clear()

        End Function

        ''' <summary>
        ''' Always keys by lowercased domain\host but stores both names uppercased and leaves
        ''' IPAddress unset.
        ''' </summary>
        Public Function AddHost(ByVal strDomainName As String, ByVal strHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String) As Boolean

            On Error Resume Next

            Dim bErrorOccured As Boolean
            Dim strKey As String
            Dim objHostInfo As HostInfoItem

            If Not (m_hostList Is Nothing) Then

                strKey = LCase$(strDomainName & "\" & strHostName)

                Err.Clear()
                objHostInfo = CType(m_hostList(strKey), HostInfoItem)
                bErrorOccured = CBool(Err.Number)

                If (bErrorOccured) Then

                    objHostInfo = New HostInfoItem

                    objHostInfo.DomainName = UCase$(strDomainName)
                    objHostInfo.HostName = UCase$(strHostName)

                    If Not (lngErrorNumber = 0) Then
                        objHostInfo.ErrorNumber = lngErrorNumber
                        m_errorItemsCount += 1
                    End If

                    If Not IsNothing(strErrorMessage) Then
                        strErrorMessage = Replace$(strErrorMessage, vbCrLf, Nothing)
                        objHostInfo.ErrorMessage = strErrorMessage
                    End If

                    m_hostList.Add(objHostInfo, strKey)

                    AddHost = True
                    m_totalItemsCount += 1
                Else
                    AddHost = False
                End If
            End If

            Err.Clear()

        End Function

        ''' <summary>
        ''' Removes index 1 repeatedly until the list is empty, then zeroes both counters; m_handle
        ''' is left as it was.
        ''' </summary>
        Public Sub RemoveAll()
            If Not m_hostList Is Nothing Then
                While m_hostList.Count > 0
                    m_hostList.Remove(1)
                End While

                m_totalItemsCount = 0
                m_errorItemsCount = 0
            End If
        End Sub

        ''' <summary>
        ''' Fails with handle -1 for an empty or missing list; otherwise the handle equals m_handle,
        ''' which GenIndex decodes to 0, so the first call to GetNextHostInfoItem yields item 1.
        ''' </summary>
        Public Function OpenHostInfoEnum(ByRef iHandle As Short) As Boolean
            Dim bSuccessful As Boolean

            iHandle = -1
            bSuccessful = False

            If Not (m_hostList Is Nothing) Then
                If m_hostList.Count > 0 Then
                    ' For month 3 at 14:25:40 this gives 3+14+25+40 = 82; the smallest possible
                    ' value is 1, so the m_handle > 0 check passes once an enumeration is open.
                    m_handle = GenUId()
                    iHandle = m_handle
                    bSuccessful = True
                End If
            End If
            OpenHostInfoEnum = bSuccessful
        End Function

        ''' <summary>
        ''' With m_handle 82, handle 82 decodes to 0 and yields item 1 with new handle 83, then item
        ''' 2 with 84, and so on. Past Count it returns Nothing, sets the handle to -1 and closes
        ''' the enumeration, so later calls return Nothing until it is reopened.
        ''' </summary>
        Public Function GetNextHostInfoItem(ByRef iHandle As Short) As HostInfoItem
            Dim bSuccessful As Boolean
            Dim iIndex As Integer
            Dim objHostInfo As HostInfoItem

            objHostInfo = Nothing
            bSuccessful = False

            If Not (m_hostList Is Nothing) Then

                If (m_hostList.Count > 0) Then
                    ' Requires a live handle and an open enumeration.
                    If (Not iHandle = -1) And (m_handle > 0) Then
                        iIndex = GenIndex(iHandle, m_handle)
                        iIndex += 1
                        If ((iIndex >= 1) And (iIndex <= m_hostList.Count)) Then

                            ' A copy is returned, so changes the caller makes do not reach the
                            ' stored record or the counters.
                            CloneItem(objHostInfo, CType(m_hostList(iIndex), HostInfoItem))
                            bSuccessful = True

                            iHandle = GenHandle(iIndex, m_handle)
                        Else
                            iHandle = -1
                            m_handle = 0
                        End If
                    End If
                End If
            End If
            GetNextHostInfoItem = objHostInfo

        End Function

        ''' <summary>
        ''' Leaves objClone as it was when the original is Nothing.
        ''' </summary>
        Private Sub CloneItem(ByRef objClone As HostInfoItem, ByRef objOrginal As HostInfoItem)
            If Not (objOrginal Is Nothing) Then
                objClone = New HostInfoItem
                objClone.DomainName = objOrginal.DomainName
                objClone.HostName = objOrginal.HostName
                objClone.IPAddress = objOrginal.IPAddress
                objClone.ErrorNumber = objOrginal.ErrorNumber
                objClone.ErrorMessage = objOrginal.ErrorMessage

            End If
        End Sub

        Private Function GenUId() As Short
            GenUId = Month(Now) _
                        + Hour(Now) _
                        + Minute(Now) _
                        + Second(Now)
        End Function

        ''' <summary>
        ''' GenHandle and GenIndex are inverses: the handle is the position plus the offset.
        ''' </summary>
        Private Function GenHandle(ByVal iIndex As Integer, ByVal iMasterIndex As Short) As Short
            GenHandle = iIndex + iMasterIndex
        End Function

        Private Function GenIndex(ByVal iIndex As Short, ByVal iMasterIndex As Short) As Short
            GenIndex = iIndex - iMasterIndex
        End Function

        ''' <summary>
        ''' Run by the constructor, so every new store starts empty with zero counts.
        ''' </summary>
        Private Sub Initialize()
            m_hostList = New Collection
            m_errorItemsCount = 0
            m_totalItemsCount = 0
        End Sub

        Public Sub New()
            Initialize()
        End Sub

        ''' <summary>
        ''' Drops the collection while the counters keep their values.
        ''' </summary>
        Private Sub DownUnionize()
            m_hostList = Nothing
        End Sub

    End Class

End Namespace
