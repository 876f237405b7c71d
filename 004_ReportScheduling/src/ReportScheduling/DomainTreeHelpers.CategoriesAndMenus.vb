' Helpers that fill report-selection tree views and set the main form's popup menus and refresh
' behaviour for the active MDI child. LoadCategories and LoadCategoriesEx ask the shared
' GObj_DataHandler for the category list and build one node per category, with child nodes from a
' per-category object made by CreateObjectForARKManager. LoadFields shows the field list of one
' category, and SetMenuFor and RefreshData branch on the active child form's Name to choose menu
' states or the refresh path. The category helpers log errors and carry on with the next
' statement, and SetMenuFor skips any statement that fails.
Imports System
Imports System.Data.OleDb
Imports System.Management
Imports System.ComponentModel
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices

Imports System.Security
Imports System.Security.Cryptography
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.Common
Imports Microsoft.Win32
Imports System.Resources
Imports System.Windows.Forms
Imports Pelvera.DirectoryServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace ReportScheduling
    Partial Friend Module DomainTreeHelpers
        ''' <summary>
        ''' Name passed to CreateObjectForARKManager when LoadCategoriesEx meets the "Shares and
        ''' Resources" category.
        ''' </summary>
        Public Const RES_DB As String = "Resource"
        ''' <summary>
        ''' Right-pads or truncates the text of aInfo to exactly aiResultWidth characters. For "abc"
        ''' with width 5, the loop runs for i = 3 to 5 and appends three spaces ("abc   "), and Left
        ''' then cuts it to "abc  ". For "abcdef" with width 4, the loop does not run and the result
        ''' is "abcd".
        ''' </summary>
        Public Function Pad(ByVal aInfo As Object, ByVal aiResultWidth As Short, Optional ByVal astrAddCharacter As String = " ") As String
            Dim i As Short
            Dim astrStr As String
            Dim liLen As Short

            astrStr = aInfo

            liLen = Len(astrStr)
            For i = liLen To aiResultWidth
                astrStr = astrStr & astrAddCharacter
            Next i
            Pad = Left(astrStr, aiResultWidth)

        End Function
        ''' <summary>
        ''' Adds one top-level node per category to ATree, each with one child node per entry in
        ''' that category's Categories array. AB_ForDomain picks which category list the shared data
        ''' handler returns.
        ''' </summary>
        Public Sub LoadCategories(ByRef ATree As TreeView, ByVal AB_ForDomain As Boolean)

            ' On any error, the handler logs it and resumes at the next statement, so one failing
            ' category does not stop the rest of the tree from loading.
            On Error GoTo ErrHand
            Dim lStr_Key As String
            Dim lInt_Str As Short
            Dim lArr_Categories() As String
            Dim lInt_Fld As Short
            Dim lInt_FldEnd As Short
            Dim lObj_ARK
            Dim lObj_DataHandler As Object
            lObj_DataHandler = New NTFSManagerAnalyser.DataHandler()
            lObj_DataHandler.GStr_Path = NTFSManagerCommon.mGlob.CurrentPath("", True)


            lArr_Categories = GObj_DataHandler.ExportPlusCategories(AB_ForDomain)
            With ATree
                For lInt_Str = 0 To UBound(lArr_Categories)
                    ' The object's type name is the category name minus its last character, so a
                    ' category of "Users" asks for "User".
                    lObj_ARK = CreateObjectForARKManager(lArr_Categories(lInt_Str).Substring(0, Len(lArr_Categories(lInt_Str)) - 1))

                    ' The category string is the node key, and "SystemInfos" alone gets a
                    ' friendlier display text.
                    .Nodes.Add(lArr_Categories(lInt_Str), If(lArr_Categories(lInt_Str) = "SystemInfos", "System Info", lArr_Categories(lInt_Str)))
                    .Nodes.Item(lArr_Categories(lInt_Str)).ImageKey = "unchecked"
                    ' The same handler instance is reused for every category, so gstr_resource is
                    ' overwritten before each ARK object receives it.
                    lObj_DataHandler.gstr_resource = lArr_Categories(lInt_Str)
                    lObj_ARK.GObj_DataHandler = lObj_DataHandler
                    Dim lstrField() As String
                    lstrField = VB6.CopyArray(lObj_ARK.Categories)
                    lInt_FldEnd = UBound(lstrField)

                    For lInt_Fld = 0 To lInt_FldEnd
                        ' Child keys are category, dash, entry name, with "Installed Applications"
                        ' shortened, giving for example "SystemInfos-Installed". Other code that
                        ' looks nodes up by key depends on this format.
                        lStr_Key = lArr_Categories(lInt_Str) & "-" & IIf(lstrField(lInt_Fld) = "Installed Applications", "Installed", lstrField(lInt_Fld))
                        ' Find searches the whole tree by key and takes the first match, so
                        ' category keys need to be unique for the child to land under the right
                        ' parent.
                        .Nodes.Find(lArr_Categories(lInt_Str), True)(0).Nodes.Add(lStr_Key, lstrField(lInt_Fld))
                        .Nodes.Find(lStr_Key, True)(0).ImageKey = "unchecked"
                    Next lInt_Fld
                    lObj_ARK = Nothing
                Next lInt_Str
            End With
            Exit Sub
ErrHand:
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "LoadCategories")
            Resume Next
        End Sub


        ''' <summary>
        ''' Same build as LoadCategories, but the nodes go under RootNode instead of the tree's
        ''' root, and two categories whose names do not follow the drop-the-last-character rule are
        ''' mapped explicitly.
        ''' </summary>
        Public Sub LoadCategoriesEx(ByRef ATree As TreeView, ByRef RootNode As TreeNode, ByRef blnLoadReportsForDomain As Boolean)
            Dim lStr_Key As String
            Dim lInt_Str As Short
            Dim lArr_Categories() As String
            Dim lInt_Fld As Short
            Dim lInt_FldEnd As Short
            Dim lObj_ARK As Object
            On Error GoTo ErrHand
            Dim lObj_DataHandler As Object
            lObj_DataHandler = New NTFSManagerAnalyser.DataHandler()
            lObj_DataHandler.GStr_Path = NTFSManagerCommon.mGlob.CurrentPath("", True)
            lArr_Categories = GObj_DataHandler.ExportPlusCategories(blnLoadReportsForDomain)

            With ATree
                For lInt_Str = 0 To UBound(lArr_Categories)
                    ' "Users and Groups1" minus its last character would not name an ARK type, so
                    ' it is mapped to "User", and "Shares and Resources" is mapped to RES_DB.
                    If lArr_Categories(lInt_Str) = "Users and Groups1" Then
                        lObj_ARK = CreateObjectForARKManager("User")
                    ElseIf lArr_Categories(lInt_Str) = "Shares and Resources" Then
                        lObj_ARK = CreateObjectForARKManager(RES_DB)
                    Else
                        lObj_ARK = CreateObjectForARKManager(lArr_Categories(lInt_Str).Substring(0, Len(lArr_Categories(lInt_Str)) - 1))
                    End If
                    RootNode.Nodes.Add(lArr_Categories(lInt_Str), If(lArr_Categories(lInt_Str) = "SystemInfos", "System Info", lArr_Categories(lInt_Str)))
                    lObj_DataHandler.gstr_resource = lArr_Categories(lInt_Str)
                    lObj_ARK.GObj_DataHandler = lObj_DataHandler
                    Dim lstrField() As String
                    lstrField = VB6.CopyArray(lObj_ARK.Categories)
                    lInt_FldEnd = UBound(lstrField)

                    For lInt_Fld = 0 To lInt_FldEnd
                        lStr_Key = lArr_Categories(lInt_Str) & "-" & IIf(lstrField(lInt_Fld) = "Installed Applications", "Installed", lstrField(lInt_Fld))
                        ' Looks the parent up by key among RootNode's direct children and gives
                        ' each child the "unchecked" image for both the normal and the selected
                        ' state.
                        RootNode.Nodes(lArr_Categories(lInt_Str)).Nodes.Add(lStr_Key, lstrField(lInt_Fld), "unchecked", "unchecked")
                    Next lInt_Fld
                    lObj_ARK = Nothing
                Next lInt_Str
            End With
            Exit Sub
