' Holds one report task's export, print and e-mail delivery settings as plain get/set properties,
' with no checks or conversions except on ApplyExportSettingsTo. Construction runs New, which
' calls Class_Initialize_Renamed and so Initialize. That gives the defaults: HTML format, export
' on, print and e-mail off, the export path taken from CurrentPath, and the text fields cleared.
' Initialize can be called again to return an instance to those defaults, but it does not touch
' EmailFormat or ISZIP. CurrentPath comes from the imported NTFSManagerCommon.mGlob module.
Imports NTFSManagerCommon.mGlob

Namespace ReportScheduling
Friend Class ExportSettings2
    ''' <summary>
    ''' Only Initialize (to False) and the IsDirty setter write this flag; the class itself never
    ''' marks a change, so callers must set it after editing properties.
    ''' </summary>
    Private mblnIsDirty As Boolean 'Request to save report.
    Private mstrExportFormat As String 'Report export option.
    'PRINTING INFORMATION.
    Private mblnExportReport As Boolean 'To capture current exported report in ASCII.
    Private mstrExportPath As String 'The path where the report is exported.
    Private mblnPrintReport As Boolean 'To capture current report to be printed
    Private mstrPrinterName As String 'The current printer name
    Private mblnIsStandardReport As Boolean ' To be set for std reports
    Private mstrTaskName As String  'The name of this task
    Private mstrReportName As String 'The report name
    Private mstrCriteriaDesc As String 'The criteria description for the report (if any)
    Private mstrReportTitle As String 'The report title
    Private mstrCriteria1 As String 'The string value of criteria is stored in this
    Private mstrCriteria2 As String 'The string value of criteria is stored in this
    Private mstrFileName As String 'The PGE file name
    Private mstrCustomGroupsList As String 'If custom groups is enabled then the collection key property is stored in this
    ''' <summary>
    ''' Kept as Object although the property exposes String; the getter turns the stored value back
    ''' into a String on each read.
    ''' </summary>
    Private mvntApplyExportSettingsTo As Object 'THE SHARED FOLDER TO WHICH THE SETTINGS ARE APPLIED

    Private mstrReportID As String
    Private mblnEmailReport As Boolean
    Private mstrSentAddress As String
    Private mstrFromAddress As String
    Private mstrSMTPServer As String
    Private mstrEmailFormat As String
    Private mblnISZIP As Boolean
    Private mstrMailBody As String
    Private mstrMailSubject As String
    Private mstrDisplayName As String
    ''' <summary>
    ''' Resets the fields to defaults; vbNullString is Nothing, so the cleared text properties read
    ''' back as Nothing, not as an empty string, until set. EmailFormat and ISZIP are left as they
    ''' are: on a new instance they are Nothing and False, and on a reused one they keep their last
    ''' values.
    ''' </summary>
    Public Sub Initialize()
        mblnIsDirty = False
        mstrExportFormat = "HTML" 'Default format.
        mblnPrintReport = False
        ' CurrentPath is called on every Initialize, so the default export path is looked up anew
        ' at each reset.
        mstrExportPath = CurrentPath("Export", True) 'Use Default Export Path.
        ' Export is the one delivery option on by default; printing and e-mail stay off until a
        ' caller enables them.
        mblnExportReport = True
        mstrPrinterName = vbNullString 'Printer Name.
        mblnIsStandardReport = False
        mstrTaskName = vbNullString 'Task Name.
        mstrReportName = vbNullString 'Report Name.
        mstrCriteriaDesc = vbNullString 'Criteria Description.
        mstrFileName = vbNullString 'Filename.
        mstrReportTitle = vbNullString 'Report Title.
        mstrCriteria1 = vbNullString 'Criteria string 1.
        mstrCriteria2 = vbNullString 'Criteria string 2.
        mstrCustomGroupsList = vbNullString 'Customgroups key collection.
        ' Assigns vbNullString to an Object field, so the stored value is Nothing and
        ' ApplyExportSettingsTo returns Nothing after a reset.
        mvntApplyExportSettingsTo = vbNullString 'Shared folder name.


        mstrReportID = vbNullString
        mblnEmailReport = False
        mstrSentAddress = vbNullString
        mstrFromAddress = vbNullString
        mstrSMTPServer = vbNullString
        mstrMailBody = vbNullString
        mstrMailSubject = vbNullString
        mstrDisplayName = vbNullString
    End Sub
    Public Property DisplayName() As String
        Get
            Return mstrDisplayName
        End Get
        Set(ByVal Value As String)
            mstrDisplayName = Value
        End Set
    End Property
    Public Property MailSubject() As String
        Get
            Return mstrMailSubject
        End Get
        Set(ByVal Value As String)
            mstrMailSubject = Value
        End Set
    End Property
    Public Property MailBody() As String
        Get
            Return mstrMailBody
        End Get
        Set(ByVal Value As String)
            mstrMailBody = Value
        End Set
    End Property
    ''' <summary>
    ''' Not reset by Initialize; it starts False from the field default and keeps any value set
    ''' before a later Initialize call.
    ''' </summary>
    Public Property ISZIP() As Boolean
        Get
            Return mblnISZIP
        End Get
        Set(ByVal Value As Boolean)
            mblnISZIP = Value
        End Set
    End Property
    Public Property EmailReport() As Boolean
        Get
            Return mblnEmailReport
        End Get
        Set(ByVal Value As Boolean)
            mblnEmailReport = Value
        End Set
    End Property
    Public Property SentAddress() As String
        Get
            Return mstrSentAddress
        End Get
        Set(ByVal Value As String)
            mstrSentAddress = Value
        End Set
    End Property
    Public Property FromAddress() As String
        Get
            Return mstrFromAddress
        End Get
        Set(ByVal Value As String)
            mstrFromAddress = Value
        End Set
    End Property
    Public Property SMTPServer() As String
        Get
            Return mstrSMTPServer
        End Get
        Set(ByVal Value As String)
            mstrSMTPServer = Value
        End Set
    End Property
    ''' <summary>
    ''' Not reset by Initialize; it starts as Nothing and, unlike the other e-mail fields, survives
    ''' a later Initialize call.
    ''' </summary>
    Public Property EmailFormat() As String
        Get
            Return mstrEmailFormat
        End Get
        Set(ByVal Value As String)
            mstrEmailFormat = Value
        End Set
    End Property
    Public Property ReportID() As String
        Get
            Return mstrReportID
        End Get
        Set(ByVal Value As String)
            mstrReportID = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the String into the Object field and the getter converts it back, so a
    ''' round trip returns the same text, and Nothing stays Nothing.
    ''' </summary>
    Public Property ApplyExportSettingsTo() As String
        Get
            ApplyExportSettingsTo = mvntApplyExportSettingsTo
        End Get
        Set(ByVal Value As String)
            mvntApplyExportSettingsTo = Value
        End Set
    End Property
    Public Property CustomGroupsList() As String
        Get
            CustomGroupsList = mstrCustomGroupsList
        End Get
        Set(ByVal Value As String)
            mstrCustomGroupsList = Value
        End Set
    End Property
    Public Property Criteria1() As String
        Get
            Criteria1 = mstrCriteria1
        End Get
        Set(ByVal Value As String)
            mstrCriteria1 = Value
        End Set
    End Property

    Public Property Criteria2() As String
        Get
            Criteria2 = mstrCriteria2
        End Get
        Set(ByVal Value As String)
            mstrCriteria2 = Value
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
    Public Property IsStandardReport() As Boolean
        Get
            IsStandardReport = mblnIsStandardReport
        End Get
        Set(ByVal Value As Boolean)
            mblnIsStandardReport = Value
        End Set
    End Property
    Public Property TaskName() As String
        Get
            TaskName = mstrTaskName
        End Get
        Set(ByVal Value As String)
            mstrTaskName = Value
        End Set
    End Property
    Public Property FileName() As String
        Get
            FileName = mstrFileName
        End Get
        Set(ByVal Value As String)
            mstrFileName = Value
        End Set
    End Property
    Public Property ReportTitle() As String
        Get
            ReportTitle = mstrReportTitle
        End Get
        Set(ByVal Value As String)
            mstrReportTitle = Value
        End Set
    End Property
    Public Property CriteriaDesc() As String
        Get
            CriteriaDesc = mstrCriteriaDesc
        End Get
        Set(ByVal Value As String)
            mstrCriteriaDesc = Value
        End Set
    End Property
    Public Property ReportName() As String
        Get
            ReportName = mstrReportName
        End Get
        Set(ByVal Value As String)
            mstrReportName = Value
        End Set
    End Property
    Public Property ExportPath() As String
        Get
            ExportPath = mstrExportPath
        End Get
        Set(ByVal Value As String)
            mstrExportPath = Value
        End Set
    End Property
    Public Property ExportReport() As Boolean
        Get
            ExportReport = mblnExportReport
        End Get
        Set(ByVal Value As Boolean)
            mblnExportReport = Value
        End Set
    End Property
    Public Property PrintReport() As Boolean
        Get
            PrintReport = mblnPrintReport
        End Get
        Set(ByVal Value As Boolean)
            mblnPrintReport = Value
        End Set
    End Property

    Public Property PrinterName() As String
        Get
            PrinterName = mstrPrinterName
        End Get
        Set(ByVal Value As String)
            mstrPrinterName = Value
        End Set
    End Property
    ''' <summary>
    ''' Any string is accepted; Initialize sets it to HTML, and nothing here checks the value
    ''' against a list of formats.
    ''' </summary>
    Public Property ExportFormat() As String
        Get
            ExportFormat = mstrExportFormat
        End Get
        Set(ByVal Value As String)
            mstrExportFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Called only from New; it forwards to Initialize, so construction and an explicit reset give
    ''' the same defaults.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Initialize()
    End Sub
    Public Sub New()
        ' This empty-string assignment is overwritten straight away, since Initialize sets the
        ' display name to vbNullString.
        mstrDisplayName = String.Empty
        Class_Initialize_Renamed()
    End Sub
End Class
End Namespace
