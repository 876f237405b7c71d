' Runs one directory search configured through its properties and reports it through events.
' StartSearch builds a DirectoryEntry and DirectorySearcher from RootPath, optional credentials,
' the filter, page size and attribute list, then raises ResultFound once per hit and
' SearchCompleted at the end. Callers set the properties before StartSearch and may set
' ISThreadStoped to cut the results short.
Imports System.DirectoryServices
Namespace Contacts
    Friend Class DirectoryQuery
        Public Delegate Sub SearchCompletedHandler()
        Public Delegate Sub ResultFoundHandler(ByVal result As SearchResult)

        Event ResultFound As ResultFoundHandler
        Event SearchCompleted As SearchCompletedHandler

        Dim m_FilterString As String
        Dim m_PageSize As Integer
        Dim m_RootPath As String
        Dim m_PropertiesToLoad As String()
        Dim m_IntegratedAuth As Boolean
        Dim m_user As String
        Dim m_password As String
        ''' <summary>
        ''' Read before each result is raised; StartSearch never resets it, so once set True it also
        ''' stops later searches on the same instance.
        ''' </summary>
        Dim m_stopThread As Boolean = False

        Property IntegratedAuthentication() As Boolean
            Get
                Return m_IntegratedAuth
            End Get
            Set(ByVal Value As Boolean)
                m_IntegratedAuth = Value
            End Set
        End Property

        Property UserID() As String
            Get
                Return m_user
            End Get
            Set(ByVal Value As String)
                m_user = Value
            End Set
        End Property

        Property Password() As String
            Get
                Return m_password
            End Get
            Set(ByVal Value As String)
                m_password = Value
            End Set
        End Property

        Property PropertiesToLoad() As String()
            Get
                Return m_PropertiesToLoad
            End Get
            Set(ByVal Value As String())
                m_PropertiesToLoad = Value
            End Set
        End Property

        Property FilterString() As String
            Get
                Return m_FilterString
            End Get
            Set(ByVal Value As String)
                m_FilterString = Value
            End Set
        End Property

        Property PageSize() As Integer
            Get
                Return m_PageSize
            End Get
            Set(ByVal Value As Integer)
                m_PageSize = Value
            End Set
        End Property

        Property RootPath() As String
            Get
                Return m_RootPath
            End Get
            Set(ByVal Value As String)
                m_RootPath = Value
            End Set
        End Property

        Property ISThreadStoped() As Boolean
            Get
                Return m_stopThread
            End Get
            Set(ByVal value As Boolean)
                m_stopThread = value
            End Set
        End Property
        Sub StartSearch()
            ' A failing statement is skipped, so a bad path, filter or FindAll failure leaves
            ' results Nothing, the loop never runs and SearchCompleted is still raised.
            On Error Resume Next
            Dim results As SearchResultCollection
            Dim result As SearchResult
            Dim objRootDirectoryEntry As DirectoryEntry = New DirectoryEntry(RootPath)

            ' Credentials are applied only when this flag is True; otherwise the entry gets no
            ' explicit user name or password.
            If IntegratedAuthentication Then
                objRootDirectoryEntry.Username = UserID
                objRootDirectoryEntry.Password = Password
            End If
            Dim m_DirectorySearch As DirectorySearcher = New DirectorySearcher(objRootDirectoryEntry)

            m_DirectorySearch.PropertiesToLoad.AddRange(PropertiesToLoad)
            ' A PageSize of 0 leaves paging off; a positive value makes FindAll page through the
            ' server's results.
            m_DirectorySearch.PageSize = PageSize
            m_DirectorySearch.Filter = FilterString
            results = m_DirectorySearch.FindAll()


            Dim resultEnum As System.Collections.IEnumerator = results.GetEnumerator
            While (resultEnum IsNot Nothing AndAlso resultEnum.MoveNext = True)
                result = CType(resultEnum.Current, SearchResult)
                ' The flag is checked before each hit, so when it is set the current result is
                ' dropped and no more are raised.
                If ISThreadStoped = False Then
                    RaiseEvent ResultFound(result)
                Else
                    Exit While
                End If
            End While
            ' Cleanup runs whether the loop finished, was stopped or never began, releasing the
            ' enumerator, collection, searcher and root entry before completion is signalled.
            If TypeOf resultEnum Is IDisposable Then
                TryCast(resultEnum, IDisposable).Dispose()
            End If
            If results IsNot Nothing Then results.Dispose()
            If m_DirectorySearch IsNot Nothing Then m_DirectorySearch.Dispose()
            If objRootDirectoryEntry IsNot Nothing Then objRootDirectoryEntry.Dispose()
            RaiseEvent SearchCompleted()

        End Sub
    End Class
End Namespace
