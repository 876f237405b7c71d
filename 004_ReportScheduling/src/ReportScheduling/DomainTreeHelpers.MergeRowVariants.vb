' Paints cells of one DataGridView column so that runs of equal values look like a single merged
' cell. Each routine is meant to be called from a CellPainting handler with the column to merge.
' It fills the cell with its back color, draws a bottom grid line only where the next row starts a
' new group, draws the right border, and writes the text only on the first row of a group. Setting
' e.Handled then stops the grid from painting the cell its default way. The three variants differ
' in what ends a group: this column alone, this column plus the column to its left and column 0,
' or this column plus every column to its left (that variant also highlights the current cell).
' Errors are passed over by On Error Resume Next or empty Catch blocks, so painting does not throw
' out of the handler.
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Data.OleDb


Namespace ReportScheduling
Partial Module DomainTreeHelpers

    ''' <summary>
    ''' Only cells in ColumnIndex are painted, and the column header row (index -1) is skipped.
    ''' Example with values A, A, B in rows 0 to 2: row 0 gets text and no bottom line, row 1 gets a
    ''' bottom line and no text, and row 2 gets text.
    ''' </summary>
    Public Sub MergeSelectedRowex(ByVal DataGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs)
        ' If a neighbour cell's Value is Nothing, ToString throws; execution then goes on with the
        ' next statement instead of leaving the paint handler.
        On Error Resume Next
        If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then
            ' Grid lines use the grid's own color, and the fill uses the cell's back color so the
            ' normal cell content is wiped out first.
            Using gridBrush As Brush = New SolidBrush(DataGridView.GridColor), backColorBrush As Brush = New SolidBrush(e.CellStyle.BackColor)
                Using gridLinePen As Pen = New Pen(gridBrush)
                    ' Erase the cell.
                    e.Graphics.FillRectangle(backColorBrush, e.CellBounds)

                    ' Draw the grid lines (only the bottom line
                    ' and the right line).
                    ' Note: The top and left grid border is the bottom line and right line
                    ' of the previous cell and will be drawn during the previous pass.

                    If e.RowIndex < DataGridView.Rows.Count - 1 AndAlso DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString() <> e.Value.ToString() Then
                        ' The line sits at Bottom - 1 so it stays inside this cell's bounds.
                        ' Leaving it out makes the cell below look joined to this one.
                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                    End If
                    ' Every painted cell gets its right border over its full height, so merged
                    ' runs still keep their column edges.
                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

                    If Not (e.Value Is Nothing) Then
                        ' The Then branch is empty on purpose: when the row above holds the same
                        ' text, nothing is written, so only the first row of a run shows its
                        ' value.
                        If e.RowIndex > 0 AndAlso DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString() = e.Value.ToString() Then
                        Else
                            ' Text is placed 2 pixels right of and 5 pixels below the cell's
                            ' top-left corner, in black whatever the cell style's fore color is.
                            e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                        End If
                    End If
                    ' Without this, the grid would paint its default content over the merged look.
                    e.Handled = True
                End Using

            End Using

        End If
    End Sub
    ''' <summary>
    ''' A run in ColumnIndex also ends when the column to its left or column 0 changes between rows,
    ''' so equal values under different parent values are not merged. result becomes True only when
    ''' the bottom line is drawn because this column's own value changes.
    ''' </summary>
    Public Sub MergeSelectedRow_orginal(ByVal DataGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs, Optional ByRef result As Boolean = False)
        ' result is reset so callers see False unless the own-value line is drawn.
        result = False
        Dim cellColor As Color
        Try

            If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then
                cellColor = e.CellStyle.BackColor
                Using gridBrush As Brush = New SolidBrush(DataGridView.GridColor), backColorBrush As Brush = New SolidBrush(cellColor)
                    Using gridLinePen As Pen = New Pen(gridBrush)
                        ' Erase the cell.
                        e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                        ' Values are trimmed strings, so entries that differ only in surrounding
                        ' spaces count as equal, and DBNull is left as an empty string.
                        Dim valuea As String = "", valueb As String = "", previousCellValue As String = "", upperCellValue As String = ""
                        Try
                            If Not IsDBNull(e.Value) Then
                                valuea = Trim(Convert.ToString(e.Value))
                            End If
                            ' On the last row this index is out of range; the enclosing Catch then
                            ' takes over, and no bottom line is drawn for that row.
                            valueb = Trim(Convert.ToString(DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value))

                            ' The line is drawn when the next row's text differs from this cell's
                            ' text.
                            If e.RowIndex < DataGridView.Rows.Count - 1 AndAlso valueb <> valuea Then
                                If Not (IsDBNull(valueb) AndAlso IsDBNull(valuea)) Then
                                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                    result = True


                                End If
                            Else
                                ' Reached when the values match: the column to the left, if there
                                ' is one, decides whether the group still ends here.
                                If e.ColumnIndex - 1 >= 0 Then

                                    If e.RowIndex + 1 <= DataGridView.Rows.Count() - 1 Then
                                        If DataGridView.Rows(e.RowIndex + 1) IsNot Nothing Then
                                            If DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex - 1) IsNot Nothing Then
                                                If Not IsDBNull(DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex - 1).Value) Then
                                                    previousCellValue = Trim(DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex - 1).Value.ToString)
                                                End If
                                            End If

                                        End If
                                        If DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1) IsNot Nothing Then

                                            If Not IsDBNull(DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1).Value) Then
                                                upperCellValue = Trim(DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1).Value.ToString)
                                            End If
                                        End If
                                        ' Example with columns Region and City: (North,
                                        ' Springfield) followed by (South, Springfield) has equal
                                        ' cities but different regions, so a bottom line is drawn
                                        ' under the first row.
                                        If previousCellValue <> upperCellValue Then
                                            If Not (IsDBNull(previousCellValue) And IsDBNull(upperCellValue)) Then
                                                e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)

                                            End If
                                        Else
                                            ' When the left column also matches, column 0 is the
                                            ' last tie-break for drawing the bottom line.
                                            If Not (IsDBNull(DataGridView.Rows(e.RowIndex + 1).Cells(0).Value) And IsDBNull(DataGridView.Rows(e.RowIndex).Cells(0).Value)) Then
                                                If DataGridView.Rows(e.RowIndex + 1).Cells(0).Value.ToString <> DataGridView.Rows(e.RowIndex).Cells(0).Value.ToString Then
                                                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                        ' These are cleared so the comparison with the row above starts from empty
                        ' values.
                        previousCellValue = ""
                        upperCellValue = ""
                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

                        Try '31/10/2014

                            If Not IsDBNull(e.Value) Then
                                Dim actualCellValue As String = "", upperCellValue2 As String = ""

                                ' The value of the row above is read only when that row exists;
                                ' for row 0, actualCellValue stays empty.
                                If e.RowIndex - 1 >= 0 AndAlso e.RowIndex - 1 < DataGridView.Rows.Count - 1 Then
                                    If DataGridView.Rows(e.RowIndex - 1) IsNot Nothing Then
                                        If DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex) IsNot Nothing Then
                                            If Not IsDBNull(DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value) Then
                                                actualCellValue = Trim(Convert.ToString(DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value))
                                            End If
                                        End If
                                    End If
                                End If
                                upperCellValue2 = Trim(e.Value.ToString)

                                ' The cell continues a run in its own column, so its text is shown
                                ' only if the left column or column 0 starts a new group here.
                                If e.RowIndex >= 0 AndAlso actualCellValue = upperCellValue2 Then

                                    If e.ColumnIndex - 1 >= 0 Then

                                        previousCellValue = ""
                                        upperCellValue = ""
                                        If e.RowIndex <= DataGridView.Rows.Count - 1 AndAlso Not DataGridView.Rows(e.RowIndex - 1) Is Nothing Then
                                            If Not DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex - 1) Is Nothing Then
                                                If Not IsDBNull(DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex - 1).Value) Then
                                                    previousCellValue = Trim(DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex - 1).Value.ToString)
                                                End If
                                            End If
                                        End If
                                        If Not DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1) Is Nothing Then
                                            If Not IsDBNull(DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1).Value) Then
                                                upperCellValue = Trim(DataGridView.Rows(e.RowIndex).Cells(ColumnIndex - 1).Value.ToString)
                                            End If
                                        End If
                                        If Not (IsDBNull(previousCellValue) AndAlso IsDBNull(upperCellValue)) Then
                                            If previousCellValue <> upperCellValue Then
                                                ' The left column changed against the row above, so
                                                ' this row begins a new group and gets its text.
                                                e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)

                                                ' StopMerge is not declared in this method; it is
                                                ' set only on this path, where a left-column change
                                                ' starts a group.
                                                StopMerge = True
                                            Else
                                                ' Convert.ToString turns DBNull into an empty
                                                ' string, so column 0 can be compared without
                                                ' throwing.
                                                If Not (IsDBNull(DataGridView.Rows(e.RowIndex - 1).Cells(0).Value) And IsDBNull(DataGridView.Rows(e.RowIndex).Cells(0).Value)) Then
                                                    If Convert.ToString(DataGridView.Rows(e.RowIndex - 1).Cells(0).Value) <> Convert.ToString(DataGridView.Rows(e.RowIndex).Cells(0).Value) Then
                                                        e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If

                                Else
                                    ' The value differs from the row above, or this is row 0, so
                                    ' the text is written.
                                    If Not (IsDBNull(actualCellValue) AndAlso IsDBNull(upperCellValue2)) Then
                                        e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                                    End If
                                End If

                            End If
                        Catch ex As Exception

                        End Try


                        e.Handled = True
                    End Using
                End Using
            End If

            ' This check sits outside the column test, so it runs for every painted cell and
            ' writes the current cell's value even when it lies inside a merged run whose text was
            ' suppressed.
            If DataGridView.CurrentCell.ColumnIndex = e.ColumnIndex AndAlso DataGridView.CurrentCell.RowIndex = e.RowIndex Then
                If Not IsDBNull(DataGridView.CurrentCell.Value) Then
                    e.Graphics.DrawString(CStr(DataGridView.CurrentCell.Value), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A run ends when this column or any column to its left differs between adjacent rows. The
    ''' current cell is filled light blue.
    ''' </summary>
    Public Sub MergeSelectedRowtest(ByVal DGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs)
        Dim i As Integer
        On Error Resume Next
        If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then

            ' DBNull cells are skipped entirely, and Handled stays False, so the grid paints them
            ' its default way.
            If Not IsDBNull(e.Value) Then
                Dim bcolor = e.CellStyle.BackColor

                ' CurrentCell can be Nothing, for example when the grid has no selection, so it is
                ' checked before its indexes are read.
                If DGridView.CurrentCell IsNot Nothing AndAlso DGridView.CurrentCell.ColumnIndex = e.ColumnIndex AndAlso DGridView.CurrentCell.RowIndex = e.RowIndex Then
                    bcolor = Color.LightBlue
                End If
                Using gridBrush As Brush = New SolidBrush(DGridView.GridColor), backColorBrush As Brush = New SolidBrush(bcolor)
                    Using gridLinePen As Pen = New Pen(gridBrush)
                        ' Erase the cell.
                        e.Graphics.FillRectangle(backColorBrush, e.CellBounds)

                        ' This column's own value change ends the group, just as in
                        ' MergeSelectedRowex.
                        If e.RowIndex < DGridView.Rows.Count - 1 AndAlso DGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString() <> e.Value.ToString() Then
                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                        End If
                        If e.ColumnIndex > 0 Then
                            ' Columns are scanned from ColumnIndex - 1 down to 0, and the first
                            ' one that differs from the next row draws the line. Example: with
                            ' ColumnIndex 2, column 1 equal and column 0 different, the line is
                            ' drawn when i is 0.
                            For i = ColumnIndex - 1 To 0 Step -1
                                If e.RowIndex < DGridView.Rows.Count - 1 AndAlso (e.ColumnIndex > 0 AndAlso DGridView.Rows(e.RowIndex + 1).Cells(i).Value.ToString() <> DGridView.Rows(e.RowIndex).Cells(i).Value.ToString()) Then
                                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                    Exit For
                                End If
                            Next
                        End If

                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

                        If Not (e.Value Is Nothing) Then
                            ' Text is written when the row above differs in this column or when
                            ' this is row 0.
                            If e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString() = e.Value.ToString() Then
                            Else
                                e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                            End If
                            If e.ColumnIndex > 0 AndAlso e.RowIndex <= DGridView.Rows.Count - 1 Then
                                ' Text is also written when any left column differs from the row
                                ' above, so equal values under a new parent show their text again.
                                For i = ColumnIndex - 1 To 0 Step -1
                                    ' For row 0 this condition is false, so the text is written on
                                    ' the first pass and the loop exits.
                                    If e.RowIndex > 0 AndAlso DGridView.Rows(e.RowIndex - 1).Cells(i).Value.ToString() = DGridView.Rows(e.RowIndex).Cells(i).Value.ToString() Then
                                    Else
                                        e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                                        Exit For
                                    End If
                                Next
                            End If

                        End If
                        e.Handled = True
                    End Using
                End Using
                ' The current cell's value is written again on top of the light-blue fill.
                ' CurrentCell is not checked for Nothing here; an exception at this point is
                ' passed over by On Error Resume Next.
                If DGridView.CurrentCell.ColumnIndex = e.ColumnIndex AndAlso DGridView.CurrentCell.RowIndex = e.RowIndex Then
                    If Not IsDBNull(DGridView.CurrentCell.Value) Then
                        e.Graphics.DrawString(CStr(DGridView.CurrentCell.Value), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                    End If
                End If
            End If
        End If
    End Sub

End Module
End Namespace