ErrHand:
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "LoadCategoriesEx")
            Resume Next
        End Sub
        ''' <summary>
        ''' Replaces the contents of ATree with one node per field of a single category. The field
        ''' list comes from the ARK object's Fields, a comma-separated string.
        ''' </summary>
        Public Sub LoadFields(ByRef ATree As TreeView, ByRef AStr_Category As String, ByRef AStr_Key As String)
            Dim lArr_Fields() As String
            Dim lInt_FldStart As Short
            Dim lInt_FldEnd As Short
            Dim lObj_ARK As Object
            Dim lstr_Field As String

            Dim lObj_DataHandler As Object
            lObj_DataHandler = New NTFSManagerAnalyser.DataHandler()
            lObj_DataHandler.GStr_Path = NTFSManagerCommon.mGlob.CurrentPath("", True)
            ' AStr_Category loses its last character to name the ARK type, while the handler gets
            ' the full name plus AStr_Key as its tab.
            lObj_ARK = CreateObjectForARKManager(AStr_Category.Substring(0, Len(AStr_Category) - 1))
            lObj_DataHandler.gstr_resource = AStr_Category
            lObj_DataHandler.GStr_Tab = AStr_Key
            lObj_ARK.GObj_DataHandler = lObj_DataHandler
            ' Freezes painting of the owning form and disables it while the tree is rebuilt. The
            ' matching LockWindowUpdate(0) and re-enable at the end undo both.
            LockWindowUpdate(ATree.FindForm.Handle.ToInt32)
            ATree.FindForm.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            ATree.Nodes.Clear()
            ATree.ImageList = MainForm.img16by16
            lstr_Field = lObj_ARK.Fields
            lArr_Fields = Split(lstr_Field, ",")
            lInt_FldEnd = UBound(lArr_Fields)
            For lInt_FldStart = 0 To lInt_FldEnd
                Dim lstr_FldName As String
                ' Brackets and surrounding spaces are stripped for display, so " [Last Logon]"
                ' shows as "Last Logon".
                lstr_FldName = Trim(Replace(Replace(lArr_Fields(lInt_FldStart), "[", ""), "]", ""))
                ' The key drops all spaces, for example "Users-LastLogon", while the text keeps
                ' them.
                ATree.Nodes.Add(AStr_Category & "-" & Replace(lstr_FldName, " ", ""), lstr_FldName, "unchecked")
            Next lInt_FldStart
            ATree.FindForm.Enabled = True
            Cursor.Current = Cursors.Default
            LockWindowUpdate(0)
            lObj_ARK = Nothing

            lObj_DataHandler = Nothing
        End Sub
        ''' <summary>
        ''' Shows, hides, enables or disables the main form's popup menu items and forest toolbar
        ''' buttons. AStr_Type is compared with "Main", "Tv" and "Grid", and the grid state comes
        ''' from the active MDI child. x and Y are not read.
        ''' </summary>
        Public Sub SetMenuFor(ByVal AStr_Type As String, Optional ByVal x As Single = 0, Optional ByVal Y As Single = 0)
            ' Any failing statement is skipped, including property accesses on a form that lacks
            ' the named grid.
            On Error Resume Next
            Dim lBln_HasRows As Boolean
            Dim lBln_HasColumns As Boolean
            Dim lfrm_Parent As MainForm
            lfrm_Parent = MainForm
            ' With no active child, both flags stay False, so grid-dependent items are disabled.
            If lfrm_Parent.ActiveMdiChild Is Nothing Then
                lBln_HasRows = False
                lBln_HasColumns = False
            ElseIf lfrm_Parent.ActiveMdiChild.Name = "frmPermissionsChangeHistory" Or lfrm_Parent.ActiveMdiChild.Name = "frmCAPHistory" Then
                lBln_HasRows = CObj(lfrm_Parent.ActiveMdiChild).dgvReportViewer.RowCount >= 1
                lBln_HasColumns = CObj(lfrm_Parent.ActiveMdiChild).dgvReportViewer.ColumnCount > 0
            Else
                lBln_HasRows = CObj(lfrm_Parent.ActiveMdiChild).Grd1.RowCount >= 1
                lBln_HasColumns = CObj(lfrm_Parent.ActiveMdiChild).Grd1.ColumnCount > 0
            End If
            lfrm_Parent.MnuPopupRefresh.Visible = AStr_Type <> "Main"
            ' For "Tv", Refresh stays enabled even without a grid. For other types, it needs at
            ' least one grid column.
            lfrm_Parent.MnuPopupRefresh.Enabled = IIf(AStr_Type = "Tv", True, lBln_HasColumns)
            lfrm_Parent.MnuPopupSep1.Visible = AStr_Type <> "Main"
            lfrm_Parent.MnuPopupPreview.Visible = AStr_Type = "Grid"
            lfrm_Parent.MnuPopupPreview.Enabled = lBln_HasRows
            lfrm_Parent.MnuPopupSep2.Visible = AStr_Type = "Grid"
            ' Report and history forms get a reduced menu: the forest toolbar buttons are shown,
            ' and Customize, Filter, Power Export and Refresh are hidden.
            If lfrm_Parent.ActiveMdiChild.Name = "frmBuiltinReport" Or lfrm_Parent.ActiveMdiChild.Name = "frmPowerSearchReports" _
                Or lfrm_Parent.ActiveMdiChild.Name = "frmPermissionsChangeHistory" _
                Or lfrm_Parent.ActiveMdiChild.Name = "frmCAPHistory" Then
                lfrm_Parent.MnuPopupCustomize.Visible = False
                lfrm_Parent.MnuPopupCustomize.Enabled = False
                lfrm_Parent.MnuPopupFilter.Visible = False
                lfrm_Parent.MnuPopupFilter.Enabled = False
                lfrm_Parent.MnuPopupSep3.Visible = False
                lfrm_Parent.TbrMain.Items.Item("tsbmnuAddForest").Visible = True
                lfrm_Parent.TbrMain.Items.Item("tsbmnuChangeForest").Visible = True
                lfrm_Parent.MnuPopupCustomize.Visible = False
                lfrm_Parent.MnuPopupCustomize.Enabled = False
                lfrm_Parent.MnuPopupFilter.Visible = False
                lfrm_Parent.MnuPopupFilter.Enabled = False
                lfrm_Parent.MnuPopupSep3.Visible = False
                lfrm_Parent.MnuPopupPreview.Visible = AStr_Type = "Grid"
                lfrm_Parent.MnuPopupPreview.Enabled = lBln_HasRows
                lfrm_Parent.MnuPopupExport.Visible = AStr_Type = "Grid"
                lfrm_Parent.MnuPopupExport.Enabled = lBln_HasRows
                lfrm_Parent.MnuPopupPowerExport.Visible = False
                lfrm_Parent.MnuPopupPowerExport.Enabled = False
                lfrm_Parent.MnuPopupRefresh.Visible = False
                lfrm_Parent.MnuPopupRefresh.Enabled = False
            ElseIf lfrm_Parent.ActiveMdiChild.Name = "frmEnterprise" Then
                ' The enterprise form gets the reduced menu only when EnumerationMode is 1.
                ' Otherwise the earlier settings stay as they are.
                If NTFSManagerCommon.ADConnectionManager.EnumerationMode = 1 Then
                    lfrm_Parent.TbrMain.Items.Item("tsbmnuAddForest").Visible = True
                    lfrm_Parent.TbrMain.Items.Item("tsbmnuChangeForest").Visible = True

                    lfrm_Parent.MnuPopupCustomize.Visible = False
                    lfrm_Parent.MnuPopupCustomize.Enabled = False
                    lfrm_Parent.MnuPopupFilter.Visible = False
                    lfrm_Parent.MnuPopupFilter.Enabled = False
                    lfrm_Parent.MnuPopupSep3.Visible = False
                    lfrm_Parent.MnuPopupPreview.Visible = AStr_Type = "Grid"
                    lfrm_Parent.MnuPopupPreview.Enabled = lBln_HasRows
                    lfrm_Parent.MnuPopupExport.Visible = AStr_Type = "Grid"
                    lfrm_Parent.MnuPopupExport.Enabled = lBln_HasRows
                    lfrm_Parent.MnuPopupPowerExport.Visible = False
                    lfrm_Parent.MnuPopupPowerExport.Enabled = False
                    lfrm_Parent.MnuPopupRefresh.Visible = False
                    lfrm_Parent.MnuPopupRefresh.Enabled = False
                End If
            Else
                lfrm_Parent.MnuPopupCustomize.Visible = AStr_Type = "Grid"
                lfrm_Parent.MnuPopupCustomize.Enabled = lBln_HasColumns
                ' The registry form never offers Filter, but it can still offer Customize.
                If lfrm_Parent.ActiveMdiChild.Name = "frmRegistry" Then
                    lfrm_Parent.MnuPopupFilter.Visible = False
                    lfrm_Parent.MnuPopupFilter.Enabled = False
                Else
                    lfrm_Parent.MnuPopupFilter.Visible = AStr_Type = "Grid"
                    lfrm_Parent.MnuPopupFilter.Enabled = lBln_HasColumns
                End If
                lfrm_Parent.MnuPopupSep3.Visible = AStr_Type = "Grid"

            End If
            ' Runs for every branch, so Export ends up visible only for "Grid" and enabled only
            ' when the grid has rows.
            lfrm_Parent.MnuPopupExport.Visible = AStr_Type = "Grid"
            lfrm_Parent.MnuPopupExport.Enabled = lBln_HasRows
            lfrm_Parent.MnuPopupSep4.Visible = AStr_Type = "Grid"
            lfrm_Parent = Nothing
        End Sub
        ''' <summary>
        ''' Handles F5 for the active MDI child and ignores any other KeyCode. Report and history
        ''' forms re-collect their own data. Other forms rebuild the enterprise tree when asked,
        ''' then re-run the current node's click handling.
        ''' </summary>
        Public Sub RefreshData(ByRef KeyCode As Integer, Optional ByRef refreshWhat As NTFSManagerCommon.SourceControlEnum = NTFSManagerCommon.SourceControlEnum.SourceControlNothing)
            Dim lBln_RepForDomain As Boolean
            Dim lStr_Report As String = ""
            Dim ReportDate As String = String.Empty
            If KeyCode = Keys.F5 Then
                If Not MainForm.ActiveMdiChild.ActiveControl Is Nothing Then
                    lStr_Report = MainForm.ActiveMdiChild.ActiveControl.Name
                End If
                If MainForm.ActiveMdiChild.Name = "frmBuiltinReport" Or MainForm.ActiveMdiChild.Name = "frmPowerSearchReports" Then
                    CObj(MainForm.ActiveMdiChild).Collect(True)
                ElseIf MainForm.ActiveMdiChild.Name = "frmPermissionsChangeHistory" Or MainForm.ActiveMdiChild.Name = "frmCAPHistory" Then
                    Call CObj(MainForm.ActiveMdiChild).Collect()
                Else
                    ' The tree is rebuilt when the caller names the tree view as the source, or
                    ' when the focused control is tvwEnterprise.
                    If refreshWhat = NTFSManagerCommon.SourceControlEnum.SourceControlTreeView Or lStr_Report = "tvwEnterprise" Then
                        Dim lBln_NRFD As Boolean = False
                        ' Resources "Domains" and "EnvironmentInfos" are reported per domain, so
                        ' no scan profile is read for them and the full domain tree is loaded.
                        lBln_NRFD = (GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "EnvironmentInfos")
                        If lBln_NRFD Then
                            lBln_RepForDomain = True
                        Else
                            lBln_RepForDomain = False
                        End If
                        Dim lStr_lScanProfileName As String = Nothing
                        If lBln_RepForDomain = False Then
                            lStr_lScanProfileName = CObj(MainForm.ActiveMdiChild).ScanProfileName
                        End If
                        ' A profile name is read only for non-domain reports. When it is empty,
                        ' the tree holds all domains, and otherwise only those of that profile.
                        If ISEmpty(lStr_lScanProfileName) Then
                            FillTreeWithDomainsEX(CObj(MainForm.ActiveMdiChild).tvwEnterprise, lBln_RepForDomain, True, "computers", True)
                        Else
                            LoadDomainsForProfile(lStr_lScanProfileName, CObj(MainForm.ActiveMdiChild).tvwEnterprise, lBln_RepForDomain, True, "computers")
                        End If
                        CObj(MainForm.ActiveMdiChild).tvwEnterprise.Nodes(0).Expand()

                        ' Records when the tree was rebuilt on the form, then reselects the tab
                        ' that matches the current resource.
                        CObj(MainForm.ActiveMdiChild).GDt_TreeLastRefresh = TreeLastRefreshed
                        SetTabSel(MainForm.ActiveMdiChild, GObj_DataHandler.GStr_Resource, True)
                    End If
                    ' Both branches make the same NodeClicked call. Only for "Domains" and
                    ' "Resources" is ReportDate copied to the form, and only when it comes back
                    ' non-empty.
                    If GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "Resources" Then
                        NodeClicked(MainForm.ActiveMdiChild, True, ReportDate, True, True)
                        If Not String.IsNullOrEmpty(ReportDate) Then
                            CObj(MainForm.ActiveMdiChild).ReportDate = ReportDate
                        End If
                    Else
                        NodeClicked(MainForm.ActiveMdiChild, True, ReportDate, True, True)
                    End If
                End If
            End If
        End Sub
    End Module
End Namespace
