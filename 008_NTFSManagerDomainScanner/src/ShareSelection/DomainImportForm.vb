' Shows a read-only list of imported domains, each with a success or error status. The caller
' passes settings and two dictionaries of valid and invalid domain names through SetInfo before
' the form is shown. Load builds the list columns, and the first Activated event fills the rows
' with window redraw suspended. Errors in either step are written to the error log, if a log file
' name was given.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace ShareSelection
Friend Class DomainImportForm
	Inherits System.Windows.Forms.Form

    Private Const MODULE_NAME As String = "frmViewImportedDomainItems"
    Private Const MODULE_DESC As String = "This window shows the list of domains imported."

    ''' <summary>
    ''' Makes the list fill only on the first activation; Activated fires again each time the window
    ''' regains focus.
    ''' </summary>
    Dim m_Activated As Boolean

    Dim m_ImportDataSource As ScanProfileConstants.ImportDataSource
    Private m_objDomainProfile As NTFSManagerDomainScanner.DomainProfile
    Dim m_ScanProfileName As String
    Dim m_ProfileType As NTFSManagerDomainScanner.DomainProfile.DomainProfileTypeEnum
    Dim m_DataBasePathName As String

    Dim m_AppPath As String
    Dim m_ErrorLogFileName As String

    ''' <summary>
    ''' Keyed by domain name. Values of the valid dictionary are never displayed, while values of
    ''' the invalid one hold the error text. Both start empty, so the list loops add no rows if
    ''' SetInfo was never called.
    ''' </summary>
    Private m_ValidDomainEntries As New System.Collections.Generic.Dictionary(Of String, String)
    Private m_InValidDomainEntries As New System.Collections.Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Must run before the form is shown, since Load and Activated read these fields. The
    ''' dictionaries are stored as references to the caller's objects.
    ''' </summary>
    Public Sub SetInfo(ByVal strAppPath As String, ByVal strErrorLogFileName As String, ByVal strDomainProfileName As String, ByVal profileType As NTFSManagerDomainScanner.DomainProfile.DomainProfileTypeEnum, ByVal importDataSource As ScanProfileConstants.ImportDataSource, ByVal strDataBasePathName As String, ByVal dctValidDomainEntries As System.Collections.Generic.Dictionary(Of String, String), ByVal dctInValidDomainEntries As System.Collections.Generic.Dictionary(Of String, String))
        m_AppPath = strAppPath
        m_ErrorLogFileName = strErrorLogFileName
        m_ScanProfileName = strDomainProfileName
        m_ProfileType = profileType
        m_ImportDataSource = importDataSource
        m_DataBasePathName = strDataBasePathName
        m_ValidDomainEntries = dctValidDomainEntries
        m_InValidDomainEntries = dctInValidDomainEntries
    End Sub

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
	End Sub

	Private Sub frmViewImportedItems_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo ErrorHandler

        ' The flag is set before any work, so a failure below is not retried on the next
        ' activation.
        If Not m_Activated Then
            m_Activated = True
            Me.Refresh()

            Call NTFSManagerCommon.mGlob.LockWindowUpdate(Me.Handle.ToInt32())


            If m_ImportDataSource = ScanProfileConstants.ImportDataSource.ImportDataFromDatabase Then
            End If

            LoadImportedEntries(m_ValidDomainEntries, m_InValidDomainEntries)
        End If

ExitHere:
        ' On Error Resume Next keeps a failure in the unlock from re-entering the handler. Both
        ' normal exit and error exit pass here, so redraw is always released with 0.
        On Error Resume Next
        Call NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        Exit Sub

ErrorHandler:
        ' Logging is skipped when no log file name was supplied. Resume then jumps to ExitHere so
        ' the window lock is still released.
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_ErrorLogFileName) Then
            Call WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "Form_Activate", Nothing)
        End If
        Resume ExitHere
	End Sub

	Private Sub frmViewImportedItems_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = "Domains Imported"
        lblBanner.Text = "This window shows the list of domains imported."

        InitDomainListView(lvwImportedItems, m_ProfileType)

        m_Activated = False
	End Sub


    Private Sub InitDomainListView(ByRef objListview As System.Windows.Forms.ListView, ByRef profileType As NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum)
        If Not objListview Is Nothing Then
            objListview.Items.Clear()
            objListview.View = System.Windows.Forms.View.Details
            objListview.FullRowSelect = True
            objListview.LabelEdit = False
            objListview.HideSelection = False

            ' Columns are added only for the imported-computer-list type; any other type leaves
            ' the list without columns. Widths are fractions of the list width, so a 400-pixel
            ' list gives 92 and 280.
            If profileType = NTFSManagerDomainScanner.ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList Then
                objListview.Columns.Add("Domain Name")
                objListview.Columns.Add("Status")
                objListview.Columns(0).Width = objListview.Width * 0.23
                objListview.Columns(1).Width = objListview.Width * 0.7

            End If
        End If
    End Sub

    Private Sub LoadImportedEntries(ByRef dctValidDomainEntries As System.Collections.Generic.Dictionary(Of String, String), ByRef dctInValidDomainEntries As System.Collections.Generic.Dictionary(Of String, String))
        On Error GoTo ErrorHandler

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim objListItem As System.Windows.Forms.ListViewItem
        Dim strDomainName As String
        Dim objItem As System.Windows.Forms.ListViewItem
        Dim strErrDescription As String
        Dim strDomain As String

        ' Valid domains are added first and invalid ones after, so every success row comes before
        ' every error row. A freshly added item holds only its own text, so Count is 1 and the
        ' status column is inserted at index 1.
        For Each strDomainName In m_ValidDomainEntries.Keys
            objListItem = Me.lvwImportedItems.Items.Add(strDomainName)
            If objListItem.SubItems.Count > 1 Then
                objListItem.SubItems(1).Text = strDomainName
            Else
                objListItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Success"))
            End If
        Next

        For Each strDomain In m_InValidDomainEntries.Keys
            objItem = Me.lvwImportedItems.Items.Add(strDomain)
            strErrDescription = String.Empty
            ' The key comes from the same dictionary, so the lookup finds its error text, which is
            ' then shown after "Error: ".
            dctInValidDomainEntries.TryGetValue(strDomain, strErrDescription)

            If objItem.SubItems.Count > 1 Then
                objItem.SubItems(1).Text = strDomain
            Else
                objItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, "Error: " & strErrDescription))
            End If
        Next

ExitHere:
        ' Reached on both normal and error paths, so the wait cursor never stays set.
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Exit Sub

ErrorHandler:
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_ErrorLogFileName) Then
            Call WriteToLogFile(m_ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoadImportedEntries", Nothing)
        End If
        Resume ExitHere
    End Sub

End Class
End Namespace
