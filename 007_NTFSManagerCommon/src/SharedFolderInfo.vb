''' <summary>
''' Contains information about the shared folder details
''' </summary>
''' <remarks></remarks>
Public Class SharedFolderInfo

    ''' <summary>
    ''' Holds the share name of the shared folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mSharedFolderName As String

    ''' <summary>
    ''' Nothing until set.
    ''' </summary>
    Public Property SharedFolderName() As String
        Get
            Return mSharedFolderName
        End Get
        Set(ByVal value As String)
            mSharedFolderName = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the flag denoting whether or not to include the sub folders
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mIncludeSubFolders As Boolean

    Public Property IncludeSubFolders() As Boolean
        Get
            Return mIncludeSubFolders
        End Get
        Set(ByVal value As Boolean)
            mIncludeSubFolders = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the flag denoting whether or not to traverse the sub folders
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mTraverseFolders As Boolean
    Public Property TraverseFolders() As Boolean
        Get
            Return mTraverseFolders
        End Get
        Set(ByVal value As Boolean)
            mTraverseFolders = value
        End Set
    End Property
    ''' <summary>
    ''' Holds sub folder 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mSubFolderLevel As Short
    ''' <summary>
    ''' A Short holds at most 32767. Assigning a larger Integer raises OverflowException while
    ''' integer overflow checks are on.
    ''' </summary>
    Public Property SubFolderLevel() As Short
        Get
            Return mSubFolderLevel
        End Get
        Set(ByVal value As Short)
            mSubFolderLevel = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the flag denoting whether or not  this item needs to be modified
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mIsDirty As Boolean
    Public Property IsDirty() As Boolean
        Get
            Return mIsDirty
        End Get
        Set(ByVal value As Boolean)
            mIsDirty = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the number of items that needs to be modified
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mNumberOfItemsModified As Short
    ''' <summary>
    ''' This is a Short, so the same 32767 limit applies as for SubFolderLevel.
    ''' </summary>
    Public Property NumberOfItemsModified() As Short
        Get
            Return mNumberOfItemsModified
        End Get
        Set(ByVal value As Short)
            mNumberOfItemsModified = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the ApplyToSharedFoldersListview
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mApplyToSharedFoldersListview As ListView
    ''' <summary>
    ''' Holds a reference to the caller's control, not a copy. Changes made through it show in that
    ''' list view.
    ''' </summary>
    Public Property ApplyToSharedFoldersListview() As ListView
        Get
            Return mApplyToSharedFoldersListview
        End Get
        Set(ByVal value As ListView)
            mApplyToSharedFoldersListview = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the SharedFoldersListCollection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mSharedFoldersListCollection As Collection
    ''' <summary>
    ''' This is a Visual Basic Collection, so its indexes start at 1.
    ''' </summary>
    Public Property SharedFoldersListCollection() As Collection
        Get
            Return mSharedFoldersListCollection
        End Get
        Set(ByVal value As Collection)
            mSharedFoldersListCollection = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the SourceSharedFoldersListview
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mSourceSharedFoldersListview As ListView
    Public Property SourceSharedFoldersListview() As ListView
        Get
            Return mSourceSharedFoldersListview
        End Get
        Set(ByVal value As ListView)
            mSourceSharedFoldersListview = value
        End Set
    End Property

    ''' <summary>
    ''' Initializes member variables
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitMemberVariables()

        mSharedFolderName = Nothing
        ' Sub folders are included by default. TraverseFolders and NumberOfItemsModified are not
        ' set here, so they keep their False and zero defaults.
        mIncludeSubFolders = True
        mSubFolderLevel = 0
        mIsDirty = False
        mApplyToSharedFoldersListview = Nothing
        mSharedFoldersListCollection = Nothing
        mSourceSharedFoldersListview = Nothing

    End Sub

    ''' <summary>
    ''' Initializes the instance
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Initialize()
        InitMemberVariables()
    End Sub

    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Dipose the memory allocated for an instance of SharedFolderInfo
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisposeMemory()
        ' These lines only drop the references. The list views and the collection are not disposed
        ' here and stay owned by whoever supplied them.
        mApplyToSharedFoldersListview = Nothing
        mSharedFoldersListCollection = Nothing
        mSourceSharedFoldersListview = Nothing
    End Sub

End Class
