' Shows a permission report in a grid, filled from either a local data file or a SQL database
' depending on the configured back end. FillDataReportonGrid resets and fills the grid, and the
' load handler then shows the report panel when rows exist, otherwise an empty-report panel.
Imports Pelvera.NTFSManager.Analyser
Imports NTFSManagerCommon

Namespace NTFSMANAGER
Public Class frmPermission

    Private Sub Form_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' RowCount converts to a Boolean, so any non-zero count picks the report panel; this
        ' choice is made once, when the form loads.
        If Grd1.RowCount Then
            pnlPermissionReport.Visible = True
            pnlPermissionReport.BringToFront()
        Else
            EmptyReportPanel.Visible = True
            EmptyReportPanel.BringToFront()
        End If
    End Sub

    Public Sub FillDataReportonGrid()
        DomainTreeHelpers.InitializeDataGridView(Grd1, False)

        Dim PermissionQuery As String = String.Empty
        Dim backendpath As String = String.Empty
        ' With neither back-end option set, the path stays empty and neither fill call runs.
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            backendpath = CurrentPath("PermissionManager.dat", True)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            backendpath = "NTFSSecurityManager-" & My.Computer.Name
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            PermissionQuery = "Select [Path],[AccountName],[Security],[AccessType],[Inherited],[ApplyTo] from [tblManagerReports] Where [Path] like '%\\testhost.example\test folder%'"
            DomainTreeHelpers.FillDGrid(Grd1, PermissionQuery, backendpath, "", False, False)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            DomainTreeHelpers.FillDGridSQL(Grd1, PermissionQuery, backendpath, "Permission Report", False, False)
        End If
    End Sub

    Private Sub grd1_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
        ' Passes the painted cell with column index 0 to the shared row-merge paint routine.
        DomainTreeHelpers.MergeSelectedRow_orginal(CType(sender, DataGridView), 0, e, False)
    End Sub

End Class
End Namespace
