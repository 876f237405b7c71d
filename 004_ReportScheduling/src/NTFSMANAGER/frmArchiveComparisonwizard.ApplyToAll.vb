' Partial form code behind a comparison wizard that lists reports in a grid with their reference
' and compared domains or servers, and lets the user apply one server selection to every report at
' once. When the selection dialog fires its apply event, ApplyToall gathers the checked names and
' branches on whether they are for the reference or the compared side. Each branch asks, per grid
' row, which names the report has data for: domains come from the archive database and servers
' from the XML export settings. Names that don't fit are shown in a ValidationDialog, and only
' fitting names are written back into the grid cells. The fields _compServers and _compTimes are
' shared scratch lists that each pass clears before and during its loop.
Imports Pelvera.Windows
Imports Pelvera.Windows.NTFSManager
Imports Pelvera.Windows.NTFSManager.Analyser
Imports Microsoft.VisualBasic.Devices
Imports System.Linq
Imports System.ComponentModel
Imports System.Activities
Imports Pelvera.NTFSManager.Common
Imports System.Data.SqlClient
Imports System.Management
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSManager.DomainScanner
Imports DomainBrowser = Pelvera.DirectoryServices.DomainBrowser
Imports System.IO.Directory
Imports ReportScheduling


Namespace NTFSMANAGER
Partial Public Class frmArchiveComparisonwizard
    Inherits System.Windows.Forms.Form



#Region "Dialog Events"


#Region "Update Treeview -Doamins"

    Public Function UpdateTreeview_Domains() As Boolean


        Try

            ' Only runs for domain reports; each grid row becomes one top-level node, with its
            ' reference domain and the line-separated compared domains as children.
            If CboRepSelByreports.SelectedItem = "Domain reports" Then
                SpCon5ServerSelByreports.Panel2Collapsed = False
                For Each yRow As DataGridViewRow In dgServerSelByreports.Rows
                    Dim yCmpItems As New List(Of String)
                    ' Compdomain holds names joined by vbCrLf with a trailing separator (see
                    ' ApplyServers), so Split yields a final empty piece; the checks below drop
                    ' it. For example "A" & vbCrLf & "B" & vbCrLf gives A, B and "", and only A
                    ' and B are kept.
                    Dim ystrArray As String() = Split(yRow.Cells.Item("Compdomain").Value, vbCrLf)
                    For i As Integer = 0 To ystrArray.Length - 1
                        If ystrArray(i) IsNot Nothing Then
                            If ystrArray(i) <> "" Then
                                yCmpItems.Add(ystrArray(i))
                            End If
                        End If
                    Next
                    AddNodes(trvSerSettingsByreports, yRow.Cells.Item("Refdomain").Value, yCmpItems, yRow.Cells.Item("ReportName").Value)
                Next
                trvSerSettingsByreports.ExpandAll()
                ' With no grid rows there is no Nodes(0); the exception is caught and swallowed,
                ' so nothing is selected.
                trvSerSettingsByreports.SelectedNode = trvSerSettingsByreports.Nodes(0)
            End If
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Builds report &gt; "Reference Server"/"Compared Server" &gt; names; the later
    ''' Item(reportname) lookups depend on the report name also being the node key.
    ''' </summary>
    Public Sub AddNodes(ByVal trref As TreeView, ByVal rootserver As String, ByVal items As List(Of String), ByVal reportname As String)
        Try

            ' Item(key) returns the first node with that key, so a repeated report name puts its
            ' children under the earlier node.
            trref.Nodes.Add(reportname, reportname)
            trref.Nodes.Item(reportname).Nodes.Add("Reference Server", "Reference Server")
            trref.Nodes.Item(reportname).Nodes.Add("Compared Server", "Compared Server")
            ' A blank reference value still adds an empty child, so the "Reference Server" branch
            ' is never empty for a given report.
            If rootserver <> "" Then
                trref.Nodes.Item(reportname).Nodes.Item("Reference Server").Nodes.Add(rootserver.Trim)
            Else
                trref.Nodes.Item(reportname).Nodes.Item("Reference Server").Nodes.Add(rootserver)
            End If

            For Each nd As String In items
                trref.Nodes.Item(reportname).Nodes.Item("Compared Server").Nodes.Add(nd)
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region


