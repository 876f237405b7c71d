' Holds the options chosen for a built-in report as a bag of read/write properties, with storage
' and no other logic. Each public property reads and writes one private field, so a value set by
' one part of the program is read back unchanged by another. The exceptions are the three counter
' properties, which convert between String and Integer. The list properties start as empty lists
' and hand out the stored list itself, so callers can fill them in place or replace them. The
' untyped collection and credential properties accept any object and are read through late
' binding.
Namespace NTFSMANAGER
Public Class BuiltinReportSelectionInfo
    ''' <summary>
    ''' The string fields start as String.Empty rather than Nothing, so readers can compare or
    ''' concatenate them before any setter has run.
    ''' </summary>
    Dim _ReportName As String = String.Empty
    Dim _ReportDescription As String = String.Empty
    Dim _ReportCategory As String = String.Empty
    Dim _RS_ReportName As String = String.Empty
    Dim _GroupsRequired As Boolean = False
    ''' <summary>
    ''' Declared without As, these fields are Object: they hold whatever the caller stores and stay
    ''' Nothing until a setter is called.
    ''' </summary>
    Dim _DomainCollection
    Dim _ServerCollection
    Dim _GroupsCollection
    Dim _IsdialogCancelled As Boolean
    Dim _IspermissionReport As Boolean
    Dim _IsSearchReport As Boolean
    Dim _SharedFolderCollection
    ''' <summary>
    ''' The counters are stored as Integer but exposed through String properties, so each read and
    ''' write passes through a conversion; they default to 0.
    ''' </summary>
    Dim _ServerCounter As Integer
    Dim _DomainCounter As Integer
    Dim _SharedFolderCounter As Integer
    ''' <summary>
    ''' These lists are created with the instance, so their getters return an empty list rather than
    ''' Nothing on a fresh object.
    ''' </summary>
    Dim _ACETypes As New List(Of String)
    Dim _BasicPermission As New List(Of String)
    Dim _BasicCommonPermission As New List(Of String)
    Dim _AdvancedPermission As New List(Of String)
    Dim _SearchReportName As String = String.Empty
    Dim _IsFiles As Boolean = False
    Dim _IsExactPermission As Boolean = False
    Dim _IsHideIdenticalPermission As Boolean = False
    Dim _SelectedAccounts As New List(Of String)
    ''' <summary>
    ''' This class places no range on InheritanceMode; the default is 0, and any integer a caller
    ''' sets is kept as is.
    ''' </summary>
    Dim _InheritanceMode As Integer
    Dim _IsSid As Boolean
    Dim _IsMembership As Boolean
    ''' <summary>
    ''' The credential lists are untyped like the collections above, and nothing here ties the user
    ''' name lists to the password lists entry by entry.
    ''' </summary>
    Dim _ServerUserNameList
    Dim _DomainUserNameList
    Dim _DomainPasswordList
    Dim _ServerPasswordList
    Dim _IsAuditReport As Boolean
    Dim _IsBasic As Boolean

    Public Property IsBasic() As Boolean
        Get
            Return _IsBasic
        End Get
        Set(ByVal value As Boolean)
            _IsBasic = value
        End Set
    End Property
    Public Property IsAuditReport() As Boolean
        Get
            Return _IsAuditReport
        End Get
        Set(ByVal value As Boolean)
            _IsAuditReport = value
        End Set
    End Property
    Public Property DomainUserNameList() As Object
        Get
            Return _DomainUserNameList
        End Get
        Set(ByVal value As Object)
            _DomainUserNameList = value
        End Set
    End Property
    Public Property DomainPasswordList() As Object
        Get
            Return _DomainPasswordList
        End Get
        Set(ByVal value As Object)
            _DomainPasswordList = value
        End Set
    End Property
    Public Property ServerUserNameList() As Object
        Get
            Return _ServerUserNameList
        End Get
        Set(ByVal value As Object)
            _ServerUserNameList = value
        End Set
    End Property
    Public Property ServerPasswordList() As Object
        Get
            Return _ServerPasswordList
        End Get
        Set(ByVal value As Object)
            _ServerPasswordList = value
        End Set
    End Property
    ''' <summary>
    ''' IncludeSID and IncludeMembership are backed by _IsSid and _IsMembership, so searches by
    ''' field name will not match the property names.
    ''' </summary>
    Public Property IncludeSID() As Boolean
        Get
            Return _IsSid
        End Get
        Set(ByVal value As Boolean)
            _IsSid = value
        End Set
    End Property
    Public Property IncludeMembership() As Boolean
        Get
            Return _IsMembership
        End Get
        Set(ByVal value As Boolean)
            _IsMembership = value
        End Set
    End Property
    Public Property InheritanceMode() As Integer
        Get
            Return _InheritanceMode
        End Get
        Set(ByVal value As Integer)
            _InheritanceMode = value
        End Set
    End Property
    ''' <summary>
    ''' CommonPermissions is backed by _BasicCommonPermission, a list separate from
    ''' BasicPermissions, and the getter returns that stored list itself, so calling Add on the
    ''' result changes this object.
    ''' </summary>
    Public Property CommonPermissions() As List(Of String)
        Get
            Return _BasicCommonPermission
        End Get
        Set(ByVal value As List(Of String))
            _BasicCommonPermission = value
        End Set
    End Property
    Public Property SelectedAccounts() As List(Of String)
        Get
            Return _SelectedAccounts
        End Get
        Set(ByVal value As List(Of String))
            _SelectedAccounts = value
        End Set
    End Property
    Public Property HideIdenticalPermissions As Boolean
        Get
            Return Me._IsHideIdenticalPermission
        End Get
        Set(ByVal value As Boolean)
            Me._IsHideIdenticalPermission = value
        End Set
    End Property
    Public Property ExactPermissions As Boolean
        Get
            Return Me._IsExactPermission
        End Get
        Set(ByVal value As Boolean)
            Me._IsExactPermission = value
        End Set
    End Property
    Public Property IncludeFiles As Boolean
        Get
            Return Me._IsFiles
        End Get
        Set(ByVal value As Boolean)
            Me._IsFiles = value
        End Set
    End Property
    Public Property SearchReportName() As String
        Get
            Return Me._SearchReportName
        End Get
        Set(ByVal value As String)
            Me._SearchReportName = value
        End Set
    End Property
    ''' <summary>
    ''' The setter relies on implicit conversion, which needs Option Strict Off: setting "3" stores
    ''' 3 and reading returns "3", while a non-numeric string such as "abc" throws
    ''' InvalidCastException.
    ''' </summary>
    Public Property ServerCounter As String
        Get
            Return Me._ServerCounter
        End Get
        Set(ByVal value As String)
            Me._ServerCounter = value
        End Set
    End Property
    Public Property DomainCounter As String
        Get
            Return Me._DomainCounter
        End Get
        Set(ByVal value As String)
            Me._DomainCounter = value
        End Set
    End Property
    Public Property SharedFolderCounter As String
        Get
            Return Me._SharedFolderCounter
        End Get
        Set(ByVal value As String)
            Me._SharedFolderCounter = value
        End Set
    End Property
    Public Property ReportName() As String
        Get
            Return Me._ReportName
        End Get
        Set(ByVal Value As String)
            Me._ReportName = Value
        End Set
    End Property
    ''' <summary>
    ''' ReportKey reads and writes _RS_ReportName, which is kept apart from the display name held by
    ''' ReportName.
    ''' </summary>
    Public Property ReportKey() As String
        Get
            Return Me._RS_ReportName
        End Get
        Set(ByVal Value As String)
            Me._RS_ReportName = Value
        End Set
    End Property
    Public Property ReportDescription() As String
        Get
            Return Me._ReportDescription
        End Get
        Set(ByVal Value As String)
            Me._ReportDescription = Value
        End Set
    End Property
    Public Property ReportCategory() As String
        Get
            Return Me._ReportCategory
        End Get
        Set(ByVal Value As String)
            Me._ReportCategory = Value
        End Set
    End Property
    Public Property GroupsRequired() As Boolean
        Get
            Return Me._GroupsRequired
        End Get
        Set(ByVal Value As Boolean)
            Me._GroupsRequired = Value
        End Set
    End Property
    ''' <summary>
    ''' The list properties store and return the same object reference, so the object a caller
    ''' passes in is the one later readers see.
    ''' </summary>
    Public Property DomainList() As Object
        Get
            Return Me._DomainCollection
        End Get
        Set(ByVal Value As Object)
            Me._DomainCollection = Value
        End Set
    End Property
    Public Property SharedFolderList() As Object
        Get
            Return Me._SharedFolderCollection
        End Get
        Set(ByVal Value As Object)
            Me._SharedFolderCollection = Value
        End Set
    End Property
    Public Property ServerList() As Object
        Get
            Return Me._ServerCollection
        End Get
        Set(ByVal Value As Object)
            Me._ServerCollection = Value
        End Set
    End Property
    Public Property GroupsList() As Object
        Get
            Return Me._GroupsCollection
        End Get
        Set(ByVal Value As Object)
            Me._GroupsCollection = Value
        End Set
    End Property
    ''' <summary>
    ''' The default is False, so a reader sees "not cancelled" unless some caller has explicitly set
    ''' it to True.
    ''' </summary>
    Public Property IsDialogCancelled() As Boolean
        Get
            Return Me._IsdialogCancelled
        End Get
        Set(ByVal Value As Boolean)
            Me._IsdialogCancelled = Value
        End Set
    End Property
    Public Property IspermissionReport() As Boolean
        Get
            Return Me._IspermissionReport
        End Get
        Set(ByVal Value As Boolean)
            Me._IspermissionReport = Value
        End Set
    End Property
    Public Property IsSearchReport() As Boolean
        Get
            Return Me._IsSearchReport
        End Get
        Set(ByVal Value As Boolean)
            Me._IsSearchReport = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning Nothing through any of these list setters makes the getter return Nothing, which
    ''' replaces the empty-list default.
    ''' </summary>
    Public Property SelectedAceTypes As List(Of String)
        Get
            Return Me._ACETypes
        End Get
        Set(value As List(Of String))
            Me._ACETypes = value
        End Set
    End Property
    Public Property BasicPermissions As List(Of String)
        Get
            Return Me._BasicPermission
        End Get
        Set(value As List(Of String))
            Me._BasicPermission = value
        End Set
    End Property
    Public Property AdvancedPermissions As List(Of String)
        Get
            Return Me._AdvancedPermission
        End Get
        Set(value As List(Of String))
            Me._AdvancedPermission = value
        End Set
    End Property
End Class
End Namespace
