' Carries the choices and context of one report or search session between steps: the report's name
' and ID, what kind of report it is, how many servers and which domain may be picked, the step
' reached and the controls to read from. New sets the step to 0, the search report name to an
' empty string and the loaded flag to False, then calls the private Initialize for the selection
' defaults. Every member is a plain get/set property with no checks. Other fields start at their
' type defaults, so booleans are False and strings Nothing.
Namespace NTFSMANAGER
Public Class SearchInfo
    Private mblnLoadOnlyDomain As Boolean
    Private mblnIsStandardReport As Boolean

    Private mobjReportsTreeview As Object
    Private mstrReportName As String
    Private mstrReportID As String
    Private mblnIsDomainReport As Boolean
    Private mblnAllowDomainSelection As Boolean
    ''' <summary>
    ''' Starts at -1 from Initialize, not 0; the class puts no range on it, and the setter accepts
    ''' any Short.
    ''' </summary>
    Private msMaximumServerSelection As Short
    Private mblnEnableApplyToOption As Boolean
    Private mstrTypeObject As String
    Private menmHostSelectionDescriptionType As PowerExportActionEnum
    Private mintCurrentstep As Integer
    Private mblnOperationMode As Boolean
    Private mblnIsSearchReport As Boolean
    Private mstTempReportName As String
    Private mblnIsPermissionsReport As Boolean
    ''' <summary>
    ''' Holds a reference to a caller's ListView; the class only stores it and never reads from it.
    ''' </summary>
    Private mctlReferenceListView As ListView
    Private mstrSearchReportName As String
    Private mblnIsSearchLoaded As Boolean

    ''' <summary>
    ''' Private and called only from New, so these defaults apply once per instance and a caller
    ''' cannot restore them later.
    ''' </summary>
    Private Sub Initialize()
        'Reset Properties'
        msMaximumServerSelection = -1
        ' Domain selection and the apply-to option are on by default, while the other booleans
        ' start False.
        mblnAllowDomainSelection = True
        mblnEnableApplyToOption = True
        menmHostSelectionDescriptionType = PowerExportActionEnum.PowerExportActionDefaultHostSelection
    End Sub
    ''' <summary>
    ''' Integer-backed choice for HostSelectionDescriptionType; the member names stand as written,
    ''' including PowerExoprtActionSharedFolderSelection, so code matching on them must use that
    ''' spelling.
    ''' </summary>
    Public Enum PowerExportActionEnum As Integer
        PowerExportActionDefaultHostSelection = 0
        PowerExportActionUserAndGroupSelection = 1
        PowerExoprtActionSharedFolderSelection = 2
    End Enum
    Public Sub New()
        mintCurrentstep = 0 'to determine which step
        mstrSearchReportName = String.Empty 'to hold report name'
        ' A fresh instance counts as a new search: IsSearchLoaded stays False until a caller sets
        ' it.
        mblnIsSearchLoaded = False 'to determine if report is loaded or new'
        Initialize()
    End Sub
    Public Property ReferenceListView() As ListView
        Get
            Return mctlReferenceListView
        End Get
        Set(ByVal value As ListView)
            mctlReferenceListView = value
        End Set
    End Property
    Public Property IsSearchReport() As Boolean
        Get
            Return mblnIsSearchReport
        End Get
        Set(ByVal value As Boolean)
            mblnIsSearchReport = value
        End Set
    End Property
    Public Property TempReportName() As String
        Get
            Return mstTempReportName
        End Get
        Set(ByVal value As String)
            mstTempReportName = value
        End Set
    End Property
    Public Property OperationMode() As Boolean
        Get
            Return mblnOperationMode
        End Get
        Set(ByVal value As Boolean)
            mblnOperationMode = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 0 from New; the setter takes any Integer, with no bound against a count of steps.
    ''' </summary>
    Public Property Currentstep() As Integer
        Get
            Return mintCurrentstep
        End Get
        Set(ByVal value As Integer)
            mintCurrentstep = value
        End Set
    End Property
    Public Property LoadOnlyDomain() As Boolean
        Get
            Return mblnLoadOnlyDomain
        End Get
        Set(ByVal value As Boolean)
            mblnLoadOnlyDomain = value
        End Set
    End Property
    Public Property IsStandardReport() As Boolean
        Get
            Return mblnIsStandardReport
        End Get
        Set(ByVal value As Boolean)
            mblnIsStandardReport = value
        End Set
    End Property
    ''' <summary>
    ''' The tree view is kept in an Object field and cast back with CType on read; since the setter
    ''' only takes a TreeView, the cast gives back that control or Nothing.
    ''' </summary>
    Public Property ReportsTreeview() As TreeView
        Get
            Return CType(mobjReportsTreeview, TreeView)
        End Get
        Set(ByVal value As TreeView)
            mobjReportsTreeview = value
        End Set
    End Property
    Public Property ReportName() As String
        Get
            Return mstrReportName
        End Get
        Set(ByVal value As String)
            mstrReportName = value
        End Set
    End Property
    Public Property ReportID() As String
        Get
            Return mstrReportID
        End Get
        Set(ByVal value As String)
            mstrReportID = value
        End Set
    End Property
    Public Property IsDomainReport() As Boolean
        Get
            Return mblnIsDomainReport
        End Get
        Set(ByVal value As Boolean)
            mblnIsDomainReport = value
        End Set
    End Property
    Public Property IsPermissionsReport() As Boolean
        Get
            Return mblnIsPermissionsReport
        End Get
        Set(ByVal value As Boolean)
            mblnIsPermissionsReport = value
        End Set
    End Property
    Public Property AllowDomainSelection() As Boolean
        Get
            Return mblnAllowDomainSelection
        End Get
        Set(ByVal value As Boolean)
            mblnAllowDomainSelection = value
        End Set
    End Property
    Public Property MaximumServerSelection() As Short
        Get
            Return msMaximumServerSelection
        End Get
        Set(ByVal value As Short)
            msMaximumServerSelection = value
        End Set
    End Property
    Public Property EnableApplyToOption() As Boolean
        Get
            Return mblnEnableApplyToOption
        End Get
        Set(ByVal value As Boolean)
            mblnEnableApplyToOption = value
        End Set
    End Property
    Public Property EnumObjectType() As String
        Get
            Return mstrTypeObject
        End Get
        Set(ByVal value As String)
            mstrTypeObject = value
        End Set
    End Property
    Public Property HostSelectionDescriptionType() As PowerExportActionEnum
        Get
            Return menmHostSelectionDescriptionType
        End Get
        Set(ByVal value As PowerExportActionEnum)
            menmHostSelectionDescriptionType = value
        End Set
    End Property
    Public Property SearchReportName() As String
        Get
            Return mstrSearchReportName
        End Get
        Set(ByVal value As String)
            mstrSearchReportName = value
        End Set
    End Property
    Public Property IsSearchLoaded() As Boolean
        Get
            Return mblnIsSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            mblnIsSearchLoaded = value
        End Set
    End Property
End Class
End Namespace
