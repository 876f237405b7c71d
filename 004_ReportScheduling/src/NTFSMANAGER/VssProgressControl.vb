' Draws a 25-segment progress bar in the MainForm.vssProgBar grid, with one cell for each 4
' percent. Initialize must run first to build the single row and its columns. Maximum must be set
' above zero before Increment, because Increment divides by it. Each Increment advances the shared
' count, paints the filled cells and shows the percentage in middle cell 12, and Value reports
' that same percentage.
Namespace NTFSMANAGER
Public Class VssProgressControl

    Dim _Maximum As Integer
    Dim _ProcessState As Integer
    Dim _RenderSize As Integer
    Dim _Old_RenderSize As Integer

    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal value As Integer)
            _Maximum = value
        End Set
    End Property

    Public Sub Initialize()
        ' Dropping to zero columns first discards any old cells, so a repeat call starts from an
        ' empty grid.
        MainForm.vssProgBar.ColumnCount = 0
        MainForm.vssProgBar.RowCount = 1
        MainForm.vssProgBar.ColumnCount = 25
        MainForm.vssProgBar.Rows(0).Height = MainForm.vssProgBar.Height
        MainForm.vssProgBar.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        MainForm.vssProgBar.DefaultCellStyle.BackColor = MainForm.vssProgBar.BackgroundColor
        MainForm.vssProgBar.AllowUserToResizeColumns = False
        MainForm.vssProgBar.AllowUserToResizeRows = False
        MainForm.vssProgBar.CellBorderStyle = DataGridViewCellBorderStyle.None
        MainForm.vssProgBar.Columns(12).Width = 30
    End Sub


    Public ReadOnly Property Value() As Integer
        Get
            Value = _RenderSize * 4
        End Get
    End Property


    Public Sub Increment()
        _ProcessState = _ProcessState + 1
        ' The Double result is rounded when it is assigned to an Integer. With Maximum 10, the
        ' third call gives 7.5, which rounds to 8 segments (32 percent), and the first call gives
        ' 2.5, which rounds to even 2.
        _RenderSize = _ProcessState / _Maximum * 100 / 4
        If _RenderSize > 0 Then
            For i As Integer = 0 To _RenderSize - 1
                MainForm.vssProgBar.Rows(0).Cells(i).Style.BackColor = System.Drawing.Color.DarkBlue
            Next
            MainForm.vssProgBar.Rows(0).Cells(12).Value = CStr(_RenderSize * 4)
            ' Repaints the grid only when the shown percentage changes.
            If _Old_RenderSize <> _RenderSize * 4 Then
                _Old_RenderSize = _RenderSize * 4
                MainForm.vssProgBar.Refresh()
            End If
            If _RenderSize >= 11 Then
                MainForm.vssProgBar.Rows(0).Cells(12).Style.ForeColor = System.Drawing.Color.White
            Else
                MainForm.vssProgBar.Rows(0).Cells(12).Style.ForeColor = System.Drawing.SystemColors.WindowText
            End If
            If _RenderSize = 24 Then
                MainForm.vssProgBar.Rows(0).Cells(12).Value = String.Empty
            End If
        End If
    End Sub
End Class
End Namespace
