Namespace ReportScheduling
''' <summary>
''' Options for applying settings to shared folders. It holds references to two ListViews and a
''' Collection supplied from outside, and does not fill or dispose them.
''' </summary>
Friend Class SharedFolderOptions
    ''' <summary>
    ''' Starts as vbNullString from Initialize, so it is Nothing until a caller assigns a name.
    ''' </summary>
    Private mstrSharedFolderName As String
    Private mblnIncludeSubFolders As Boolean
    Private mblnTraverseFolders As Boolean
    ''' <summary>
    ''' Defaults to 0, and the setter stores any Short value as given, with no range check in this
    ''' class.
    ''' </summary>
    Private msSubFolderLevel As Short
    ''' <summary>
    ''' Nothing in this class sets this flag to True; callers set and clear it through IsDirty.
    ''' </summary>
    Private mblnIsDirty As Boolean
    ''' <summary>
    ''' A caller-maintained count; no method here changes it, so it stays 0 until set through
    ''' NumberOfItemsModified.
    ''' </summary>
    Private moNumberOfItemsModified As Short
    Private mctlApplyToSharedFolderList As ListView
    Private mctlSourceSharedFoldersList As ListView
    Private mSharedFoldersListCollection As Collection

    ''' <summary>
    ''' mblnTraverseFolders and moNumberOfItemsModified are not set here, so they start False and 0.
    ''' Subfolders are included by default at level 0.
    ''' </summary>
    Private Sub Initialize()
        mstrSharedFolderName = vbNullString
        mblnIncludeSubFolders = True
        msSubFolderLevel = 0
        mblnIsDirty = False
        mctlApplyToSharedFolderList = Nothing
        mSharedFoldersListCollection = Nothing
        mctlSourceSharedFoldersList = Nothing
    End Sub
    ''' <summary>
    ''' None of the setters in this class touch IsDirty, so callers must mark changes themselves.
    ''' </summary>
    Public Property SharedFolderName() As String
        Get
            ' Assigning to the property name sets the value that the Get returns when it ends.
            SharedFolderName = mstrSharedFolderName
        End Get
        Set(ByVal Value As String)
            mstrSharedFolderName = Value
        End Set
    End Property
    Public Property IncludeSubFolders() As Boolean
        Get
            IncludeSubFolders = mblnIncludeSubFolders
        End Get
        Set(ByVal Value As Boolean)
            mblnIncludeSubFolders = Value
        End Set
    End Property
    Public Property TraverseFolders() As Boolean
        Get

            TraverseFolders = mblnTraverseFolders
        End Get
        Set(ByVal Value As Boolean)

            mblnTraverseFolders = Value
        End Set
    End Property
    Public Property SubFolderLevel() As Short
        Get

            SubFolderLevel = msSubFolderLevel
        End Get
        Set(ByVal Value As Short)

            msSubFolderLevel = Value
        End Set
    End Property
    Public Property IsDirty() As Boolean
        Get

            IsDirty = mblnIsDirty
        End Get
        Set(ByVal Value As Boolean)

            mblnIsDirty = Value
        End Set
    End Property
    Public Property NumberOfItemsModified() As Short
        Get

            NumberOfItemsModified = moNumberOfItemsModified
        End Get
        Set(ByVal Value As Short)

            moNumberOfItemsModified = Value
        End Set
    End Property
    ''' <summary>
    ''' Get and Set pass the same ListView object through, so items the caller adds are visible here
    ''' and the reverse.
    ''' </summary>
    Public Property ApplyToSharedFoldersListview() As ListView
        Get
            ApplyToSharedFoldersListview = mctlApplyToSharedFolderList
        End Get
        Set(ByVal Value As ListView)
            mctlApplyToSharedFolderList = Value
        End Set
    End Property
    ''' <summary>
    ''' The Collection is shared in the same way as the ListViews; setting the property to Nothing
    ''' drops only this reference.
    ''' </summary>
    Public Property SharedFoldersListCollection() As Collection
        Get
            SharedFoldersListCollection = mSharedFoldersListCollection
        End Get
        Set(ByVal Value As Collection)
            mSharedFoldersListCollection = Value
        End Set
    End Property
    ''' <summary>
    ''' Like ApplyToSharedFoldersListview, this is a plain reference slot; the class never reads
    ''' items from either ListView.
    ''' </summary>
    Public Property SourceSharedFoldersListview() As ListView
        Get
            SourceSharedFoldersListview = mctlSourceSharedFoldersList
        End Get
        Set(ByVal Value As ListView)
            mctlSourceSharedFoldersList = Value
        End Set
    End Property

    ''' <summary>
    ''' Only forwards to Initialize; New calls it so each instance starts with the defaults set
    ''' there.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Initialize()
    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Called only from Finalize, which the garbage collector runs at a time of its choosing, not
    ''' when a caller releases the object.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mctlApplyToSharedFolderList = Nothing
        mSharedFoldersListCollection = Nothing
        mctlSourceSharedFoldersList = Nothing
    End Sub

    ''' <summary>
    ''' Finalize clears the three references before the base finalizer runs. It does not dispose the
    ''' ListViews or the Collection.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
End Namespace
