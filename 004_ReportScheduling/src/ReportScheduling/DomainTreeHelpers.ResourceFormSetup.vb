' Keeps the shared data handler in step with the active report form, and offers small helpers for
' checking server names, sizing grid rows and assigning tab images. SetDataHandler records the
' form, its grid and the chosen resource, and clears the domain and host. It then calls SetTabSel
' to build the tab key and refresh the caption. Next, SetNodeSel fills in the host or domain from
' the selected tree node and refreshes the caption again. SetStatus reads single-letter flags from
' the active child's Tag to drive the main form's indicators and the child's status labels.
Option Strict Off
Option Explicit On

Imports NTFSManagerCommon

Namespace ReportScheduling
Partial Module DomainTreeHelpers
    'To check the validity of the servername
    '------------------------------------------------------------------------------------------
    'Objective   :  To check the validity of the servername
    'Parameters  :  Servername
    'Return      :  True if validserver
    '------------------------------------------------------------------------------------------
    Public Function IsValidServer(ByVal AStr_ServerName As String) As Boolean

        Dim lI_Backslash As Short

        IsValidServer = False

        ' Trimming first makes a blank or whitespace-only name fail the length test below.
        AStr_ServerName = Trim(AStr_ServerName)

        If Len(AStr_ServerName) = 0 Then Exit Function

        lI_Backslash = InStr(AStr_ServerName, "\")

        ' The name must contain a backslash with text on both sides. "DOM\SRV" has its backslash
        ' at 4 with length 7, so it passes; "\SRV" (position 1) and "DOM\" (position 4 = length)
        ' are rejected.
        If lI_Backslash = 0 Or lI_Backslash = 1 Or lI_Backslash = Len(AStr_ServerName) Then Exit Function

        ' A second backslash after the first, as in "A\B\C", also fails.
        If InStr(lI_Backslash + 1, AStr_ServerName, "\") > 0 Then Exit Function

        IsValidServer = True

    End Function

    Public Sub SetRowHeight(ByRef Grd As Object, ByRef RowHeight As Short)
        Dim iCount As Integer
        ' Row 0 keeps its height; if the grid has one row or none, the loop does nothing.
        For iCount = 1 To Grd.Rows - 1
            Grd.set_RowHeight(iCount, RowHeight)
        Next

    End Sub

    'To set the MDI Form status
    '----------------------------------------------------------------------------------
    'Objective  : To set the MDI form status according to the Active chlid form
    'Arguments  : -
    'Return     : -
    '-----------------------------------------------------------------------------------
    Public Sub SetStatus()
        Dim AObjFrm As Object
        Dim StrReportStatus As String
        StrReportStatus = String.Empty
        ' An active MDI child is required, and its Tag, Grd1, PannelRes and labels are reached by
        ' late binding.
        AObjFrm = My.Forms.MainForm.ActiveMdiChild

        ' Each letter in the Tag works as a flag: C cancelled, V customized, F filtered, T tree.
        My.Forms.MainForm.SetCancelled(InStr(AObjFrm.Tag, "C") <> 0)
        My.Forms.MainForm.SetCustomized(InStr(AObjFrm.Tag, "V") <> 0)
        My.Forms.MainForm.SetFiltered(InStr(AObjFrm.Tag, "F") <> 0)
        My.Forms.MainForm.MnuViewTree.Checked = InStr(AObjFrm.Tag, "T") = 0
        My.Forms.MainForm.SetDataAvailable(AObjFrm.Grd1.columncount > 0)
        If GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "Resources" Then

            ' The C check comes first, so a Tag with both C and D shows Canceled. With neither
            ' letter, the form's own ReportStatus text is shown.
            If InStr(AObjFrm.Tag, "C") <> 0 Then
                CObj(My.Forms.MainForm.ActiveMdiChild).lblDcStatus.Text = "Status: Canceled"

            ElseIf InStr(AObjFrm.Tag, "D") <> 0 Then
                CObj(My.Forms.MainForm.ActiveMdiChild).lblDcStatus.Text = "Status: Success"
            Else
                CObj(My.Forms.MainForm.ActiveMdiChild).lblDcStatus.Text = "Status: " & CObj(My.Forms.MainForm.ActiveMdiChild).ReportStatus
            End If

            If InStr(AObjFrm.Tag, "F") <> 0 Then
                CObj(My.Forms.MainForm.ActiveMdiChild).lblFiltered.text = "Filter: Applied"
            Else
                CObj(My.Forms.MainForm.ActiveMdiChild).lblFiltered.text = "Filter: Not Applied"
            End If
            CObj(My.Forms.MainForm.ActiveMdiChild).lblGenerate.text = "Generated on: " & CObj(My.Forms.MainForm.ActiveMdiChild).ReportDate
        End If
        ' This last assignment sets the tree menu's final check state from whether the resource
        ' panel's left edge is nonzero.
        My.Forms.MainForm.MnuViewTree.Checked = (AObjFrm.PannelRes.Left <> 0)
        AObjFrm = Nothing

    End Sub

    'To Set the DataHandler objects
    '----------------------------------------------------------------------------------
    'Objective   :  To Reset the DataHandler Objects
    'Agruments   :  AFrm           ->  Tabmode Form Object
    '               AStr_Resource  ->  Selected Resource item in the ResourceBar
    'Return      :  -
    '----------------------------------------------------------------------------------
    Public Sub SetDataHandler(ByRef AFrm As Object, ByVal AStr_Resource As String)

        Dim lObjFrm As Object
        lObjFrm = AFrm

        ' Domain and host are cleared before tab and node selection, so only the value that
        ' SetNodeSel fills for the current node remains.
        GObj_DataHandler.ParentForm = AFrm
        GObj_DataHandler.GGrid = lObjFrm.Grd1
        GObj_DataHandler.GStr_Domain = ""
        GObj_DataHandler.GStr_Host = ""
        GObj_DataHandler.GStr_Resource = AStr_Resource

        ' Reports and Power Search skip tab and node selection, so their domain and host stay
        ' empty.
        If GObj_DataHandler.GStr_Resource <> "Reports" And GObj_DataHandler.GStr_Resource <> "Power Search" Then

            SetTabSel(AFrm, AStr_Resource, False)

            ' With no selected node, domain and host stay empty.
            If lObjFrm.tvwEnterprise.SelectedNode Is Nothing = False Then
                SetNodeSel(lObjFrm.tvwEnterprise.SelectedNode)
            End If
        End If
        lObjFrm = Nothing

    End Sub
    Public Sub SetDataHandlerforViewReport(ByRef AFrm As Object, ByVal AStr_Resource As String)

        Dim lObjFrm As Object
        lObjFrm = AFrm

        GObj_DataHandler.ParentForm = AFrm
        ' The report viewer grid is the data handler's grid here, in place of Grd1.
        GObj_DataHandler.GGrid = lObjFrm.dgvReportViewer
        GObj_DataHandler.GStr_Domain = ""
        GObj_DataHandler.GStr_Host = ""
        GObj_DataHandler.GStr_Resource = AStr_Resource

        ' Only resources other than ViewReport go on to tab and node selection.
        If GObj_DataHandler.GStr_Resource <> "ViewReport" And GObj_DataHandler.GStr_Resource <> "ViewReport" Then

            SetTabSel(AFrm, AStr_Resource, False)

            If lObjFrm.tvwEnterprise.SelectedNode Is Nothing = False Then
                SetNodeSel(lObjFrm.tvwEnterprise.SelectedNode)
            End If
        End If
        lObjFrm = Nothing

    End Sub

    'To Set the DataHandler Tab object
    '----------------------------------------------------------------------------------
    'Objective    : To Set the DataHandler Tab object
    'Arguments    : AFrm           ->  Tabmode Form Object
    '               AStr_Resource  ->  Selected Resource item in the ResourceBar
    'Return       : -
    '-----------------------------------------------------------------------------------
    Public Sub SetTabSel(ByRef AFrm As Object, ByVal AStr_Resource As String, Optional ByRef ABForced As Boolean = False)

        Dim lObjFrm As Object
        lObjFrm = AFrm

        ' With no selected tab, GStr_Tab keeps its old value and the caption is not refreshed.
        If lObjFrm.tabMode.Selectedtab Is Nothing Then Exit Sub

        ' For example, resource "Shares" and tab text " Permissions " give "Shares-Permissions".
        GObj_DataHandler.GStr_Tab = AStr_Resource & "-" & Trim(lObjFrm.tabMode.Selectedtab.Text)

        SetCaption(AFrm, ABForced)
        lObjFrm = Nothing
    End Sub

    'To Set the DataHandller node object
    '-----------------------------------------------------------------------------------
    'Objective   : To set the DataHandler node object
    'Arguments   : ANode          ->  the Selected node object
    'Return      : -
    '-----------------------------------------------------------------------------------
    Public Sub SetNodeSel(ByRef ANode As System.Windows.Forms.TreeNode)

        Dim lBo_SkipNode As Boolean
        lBo_SkipNode = GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "EnvironmentInfos"

        ' With Option Strict Off, the Boolean is compared to 0, so this branch runs for resources
        ' other than Domains and EnvironmentInfos.
        If lBo_SkipNode = 0 Then
            If InStr(ANode.Name, "\") = 0 Then
                GObj_DataHandler.GStr_Host = ANode.Text
            Else
                ' For a node named "CORP\SRV01" the host becomes "SRV01". A node name without a
                ' backslash uses the node's text instead.
                GObj_DataHandler.GStr_Host = Mid(ANode.Name, InStr(ANode.Name, "\") + 1)
            End If
        Else
            ' For Domains and EnvironmentInfos only the domain is set, and the host is left as it
            ' was.
            GObj_DataHandler.GStr_Domain = ANode.Text
        End If

        ' The caption is refreshed on the active MDI child, which may not be the form that was
        ' passed to SetDataHandler.
        SetCaption(My.Forms.MainForm.ActiveMdiChild, False)

    End Sub

    Public Sub SetImages(ByRef AFrm As Object, ByRef AImageList As System.Windows.Forms.ImageList)

        Dim lI_Cntr As Short


        With AFrm.tabMode
            .ImageList = AImageList
            For lI_Cntr = 0 To .TabPages.count - 1
                ' A tab's Tag is used as its key into the image list. Tabs with an empty Tag keep
                ' their current image key.
                If .Tabpages(lI_Cntr).tag <> "" Then
                    .Tabpages(lI_Cntr).Imagekey = .Tabpages(lI_Cntr).tag
                End If
            Next lI_Cntr
        End With

    End Sub
End Module
End Namespace
