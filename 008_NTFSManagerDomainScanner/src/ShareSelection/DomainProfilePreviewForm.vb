' Shows a read-only preview of one domain profile as a tree, with an "Enterprise" root node and
' one child per domain the profile lists. The caller sets ProfileName, AppPath and
' ErrorLogFileName before showing the form. Load uses these values to initialise the DomainProfile
' and read the profile type. The first Activated event then fetches the domain list and adds it
' through FillTreeViewWithNodes. When a log file name is set, errors are logged, and each handler
' then exits through its exit label.
Imports NTFSManagerDomainScanner

Namespace ShareSelection
Class DomainProfilePreviewForm
	Inherits System.Windows.Forms.Form
	Private m_ProfileName As String = String.Empty
	''' <summary>
	''' Calls on this object need Initialize first, with the application path and log file name;
	''' Load and the first activation both call it.
	''' </summary>
	Private m_DomainProfile As New DomainProfile
	
	''' <summary>
	''' False until the first Activated event runs, so the tree is built once even though Activated
	''' fires whenever the form regains focus. The flag is set before the fetch, so a failed fetch
	''' is not retried.
	''' </summary>
	Private m_bIsLoaded As Boolean
	Private m_strErrorLogFileName As String
	Private m_appPath As String
	''' <summary>
	''' Read in Load; the domain list is fetched only when this is not the unknown type.
	''' </summary>
	Private m_eProfileType As DomainProfile.DomainProfileTypeEnum
	Private m_eScanMultiType As Integer
	
	Private Const sMODULE_NAME As String = "frmPreviewDomainProfile"

    Private Sub CmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmPreviewProfile_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo Form_Error
        Dim oDomainList As New List(Of String)
        Const sPROCEDURE_NAME As String = "Form_Activate"

        If Not m_bIsLoaded Then
            Me.Refresh()
            m_bIsLoaded = True
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If Not m_eProfileType = ScanProfile.ScanProfileTypeEnum.spTypeUnknown Then
                m_DomainProfile.Initialize(AppPath, Me.ErrorLogFileName, "")
                If m_DomainProfile.GetProfileDomainList(m_ProfileName, oDomainList) Then
                    ' Domains go under the root node at index 0, which Load added, using the
                    ' "computers" image.
                    FillTreeViewWithNodes(oDomainList, tvwEnterprise.Nodes(0), True, "computers")
                End If
                tvwEnterprise.Sorted = True
                tvwEnterprise.Nodes(0).Expand()
            Else
                MsgBox("Invalid profile type.", MsgBoxStyle.Exclamation, "Scan Profile (Computers)")
            End If
        End If
Form_Exit:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
' Control always resumes at Form_Exit, so the wait cursor is reset even after an error.
Form_Error:
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, sMODULE_NAME, sPROCEDURE_NAME, Nothing)
        End If
        Resume Form_Exit
    End Sub

    Public Sub frmPreviewProfile_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo Form_Error
        Dim xNode As System.Windows.Forms.TreeNode

        Const sPROCEDURE_NAME As String = "Form_Load"

        m_bIsLoaded = False
        Me.Text = "Preview - " & m_ProfileName
        m_DomainProfile.Initialize(AppPath, Me.ErrorLogFileName, "")
        m_DomainProfile.GetProfileType(m_ProfileName, m_eProfileType)

        tvwEnterprise.ImageList = img16by16

        ' The root has an empty key and the "net" image from img16by16; every domain node is
        ' attached below it.
        xNode = tvwEnterprise.Nodes.Add("", "Enterprise", "net", "net")
        xNode.ForeColor = System.Drawing.SystemColors.Highlight
Form_Exit:
        Exit Sub
Form_Error:
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, sMODULE_NAME, sPROCEDURE_NAME, Nothing)
        End If
        Resume Form_Exit
    End Sub

    ''' <summary>
    ''' Adds one child under oParentNode per name in oList, keyed by the lower-cased name and shown
    ''' upper-cased: "Corp" gets key "corp" and text "CORP". Nothing is added when bIsADomain is
    ''' False or oList is Nothing.
    ''' </summary>
    Private Sub FillTreeViewWithNodes(ByRef oList As List(Of String), ByVal oParentNode As TreeNode, ByVal bIsADomain As Boolean, ByVal strDefaultImageKey As String)
        On Error GoTo Form_Error
        Const sPROCEDURE_NAME As String = "FillTreeViewWithNodes"
        Dim xNode, xSelectedNode As System.Windows.Forms.TreeNode
        xNode = Nothing
        xSelectedNode = Nothing
        Dim xString As String
        Call NTFSManagerCommon.mGlob.LockWindowUpdate(Handle.ToInt32)
        If bIsADomain Then
            If Not IsNothing(oList) Then
                Dim oName As String
                For Each xString In oList
                    oName = xString
                    xNode = oParentNode.Nodes.Add(LCase(oName), UCase(oName), strDefaultImageKey, strDefaultImageKey)
                Next
            End If
        End If
Form_Exit:
        ' Errors are ignored from here so the window unlock always runs, even when reached from
        ' the error handler.
        On Error Resume Next
        Call NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        Exit Sub
Form_Error:
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, sMODULE_NAME, sPROCEDURE_NAME, Nothing)
        End If
        Resume Form_Exit
    End Sub

    ''' <summary>
    ''' Must be set before the form loads, since Load uses it for the title and the profile lookups.
    ''' </summary>
    Public Property ProfileName() As String
        Get
            Return m_ProfileName
        End Get
        Set(ByVal Value As String)
            m_ProfileName = Value
        End Set
    End Property

    Public Property ErrorLogFileName() As String
        Get
            Return m_strErrorLogFileName
        End Get
        Set(ByVal Value As String)
            m_strErrorLogFileName = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return m_appPath
        End Get
        Set(ByVal Value As String)
            m_appPath = Value
        End Set
    End Property
End Class
End Namespace
