' Fills Windows Forms tree views and tool strip combo boxes for the enterprise computer and
' account profile views. GetComputersInDomainForEnterPrise reads one domain's host names from an
' Access (MDB) file or a SQL back end, chosen by ADConnectionManager.BackEndDatabase. When HasData
' returns False for that domain, it first asks a late-bound ARKInfo component to gather the
' computers, then adds one tree node per host. FillTreeWithDomainsEXWithSeperator freezes
' painting, optionally adds a root node, and passes domain enumeration on according to
' EnumerationMode. The profile routines reload a combo with saved profiles and, after creating a
' new one, reselect it by its exact name.
Imports NTFSManagerAnalyser
Imports VssLic.ModTimeTrial
Imports Microsoft.Win32
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports System.Deployment.Application
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Management
Imports Pelvera.NTFSManager
Imports System.Runtime.InteropServices
Imports NTFSManagerCommon
Imports NTFSManagerCommon.mGlob

Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' The result is set to True before any database work and nothing later sets it to False, so it
    ''' does not show whether any hosts were found.
    ''' </summary>
    Public Function GetComputersInDomainForEnterPrise(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, _
                                                 Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean

    ' Any runtime error jumps to L1, which logs it and resumes at L0, so the recordsets and
    ' connections are closed on both paths.
    On Error GoTo L1

    Dim bolResult As Boolean
    Dim objADOConn As Object = Nothing
    Dim objADORecSet As Object = Nothing
    Dim i As Short

    Dim objCurrentNode As System.Windows.Forms.TreeNode

    Dim dbConnection As Object, rsSQLConnct As Object
    Dim bolIsformatted As Boolean
    Dim strDomainName As String
    Dim ComputerList As String = String.Empty
    dbConnection = Nothing : rsSQLConnct = Nothing : bolResult = False : bolIsformatted = False


    ' In root mode with a domain node, the node's text names the domain. Otherwise the optional
    ' parameter is used, and it defaults to an empty string.
    If ABWithRoot And (Not ANodeDomain Is Nothing) Then

        strDomainName = ANodeDomain.Text

    Else

        strDomainName = AStr_DomainName
    End If

    GetComputersInDomainForEnterPrise = True
    ' If the back end is neither MDB nor SQL, ComputerList stays empty and only the WHERE clause
    ' is passed to HasData.
    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        ComputerList = NTFS_MDB_COMPUTER_QUERY

    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
        ComputerList = "Select * from [MainDBtblServers]"
    End If

    ' Single quotes are doubled so the domain stays inside the SQL literal; for example ab'c
    ' becomes ab''c. The second argument is the MDB file path for MDB, or a connection name built
    ' from the machine name for SQL.
    If Not HasData(ComputerList & " where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'" _
                   , IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB, _
                    NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), "NTFSSecurityManager-" & My.Computer.Name)) Then

        Dim arkObj As Object = CreateObject("NTFSManagerSupport.ARKInfo")
        arkObj.ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)

        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            arkObj.IsMDB = True
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            arkObj.IsMDB = False
            ' WHERE 1=2 matches no rows, so ARKInfo gets a recordset with the table's columns and
            ' no data. If it cannot be opened, the function exits with its result already True and
            ' the tree unchanged.
            If Not GetSQLRecordSet(dbConnection, rsSQLConnct, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblServers] where 1=2") Then Exit Function
            arkObj.rsSQLConnct = rsSQLConnct
        End If

        arkObj.GetComputersInDomain(strDomainName, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True), 0)
        ' The SQL objects used for gathering are closed here once ARKInfo returns; L0 closes them
        ' again.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            CloseRecordsetEx(rsSQLConnct)
            CloseDBConnectionEx(dbConnection)
        End If
        arkObj = Nothing
    End If


    ' The data is reopened for reading after any gathering, forward-only and read-only, because
    ' each row is read once in order.
    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        objADOConn = CreateObject("ADODB.Connection")
        objADORecSet = CreateObject("ADODB.Recordset")
        OpenConnection(objADOConn, NTFSManagerCommon.mGlob.CurrentPath("NTFSManagerMain.lst", True))

        OpenRecordSet(objADORecSet, "Select * from tblServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", objADOConn, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
    ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
        If OpenDBConnectionEx(objADOConn, "NTFSSecurityManager-" & My.Computer.Name) Then
            OpenRecordsetEx(objADOConn, objADORecSet, "Select * from [MainDBtblServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")
        End If
    End If


    i = 0

    If ABWithRoot And (Not ANodeDomain Is Nothing) Then
        ' EOF right after opening means the domain has no hosts. The first child is relabelled as
        ' an error entry, so the domain node must already have at least one child.
        If objADORecSet.EOF Then
            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
            ANodeDomain.ImageKey = "domainerror"
            ANodeDomain.FirstNode.ImageKey = "computererror"
            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
        Else
            ' The first child is removed before the hosts are added under the domain node.
            ANodeDomain.Nodes(0).Remove()

            Do While Not objADORecSet.EOF
                ' The node key is "D", the domain, a backslash and the host. For domain CORP and
                ' host PC01 the key is "DCORP\PC01" and the text is "PC01".
                objCurrentNode = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & objADORecSet("Host Name").value _
                                                       , objADORecSet("Host Name").value, AStr_SelPict, AStr_SelPict)

                If ABWithSelectedPicture Then
                    objCurrentNode.SelectedImageKey = "greencomputersel"
                End If

                objADORecSet.MoveNext()

            Loop
        End If
    Else
        ' Without a root, the whole tree is cleared and the hosts become top-level nodes.
        ATree.Nodes.Clear()
        If objADORecSet.EOF Then
            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
        Else
            Do While Not objADORecSet.EOF
                objCurrentNode = ATree.Nodes.Add("D" & strDomainName & "\" & objADORecSet("Host Name").Value, objADORecSet("Host Name").Value, _
                                                 AStr_SelPict, AStr_SelPict)

                If ABWithSelectedPicture Then
                    objCurrentNode.SelectedImageKey = "greencomputersel"
                End If


                objADORecSet.MoveNext()
            Loop
        End If

    End If

