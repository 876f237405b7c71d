' Fills a grid with either share names in one column or account names with an account type in two
' columns, and shows the profile name in a text box. Each loader first calls LoadFlexGridHeaders
' to set the column count and the tab-separated titles. It then sizes the grid to the number of
' non-empty names and writes the rows in enumeration order.
Imports System.Data.OleDb

Namespace ShareSelection
Friend Class ReportHostsForm
    Inherits System.Windows.Forms.Form

    '*************************************************************************************** 
    'Constant Declaration 
    Private Const FORM_DESC As String = "frmReportHosts" '***Note: Don't change it *** 
    Private Const mconNumCtlArrayAdds As Short = 2 '***Note: Not to be used in any graph type *** 
    Private Const MAX_ROW_NUM As Short = 250
    Private Const DEF_TITLE_LST As String = "Domain Name" & vbTab & "Server Name"
    'Declarations 
    Public gstrReportTitle As String
    Public gstrReportID As String
    Public gstrTaskName As String 'Schedule Manager calls form, set only when calling the 
    Public gblnIsForSchdule As Boolean 'Returns True if Schedule Manager is calling the form. 
    '***************************************************************************************** 
    Private mblnCancelClicked As Boolean
    Private mblnIsLoaded As Boolean
    Private gintCurRow As Integer
    '***** FOR THE PRINT 
    Private Const MAX_ITEM_PER_PAGE As Short = 1750
    Private gshortPageNo As Short '** 
    '***** eof FOR THE PRINT 

    Private Sub frmReportHosts_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    End Sub

    Sub LoadSelectedShares(ByVal SelectedShareAccounts As List(Of String), ByVal strprofilename As String)
        Dim curRowCtr As Long
        Dim grpName As String
        Call LoadFlexGridHeaders(True, "Share Name", 1)
        ' One row is made per non-empty list entry; empty names are skipped without a row.
        flxHosts.RowCount = SelectedShareAccounts.Where(Function(s) Not String.IsNullOrEmpty(s)).Count()
        curRowCtr = 0
        txtReporName.Text = strprofilename
        ' The row counter advances only for non-empty names, so rows stay contiguous. For example,
        ' {"A", "", "B"} gives two rows, with A in row 0 and B in row 1.
        For Each grpName In SelectedShareAccounts
            If Not (String.IsNullOrEmpty(grpName)) Then
                flxHosts.Rows(CType(curRowCtr, Integer)).Cells(0).Value = grpName
                curRowCtr = curRowCtr + 1

            End If
        Next
    End Sub
    Sub LoadSelectedUserAccounts(ByVal SelectedUserAccounts As Dictionary(Of String, List(Of String)), ByVal strprofilename As String)
        Dim curRowCtr As Long
        Dim UserAccName As String
        Call LoadFlexGridHeaders(True, "Account Name" & vbTab & "Account Type", 2)
        ' Same sizing as for shares, so empty keys get no row.
        flxHosts.RowCount = SelectedUserAccounts.Keys.Where(Function(s) Not String.IsNullOrEmpty(s)).Count()
        curRowCtr = 0
        txtReporName.Text = strprofilename
        Dim lst As List(Of String)


        For Each UserAccName In SelectedUserAccounts.Keys
            lst = New List(Of String)
            ' TryGetValue replaces the new list with the stored one, or with Nothing if the key
            ' holds no list. Each key comes from Keys, so the lookup finds it.
            SelectedUserAccounts.TryGetValue(UserAccName, lst)
            If Not (String.IsNullOrEmpty(UserAccName)) Then
                flxHosts.Rows(CType(curRowCtr, Integer)).Cells(0).Value = UserAccName

                ' Only the first list entry is shown, so {"User", "x"} displays "User". A Nothing
                ' or empty list leaves the type cell blank.
                If Not (lst Is Nothing) Then
                    If lst.Count > 0 Then
                        flxHosts.Rows(CType(curRowCtr, Integer)).Cells(1).Value = lst(0).ToString
                    End If
                End If
                curRowCtr = curRowCtr + 1

            End If
            lst = Nothing
        Next


    End Sub


    ''' <summary>
    ''' Titles are split on tabs, and title k goes into column k. The title count therefore must not
    ''' exceed numCol, as with "Account Name" and "Account Type" over 2 columns. When isRefreshReq
    ''' is False, only the column count changes.
    ''' </summary>
    Private Sub LoadFlexGridHeaders(ByRef isRefreshReq As Boolean, Optional ByRef strColhead As String = DEF_TITLE_LST, Optional ByRef numCol As Short = 2)
        Dim k As Short
        Dim headers As String() = Nothing
        With flxHosts
            .ColumnCount = numCol
            'Titles 
            If isRefreshReq Then
                ' Wrapping lets long share or account names show in full instead of being cut off.
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                headers = strColhead.Split(CChar(vbTab))
                For k = 0 To CShort(headers.GetLength(0) - 1)
                    .Columns(k).HeaderText = headers(k)
                Next k
                headers = Nothing
            End If
        End With
    End Sub


    ''' <summary>
    ''' Closing the form ends the report view, and no grid data is saved anywhere.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
