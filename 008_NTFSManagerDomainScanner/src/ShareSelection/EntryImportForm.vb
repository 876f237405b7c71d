' Shows a read-only list of imported hosts, listed either by computer name or by IP address, with
' the result of resolving each one. SetInfo hands over the profile settings, a scan profile object
' and a host-info manager before the form is shown. Load picks the column layout from the profile
' type. The first Activated event optionally has the scan profile import data from a database into
' the manager. It then walks the manager's entries with an index-driven enumeration and adds one
' row per entry. HostInfoItem carries a single entry's names, address and error state.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace ShareSelection
Friend Class EntryImportForm
    Inherits System.Windows.Forms.Form

    Private Const MODULE_NAME As String = "frmViewImportedItems"
    Private Const MODULE_DESC As String = "This window shows the list of entries imported."

    Dim m_Activated As Boolean
    Dim m_ImportDataSource As ScanProfileConstants.ImportDataSource
    Private m_objScanProfile As NTFSManagerDomainScanner.ScanProfile
    ''' <summary>
    ''' Declared as Object, so OpenHostInfoEnum and GetNextHostInfoItem are resolved at run time,
    ''' which Option Strict Off permits.
    ''' </summary>
    Dim m_objHostInfoMgr As Object
    Dim m_ScanProfileName As String
    Dim m_ProfileType As NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum
    Dim m_DataBasePathName As String

    Dim m_AppPath As String
    Dim m_ErrorLogFileName As String

    ''' <summary>
    ''' Must run before the form is shown, because Load and Activated rely on these fields. Both
    ''' objects arrive ByRef, but only their references are copied into the fields.
    ''' </summary>
    Public Sub SetInfo(ByVal strAppPath As String, ByVal strErrorLogFileName As String, ByVal strScanProfileName As String, ByVal profileType As NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum, ByVal importDataSource As ScanProfileConstants.ImportDataSource, ByVal strDataSourcePathName As String, ByRef objScanProfile As Object, ByRef objHostInfoMgr As Object)
        m_AppPath = strAppPath
        m_ErrorLogFileName = strErrorLogFileName
        m_ScanProfileName = strScanProfileName
        m_ProfileType = profileType
        m_ImportDataSource = importDataSource
        m_DataBasePathName = strDataSourcePathName
        m_objScanProfile = objScanProfile
        m_objHostInfoMgr = objHostInfoMgr

    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmViewImportedItems_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo ErrorHandler

        ' The flag is set first, so the import and listing run at most once per form, even if they
        ' fail.
        If Not m_Activated Then
            m_Activated = True
            Me.Refresh()

            Call NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32())


            ' Only the database source triggers ImportData, which receives the manager so it can
            ' be filled before listing. For every other source the manager is listed as it was
            ' passed in.
            If m_ImportDataSource = ScanProfileConstants.ImportDataSource.ImportDataFromDatabase Then
                m_objScanProfile.ImportData(m_ScanProfileName, m_ProfileType, m_objHostInfoMgr, m_ImportDataSource, m_DataBasePathName)
            End If

            LoadImportedEntries(m_objHostInfoMgr, m_ProfileType)
        End If

