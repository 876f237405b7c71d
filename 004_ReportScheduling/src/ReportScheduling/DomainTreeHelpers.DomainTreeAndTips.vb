' Builds the "Domains" branch of a report-scheduling TreeView from the stored domain list, and
' holds smaller helpers for the same screens: profile tips, SID-to-name lookup, share-profile
' combo loading, modal permission-detail dialogs and account-name checks.
' ADConnectionManager.BackEndDatabase is the shared switch that picks either an MDB file or a
' per-computer SQL store for every database step in PopulateDomainTree. When that store has no
' domains yet, an ARKInfo component fills it before the rows are read back into tree nodes. Errors
' are sent to WriteToLog and do not reach the caller.
Option Strict Off
Option Explicit On
Imports System
Imports Microsoft.VisualBasic.PowerPacks


Imports Microsoft.Win32
Imports System.Security.AccessControl

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO.Directory
Imports System.Security.Permissions
Imports System.Security.Principal

Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Compatibility
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSManagerCommon
Imports NTFSManagerAnalyser
Imports NTFSManagerDynamicAccessControl
Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Reads every domain row and adds it once to the tree, keyed and labelled by its "Domain Name"
    ''' field. The result is set to True before any work and is not changed afterward. blnAddInTree
    ''' chooses between rebuilding the stored lists and only reading them back. blnDirectorySkiped
    ''' and blnIsTopInheritanceTree choose where the nodes go.
    ''' </summary>
    Private Function PopulateDomainTree(ByRef objTV As TreeView, ByRef blnDirectorySkiped As Boolean, ByRef blnIsTopInheritanceTree As Boolean, ByRef strTopRootNodeKey As String, ByRef blnAddInTree As Boolean) As Boolean


        ' Any runtime error jumps to Errhandler, which logs it and resumes at L0 so the recordset
        ' and connection are still closed.
        On Error GoTo Errhandler


        Dim rs As Object
        Dim dbConnt As Object

        ' Both variables start as new, detached nodes, so they refer to a node even on iterations
        ' where nothing is added to the tree.
        Dim tmpNode, tmpNode1 As New TreeNode
        Dim ret As Boolean
        Dim blnRS As Boolean
        Dim strDomainQuery As String = String.Empty
        Dim conSql As Object = Nothing
        Dim rsSql As Object = Nothing


        ret = False
        blnRS = False
        PopulateDomainTree = True
        ' On a rebuild, the domain and server tables are emptied first, so the HasData check below
        ' finds no rows and the list is fetched again.
        If blnAddInTree = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                Zap("tblDomains", CurrentPath("NTFSManagerMain.lst", True), "")
                Zap("tblServers", CurrentPath("NTFSManagerMain.lst", True), "")
                strDomainQuery = NTFS_MDB_DOMAIN_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                ' SQL tables live in a database named after this machine, for example
                ' "NTFSSecurityManager-PC01" on a computer called PC01.
                ZapSQLTable("[MainDBtblDomains]", "NTFSSecurityManager-" & My.Computer.Name, "")
                ZapSQLTable("[MainDBtblServers]", "NTFSSecurityManager-" & My.Computer.Name, "")
                strDomainQuery = "Select * from [MainDBtblDomains]"
            End If
        Else
            ' Without a rebuild, only the query is chosen and the stored rows are reused as they
            ' are.
            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                strDomainQuery = NTFS_MDB_DOMAIN_QUERY
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
                    strDomainQuery = "Select * from [MainDBtblDomains]"
            End If
        End If


        ' HasData gets the query plus the SQL database name or the MDB path, depending on the back
        ' end. An empty result triggers a fresh domain fetch.
        If Not HasData(strDomainQuery, IIf(ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL, "NTFSSecurityManager-" & My.Computer.Name, CurrentPath("NTFSManagerMain.lst", True))) Then
            ' The refresh time is stamped only when the tree's top key is "greencomputer".
            If strTopRootNodeKey = "greencomputer" Then
                TreeLastRefreshed = Now
            End If

            ' ARKInfo is created late-bound by ProgID, so its members are resolved at run time and
            ' a missing registration raises an error that Errhandler catches.
            Dim objARK_Report As Object = CreateObject("NTFSManagerSupport.ARKInfo")
            objARK_Report.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                objARK_Report.IsMDB = True
            Else
                objARK_Report.IsMDB = False
                ' The "where 1=2" query returns no rows but carries the table's columns, and it is
                ' handed to ARKInfo as rsSQLConnct. If it cannot be opened, the function leaves at
                ' once with its True result.
                If GetSQLRecordSet(rsSql, conSql, "NTFSSecurityManager-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") = False Then
                    Exit Function
                Else
                    objARK_Report.rsSQLConnct = rsSql
                End If
            End If


            ' GetDomainList writes the fetched domains into the store selected above before this
            ' function reads them.
            objARK_Report.GetDomainList(CurrentPath("NTFSManagerMain.lst", True))
            ' The SQL recordset and connection used only for the fetch are closed here, before the
            ' main connection is opened.
            If ADConnectionManager.BackEndDatabase <> mGlob.DatabaseOption.MDB Then
                CloseRecordsetEx(rsSql)
                CloseDBConnectionEx(conSql)
            End If
            objARK_Report = Nothing
        End If


        dbConnt = CreateObject("ADODB.Connection")
        rs = CreateObject("ADODB.Recordset")


        ' Both back ends read the same domain table, through different open helpers:
        ' OpenConnection and OpenRecordSet for MDB, the Ex variants for SQL.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            dbConnt = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")

            ret = OpenConnection(dbConnt, StartupHelpers.GObj_DataHandler.DbName("DomainList"))
            If ret Then
                blnRS = OpenRecordSet(rs, NTFS_MDB_DOMAIN_QUERY, dbConnt, CursorType.adOpenForwardOnly, LockType.adLockReadOnly)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            ret = OpenDBConnectionEx(dbConnt, StartupHelpers.GObj_DataHandler.SingleSQLDbName("DomainList"))
            If ret Then
                blnRS = OpenRecordsetEx(dbConnt, rs, "Select * from [MainDBtblDomains]")
            End If
        End If


        If ret Then
            If blnRS Then
                ' Rows are read forward once. A row whose domain key already exists adds nothing,
                ' so repeated names give a single node.
                Do While Not rs.EOF
                    ' Three layouts follow: Slash header under the first root with domains beside
                    ' it, Slash header at top level with domains under it, or, when no directory
                    ' was skipped, the same top-level layout.
                    If blnDirectorySkiped Then
                        If blnIsTopInheritanceTree Then
                            If Not objTV.Nodes.Item(0).Nodes.ContainsKey("Slash") Then

                                ' The "Slash" key marks the bold "Domains" header node. It is
                                ' created only once per tree, because of the ContainsKey test
                                ' above.
                                tmpNode1 = objTV.Nodes.Item(0).Nodes.Add("Slash", "Domains", strTopRootNodeKey, strTopRootNodeKey)
                                tmpNode1.ImageKey = "dots"
                                tmpNode1.SelectedImageKey = "dots"
                                tmpNode1.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                With tmpNode1
                                    .Text = .Text & String.Empty
                                End With
                            End If
                            If (objTV.Nodes(0).Nodes.ContainsKey("Slash")) Then
                                ' In this layout, each domain is added to the first root's
                                ' children, next to the "Slash" header rather than beneath it.
                                If (objTV.Nodes(0).Nodes.ContainsKey(rs.Fields("Domain Name").Value)) Then
                                Else
                                    tmpNode = objTV.Nodes.Item(0).Nodes.Add(rs.Fields("Domain Name").Value, rs.Fields("Domain Name").Value, strTopRootNodeKey, strTopRootNodeKey)
                                End If
                            End If
                        Else
                            ' Same header logic, but at the top level of the tree, with domains
                            ' placed under the header.
                            If Not objTV.Nodes.ContainsKey("Slash") Then

                                tmpNode1 = objTV.Nodes.Add("Slash", "Domains", strTopRootNodeKey, strTopRootNodeKey)
                                tmpNode1.ImageKey = "dots"
                                tmpNode1.SelectedImageKey = "dots"
                                tmpNode1.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                                With tmpNode1
                                    .Text = .Text & String.Empty
                                End With
                            End If
                            If (objTV.Nodes.ContainsKey("Slash")) Then
                                If (objTV.Nodes("Slash").Nodes.ContainsKey(rs.Fields("Domain Name").Value)) Then
                                Else
                                    tmpNode = objTV.Nodes("Slash").Nodes.Add(rs.Fields("Domain Name").Value, rs.Fields("Domain Name").Value, strTopRootNodeKey, strTopRootNodeKey)
                                End If
                            End If
                        End If


                    Else
                        If Not objTV.Nodes.ContainsKey("Slash") Then

                            tmpNode1 = objTV.Nodes.Add("Slash", "Domains", strTopRootNodeKey, strTopRootNodeKey)
                            tmpNode1.ImageKey = "dots"
                            tmpNode1.SelectedImageKey = "dots"
                            tmpNode1.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                            With tmpNode1
                                .Text = .Text & String.Empty
                            End With
                        End If

                        ' Here the header always exists, since it was added just above when
                        ' missing, so its children can be indexed without a further check.
                        If (objTV.Nodes("Slash").Nodes.ContainsKey(rs.Fields("Domain Name").Value)) Then
                        Else
                            tmpNode = objTV.Nodes("Slash").Nodes.Add(rs.Fields("Domain Name").Value, rs.Fields("Domain Name").Value, strTopRootNodeKey, strTopRootNodeKey)
                        End If
                    End If
                    ' When only reading, each domain gets one "Searching computers..." child with
                    ' the "torch" image. The key check stops a second copy on a repeat pass.
                    If Not blnAddInTree Then
                        If tmpNode.Nodes.ContainsKey("Searching computers...") = False Then
                            tmpNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If

                        ' On the form named frmChooseComputers, the node's Name gets a "D" prefix,
                        ' so "SALES" becomes "DSALES". Because Name is the key that ContainsKey
                        ' checks, that node is then not found under its plain domain name.
                        If objTV.FindForm().Name = "frmChooseComputers" Then
                            tmpNode.Name = "D" & tmpNode.Text
                        End If
                    Else
                        ' On a rebuild, the Name is reset to the displayed text, so key and label
                        ' match.
                        tmpNode.Name = tmpNode.Text
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
        ' Expands the "Domains" header so the domain nodes are visible.
        tmpNode1.Expand()
