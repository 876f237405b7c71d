' Shows the rows of an error table in a three-column grid and can export them to a timestamped CSV
' file. Loading the form resets a one-time flag and builds the columns; the first activation then
' reads the table through ADO (an MDB file or a SQL back end, chosen by
' ADConnectionManager.BackEndDatabase) using mstr_DbName and mstr_ErrorTableName, which callers
' set before showing the form. Custom cell painting makes repeated values in the first two columns
' look like merged cells, which relies on the query's ordering by src.
Imports NTFSManagerAnalyser
Imports NTFSManagerCommon
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace Global.Data
Friend Class ErrorMessageForm
    Inherits System.Windows.Forms.Form
    
    'To check if the report is generated or not
    Dim mbln_OldReportStatus As Boolean
    Public mstr_DbName As String
    Public mstr_ErrorTableName As String
    Private Const mc_str_ErrorTitle As String = "Unable to collect the following information:"
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click

        Me.Close()
        Me.Refresh()

    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click

        On Error GoTo ErrHandler1

        Dim objARK As Object
        Dim strFileName As String
        Dim nFileNo As Short
        Dim RowCount As Short
        Dim ColumnCount As Short

        objARK = CreateObject("NTFSManagerSupport.ARKInfo")

        ' Errors raised inside the ARKInfo component are logged to this file in the application
        ' path.
        objARK.ErrorLogFileName = GStr_AppPath & "NTFSSecurityManagerErrorLog.Log"

        ' The file name is built from the current date and time, so each save normally gets a new
        ' file in the application path.
        strFileName = GStr_AppPath & VB6.Format(Now, "DD_MM_YY_HH_MM_SS") & ".csv"

        nFileNo = FreeFile()

        ' Dir returns an empty string when no such file exists, so Kill only runs when a file with
        ' the same name is already present.
        If Len(Dir(strFileName)) Then
            Kill(strFileName)
        End If

        FileOpen(nFileNo, strFileName, OpenMode.Output)

        PrintLine(nFileNo, "NTFS Security Manager" & Space(1) & "(NTFSSecurityManager) v2.2")
        PrintLine(nFileNo, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(nFileNo, "Copyright © 2012-2013 Pelvera Software Systems Private Limited. All Rights Reserved.")
        PrintLine(nFileNo, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(nFileNo, "Current Server   : " & Environ("COMPUTERNAME"))
        PrintLine(nFileNo, "Operating System : " & objARK.GetOs(Environ("COMPUTERNAME")))
        PrintLine(nFileNo, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(nFileNo, "Date             : " & VB6.Format(Today, "mm-dd-yyyy"))
        PrintLine(nFileNo, "Time             : " & VB6.Format(TimeOfDay, "hh:mm:ss"))
        PrintLine(nFileNo, "-----------------------------------------------------------------------------------------------------------")

        With GrdErr
            For RowCount = 0 To .RowCount - 1
                For ColumnCount = 0 To .ColumnCount - 1
                    ' Each cell is wrapped in double quotes and its inner quotes are doubled, so a
                    ' value such as He said "hi" is written as "He said ""hi""",. Appending an
                    ' empty string turns a Nothing value into an empty field. Every cell,
                    ' including the last one in the row, is followed by a comma.
                    Print(nFileNo, """" & Replace(.Rows(RowCount).Cells(ColumnCount).Value & "", """", """""") & """,")
                Next
                PrintLine(nFileNo, "")
            Next
        End With

' Both the normal path and the error path reach this label, so the file is closed and the form is
' closed either way. nFileNo stays 0 if the error happened before FreeFile returned a number.
ErrHandler:
        If nFileNo > 0 Then FileClose(nFileNo)

        objARK = Nothing

        Me.Close()
        Me.Refresh()

        Exit Sub

ErrHandler1:
        MsgBox("The following error occurred saving the report status:" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "NTFS Security Manager")
        Call WriteToLog(Err.Number, Err.Description, "frmErrMsg", "cmdSave")

        Resume ErrHandler

    End Sub
    Private Sub frmErrorMsg_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        ' Activated fires every time the form regains focus. Without this check, each return to
        ' the form would query the database again.
        If mbln_OldReportStatus Then Exit Sub

        mbln_OldReportStatus = True

        Me.Refresh()

        'Load Report Status
        LoadErrorInfo()

        lblDescription.Text = mc_str_ErrorTitle

    End Sub

    Private Sub frmErrorMsg_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        mbln_OldReportStatus = False

        lblDescription.Text = "Loading report status..."

        ' Setting the count to 0 first drops any existing columns, so the three columns built next
        ' are always fresh.
        GrdErr.ColumnCount = 0

        GrdErr.ColumnCount = 3

        GridSettings()

        Me.Text = "NTFSSecurityManager"

    End Sub
    Private Sub LoadErrorInfo()

        On Error GoTo ErrHandler1
        Dim objADO As Object
        Dim objRS As Object

        objADO = Nothing
        objRS = Nothing

        ' The old rows are removed first.
        GrdErr.Rows.Clear()
        'Create the connection object
        If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
            objADO = CreateObject("ADODB.Connection")
            objRS = CreateObject("ADODB.Recordset")
            objADO.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mstr_DbName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.SQL Then
            OpenDBConnectionEx(objADO, mstr_DbName)
        End If

        ' An ADO State of nonzero means the connection opened. If it did not open, nothing is read
        ' and cleanup still runs at ErrHandler.
        If objADO.State Then

            If ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB Then
                ' 0 and 1 are ADO's forward-only cursor and read-only lock. Ordering by src keeps
                ' equal sources next to each other, which the merged painting depends on.
                objRS.Open("Select * from tblerror order by src", objADO, 0, 1)
            Else
                Call OpenRecordsetEx(objADO, objRS, "Select * from " & mstr_ErrorTableName & " order by src")
            End If

            Dim lngCount As Short

            If objRS.State Then

                Cursor.Current = Cursors.Default

                If Not objRS.EOF Then

                    Me.Cursor = Cursors.Default

                    ' Window redrawing is suspended while the rows are added. LockWindowUpdate(0)
                    ' at ErrHandler releases it on both the success and error paths.
                    LockWindowUpdate((Me.Handle).ToInt32)

                    Do While Not objRS.EOF
                        ' lngCount stays 0 and acts as the base column index, so src,
                        ' ErrorItemName and ErrorMessage fill columns 0, 1 and 2 of the row that
                        ' was just added.
                        lngCount = 0
                        lbltext.Height = 15
                        GrdErr.RowCount = GrdErr.RowCount + 1


                        GrdErr.Rows(GrdErr.RowCount - 1).Cells(lngCount).Value = objRS("src").Value
                        lbltext.Text = objRS("src").Value

                        GrdErr.Rows(GrdErr.RowCount - 1).Cells(lngCount + 1).Value = objRS("ErrorItemName").Value
                        lbltext.Text = objRS("ErrorItemName").Value

                        GrdErr.Rows(GrdErr.RowCount - 1).Cells(lngCount + 2).Value = objRS("ErrorMessage").Value
                        lbltext.Text = objRS("ErrorMessage").Value

                        objRS.MoveNext()
                    Loop

                End If

            End If

        End If

ErrHandler:
        On Error Resume Next
        LockWindowUpdate(0)

        ' Each object is closed only if it exists and is still open. On Error Resume Next keeps
        ' cleanup going if a close fails.
        If objRS IsNot Nothing AndAlso objRS.State Then objRS.Close()

        If objADO IsNot Nothing AndAlso objADO.State Then objADO.Close()

        objRS = Nothing
        objADO = Nothing

        Exit Sub

ErrHandler1:
        MsgBox("The following error occurred loading the report status:" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "NTFS Security Manager")
        Call WriteToLog(Err.Number, Err.Description, "frmErrorMsg", "LoadErrorInfo")

        Resume ErrHandler

    End Sub
    Private Sub GridSettings()

        Dim gr As Graphics = GrdErr.CreateGraphics()
        GrdErr.Columns(0).HeaderText = "Domain/Server"
        GrdErr.Columns(1).HeaderText = "Information"
        GrdErr.Columns(2).HeaderText = "Remarks"
        gr.Dispose()

    End Sub

    ''' <summary>
    ''' Paints one cell of column ColumnIndex itself and sets e.Handled. The bottom grid line is
    ''' drawn only where the next row's value differs, and the text only on the first row of a run
    ''' of equal values. For src values A, A, B: row 0 shows "A" with no bottom line, row 1 shows no
    ''' text but gets a bottom line, and row 2 shows "B". The last row gets no bottom line. On Error
    ''' Resume Next lets painting continue if a neighbouring cell's value is Nothing.
    ''' </summary>
    Sub MergeSelectedRow(ByVal DataGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs)
        On Error Resume Next
        If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then
            Using gridLineBrush As New SolidBrush(DataGridView.GridColor), backColorBrush As New SolidBrush(e.CellStyle.BackColor)
                Using gridLinePen As New Pen(gridLineBrush)
                    e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                    If e.RowIndex < DataGridView.Rows.Count - 1 AndAlso DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString <> e.Value.ToString Then
                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                    End If
                    ' The right border is always drawn, so column separators stay visible inside
                    ' merged runs.
                    e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                    If e.Value IsNot Nothing Then
                        If Not (e.RowIndex > 0 AndAlso DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString = e.Value.ToString) Then
                            e.Graphics.DrawString(CType(e.Value, String), e.CellStyle.Font, Brushes.Black, CType(e.CellBounds.X + 2, Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                        End If

                    End If

                    ' Marking the event handled stops the grid from drawing its default content
                    ' over this painting.
                    e.Handled = True
                End Using
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Only columns 0 and 1 are merged. Remarks cells in column 2 are painted normally.
    ''' </summary>
    Private Sub GrdErr_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles GrdErr.CellPainting

        MergeSelectedRow(sender, 0, e)
        MergeSelectedRow(sender, 1, e)

    End Sub
End Class
End Namespace
