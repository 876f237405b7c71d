' Holds share-profile settings as a plain property bag. Each property reads and writes its own
' private field with no checks, so whatever one caller stores, another reads back unchanged.
Imports NTFSManagerCommon

Namespace NTFSManagerDomainScanner
Public Class ShareProfileInfo

    ''' <summary>
    ''' The string fields start as String.Empty, so their getters return an empty string rather than
    ''' Nothing until a setter assigns something else.
    ''' </summary>
    Private iProfileName As String = String.Empty
    ''' <summary>
    ''' This is a plain Integer with no tie to Modes. It starts at 0 and accepts any value.
    ''' </summary>
    Private iOperationMode As Integer
    Private iSelectedScanProfileName As String = String.Empty
    Private iDatabasePath As String = String.Empty
    Private iErrorLogFile As String = String.Empty
    ''' <summary>
    ''' This list has no initializer and stays Nothing until the ShareDomWrapper setter runs, so
    ''' callers must assign a list before enumerating it.
    ''' </summary>
    Private iShareDomWrapper As List(Of ShareDomainWrapper)
    Private iAppPath As String = String.Empty
    ''' <summary>
    ''' With no initializer, this starts at Create, the first enum member, whose value is 0.
    ''' </summary>
    Private iScanProfileMode As Modes

    Public Enum Modes
        Create
        Edit
        Delete
    End Enum

    Public Property ScanProfileMode() As ShareProfileInfo.Modes
        Get
            Return iScanProfileMode
        End Get
        Set(ByVal value As ShareProfileInfo.Modes)
            iScanProfileMode = value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return iAppPath
        End Get
        Set(ByVal value As String)
            iAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the stored list reference itself, so adding or removing items through
    ''' it changes this object's list.
    ''' </summary>
    Public Property ShareDomWrapper() As List(Of ShareDomainWrapper)
        Get
            Return iShareDomWrapper
        End Get
        Set(ByVal value As List(Of ShareDomainWrapper))
            iShareDomWrapper = value
        End Set
    End Property

    Public Property ErrorLogFile() As String
        Get
            Return iErrorLogFile
        End Get
        Set(ByVal value As String)
            iErrorLogFile = value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return iProfileName
        End Get
        Set(ByVal value As String)
            iProfileName = value
        End Set
    End Property

    Public Property OperationMode() As Integer
        Get
            Return iOperationMode
        End Get
        Set(ByVal value As Integer)
            iOperationMode = value
        End Set
    End Property

    Public Property SelectedScanProfileName() As String
        Get
            Return iSelectedScanProfileName
        End Get
        Set(ByVal value As String)
            iSelectedScanProfileName = value
        End Set
    End Property


    Public Property DatabasePath() As String
        Get
            Return iDatabasePath
        End Get
        Set(ByVal value As String)
            iDatabasePath = value
        End Set
    End Property

End Class
End Namespace
