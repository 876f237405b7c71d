' Searches every cell of a DataGridView for a case-insensitive wildcard pattern, paints matching
' cells yellow and reports the count in a message box. FindDataInReport checks its input, stores
' the lowercased pattern and the grid in fields, then shows a FindProcessingDialog modally with
' itself as the data collector and "SearchGrid" as the callback name. SearchGrid reads those
' fields, scans while the dialog is up and closes it when done, which lets FindDataInReport resume
' and report lngOccurCount. A Cancel click on the dialog arrives through
' onReportCollectionCanceled and stops the loops through enIsSearchContinues, while strLike does
' the matching for each cell.
Namespace NTFSManagerDomainScanner
Public Class FindData
    ''' <summary>
    ''' Name of the search method below, handed to the dialog as its callback procedure name.
    ''' </summary>
    Private Const conProcedureName As String = "SearchGrid"

    Private objDataGrid As System.Windows.Forms.DataGridView
    Private strSearchStr As String
    Private strOLDSearchStr As String
    Private lngOccurCount As Integer
    Private lngFirstRowIndex As Integer
    ''' <summary>
    ''' Cleared by the dialog's cancel event, and both scan loops test it before each step.
    ''' </summary>
    Private enIsSearchContinues As Boolean

    Private WithEvents objProgressDlg As FindProcessingDialog

    ''' <summary>
    ''' Win32 call that returns nonzero when mouse or keyboard messages are waiting, so DoEvents
    ''' runs only when there is input, such as a Cancel click, to handle.
    ''' </summary>
    Public Declare Function GetInputState Lib "user32" () As Integer

    Public Sub FindDataInReport(ByRef objDataGrid As System.Windows.Forms.DataGridView, ByRef strFindWhat As String)

        Dim objProgressDialog As frmFindProgressDialog
        Dim strSearchStr As String

        If objDataGrid Is Nothing = True Then
            Exit Sub
        End If

        If Len(Trim(strFindWhat)) = 0 Then
            Exit Sub
        End If

        If objDataGrid.RowCount = 0 Then
            Exit Sub
        End If

        ' The text as typed is kept for the result message, while the search copy below gets
        ' wildcards and lowercase.
        Me.strOLDSearchStr = strFindWhat

        strSearchStr = strFindWhat
        ' Text with no "*" becomes a contains-search, so "abc" turns into "*abc*". Text that
        ' already has a "*" is used as given, so "abc*" matches only cells that start with "abc".
        If InStr(strFindWhat, "*") = 0 Then
            strSearchStr = "*" + strSearchStr + "*"
        End If
        ' Lowercased here, and each cell is lowercased in SearchGrid, so matching ignores case.
        Me.strSearchStr = LCase(strSearchStr)

        Me.objDataGrid = objDataGrid

        objProgressDlg = New FindProcessingDialog()
        objProgressDialog = New frmFindProgressDialog()

        objProgressDlg.ProgressDialog = objProgressDialog
        objProgressDlg.CallBackProcedureName = conProcedureName

        ' Size in pixels; the wrapper applies width and height only when they are above zero.
        objProgressDlg.DialogWidth = 228
        objProgressDlg.DialogHeight = 118
        objProgressDlg.CancelButtonEnabled = True

        objProgressDlg.DataCollectorObject = Me
        ' Blocks until the dialog closes, which SearchGrid does at the end of its scan.
        objProgressDlg.ShowDialog()

        objProgressDlg.DataCollectorObject = Nothing
        objProgressDlg = Nothing
        objProgressDialog.Dispose()

        Dim strMessage As String

        ' Example: 3 hits for "Admin" give "3 occurrence(s) of "Admin" found.", and the scroll
        ' hint is added only when there is more than one hit.
        strMessage = (CStr(Me.lngOccurCount) + " occurrence(s) of """ + Me.strOLDSearchStr + """ found.")
        If Me.lngOccurCount > 1 Then
            strMessage = (strMessage + (Space(1) + "Scroll down to view other occurrence(s), if any."))
        End If

        MsgBox(strMessage, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Information, MsgBoxStyle), "Find")
    End Sub

    Public Sub SearchGrid()
        ' Any run-time error, for instance from reading a cell, skips to the next statement.
        On Error Resume Next

        objProgressDlg.SetReportDescription("Searching the report...")

        enIsSearchContinues = True

        Dim lngRow As Integer
        Dim lngCol As Integer

        lngRow = 0
        lngOccurCount = 0
        ' -1 means no hit yet, so only the first matching row is recorded.
        lngFirstRowIndex = -1

        While (lngRow < objDataGrid.RowCount And enIsSearchContinues = True)
            ' Lets a Cancel click be handled between rows and cells, because the scan otherwise
            ' never returns to the message loop.
            If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

            lngCol = 0
            While (lngCol < objDataGrid.ColumnCount And enIsSearchContinues = True)
                Dim strText As String

                ' Convert.ToString turns an empty cell value into an empty string before
                ' lowercasing.
                strText = LCase(Convert.ToString(objDataGrid.Rows(lngRow).Cells(lngCol).Value))

                If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                If strLike(strText, Me.strSearchStr) = True Then
                    objDataGrid.Rows(lngRow).Cells(lngCol).Style.BackColor = System.Drawing.Color.Yellow
                    Me.lngOccurCount = Me.lngOccurCount + 1

                    If lngFirstRowIndex = -1 Then
                        lngFirstRowIndex = lngRow
                    End If
                End If
                lngCol = lngCol + 1
            End While
            lngRow = lngRow + 1
        End While

        ' Closing ends the modal ShowDialog call in FindDataInReport, and the grid then scrolls so
        ' the first row with a hit is at the top.
        Me.objProgressDlg.CloseDialog()
        If lngFirstRowIndex <> -1 Then
            objDataGrid.FirstDisplayedCell = objDataGrid.Rows(lngFirstRowIndex).Cells(0)
        End If
    End Sub


    ''' <summary>
    ''' Wildcard match where "*" stands for any run of characters. The pattern is cut into literal
    ''' parts and "*" markers, and each literal is found in order with InStr. It matches only if
    ''' every literal is found, literals without a wildcard beside them sit at the start or end, and
    ''' no two literals share a position.
    ''' </summary>
    Private Function strLike(ByVal strToCheck As String, ByVal strPattern As String) As Boolean


        ' Example: "*ab*" becomes "+*+ab+*+", then "*+ab+*" after the outer "+" is trimmed, which
        ' Split turns into "*", "ab", "*". A "+" in the user's text also splits, so "a+b" looks
        ' for "a" and then "b".
        strPattern = Replace(strPattern, "*", "+*+")

        If Left(strPattern, 1) = "+" Then
            strPattern = Mid(strPattern, 2)
        End If

        If Right(strPattern, 1) = "+" Then
            strPattern = Left(strPattern, Len(strPattern) - 1)
        End If

        Dim i As Int16
        Dim StringParts As Object
        Dim partPositions As Object
        Dim blnCheck As Boolean
        Dim lngStart As Integer = 1


        StringParts = Split(strPattern, "+", -1)
        ' One slot per part. "*" marks a wildcard slot, and a number is the 1-based hit position,
        ' with 0 for not found and -1 for a failed anchor.
        partPositions = New Object(UBound(StringParts)) {}

        For i = 0 To UBound(StringParts)
            partPositions(i) = "*"
        Next

        For i = 0 To UBound(StringParts)
            If StringParts(i) <> "*" And Not IsNothing(StringParts(i)) Then
                ' The search starts after the previous hit, which keeps the literals in order.
                ' Example: "ab" in "xabc" is found at 2, and the next search starts at 4.
                partPositions(i) = InStr(lngStart, strToCheck, CStr(StringParts(i)))
                If CInt(partPositions(i)) > 0 Then lngStart = CInt(partPositions(i)) + Len(CStr(StringParts(i)))

                ' A first part that is not "*" means the pattern has no leading wildcard, so it
                ' must match at the very start of the text.
                If i = 0 Then
                    If Left(strToCheck, Len(StringParts(i))) <> StringParts(i) Then
                        partPositions(i) = -1
                    End If
                End If

                If partPositions(i) <> 0 Then
                    ' Likewise a last literal part must end the cell text.
                    If i = UBound(StringParts) Then
                        If partPositions(UBound(partPositions)).ToString() <> "*" Then
                            If Right(strToCheck, Len(StringParts(i))) <> StringParts(i) Then
                                partPositions(i) = -1
                            End If
                        End If
                    End If
                End If
            End If
        Next

        '----------------------------------
        blnCheck = True
        ' Two literal parts at the same position fail the match. Each part is searched for after
        ' the one before, so "*ab*ab*" matches "xabyab" but not "xaby".
        Dim z As Int16
        For i = 0 To UBound(partPositions)
            For z = 0 To UBound(partPositions)
                If CStr(partPositions(z)) <> "*" Then
                    If z <> i Then
                        If CStr(partPositions(i)) = CStr(partPositions(z)) Then
                            blnCheck = False
                            ' Leaves only the inner loop, but blnCheck stays False, so the result
                            ' is still a failure.
                            Exit For
                        End If
                    End If
                End If
            Next
        Next

        '----------------------------------
        If blnCheck = True Then
            For i = 0 To UBound(partPositions)
                If CStr(partPositions(i)) <> "*" Then
                    ' Any literal at 0 or -1 fails the whole match.
                    If partPositions(i) <= 0 Then
                        blnCheck = False
                        Exit For
                    End If
                End If
            Next
        End If
        strLike = blnCheck
    End Function

    Private Sub OnReportCollectionCanceled() Handles objProgressDlg.onReportCollectionCanceled
        enIsSearchContinues = False
    End Sub

End Class
End Namespace