#Region "Updateserverselection list-Apply to all"
    ''' <summary>
    ''' Raised by the server selection dialog (objProgressDlg) when the user applies the selection
    ''' to all reports.
    ''' </summary>
    Private Sub OnApplyToAllClicked() Handles objProgressDlg.OnApplytoreportsClicked
        ApplyToall()
    End Sub

    Public Sub ApplyToall()
        Try

            ' Copies the checked items into a plain list with duplicates removed before handing
            ' them on.
            Dim ylst As New List(Of String)
            Dim yCollection As CheckedListBox.CheckedItemCollection

            yCollection = objProgressDlg.ServerListBox.CheckedItems

            If yCollection.Count > 0 Then
                ' IsReference picks the target: reference applies a single name, compared applies
                ' the whole list.
                If objProgressDlg.IsReference Then
                    For Each yitem As String In yCollection
                        If Not ylst.Contains(yitem) Then
                            ylst.Add(yitem)
                        End If
                    Next
                    ApplyCommonItem_Reference(ylst)
                ElseIf Not objProgressDlg.IsReference Then
                    For Each yitem As String In yCollection
                        If Not ylst.Contains(yitem) Then
                            ylst.Add(yitem)
                        End If
                    Next
                    ApplyCommonItem_Compared(ylst)
                End If

            Else
                ' Nothing checked means nothing is applied; the dialog stays open for another
                ' choice.
                MessageBox.Show("Please select a item for applying", "Applytoall", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only itemlist(0) is used, since a report has one reference. For each grid row it sets the
    ''' reference cell if the report has data for that name; otherwise it flags the report.
    ''' </summary>
    Public Sub ApplyCommonItem_Reference(ByVal itemlist As List(Of String))
        ' The selection dialog is closed before the grid is updated and any validation dialog is
        ' shown.
        objProgressDlg.Close()
        _compServers.Clear()
        _compTimes.Clear()
        For j As Integer = 0 To dgServerSelByreports.Rows.Count - 1
            Dim ymylst As New List(Of String)
            Dim ymydic As New Dictionary(Of String, String)
            Dim ymystr As String = String.Empty
            Dim ymystr1 As String = String.Empty
            If CboRepSelByreports.SelectedItem = "Domain reports" Then
                GetDomians_ForSelectedReport(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value, ymylst)
                ymystr = itemlist(0).ToString
                ' Comparison is case-insensitive because both sides are upper-cased. A match
                ' writes the name as chosen, with its original case, and stops scanning.
                For Each ymdomainvalue As String In ymylst

                    ymystr1 = [String].Empty
                    ymystr = ymystr.ToUpper
                    ymystr1 = ymdomainvalue.ToUpper
                    If [String].Equals(ymystr, ymystr1) Then
                        dgServerSelByreports.Rows.Item(j).Cells.Item("Refdomain").Value = itemlist(0).ToString
                        Exit For
                    Else
                        ' Collects the names that did not match, so their count can be compared
                        ' with the total below.
                        If Not _compTimes.Contains(ymdomainvalue) Then

                            _compTimes.Add(ymdomainvalue)
                        End If
                    End If
                Next
                ' A report is flagged only when every one of its names failed to match. Example: a
                ' report has A and B and the user picks C; two misses equal two names, so it is
                ' listed. Picking B gives one miss against two names, so it is not listed. A
                ' report with no names is never listed, and its cell is left as it was.
                If _compTimes.Count > 0 And ymylst.Count > 0 Then
                    If _compTimes.Count = ymylst.Count Then
                        If Not _compServers.Contains(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value) Then
                            _compServers.Add(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value)
                        End If
                    End If
                End If
                ' Cleared per row so the miss count only ever reflects the current report.
                _compTimes.Clear()
            Else
                GetServersForSelectedReport(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value, ymydic)
                ymystr = itemlist(0).ToString
                ' Server reports are matched against the dictionary values, which equal the keys
                ' as GetServersForSelectedReport builds them.
                For Each ymdomainvalue As String In ymydic.Values

                    ymystr1 = [String].Empty
                    ymystr = ymystr.ToUpper
                    ymystr1 = ymdomainvalue.ToUpper
                    If [String].Equals(ymystr, ymystr1) Then
                        dgServerSelByreports.Rows.Item(j).Cells.Item("Refserver").Value = itemlist(0).ToString
                        Exit For
                    Else
                        If Not _compTimes.Contains(ymdomainvalue) Then
                            _compTimes.Add(ymdomainvalue)
                        End If
                    End If
                Next
                If _compTimes.Count > 0 And ymydic.Count > 0 Then
                    If _compTimes.Count = ymydic.Count Then
                        If Not _compServers.Contains(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value) Then
                            _compServers.Add(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value)
                        End If
                    End If
                End If
                _compTimes.Clear()

            End If
        Next
        ' Flagged reports keep their previous reference value, and the user is told to choose
        ' another.
        DisplayNotApplicableReports(_compServers)
    End Sub
    Public Sub DisplayNotApplicableReports(ByVal reportlist As List(Of String))
        Try
            ' The dialog appears only when at least one report was flagged; Cancel is hidden, so
            ' OK is the only way out.
            If reportlist.Count > 0 Then
                Dim objDlg As New ValidationDialog
                objDlg.MessageLabel.Text = "The following reports does not have any data for the selected server.Please select valid reference server for the report(s)."
                objDlg.Text = "Report list"
                objDlg.ReportList.Items.Clear()
                objDlg.CancelButton.Visible = False
                For Each objstr As String In reportlist
                    objDlg.ReportList.Items.Add(objstr)
                Next
                objDlg.ShowDialog()

            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' For compared items, every chosen name is checked against each report. Misses are grouped
    ''' under the report name in one ValidationDialog, and then ApplyServers writes only the names
    ''' that fit.
    ''' </summary>
    Public Sub ApplyCommonItem_Compared(ByVal itemlist As List(Of String))
        Dim objverifydlg As New ValidationDialog
        objProgressDlg.Close()
        _compServers.Clear()
        _compTimes.Clear()
        objverifydlg.ReportList.Items.Clear()
        Try
            For j As Integer = 0 To dgServerSelByreports.Rows.Count - 1
                Dim ymylst As New List(Of String)
                Dim ymydic As New Dictionary(Of String, String)
                Dim ymystr As String = String.Empty
                If CboRepSelByreports.SelectedItem = "Domain reports" Then
                    GetDomians_ForSelectedReport(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value, ymylst)
                    For Each ystritem As String In itemlist
                        ' ystritem is the user's chosen name; it counts as a miss when the
                        ' report's distinct Source Name list lacks it, ignoring case.
                        If Not ISItemPresent_InList(ystritem, ymylst) Then
                            If Not _compTimes.Contains(ystritem) Then
                                _compTimes.Add(ystritem)
                            End If
                        End If
                    Next
                    If _compTimes.Count > 0 Then
                        If Not _compServers.Contains(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value) Then
                            _compServers.Add(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value)
                        End If
                    End If
                    If _compTimes.Count > 0 Then
                        AddItemsAsGroup(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value, _compTimes, objverifydlg)
                    End If
                    ' Both scratch lists are reset per row, so each report's group holds only its
                    ' own misses.
                    _compTimes.Clear()
                    _compServers.Clear()
                Else
                    GetServersForSelectedReport(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value, ymydic)
                    For Each ystritem As String In itemlist
                        If Not IsitemPresent_InDictionary(ystritem, ymydic) Then
                            If Not _compTimes.Contains(ystritem) Then
                                _compTimes.Add(ystritem)
                            End If
                        End If
                    Next
                    If _compTimes.Count > 0 Then
                        If Not _compServers.Contains(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value) Then
                            _compServers.Add(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value)
                        End If
                    End If
                    If _compTimes.Count > 0 Then
                        AddItemsAsGroup(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value, _compTimes, objverifydlg)
                    End If
                    _compTimes.Clear()
                    _compServers.Clear()
                End If
            Next
            objverifydlg.MessageLabel.Text = "The following shows the list of server(s) not applicable for the selcted report(s).Only the server(s) applicable will be applied to the report(s)."
            objverifydlg.Text = "Report list"
            objverifydlg.Height = 350

            ' The dialog is shown only when some report has a miss; otherwise it is never shown.
            If objverifydlg.ReportList.Items.Count > 0 Then

                objverifydlg.ShowDialog()
            End If
            ' DialogResult stays None when the dialog was never shown, so the no-miss case still
            ' applies the servers. If the user leaves a shown dialog with a result other than OK,
            ' nothing is written.
            If objverifydlg.DialogResult = Windows.Forms.DialogResult.OK Or objverifydlg.DialogResult = Windows.Forms.DialogResult.None Then
                ApplyServers(itemlist)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the compared cell of every row from scratch. Each name the report has data for is
    ''' appended with a trailing vbCrLf, which is the format UpdateTreeview_Domains splits.
    ''' </summary>
    Public Sub ApplyServers(ByVal itemlist As List(Of String))
        ' _resultsByKey is emptied before the grid values change.
        _resultsByKey.Clear()
        Try
            For j As Integer = 0 To dgServerSelByreports.Rows.Count - 1
                Dim ymylst As New List(Of String)
                Dim ymydic As New Dictionary(Of String, String)
                Dim ymystr As String = String.Empty
                If CboRepSelByreports.SelectedItem = "Domain reports" Then
                    ' The cell is blanked first, so names from an earlier apply don't survive when
                    ' they are missing from the new list.
                    dgServerSelByreports.Rows.Item(j).Cells.Item("Compdomain").Value = ""
                    GetDomians_ForSelectedReport(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value, ymylst)
                    For Each yitem As String In itemlist
                        If ISItemPresent_InList(yitem, ymylst) Then
                            ' Example: the chosen names are X, Y and Z, and the report has X and
                            ' Z; the cell becomes "X" & vbCrLf & "Z" & vbCrLf.
                            dgServerSelByreports.Rows.Item(j).Cells.Item("Compdomain").Value = dgServerSelByreports.Rows.Item(j).Cells.Item("Compdomain").Value & yitem & vbCrLf
                        End If
                    Next
                Else
                    dgServerSelByreports.Rows.Item(j).Cells.Item("Compserver").Value = ""
                    GetServersForSelectedReport(dgServerSelByreports.Rows.Item(j).Cells.Item("ReportName").Value, ymydic)
                    For Each yitem As String In itemlist
                        If IsitemPresent_InDictionary(yitem, ymydic) Then
                            dgServerSelByreports.Rows.Item(j).Cells.Item("Compserver").Value = dgServerSelByreports.Rows.Item(j).Cells.Item("Compserver").Value & yitem & vbCrLf
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Linear, case-insensitive membership test that stops at the first hit. On an exception it
    ''' shows the message and returns what was found so far.
    ''' </summary>
    Public Function ISItemPresent_InList(ByVal itemname As String, ByVal listtocheck As List(Of String)) As Boolean
        Dim yFound As Boolean = False
        Try
            Dim ystr As String = String.Empty
            Dim ystr1 As String = String.Empty
            For Each yvalue As String In listtocheck
                ystr1 = String.Empty
                ystr = String.Empty
                ' The search name is re-upper-cased on every pass; only the list value changes
                ' between passes.
                ystr = itemname
                ystr = ystr.ToUpper
                ystr1 = yvalue.ToUpper
                If [String].Equals(ystr, ystr1) Then
                    yFound = True
                    Exit For
                End If

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "IsitemPresent_InList")
        End Try
        Return yFound
    End Function
    ''' <summary>
    ''' Same case-insensitive test over the dictionary values, but exceptions are swallowed silently
    ''' and the result is False unless a match came first.
    ''' </summary>
    Public Function IsitemPresent_InDictionary(ByVal itemname As String, ByVal listtocheck As Dictionary(Of String, String)) As Boolean
        Dim yFound As Boolean = False
        Try
            Dim ystr As String = String.Empty
            Dim ystr1 As String = String.Empty
            For Each yvalue As String In listtocheck.Values
                ystr1 = String.Empty
                ystr = String.Empty
                ystr = itemname
                ystr = ystr.ToUpper
                ystr1 = yvalue.ToUpper
                If [String].Equals(ystr, ystr1) Then
                    yFound = True
                    Exit For
                End If

            Next

        Catch ex As Exception

        End Try
        Return yFound
    End Function

#End Region

#Region "Show report group in list"
    ''' <summary>
    ''' Adds a new ListView group headed by the report name and puts each server under it. Items are
    ''' keyed by report name plus server, so the same pair is never listed twice.
    ''' </summary>
    Public Sub AddItemsAsGroup(ByVal reportname As String, ByVal serverlist As List(Of String), ByVal validationdlg As ValidationDialog)
        Dim ymylistgroup As New ListViewGroup(reportname, reportname)
        Try
            validationdlg.ReportList.Groups.Add(ymylistgroup)
            ' Sets the form-level flag noting that an invalid-report group has been shown.
            ShowInvalidreportgroup = True
            For Each yserver As String In serverlist
                If Not validationdlg.ReportList.Items.ContainsKey(reportname & yserver) Then
                    validationdlg.ReportList.Items.Add(reportname & yserver, yserver, "").Group = ymylistgroup
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region


#Region "Update by old data the Control"

    ''' <summary>
    ''' Pre-checks the single previous reference entry in the selection dialog. The comparison uses
    ''' Object.Equals on the trimmed text, so it is case-sensitive and needs a string item with
    ''' exactly that text.
    ''' </summary>
    Public Sub CheckPreviousItemsReference(ByVal itemtocheck As String, ByVal objdialog As frmServerSelection)
        Try
            For k As Integer = 0 To objdialog.ServerListBox.Items.Count - 1
                If Object.Equals(itemtocheck.Trim, objdialog.ServerListBox.Items(k)) Then
                    objdialog.ServerListBox.SetItemChecked(k, True)
                    Exit For
                End If

            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Pre-checks every previously compared entry, stopping at the first equal list item for each.
    ''' Unlike the reference version, the text is not trimmed.
    ''' </summary>
    Public Sub CheckPreviousItems_Compared(ByVal itemstocheck As List(Of String), ByVal objdialog As frmServerSelection)
        Try
            For Each itemtocheck As String In itemstocheck
                For k As Integer = 0 To objdialog.ServerListBox.Items.Count - 1
                    If Object.Equals(itemtocheck, objdialog.ServerListBox.Items(k)) Then

                        objdialog.ServerListBox.SetItemChecked(k, True)
                        Exit For

                    End If


                Next
            Next
            ' Called after the programmatic checks; see the flag reset inside.
            IsAllListitemSelected(objdialog)
        Catch ex As Exception

        End Try

    End Sub
    Public Function IsAllListitemSelected(ByVal objtocheck As frmServerSelection) As Boolean
        Try
            Dim ychklst As CheckedListBox.CheckedItemCollection

            ychklst = objtocheck.ServerListBox.CheckedItems
            ' Resets IsUserInput_Checkbox to False after the SetItemChecked calls above.
            objtocheck.IsUserInput_Checkbox = False
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Fills the caller's list, passed ByRef and cleared first, with the distinct Source Name
    ''' values archived for the report. ADODB is used through late-bound COM objects against the
    ''' Archive.src path.
    ''' </summary>
    Public Sub GetDomians_ForSelectedReport(ByVal reportname As String, ByRef ApplicableDomainList As List(Of String))
        Dim objconntoCopy As Object = Nothing : Dim objRsRecurse As Object = Nothing : Dim strSQL As String = String.Empty
        Try

            ApplicableDomainList.Clear()
            objconntoCopy = CreateObject("ADODB.Connection")
            objRsRecurse = CreateObject("ADODB.RecordSet")
            If mGlob.OpenConnection(objconntoCopy, NTFSManagerCommon.mGlob.CurrentPath("Archive.src", True)) Then
                ' The report name goes through mGlob.Quotes before being joined into the SQL text.
                strSQL = "Select distinct [Source Name] from [tblArchiveHistory] where [ReportName]=" & mGlob.Quotes(reportname)
                ' A forward-only, read-only recordset is enough because the rows are read once in
                ' order.
                If mGlob.OpenRecordSet(objRsRecurse, strSQL, objconntoCopy, DomainTreeHelpers.CursorType.adOpenForwardOnly, DomainTreeHelpers.LockType.adLockReadOnly) Then 'Query the database
                    Do While Not objRsRecurse.eof
                        ' DISTINCT already removes duplicates; the Contains check guards the list
                        ' anyway, so the counts in ApplyCommonItem_Reference equal the number of
                        ' unique names.
                        If Not ApplicableDomainList.Contains(objRsRecurse("Source Name").Value) Then
                            ApplicableDomainList.Add(objRsRecurse("Source Name").Value)
                        End If
                        objRsRecurse.MoveNext
                    Loop
                End If
                ' The recordset is closed only when the connection opened; the connection close is
                ' always attempted.
                Call mGlob.CloseRecordset(objRsRecurse, True)
            End If
            Call mGlob.CloseConnection(objconntoCopy)
        Catch ex As Exception

            ' Failures are logged under this method's name, and the list keeps whatever was added
            ' before the error.
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDomians_ForSelectedReport")
        Finally
            ' Only the local references are dropped; closing was done in the Try block above.
            If Not objconntoCopy Is Nothing Then
                objconntoCopy = Nothing
            End If
            If Not objRsRecurse Is Nothing Then
                objRsRecurse = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills the caller's dictionary, cleared first, with the root names of the report's paths,
    ''' read from the XML export settings. Key and value are the same string, so looking at Values
    ''' or Keys gives the same names.
    ''' </summary>
    Public Sub GetServersForSelectedReport(ByVal reportname As String, ByRef ApplicableDictionary As Dictionary(Of String, String))
        Dim dsdata As New DataSet("Test")
        Dim strrootname As String = [String].Empty
        Try

            ApplicableDictionary.Clear()
            dsdata.ReadXml(NTFSManagerCommon.mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            ' Single quotes are doubled so a report name containing an apostrophe stays a valid
            ' DataTable.Select filter literal.
            Dim dtres As DataRow() = dsdata.Tables(0).Select("[ReportName]=" & "'" & Replace(reportname, "'", "''") & "'")
            For Each dtrow As DataRow In dtres
                Dim ystrpath As String = String.Empty
                ' The second column of each matching row holds the path that is reduced to its
                ' root name next.
                ystrpath = dtrow.Item(1).ToString
                ' The same variable is passed as both arguments, so the root name ends up in
                ' ystrpath.
                GetRootCategory_ForServerReports(ystrpath, ystrpath)
                ' Several paths can share a root; the ContainsKey check keeps one entry and avoids
                ' the duplicate-key exception from Add.
                If Not ApplicableDictionary.ContainsKey(ystrpath) Then
                    ApplicableDictionary.Add(ystrpath, ystrpath)
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

#End Region

#End Region
End Class
End Namespace
