' Previews a scan profile as a lazily filled tree: an "Enterprise" root, one node per domain, and
' each domain's computers loaded only when that node is first expanded. The caller must pass a
' ScanProfile through ProfileObject and set ProfileName before showing the form, because Load
' reads the profile type from it. The first Activated event adds each domain with a "Searching for
' computers..." placeholder child. AfterExpand spots that placeholder by its "torch" image and
' calls PrepareComputerList, which fetches the computers and replaces the placeholder through
' FillTreeViewWithNodes.
Imports NTFSManagerDomainScanner

Namespace ShareSelection
Class ScanProfilePreviewForm
	Inherits System.Windows.Forms.Form
	Private m_ProfileName As String
	''' <summary>
	''' Not created here; it must be supplied through ProfileObject before Load, or each profile
	''' call raises an error that goes to the handler.
	''' </summary>
	Private m_ScanProfile As ScanProfile
	
	Private m_bIsLoaded As Boolean
	Private m_strErrorLogFileName As String
	Private m_appPath As String
	Private m_eProfileType As ScanProfile.ScanProfileTypeEnum
	''' <summary>
	''' Stays 0 unless GetProfileSettings runs for a generic OS filter profile; it is passed along
	''' when a domain is expanded.
	''' </summary>
	Private m_eScanMultiType As Integer
	
	Private Const sMODULE_NAME As String = "frmPreviewProfile"
	
    Private Sub CmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmPreviewProfile_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error GoTo Form_Error
        Dim oDomainList, oWorkstationList As Object
        Const sPROCEDURE_NAME As String = "Form_Activate"

        ' Runs once: the flag is set before the fetch, so a failed fetch is not repeated when the
        ' form is reactivated.
        If Not m_bIsLoaded Then
            Me.Refresh()
            m_bIsLoaded = True
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If Not m_eProfileType = ScanProfile.ScanProfileTypeEnum.spTypeUnknown Then
                ' Only the two generic OS filter profile types read their settings here, with
                ' m_eProfileType and m_eScanMultiType passed in.
                If m_eProfileType = _
                    ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithDomains Or _
                    m_eProfileType = ScanProfile.ScanProfileTypeEnum.spTypeGenericOSFilterWithoutDomains Then
                    m_ScanProfile.GetProfileSettings(m_ProfileName, m_eProfileType, m_eScanMultiType, "Nothing")
                End If

                ' The workstation list fetched here is not used; computers are read per domain
                ' when a domain is expanded.
                If m_ScanProfile.GetProfileDomainList(m_ProfileName, oDomainList, oWorkstationList) Then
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
        If Not IsNothing(oDomainList) Then
            oDomainList = Nothing
        End If
        Exit Sub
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
        m_ScanProfile.GetProfileType(m_ProfileName, m_eProfileType)

        tvwEnterprise.ImageList = img16by16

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

    Private Sub FillTreeViewWithNodes(ByRef oList As Object, ByVal oParentNode As TreeNode, ByVal bIsADomain As Boolean, ByVal strDefaultImageKey As String)
        On Error GoTo Form_Error

        Const sPROCEDURE_NAME As String = "FillTreeViewWithNodes"

        Dim xNode, xSelectedNode As System.Windows.Forms.TreeNode
        Dim iPos As Short
        Dim iList As Integer
        Dim strComputerName, xString As String
        Dim xName As String

        xNode = Nothing
        xSelectedNode = Nothing
        Call NTFSManagerCommon.mGlob.LockWindowUpdate(Handle.ToInt32)
        If bIsADomain Then
            If Not IsNothing(oList) Then
                ' oList is late-bound; UBound of a zero-length array is -1, so such a list adds
                ' nothing.
                For iList = 0 To UBound(oList)
                    xString = oList(iList)
                    xNode = oParentNode.Nodes.Add(LCase(xString), UCase(xString), strDefaultImageKey, strDefaultImageKey)
                    ' The placeholder gives each domain an expand button and marks it as not yet
                    ' loaded for tvwEnterprise_AfterExpand.
                    xNode.Nodes.Add("", "Searching for computers...", "torch", "torch")
                Next
            End If
        Else
            If Not IsNothing(oList) Then
                ' The placeholder is removed first, so the first child no longer carries the torch
                ' image and later expansions do not fetch again.
                oParentNode.Nodes.Remove(oParentNode.FirstNode)
                For iList = 0 To UBound(oList)
                    strComputerName = oList(iList)
                    ' The text shows only the part after the first backslash, while the key keeps
                    ' the full name. For example, "CORP\pc01" gives iPos 5, text "PC01" and key
                    ' "corp\pc01"; names without a backslash are shown whole.
                    iPos = InStr(1, strComputerName, "\")
                    If iPos Then
                        xName = Mid(strComputerName, iPos + 1)
                    Else
                        xName = strComputerName
                    End If
                    xNode = oParentNode.Nodes.Add(LCase(strComputerName), UCase(xName), strDefaultImageKey, strDefaultImageKey)
                    xNode.SelectedImageKey = "greencomputersel"
                Next
            Else
                ' With no list, the placeholder is kept but relabelled and given error images,
                ' which also stops AfterExpand from fetching again.
                oParentNode.FirstNode.Text = "No Workstations/Servers found."
                oParentNode.FirstNode.ImageKey = "computererror"
                oParentNode.FirstNode.SelectedImageKey = "computererror"
                oParentNode.ImageKey = "domainerror"
                oParentNode.SelectedImageKey = "domainerror"
            End If
        End If
Form_Exit:
        On Error Resume Next
        Call NTFSManagerCommon.mGlob.LockWindowUpdate(0)
        Exit Sub
Form_Error:
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, sMODULE_NAME, sPROCEDURE_NAME, Nothing)
        End If
        Resume Form_Exit
    End Sub

    Private Sub tvwEnterprise_AfterExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim nodExpanded As System.Windows.Forms.TreeNode

        nodExpanded = eventArgs.Node
        ' Only a node whose first child still has the "torch" image triggers a lookup; the root
        ' and already loaded domains are skipped.
        If nodExpanded.GetNodeCount(False) > 0 Then
            If nodExpanded.FirstNode.ImageKey = "torch" Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' Processes pending window messages, such as the expand repaint and cursor change,
                ' before the lookup blocks the UI thread.
                Application.DoEvents()
                PrepareComputerList(m_ProfileName, m_eScanMultiType, m_eProfileType, nodExpanded)
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fetches the computers for the domain named by oParentNode's text and passes them to
    ''' FillTreeViewWithNodes; it does nothing for a blank profile name or a Nothing node.
    ''' </summary>
    Private Sub PrepareComputerList(ByVal strProfile As String, ByVal iScanMultiType As Integer, ByVal eProfileType As ScanProfile.ScanProfileTypeEnum, ByRef oParentNode As TreeNode)
        On Error GoTo Form_Error

        Const sPROCEDURE_NAME As String = "PrepareComputerList"

        Dim strDomain As String
        Dim oWorkstationList As Object
        Dim oIPAddressList As Object

        oWorkstationList = Nothing
        oIPAddressList = Nothing

        If Not NTFSManagerCommon.mGlob.ISEmpty(Trim(strProfile)) Then
            If Not oParentNode Is Nothing Then
                ' The domain name comes from the displayed text, which FillTreeViewWithNodes
                ' upper-cased.
                strDomain = oParentNode.Text
                ' Imported IP address list profiles read their entries with the IP address info
                ' kind; all other types use GetProfileComputerList.
                If Not eProfileType = ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList Then
                    m_ScanProfile.GetProfileComputerList(strProfile, strDomain, oWorkstationList, oIPAddressList)
                Else
                    m_ScanProfile.GetProfileIPAddressList(strProfile, strDomain, oWorkstationList, oIPAddressList, ScanProfileConstants.AddressInfoKind.SP_ADDL_INFO_IPADDRESS)
                End If
                ' False selects computer mode, which replaces the placeholder; whatever
                ' oWorkstationList holds after the call, even Nothing, is used.
                FillTreeViewWithNodes(oWorkstationList, oParentNode, False, "greencomputer")
            End If
        End If

Form_Exit:
        If Not IsNothing(oWorkstationList) Then
            oWorkstationList = Nothing
        End If
        Exit Sub

Form_Error:
        If Not NTFSManagerCommon.mGlob.ISEmpty(m_strErrorLogFileName) Then
            WriteToLogFile(m_strErrorLogFileName, Err.Number, Err.Description, sMODULE_NAME, sPROCEDURE_NAME, Nothing)
        End If
        Resume Form_Exit
    End Sub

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

    ''' <summary>
    ''' Write-only: the form keeps the caller's ScanProfile and never creates its own.
    ''' </summary>
    Public WriteOnly Property ProfileObject() As ScanProfile
        Set(ByVal value As ScanProfile)
            m_ScanProfile = value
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
