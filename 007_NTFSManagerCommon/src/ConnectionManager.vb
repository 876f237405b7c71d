Option Strict Off
Option Explicit On

''' <summary>
''' Keeps ConnectAsInfo records in a Microsoft.VisualBasic.Collection under lowercased connection
''' IDs. Every method here lowercases the ID before use, so IDs that differ only in case refer to
''' the same entry.
''' </summary>
<System.Runtime.InteropServices.ProgId("ConnectionManager_NET.ConnectionManager")> _
Public Class ConnectionManager
    ''' <summary>
    ''' This is created in New. Only KillConnectionsColl sets it back to Nothing.
    ''' </summary>
    Private m_ConnectionsColl As Collection

    Public Enum ConMGRPropertyEnum
        ConMgrPropertyDomainName = 0
        ConMgrPropertyHostName = 1
        ConMgrPropertyUserName = 2
        ConMgrPropertyPassword = 3
        ConMgrPropertyLoginCanceled = 4
        ConMgrPropertyConnectionID = 5
        ConMgrPropertyConnectionStatus = 6
        ConMgrPropertyLastConnectionError = 7
        ConMgrPropertyLastConnectionErrorDesc = 8
    End Enum
    ''' <summary>
    ''' Unknown (-1) is what GetConnectionStatus returns when no record is found. A stored record
    ''' starts at NotConnected (0).
    ''' </summary>
    Public Enum ConMGRConnectionStatusEnum
        ConMGRConnectionStatusUnknown = -1
        ConMGRConnectionStatusNotConnected = 0
        ConMGRConnectionStatusConnected = 1
    End Enum
    ''' <summary>
    ''' The returned key is not reserved. Two calls made before AddConnection can return the same
    ''' key, so add each record before asking for the next key. The result is always lowercased,
    ''' even when no suffix is needed.
    ''' </summary>
    Public Sub GetUniqueConnectionID(ByRef strCurrentIDValue As String)
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Returns a Collection key value based on the input value
        '                            that is unique to this collection. This is useful when you
        '                            need to store one or more connections against a particular
        '                            resource path or if there is no specific connection ID mounted
        '                            to this resource.
        '--------------------------------------------------------------------

        Dim bTryAgain As Boolean
        Dim strTestKey As String
        Dim objCheckConnection As ConnectAsInfo
        Dim lCounter As Short
        Dim strID As String

        ' Lookups use the lowercased form because keys are stored lowercased.
        strTestKey = LCase(strCurrentIDValue)
        strID = strTestKey

        '--------------------------------------------------------------------
        'Our Collection is either not set up or empty
        '--------------------------------------------------------------------
        If Me.IsConnectionsCollSetUp = False Then
            ' An absent or empty collection cannot already hold the key, so the lowercased input
            ' is returned as it is.
            strCurrentIDValue = strTestKey
            Exit Sub
        End If

        'Clear our error object
        Err.Clear()
        '--------------------------------------------------------------------
        'Try to get the key
        '--------------------------------------------------------------------
        objCheckConnection = m_ConnectionsColl.Item(strTestKey)
        '--------------------------------------------------------------------
        'If the key is fine
        'Then continue with modifying until we have a UNIQUE key and we can use to add
        'to the collection without fear of bloody collection erroneous handling
        '--------------------------------------------------------------------
        If Err.Number = 0 Then
            bTryAgain = True
            lCounter = 1
            ' The base key is taken, so suffixes -1, -2 and so on are tried in turn until a lookup
            ' fails. Example: with "abc" and "abc-1" stored, the input "ABC" returns "abc-2".
            Do While bTryAgain
                ' Each suffix is added to the base key strID, not to the previous candidate, so
                ' keys never grow into "abc-1-2".
                strTestKey = strID & "-" & lCounter
                'Clear our error object
                Err.Clear()
                ' A missing key makes Item raise an error. Under On Error Resume Next, that error
                ' is the signal that strTestKey is free. Err.Clear just before the lookup keeps an
                ' earlier error from being taken as a miss.
                objCheckConnection = m_ConnectionsColl.Item(strTestKey)

                If Err.Number <> 0 Then bTryAgain = False
                lCounter = lCounter + 1
            Loop
        End If
        '--------------------------------------------------------------------
        'Return our key
        '--------------------------------------------------------------------
        strCurrentIDValue = strTestKey
    End Sub
    ''' <summary>
    ''' The key is the record's own ConnectionID property, lowercased. Returns False, and leaves any
    ''' stored entry untouched, when the record is Nothing, the collection is Nothing, or the key is
    ''' already present.
    ''' </summary>
    Public Function AddConnection(ByRef objConnectAsInfo As ConnectAsInfo) As Boolean
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Add this Connection
        '
        'NOTES:     When adding a connection the class MUST have its Connection ID property
        '           specified
        '           This COULD be the Resource Path name but this not important to the Class
        '           It is to the USER of this class that is why we have made it a public property
        '           So the USER can decide
        '--------------------------------------------------------------------

        Dim bRetVal As Boolean
        Dim strConnectionID As String
        Dim objConnectionInfo As ConnectAsInfo

        bRetVal = False

        If objConnectAsInfo Is Nothing Then Return bRetVal
        ' This checks for Nothing rather than calling IsConnectionsCollSetUp. That function
        ' returns False for an empty collection, so with it the first record could never be added.
        If m_ConnectionsColl Is Nothing Then Return bRetVal
        '--------------------------------------------------------------------
        'Get the connection ID property to use as the key to the collection
        '--------------------------------------------------------------------
        strConnectionID = LCase(objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyConnectionID))

        'Clear our error object
        Err.Clear()
        '--------------------------------------------------------------------
        'Try to get the key to the collection
        '
        '--------------------------------------------------------------------
        objConnectionInfo = m_ConnectionsColl.Item(strConnectionID)

        ' objConnectionInfo is a new local that stays Nothing when Item raises for a missing key.
        ' Nothing here therefore means the key is free.
        If objConnectionInfo Is Nothing Then
            '--------------------------------------------------------------------
            'Add the object
            '--------------------------------------------------------------------
            m_ConnectionsColl.Add(objConnectAsInfo, strConnectionID)
            bRetVal = True
        End If

        'Clear our error object
        Err.Clear()
        '--------------------------------------------------------------------
        'Return our Return Value
        '--------------------------------------------------------------------
        AddConnection = bRetVal
    End Function
    ''' <summary>
    ''' Returns False for a blank or whitespace-only ID, an empty collection, or an ID with no
    ''' entry. Only the collection entry is dropped; the ConnectAsInfo object itself is not
    ''' otherwise touched.
    ''' </summary>
    Public Function RemoveConnection(ByVal strConnectionID As String) As Boolean
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Remove and close down the Connection Object stored
        '           against this connectionID
        '--------------------------------------------------------------------
        Dim bRetVal As Boolean

        bRetVal = False
        '--------------------------------------------------------------------
        'Check connection ID
        '--------------------------------------------------------------------
        If Len(Trim(strConnectionID)) = 0 Then Exit Function
        '--------------------------------------------------------------------
        'Anything to remove?
        '--------------------------------------------------------------------
        If Me.IsConnectionsCollSetUp = False Then
            Exit Function
        End If

        'Clear our error object
        Err.Clear()
        '--------------------------------------------------------------------
        'Remove
        '--------------------------------------------------------------------
        m_ConnectionsColl.Remove(LCase(strConnectionID))

        ' Remove raises an error for a missing key, so an error number of zero means an entry was
        ' removed.
        If Err.Number = 0 Then
            bRetVal = True
        End If

        'Clear our error object
        Err.Clear()

        RemoveConnection = bRetVal
    End Function

    ''' <summary>
    ''' Replaces the entry only when one already exists under strConnectionID; it never adds a new
    ''' one. The key comes from the argument, not from the new record's ConnectionID property, so
    ''' the two can differ after this call.
    ''' </summary>
    Public Function UpdateConnectionInfo(ByVal strConnectionID As String, ByRef objConnectAsInfo As ConnectAsInfo) As Boolean
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Update the Connection Object stored
        '           against this connection ID with this new Connection Object
        '--------------------------------------------------------------------
        Dim bRetVal As Boolean
        Dim objConnectionInfo As ConnectAsInfo

        bRetVal = False
        '--------------------------------------------------------------------
        'Check conection ID
        '--------------------------------------------------------------------
        If Len(Trim(strConnectionID)) = 0 Then Exit Function
        '--------------------------------------------------------------------
        'Anything to update?
        '--------------------------------------------------------------------
        If Me.IsConnectionsCollSetUp = False Then
            Exit Function
        End If

        'Clear our error object
        Err.Clear()
        '--------------------------------------------------------------------
        'Update
        '--------------------------------------------------------------------
        objConnectionInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        If Err.Number = 0 Then
            ' Collection has no in-place replace, so the entry is removed and then added again.
            ' This moves it to the end and changes its numeric index.
            m_ConnectionsColl.Remove(LCase(strConnectionID))
            m_ConnectionsColl.Add(objConnectAsInfo, LCase(strConnectionID))
            bRetVal = True
        End If

        'Clear our error object
        Err.Clear()

        UpdateConnectionInfo = bRetVal
    End Function
    '---------------------------------------------------
    ' Inialise a Class level collection
    '---------------------------------------------------
    Private Sub SetUpConnectionsColl()
        ' Creates the collection only when it is absent, so an existing collection and its entries
        ' are kept.
        If m_ConnectionsColl Is Nothing Then
            m_ConnectionsColl = New Collection
        End If
    End Sub
    '---------------------------------------------------
    ' Dispose the Class level collection
    '---------------------------------------------------
    Private Sub KillConnectionsColl()
        Dim lCounter As Short

        lCounter = 0

        If Not m_ConnectionsColl Is Nothing Then
            ' Removes index 1 until the collection is empty. Indexes are 1-based and shift down
            ' after each removal.
            Do While m_ConnectionsColl.Count > 0
                Call m_ConnectionsColl.Remove(1)
            Loop
        End If

        ' After this, AddConnection returns False and the lookups return their defaults until
        ' SetUpConnectionsColl runs again.
        m_ConnectionsColl = Nothing
    End Sub
    ''' <summary>
    ''' The per-property readers below do not check the collection or the ID themselves. A missing
    ''' key or a Nothing collection raises an error, and On Error Resume Next turns that into the
    ''' default value assigned first.
    ''' </summary>
    Private Function GetConnectionHostName(ByVal strConnectionID As String) As Object
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Return host name stored against Connection ID
        '           strConnectionID
        'PRE-REQS:  GetConnectionID recorded
        '--------------------------------------------------------------------
        Dim objConnectAsInfo As ConnectAsInfo
        Dim retval As Object

        retval = Nothing

        'Clear our error object
        Err.Clear()
        objConnectAsInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        If Err.Number = 0 Then retval = objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyHostName)

        'Clear our error object
        Err.Clear()

        GetConnectionHostName = retval
    End Function
    Private Function GetConnectionLoginCanceled(ByRef strConnectionID As String) As Object
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Return login canceled flag stored against Connection ID
        '           strConnectionID
        'PRE-REQS:  GetConnectionID recorded
        '--------------------------------------------------------------------
        Dim objConnectAsInfo As ConnectAsInfo
        Dim retval As Object

        ' A missing record gives False here, not Nothing.
        retval = False

        'Clear our error object
        Err.Clear()
        objConnectAsInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        If Err.Number = 0 Then retval = objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyLoginCanceled)

        'Clear our error object
        Err.Clear()

        GetConnectionLoginCanceled = retval
    End Function
    Private Function GetConnectionPassword(ByRef strConnectionID As String) As Object
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Return password stored against Connection ID
        '           strConnectionID
        'PRE-REQS:  GetConnectionID recorded
        '--------------------------------------------------------------------
        Dim objConnectAsInfo As ConnectAsInfo
        Dim retval As Object

        retval = Nothing

        'Clear our error object
        Err.Clear()
        objConnectAsInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        If Err.Number = 0 Then retval = objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyPassword)

        'Clear our error object
        Err.Clear()

        GetConnectionPassword = retval
    End Function
    Private Function GetConnectionUserName(ByRef strConnectionID As String) As Object
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Return user name stored against Connection ID
        '           strConnectionID
        'PRE-REQS:  GetConnectionID recorded
        '--------------------------------------------------------------------
        Dim objConnectAsInfo As ConnectAsInfo
        Dim retval As Object

        retval = Nothing

        'Clear our error object
        Err.Clear()
        objConnectAsInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        If Err.Number = 0 Then retval = objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyUserName)

        'Clear our error object
        Err.Clear()

        GetConnectionUserName = retval
    End Function
    ''' <summary>
    ''' Returns Nothing for a blank ID or an absent or empty collection. This holds even for
    ''' ConnectionStatus, whose own reader would give Unknown. Domain name and connection ID are not
    ''' served here and fall through to Case Else.
    ''' </summary>
    Public Function GetInfo(ByRef PropertyName As ConMGRPropertyEnum, ByRef strConnectionID As String) As Object
        Dim retval As Object
        retval = Nothing
        '-----------------------------------------------------------
        If Len(Trim(strConnectionID)) = 0 Then GoTo Get_Out

        If Me.IsConnectionsCollSetUp = False Then GoTo Get_Out
        '-----------------------------------------------------------
        Select Case PropertyName
            Case ConMGRPropertyEnum.ConMgrPropertyHostName
                retval = GetConnectionHostName(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyUserName
                retval = GetConnectionUserName(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyPassword
                retval = GetConnectionPassword(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyConnectionStatus
                retval = GetConnectionStatus(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyLoginCanceled
                retval = GetConnectionLoginCanceled(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyLastConnectionError
                retval = GetConnectionError(strConnectionID)

            Case ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc
                retval = GetConnectionErrorDescription(strConnectionID)

            Case Else
                retval = Nothing

        End Select


Get_Out: 
        '-----------------------------------------------------------
        GetInfo = retval
    End Function
    ''' <summary>
    ''' "Set up" means the collection exists and holds at least one entry. An empty collection
    ''' counts as not set up.
    ''' </summary>
    Private Function IsConnectionsCollSetUp() As Boolean
        Dim bRetVal As Boolean

        bRetVal = False

        If m_ConnectionsColl Is Nothing Then
        ElseIf m_ConnectionsColl.Count = 0 Then
        Else
            bRetVal = True
        End If

        IsConnectionsCollSetUp = bRetVal
    End Function
    ''' <summary>
    ''' The out reference is cleared first, so on any False return it is Nothing and never a value
    ''' left over from the caller. On success it is the stored object itself, so calling SetInfo on
    ''' it changes the stored record.
    ''' </summary>
    Public Function GetConnectionObject(ByRef strConnectionID As String, ByRef ReferenceToConnectionObject As ConnectAsInfo) As Boolean
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   'Return  Connection Object reference  stored
        '           against this Connection ID
        'NOTES:     gets passed upwards
        '--------------------------------------------------------------------
        Dim bRetVal As Boolean
        Dim objConnectAsInfo As ConnectAsInfo


        ReferenceToConnectionObject = Nothing
        bRetVal = False
        '--------------------------------------------------------------------
        ' Check connection ID
        '--------------------------------------------------------------------
        If Len(Trim(strConnectionID)) = 0 Then Exit Function

        If Me.IsConnectionsCollSetUp = False Then Exit Function

        'Clear our error object
        Err.Clear()
        '--------------------------------------------------------------------
        'Get connection Info class
        '--------------------------------------------------------------------
        objConnectAsInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        ' When Item raises for a missing key, the assignment is skipped and the local stays
        ' Nothing.
        If Not objConnectAsInfo Is Nothing Then
            ReferenceToConnectionObject = objConnectAsInfo
            bRetVal = True
        End If

        'Clear our error object
        Err.Clear()

        GetConnectionObject = bRetVal
    End Function
    ''' <summary>
    ''' This reader is public and can be called directly, unlike the others. A missing record, a
    ''' blank ID or a Nothing collection all give ConMGRConnectionStatusUnknown.
    ''' </summary>
    Public Function GetConnectionStatus(ByRef strConnectionID As String) As Object
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Return connection status stored against Connection ID
        '           strConnectionID
        'PRE-REQS:  GetConnectionID recorded
        '--------------------------------------------------------------------
        Dim objConnectAsInfo As ConnectAsInfo
        Dim retval As Object

        retval = ConMGRConnectionStatusEnum.ConMGRConnectionStatusUnknown
        'Clear our error object
        Err.Clear()
        objConnectAsInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        If Err.Number = 0 Then retval = objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyConnectionStatus)
        'Clear our error object
        Err.Clear()

        GetConnectionStatus = retval
    End Function
    Private Function GetConnectionError(ByRef strConnectionID As String) As Object
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:   Return last error number stored against Connection ID
        '           strConnectionID
        'PRE-REQS:  GetConnectionID recorded
        '--------------------------------------------------------------------
        Dim objConnectAsInfo As ConnectAsInfo
        Dim retval As Object

        ' A missing record gives 0. Reading the number through GetInfo clears it in the record, so
        ' a second call also gives 0.
        retval = 0
        'Clear our error object
        Err.Clear()
        objConnectAsInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        If Err.Number = 0 Then retval = objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyLastConnectionError)

        'Clear our error object
        Err.Clear()

        GetConnectionError = retval
    End Function
    Private Function GetConnectionErrorDescription(ByRef strConnectionID As String) As Object
        On Error Resume Next
        '--------------------------------------------------------------------
        'PURPOSE:  Return last error descriptionstored against Connection ID
        '           strConnectionID
        'PRE-REQS:  GetConnectionID recorded
        '--------------------------------------------------------------------
        Dim objConnectAsInfo As ConnectAsInfo
        Dim retval As Object

        retval = Nothing
        'Clear our error object
        Err.Clear()
        objConnectAsInfo = m_ConnectionsColl.Item(LCase(strConnectionID))

        ' Reading the description through GetInfo clears it in the stored record.
        If Err.Number = 0 Then retval = objConnectAsInfo.GetInfo(ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc)

        'Clear our error object
        Err.Clear()

        GetConnectionErrorDescription = retval
    End Function
    ''' <summary>
    ''' The collection exists from construction on, so AddConnection works on a new instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        SetUpConnectionsColl()
    End Sub
End Class