L0:
        ' Cleanup runs after both normal completion and errors. The SQL branch also closes the
        ' fetch objects, in case they were left open.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            CloseRecordset(rs, True)
            CloseConnection(dbConnt)
        Else
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(dbConnt)
            CloseRecordsetEx(rsSql)
            CloseDBConnectionEx(conSql)
        End If
        Exit Function

Errhandler:
        ' The log entry carries the labels "mGlob" and "GetDomainsEXWithSeperator", not this
        ' function's name, so search logs by those labels.
        Call WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainsEXWithSeperator")
        Resume L0
    End Function

    ''' <summary>
    ''' All four tip methods show the same text, title and info icon through ShowTip. They differ
    ''' only in whether the caller has a ComboBox or a ToolStripComboBox.
    ''' </summary>
    Public Sub ShowTipForComputerProfile(ByVal infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window, ByRef cbo As ComboBox)

        Call ShowTip(infotip, "To create/edit/delete a Scan Profile, click Scan Profiles Manager in the application toolbar.", Control, "NTFS Security Manager", System.Windows.Forms.ToolTipIcon.Info)
    End Sub


    Public Sub ShowTipForUserProfile(ByVal infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window, ByRef cbo As ComboBox)

        Call ShowTip(infotip, "To create/edit/delete a Scan Profile, click Scan Profiles Manager in the application toolbar.", Control, "NTFS Security Manager", System.Windows.Forms.ToolTipIcon.Info)

    End Sub
    Public Sub ShowTipForComputerProfileStrip(ByVal infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window, ByRef cbo As ToolStripComboBox)

        Call ShowTip(infotip, "To create/edit/delete a Scan Profile, click Scan Profiles Manager in the application toolbar.", Control, "NTFS Security Manager", System.Windows.Forms.ToolTipIcon.Info)
    End Sub


    Public Sub ShowTipForUserProfilestrip(ByVal infotip As System.Windows.Forms.ToolTip, ByRef Control As System.Windows.Forms.IWin32Window, ByRef cbo As ToolStripComboBox)

        Call ShowTip(infotip, "To create/edit/delete a Scan Profile, click Scan Profiles Manager in the application toolbar.", Control, "NTFS Security Manager", System.Windows.Forms.ToolTipIcon.Info)

    End Sub
    ''' <summary>
    ''' Resolves a SID to "DOMAIN\account" on the given system by calling LookupAccountSid twice.
    ''' The name is both written to username and returned. On any exception, username stays the
    ''' empty string set at the start.
    ''' </summary>
    Public Function TranslateAccountSid(ByVal sid As SecurityIdentifier, ByVal systemname As String, ByRef username As String, ByRef Type As String) As String

        Dim SIDBytes(100) As Byte
        Dim username1 As String = ""
        Dim domainName As String
        Dim accountName As String
        Dim cbDomainName As Integer
        Dim cbAccount As Integer
        Dim sidType As Long
        Dim Result As Long
        Result = 0
        accountName = String.Empty
        domainName = String.Empty
        cbAccount = 0
        cbDomainName = 0


        Try
            username = ""
            ' The SID's binary form is copied into a 101-byte buffer at offset 0.
            sid.GetBinaryForm(SIDBytes, 0)

            ' The first call passes empty strings and zero lengths. It serves only to fill
            ' cbAccount and cbDomainName with the sizes the second call needs.
            Result = NTFSManagerDataCom.ADObjectEnumeration.LookupAccountSid(systemname, SIDBytes, accountName, cbAccount, domainName, cbDomainName, sidType)

            ' The buffers are padded with spaces to the reported length plus one, so the second
            ' call has room for the names.
            accountName = StrDup((cbAccount + 1), " ")
            domainName = StrDup((cbDomainName + 1), " ")

            Result = NTFSManagerDataCom.ADObjectEnumeration.LookupAccountSid(systemname, SIDBytes, accountName, cbAccount, domainName, cbDomainName, sidType)

            ' Only the reported lengths are kept, which drops the padding. If both lookups give
            ' zero lengths, the result is just "\".
            username1 = domainName.Substring(0, cbDomainName) & "\" & accountName.Substring(0, cbAccount)
            ' A missing domain gives a leading backslash, so "\Everyone" becomes "Everyone", and a
            ' lone "\" becomes empty.
            If username1.StartsWith("\") Then
                username1 = Trim(username1.Replace("\", ""))
            End If
            ' An empty name, as in the all-zero-length case, is reported as "Unknown Account".
            If String.IsNullOrEmpty(username1) Then
                username = "Unknown Account"
            Else
                username = username1
            End If
        Catch ex As Exception
            username1 = ""
        Finally
            accountName = Nothing
            domainName = Nothing
        End Try

        Return username
    End Function
    ''' <summary>
    ''' Refills the combo with a "--Select a Profile--" entry plus the saved names, or with the
    ''' EMPTY_PROFILE entry alone when none are found. A wait cursor is shown meanwhile.
    ''' </summary>
    Public Sub LoadSavedShareProfiles(ByRef objComboBox As ComboBox)
        Dim colSavedProfiles As New List(Of String)
        Cursor.Current = Cursors.WaitCursor
        Dim strProfile As String
        Try

            objComboBox.Items.Clear()
            ' GetSavedShareProfiles returns True only when at least one name was found, so the
            ' count test below always passes in this branch.
            If GetSavedShareProfiles(colSavedProfiles) Then
                ' The placeholder is a VB6.ListBoxItem with data -1, while the real profiles are
                ' plain strings. Code reading the selection must handle both kinds.
                objComboBox.Items.Add(New VB6.ListBoxItem("--Select a Profile--", -1))
                If colSavedProfiles.Count > 0 Then
                    For Each strProfile In colSavedProfiles
                        objComboBox.Items.Add(strProfile)
                    Next
                End If

            Else
                objComboBox.Items.Add(New VB6.ListBoxItem(EMPTY_PROFILE, -1))
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "LoadSavedShareProfiles")
        Finally
            ' Index 0 is always the placeholder or the empty entry, so the combo opens with no
            ' real profile chosen.
            If objComboBox.Items.Count > 0 Then
                objComboBox.SelectedIndex = 0
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the caller's list with the saved share-profile names read by ShareProfile from the
    ''' application folder. It returns True only if the list ends up non-empty.
    ''' </summary>
    Public Function GetSavedShareProfiles(ByRef lstAccountProfiles As List(Of String)) As Boolean
        Dim objProfile As NTFSManagerDomainScanner.ShareProfile
        GetSavedShareProfiles = False
        Try

            objProfile = New NTFSManagerDomainScanner.ShareProfile
            ' The list is cleared first, so old entries never survive. On an exception, the
            ' function returns False and the list may hold only some names.
            lstAccountProfiles.Clear()
            objProfile.AppPath = CurrentPath("", False)
            objProfile.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            objProfile.GetSavedShareProfile(lstAccountProfiles)
            If lstAccountProfiles.Count > 0 Then
                GetSavedShareProfiles = True
            Else
                GetSavedShareProfiles = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedshareProfiles")
        End Try
    End Function
    ''' <summary>
    ''' Fills dctShareAccount with the shares saved under ProfileName and returns whatever
    ''' GetProfileDetails reports. Errors give False.
    ''' </summary>
    Public Function GetSavedShareFolders(ByVal ProfileName As String, ByRef dctShareAccount As List(Of ShareDomainWrapper)) As Boolean
        GetSavedShareFolders = False
        Dim objProfile As New NTFSManagerDomainScanner.ShareProfile
        Try

            objProfile.AppPath = CurrentPath("", False)
            objProfile.ErrorLogFileName = CurrentPath("NTFSSecurityManagerErrorLog.Log", True)
            If (objProfile.GetProfileDetails(ProfileName, dctShareAccount)) Then
                GetSavedShareFolders = True
            End If
        Catch ex As Exception
            ' The log label "GetSavedUserAccounts" differs from the method name.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "GetSavedUserAccounts")
        End Try
    End Function
    ''' <summary>
    ''' Each Load...Detail method opens a new SearchSettingsForm, passes the applied-task details to
    ''' it, shows its log button and blocks until the user closes the modal dialog.
    ''' </summary>
    Public Sub LoadAppliedApplyCAPDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal SelectedOptions As List(Of String), ByVal Reportname As String)
        Try
            Dim f As New SearchSettingsForm()
            f.LoadAppliedpermissionDetailsforApplyCAP(Managertask, pathlst, policyname, SelectedOptions, Reportname)
            f.ViewLogButton.Visible = True
            f.ShowDialog()
            f = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CmdDetails_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The three Boolean flags and IncludeFiles go unchanged to
    ''' LoadAppliedpermissionDetailsforRevokeCAP, in that order.
    ''' </summary>
    Public Sub LoadAppliedRevokeCAPDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal RevokeCAP As Boolean, RevokeSpecifiedCAP As Boolean, Applymode As Boolean, ByVal IncludeFiles As Boolean, ByVal Reportname As String)
        Try
            Dim f As New SearchSettingsForm()
            f.LoadAppliedpermissionDetailsforRevokeCAP(Managertask, pathlst, policyname, RevokeCAP, RevokeSpecifiedCAP, Applymode, IncludeFiles, Reportname)
            f.ViewLogButton.Visible = True
            f.ShowDialog()
            f = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CmdDetails_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Errors here are logged under "CmdDetails_Click", the same label the two methods above use.
    ''' </summary>
    Public Sub LoadAppliedGrantpermissionsDetail(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal selectedAccountlist As List(Of String), ByVal permissions As List(Of String), ByVal ACEtype As String, ByVal Applyontotype As String, ByVal Reportname As String)
        Try
            Dim f As New SearchSettingsForm()
            f.LoadAppliedpermissionDetailsforGrant(Managertask, pathlst, selectedAccountlist, permissions, ACEtype, Applyontotype, Reportname)
            f.ViewLogButton.Visible = True
            f.ShowDialog()
            f = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "CmdDetails_Click")
        End Try
    End Sub


    Public Function EmailReportViewerDataEXUpdated(ByRef grd As DataGridView, ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean

    End Function
    ''' <summary>
    ''' Accepts well-known SIDs outright. Other names must be one "domain\account" pair: a backslash
    ''' neither first nor last, no space beside it, an account part other than ".", no invalid
    ''' characters, and domain different from account. For example, "SALES\jdoe" passes, while
    ''' "SALES\a\b" and "BUILTIN\." fail.
    ''' </summary>
    Public Function IsValidAccountNameForPermissionReport(ByVal strAccountName As String) As Boolean
        Try
            Dim Ret As Boolean
            Dim strDomain As String
            Dim strAccount As String
            Dim domainspace As Short
            Dim trimaccountname As String
            Ret = False
            trimaccountname = Trim(strAccountName)

            ' The well-known check gets the untrimmed name, while the checks below use the trimmed
            ' copy.
            If IsWellKnownSID(strAccountName) = False Then
                ' domainspace is a Short, so a backslash beyond index 32767 overflows; the Catch
                ' then returns False.
                domainspace = trimaccountname.IndexOf("\")

                ' A backslash at index 0 (no domain) or at the last index (no account) is
                ' rejected, and so is a name with no backslash at all, which gives -1.
                If Not String.IsNullOrEmpty(trimaccountname) AndAlso domainspace > 0 AndAlso domainspace <> trimaccountname.Length - 1 Then
                    strDomain = trimaccountname.Substring(0, domainspace)
                    strAccount = trimaccountname.Substring(domainspace + 1)
                    ' "SALES \jdoe" and "SALES\ jdoe" fail here, because a space touches the
                    ' separator.
                    If strDomain.EndsWith(Space(1)) = False AndAlso strAccount.StartsWith(Space(1)) = False Then
                        strAccount = Trim(strDomain) & "\" & Trim(strAccount)
                        ' The first and last backslash coincide only when there is exactly one, so
                        ' names with extra levels are rejected.
                        If strAccount.IndexOf("\") = strAccount.LastIndexOf("\") Then
                            If strAccount.Substring(strAccount.IndexOf("\") + 1) <> "." Then
                                If HasInvalidAccountNameChars(strAccount) = False Then

                                    ' With a single backslash, this compares the domain with the
                                    ' account. Equal pairs such as "Application Pools\Application
                                    ' Pools" leave Ret False.
                                    If Mid(strAccount, 1, InStr(1, strAccount, "\") - 1) = Mid(strAccount, InStrRev(strAccount, "\") + 1) Then
                                        'Application Pools\Application Pools
                                    Else
                                        Ret = True

                                    End If

                                Else

                                End If
                            End If
                        End If
                    End If

                End If
            Else
                Ret = True
            End If
            Return Ret
        Catch ex As Exception
            ' Any exception, including the Short overflow, is logged and treated as an invalid
            ' name.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-mGlob", "IsValidAccountName")
            Return False
        End Try
    End Function
End Module
End Namespace