' Cleanup for both back ends. The SQL branch also closes the gathering connection, which is
' Nothing when no gathering took place.
L0:
    If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
        CloseRecordset(objADORecSet, True)
        CloseConnection(objADOConn)
    Else
        CloseRecordsetEx(objADORecSet)
        CloseDBConnectionEx(objADOConn)
        CloseRecordsetEx(rsSQLConnct)
        CloseDBConnectionEx(dbConnection)

    End If
    Exit Function

L1:

    WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainForEnterprise")

    Resume L0

End Function

''' <summary>
''' The first lookup stores UserName and IsLocal on the object, and the second call receives that
''' user name to find the password, so their order matters. On an error the partly filled object is
''' still returned.
''' </summary>
Public Function GetComputerDomainNameUserNamePasswordList(ByVal ServerName As String, ByVal Handle As Integer, _
                                                           ByVal strDomainName As String) As DomainUserNameandPasswordInfo

    Dim strUserName, strPasswd As String
    strUserName = String.Empty : strPasswd = String.Empty


    Dim objDomainUserNameandPasswordInfo As New DomainUserNameandPasswordInfo()


    Try

        objDomainUserNameandPasswordInfo.ServerName = ServerName

        objDomainUserNameandPasswordInfo.DomainName = strDomainName

        ADConnectionManager.FindUserNameFromConnectionTable(objDomainUserNameandPasswordInfo.DomainName, _
                                objDomainUserNameandPasswordInfo.UserName, objDomainUserNameandPasswordInfo.IsLocal)

        ADConnectionManager.FindCredentailsOfConnectionManager(objDomainUserNameandPasswordInfo.DomainName, _
                                objDomainUserNameandPasswordInfo.UserName, objDomainUserNameandPasswordInfo.Password)

    Catch ex As Exception
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetComputerDomainNameUserNamePasswordList")

    End Try

    Return objDomainUserNameandPasswordInfo

End Function

Public Sub FillTreeWithDomainsEXWithSeperator(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, _
                             Optional ByRef ABWithRoot As Boolean = True, _
                             Optional ByRef AStr_SelPict As String = "computers", _
                             Optional ByRef AB_Forced As Boolean = False)

    Dim objRootNode As TreeNode = Nothing

    ' LockWindowUpdate stops the form from repainting until LockWindowUpdate(0) at the end, and
    ' Processing stays True while nodes are added.
    Cursor.Current = Cursors.WaitCursor
    ATTreeView.Refresh()
    LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32())
    Processing = True

    ' Without AB_Forced, new nodes are added alongside any nodes already in the tree.
    If AB_Forced Then ATTreeView.Nodes.Clear()
    ATTreeView.ImageList = My.Forms.MainForm.img16by16

    If ABWithRoot Then
        ' The root is relabelled "Enterprise" only on the form named frmChooseComputers, and it is
        ' shown bold in the highlight colour.
        If AddRootTreeNode(ATTreeView, StartupHelpers.GObj_DataHandler.GStr_Resource, objRootNode, "net") Then
            If ATTreeView.FindForm().Name = "frmChooseComputers" Then objRootNode.Text = "Enterprise"
            objRootNode.ForeColor = SystemColors.Highlight
            objRootNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
            objRootNode.Text &= String.Empty
        End If
    End If

    ' Mode 0 uses PopulateDomainTree and mode 1 uses Active Directory through the connection
    ' manager; any other value adds no domains.
    If ADConnectionManager.EnumerationMode = 0 Then
        PopulateDomainTree(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
    ElseIf ADConnectionManager.EnumerationMode = 1 Then
        ADConnectionManager.GetADDomainsEXWithSeperator(ATTreeView, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
    End If

    ' The root is expanded and selected only if AddRootTreeNode created it.
    If ABWithRoot Then
        If Not objRootNode Is Nothing Then
            objRootNode.Expand()
            ATTreeView.SelectedNode = objRootNode
        End If
    End If

    Processing = False
    LockWindowUpdate(0)
    Cursor.Current = Cursors.Default

End Sub

Public Sub LoadSavedAccountProfilesToolStrip(ByRef objComboBox As ToolStripComboBox)


    Dim objTempAccountProfiles As New List(Of String)
    Dim strProfileName As String
    Dim entriescount As Integer = 0
    Dim icounter As Long = 0

    Cursor.Current = Cursors.WaitCursor
    Try
        objComboBox.Items.Clear()
        ' The placeholder item carries -1, so it can be told apart from real profile names.
        objComboBox.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem("--Select a Profile--", -1))

        If GetSavedAccountProfiles(objTempAccountProfiles) Then

            If objTempAccountProfiles.Count > 0 Then

                For Each strProfileName In objTempAccountProfiles
                    objComboBox.Items.Add(strProfileName)

                Next
            End If
        End If


    Catch ex As Exception
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedAccountProfiles")

    Finally

        ' Index 0 is the placeholder whenever the clear and add above succeeded, so the combo
        ' always starts with no profile chosen.
        If objComboBox.Items.Count > 0 Then objComboBox.SelectedIndex = 0

        Cursor.Current = Cursors.Default


    End Try



End Sub

Public Sub CreateAccountProfileToolStrip(ByVal objCombo As ToolStripComboBox)
    Dim ProfileCreated As Boolean = False
    Try

        Dim objCreateNewAccountProfile As New NTFSManagerDomainScanner.UserProfile()
        objCreateNewAccountProfile.AppPath = NTFSManagerCommon.mGlob.CurrentPath("", False)
        objCreateNewAccountProfile.ErrorLogFileName = NTFSManagerCommon.mGlob.CurrentPath("NTFSSecurityManagerErrorLog.Log", True)

        Dim strProfileName As String = String.Empty
        ' The new profile's name is read back from strProfileName. If it stays empty, the
        ' placeholder remains selected after the reload.
        objCreateNewAccountProfile.CreateNewAccountProfile(strProfileName)
        objCreateNewAccountProfile = Nothing

        LoadSavedAccountProfilesToolStrip(objCombo)
        If objCombo.Items.Count > 0 Then
            If Not String.IsNullOrEmpty(strProfileName) Then
                Dim objindex As Long
                ' FindStringExact returns -1 when the name is not listed, and the check below then
                ' leaves the selection alone.
                objindex = objCombo.FindStringExact(strProfileName)

                If objindex >= 0 Then
                    objCombo.SelectedIndex = CInt(objindex)
                End If

            End If
        End If



    Catch ex As Exception
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CreateAccountProfile")

    End Try

End Sub

End Module
End Namespace