ExitHere:
        ' Always reached, including after an error, so the redraw lock from above is released.
        ' Resume Next stops an unlock failure from looping back into the handler.
        On Error Resume Next
        Call NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        Exit Sub

ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_ErrorLogFileName) Then
            Call WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "Form_Activate", Nothing)
        End If
        Resume ExitHere
    End Sub

    Private Sub frmViewImportedItems_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = "Entries Imported"
        lblBanner.Text = "This window shows the list of entries imported."

        InitDomainListView(lvwImportedItems, m_ProfileType)

        m_Activated = False
    End Sub


    ''' <summary>
    ''' The two imported types get different first and second columns. Any other type gets no
    ''' columns, and rows added later show no visible text. Widths are 23% and 70% of the list
    ''' width.
    ''' </summary>
    Private Sub InitDomainListView(ByRef objListview As System.Windows.Forms.ListView, ByRef profileType As NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum)
        If Not objListview Is Nothing Then
            objListview.Items.Clear()
            objListview.View = System.Windows.Forms.View.Details
            objListview.FullRowSelect = True
            objListview.LabelEdit = False
            objListview.HideSelection = False

            If profileType = NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                objListview.Columns.Add("IP Address")
                objListview.Columns.Add("Host Name")
                objListview.Columns(0).Width = objListview.Width * 0.23
                objListview.Columns(1).Width = objListview.Width * 0.7
            ElseIf profileType = NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
                objListview.Columns.Add("Host Name")
                objListview.Columns.Add("Domain Name")
                objListview.Columns(0).Width = objListview.Width * 0.23
                objListview.Columns(1).Width = objListview.Width * 0.7

            End If
        End If
    End Sub

    ''' <summary>
    ''' Enumeration works through Index. OpenHostInfoEnum reports whether entries are available, and
    ''' each GetNextHostInfoItem call yields an item. The loop stops once Index reads -1 after a
    ''' call, and the item returned with -1 is not shown. Because it is a Do...Loop While, at least
    ''' one GetNextHostInfoItem call is made once the open succeeds.
    ''' </summary>
    Private Sub LoadImportedEntries(ByRef objHostInfoMgr As Object, ByVal profileType As NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum)
        On Error GoTo ErrorHandler

        Dim iErrNumber As Integer
        Dim objHostItem As HostInfoItem
        Dim objListItem As System.Windows.Forms.ListViewItem
        Dim strComputerIPAddress As String
        Dim strDomainName As String
        Dim strHostName As String
        Dim strErrDescription As String
        Dim Index As Short

        ' With no manager, nothing is listed and the cursor is simply reset at ExitHere.
        If Not objHostInfoMgr Is Nothing Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim bOpenRecordset As Boolean

            bOpenRecordset = objHostInfoMgr.OpenHostInfoEnum(Index)
            If bOpenRecordset Then
                Do
                    objHostItem = objHostInfoMgr.GetNextHostInfoItem(Index)
                    ' -1 marks the end of the entries, so the item fetched on that call is
                    ' skipped.
                    If Index <> -1 Then
                        strComputerIPAddress = objHostItem.IPAddress
                        strDomainName = objHostItem.DomainName
                        strHostName = objHostItem.HostName
                        iErrNumber = objHostItem.ErrorNumber
                        strErrDescription = objHostItem.ErrorMessage

                        If profileType = NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
                            objListItem = lvwImportedItems.Items.Add(strHostName)
                            ' A zero ErrorNumber means the host resolved, so its domain name is
                            ' shown. Any other value replaces it with the prefixed error message.
                            If iErrNumber = 0 Then
                                If objListItem.SubItems.Count > 1 Then
                                    objListItem.SubItems(1).Text = strDomainName
                                Else
                                    objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, strDomainName))
                                End If
                            Else
                                If objListItem.SubItems.Count > 1 Then
                                    objListItem.SubItems(1).Text = "Domain Resolution Error: " & strErrDescription
                                Else
                                    objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Domain Resolution Error: " & strErrDescription))
                                End If
                            End If
                        ElseIf profileType = NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                            ' On success the second column reads domain and host joined by a
                            ' backslash: domain CORP and host PC01 give CORP\PC01.
                            objListItem = lvwImportedItems.Items.Add(strComputerIPAddress)
                            If iErrNumber = 0 Then
                                If objListItem.SubItems.Count > 1 Then
                                    objListItem.SubItems(1).Text = strDomainName & "\" & strHostName
                                Else
                                    objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, strDomainName & "\" & strHostName))
                                End If
                            Else
                                If objListItem.SubItems.Count > 1 Then
                                    objListItem.SubItems(1).Text = "IP Resolution Error: " & strErrDescription
                                Else
                                    objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "IP Resolution Error: " & strErrDescription))
                                End If
                            End If

                        End If
                    End If
                Loop While Index <> -1
            End If
        End If

ExitHere:
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub

ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_ErrorLogFileName) Then
            Call WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadImportedEntries", Nothing)
        End If
        Resume ExitHere
    End Sub

End Class

''' <summary>
''' Plain holder for one imported entry. A zero ErrorNumber is what the list treats as a successful
''' resolution.
''' </summary>
Friend Class HostInfoItem
    Private m_DomainName As String
    Private m_HostName As String
    Private m_HostIPAddr As String
    Private m_ErrorCode As Integer
    Private m_ErrorMessage As String
    Private m_IPAddress As String

    Public Property DomainName() As String
        Get
            DomainName = m_DomainName
        End Get
        Set(ByVal Value As String)
            m_DomainName = Value
        End Set
    End Property

    Public Property HostName() As String
        Get
            HostName = m_HostName
        End Get
        Set(ByVal Value As String)
            m_HostName = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_ErrorCode. Any nonzero value makes the list show ErrorMessage instead of the
    ''' resolved names.
    ''' </summary>
    Public Property ErrorNumber() As Integer
        Get
            ErrorNumber = m_ErrorCode
        End Get
        Set(ByVal Value As Integer)
            m_ErrorCode = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            ErrorMessage = m_ErrorMessage
        End Get
        Set(ByVal Value As String)
            m_ErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by m_IPAddress; this is the value the IP-address list shows in its first column.
    ''' </summary>
    Public Property IPAddress() As String
        Get
            IPAddress = m_IPAddress
        End Get
        Set(ByVal Value As String)
            m_IPAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' A new item starts as a success with no message. Its name and address strings stay Nothing
    ''' until they are set.
    ''' </summary>
    Private Sub initHostInfoItem()
        m_ErrorCode = 0
        m_ErrorMessage = Nothing
    End Sub

    Public Sub New()
        initHostInfoItem()
    End Sub

End Class

End Namespace
