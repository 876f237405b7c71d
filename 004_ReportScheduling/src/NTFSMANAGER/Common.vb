' Searches every cell of a DataGridView for text while a modal progress form with a Cancel button
' is open, and paints matching cells yellow. FindData builds a lower-case pattern, hands itself
' and the callback name "SearchGrid" to a FindProcessingDialog, and opens the form. SearchGrid
' walks the grid row by row and column by column, tests each cell with IsLikeAnything, and closes
' the form when it is done. A Cancel click is relayed by FindProcessingDialog as
' onReportCollectionCanceled, and FindData turns that into a flag that stops both loops. The
' dialog's update methods act only between ShowDialog and CloseDialog.
Namespace NTFSMANAGER
Public Class FindData

    Public Declare Function GetInputState _
    Lib "user32" () As Int32

    ''' <summary>
    ''' Must match the name of the public SearchGrid method below.
    ''' </summary>
    Private Const _strCallBackProcedureName As String = "SearchGrid"
    ''' <summary>
    ''' Reset to zero only inside SearchGrid, and read by FindDataInReport for the result message.
    ''' </summary>
    Private _intOccurances As Integer

    ''' <summary>
    ''' Index of the first row with a match, or -1 when nothing has matched yet.
    ''' </summary>
    Private _intRowIndex As Integer
    Private _objReportGrid As System.Windows.Forms.DataGridView
    Private _strFindText As String

    ''' <summary>
    ''' The text as the user typed it, kept unchanged for the message; _strFindText holds the
    ''' wrapped, lower-cased pattern.
    ''' </summary>
    Private _strFindTextInternal As String
    ''' <summary>
    ''' Both search loops test this flag, and the cancel handler clears it.
    ''' </summary>
    Private _blnReportCollectionContinue As Boolean

    ''' <summary>
    ''' Declared WithEvents, so the assignment below hooks the cancel handler and setting the field
    ''' to Nothing unhooks it.
    ''' </summary>
    Private WithEvents objProgressDlg As FindProcessingDialog
    Public Sub FindDataInReport(ByRef objDataGrid As System.Windows.Forms.DataGridView, ByRef strFindWhat As String)
        If objDataGrid Is Nothing Then Exit Sub

        ' Empty or whitespace-only search text returns without a message.
        If Len(Trim(strFindWhat)) = 0 Then Exit Sub
        If objDataGrid.RowCount = 0 Then Exit Sub

        _strFindTextInternal = strFindWhat

        Dim temp As String
        temp = strFindWhat
        ' Text without * is wrapped as *text*, which makes it a plain substring search. Text that
        ' already contains * is used as typed, so the start and end anchoring in IsLikeAnything
        ' applies.
        If InStr(strFindWhat, "*") = 0 Then
            temp = "*" & temp & "*"
        End If

        ' Cell text is also lower-cased in SearchGrid, so matching ignores case.
        _strFindText = LCase(temp)

        _objReportGrid = objDataGrid

        objProgressDlg = New FindProcessingDialog
        Dim processingDialog As New frmFindProgressDialog
        objProgressDlg.ProgressDialog = processingDialog

        objProgressDlg.CallBackProcedureName = _strCallBackProcedureName
        ' Size in pixels, applied by ShowDialog only when positive.
        objProgressDlg.DialogWidth = 228
        objProgressDlg.DialogHeight = 118
        objProgressDlg.CancelButtonEnabled = True

        ' ShowDialog refuses to open the form until this is set.
        objProgressDlg.DataCollectorObject = Me

        ' Modal, so this returns only after the form has closed.
        objProgressDlg.ShowDialog()

        objProgressDlg.DataCollectorObject = Nothing
        objProgressDlg = Nothing
        processingDialog.Dispose()

        Dim strMessage As String
        strMessage = _intOccurances & " occurrence(s) of " & """" & _strFindTextInternal & """ found."

        ' The scroll hint is added only when more than one cell matched.
        If _intOccurances > 1 Then
            strMessage = strMessage & Space(1) & "Scroll down to view other occurrence(s), if any."
        End If

        MsgBox(strMessage, vbInformation, "Find")

    End Sub

    Public Sub SearchGrid()

        ' A failing statement is skipped and execution goes on with the next one.
        On Error Resume Next
        objProgressDlg.SetReportDescription("Searching the report...")
        _blnReportCollectionContinue = True

        Dim intColIndex As Integer
        Dim intRowIndex As Integer

        Dim strCellText As String

        intRowIndex = 0
        _intOccurances = 0
        _intRowIndex = -1

        Do While intRowIndex < _objReportGrid.RowCount And _blnReportCollectionContinue

            ' GetInputState is nonzero when mouse or keyboard input is waiting, so DoEvents runs
            ' only then. That lets a Cancel click be processed mid-search without pumping messages
            ' on every cell.
            If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

            intColIndex = 0

            Do While intColIndex < _objReportGrid.ColumnCount And _blnReportCollectionContinue

                ' Convert.ToString turns a Nothing cell value into an empty string instead of
                ' failing.
                strCellText = LCase(Convert.ToString(_objReportGrid.Rows(intRowIndex).Cells(intColIndex).Value))

                If GetInputState() <> 0 Then System.Windows.Forms.Application.DoEvents()

                If IsLikeAnything(strCellText, _strFindText) Then

                    _objReportGrid.Rows(intRowIndex).Cells(intColIndex).Style.BackColor = Color.Yellow
                    _intOccurances = _intOccurances + 1
                    ' Only the first matching row is kept, so the grid later scrolls to the
                    ' earliest hit.
                    If _intRowIndex = -1 Then _intRowIndex = intRowIndex

                End If

                intColIndex = intColIndex + 1
            Loop

            intRowIndex = intRowIndex + 1

        Loop

        objProgressDlg.CloseDialog()

        ' Scrolls to column 0 of the first matching row; when nothing matched, the grid is left
        ' where it was.
        If Not _intRowIndex = -1 Then _objReportGrid.FirstDisplayedCell = _objReportGrid.Rows(_intRowIndex).Cells(0)

    End Sub


    ''' <summary>
    ''' Returns True when every literal piece of Pattern occurs in Value in order, each one searched
    ''' for after the end of the previous match. A pattern that does not start with * must begin
    ''' Value, and one that does not end with * must end it. Only * is special. Example: "ab*"
    ''' against "cab" finds "ab" at 2, but Value does not start with "ab", so the position becomes
    ''' -1 and the result is False.
    ''' </summary>
    Private Function IsLikeAnything(ByVal Value As String, ByVal Pattern As String) As Boolean

        ' Check for * first
        Dim s As Short
        Dim m As Short
        Dim i As Short
        Dim sPart As Object
        Dim lPos As Object
        ' The 1-based position where the next InStr starts.
        Dim lStart As Integer = 1

        ' If pattern contains an * then find any occurance of a string
        'following the * (* & ?*3 * H*OD) - Both treated the same.
        Pattern = Replace(Pattern, "*", "+*+")

        ' remove leading & trailing + if any.
        If Left(Pattern, 1) = "+" Then Pattern = Mid(Pattern, 2)
        If Right(Pattern, 1) = "+" Then _
            Pattern = Left(Pattern, Len(Pattern) - 1)

        ' Trace for "*abc*": the replace gives "+*+abc+*+", trimming gives "*+abc+*", and the
        ' split gives "*", "abc", "*".
        sPart = Split(Pattern, "+")

        ' lPos runs parallel to sPart. A "*" entry marks a wildcard slot, and the final checks
        ' skip those entries.
        ReDim lPos(UBound(sPart))

        For s = 0 To UBound(sPart)
            lPos(s) = "*"
        Next s

        ' Find those parts of the string that equate
        ' Thus ?*3*H*OD - the parts are 3 & H & OD
        ' S will hold the resultant pattern to equate to.
        For s = 0 To UBound(sPart)

            If sPart(s) <> "*" And Not IsNothing(sPart(s)) Then
                ' InStr gives a 1-based position, or 0 when the piece is absent. lStart advances
                ' only on a hit, so after a miss the next piece is searched from the same place.
                lPos(s) = InStr(lStart, Value, CStr(sPart(s)))
                If CInt(lPos(s)) > 0 Then lStart = CInt(lPos(s)) + Len(CStr(sPart(s)))

                ' If the first part of the string is something other than
                ' * then the search has to start with that.
                If s = 0 Then

                    ' -1 marks a failed start anchor, which is kept apart from 0 for not found.
                    If Left(Value, Len(sPart(s))) <> sPart(s) Then lPos(s) = -1

                End If

                If lPos(s) <> 0 Then
                    ' A literal in the last slot means the pattern did not end with *, so Value
                    ' must end with it. Example: "*cd" against "cdx" finds 1, but Right gives
                    ' "dx", so the position becomes -1.
                    If s = UBound(sPart) Then

                        If lPos(UBound(lPos)).ToString() <> "*" Then

                            ' if last part - it has to be the last bit of string - unless
                            ' its a *
                            If Right(Value, Len(sPart(s))) <> sPart(s) Then lPos(s) = -1
                        End If

                    End If
                End If
            End If

        Next s

        ' If any parts are not present as a pattern after the *, then the whole pattern fails.

        IsLikeAnything = True

        ' Two literals found at the same position fail the match. Each literal is searched for
        ' after the end of the one before, so "*ab*ab*" against "xaby" gives 2 and 0.
        For s = 0 To UBound(lPos)
            For m = 0 To UBound(lPos)
                If Not (CStr(lPos(m)) = "*") Then
                    If Not (s = m) Then
                        If CStr(lPos(s)) = CStr(lPos(m)) Then
                            IsLikeAnything = False
                            ' This leaves only the inner loop; the outer loop keeps running, but
                            ' the result stays False.
                            Exit For
                        End If
                    End If
                End If
            Next m
        Next s

        ' Any literal left at 0 (not found) or -1 (failed anchor) fails the match.
        If IsLikeAnything Then
            For i = 0 To UBound(lPos)
                If Not (CStr(lPos(i)) = "*") Then
                    If lPos(i) <= 0 Then
                        IsLikeAnything = False
                        Exit Function
                    End If
                End If
            Next i
        End If
    End Function


    Private Sub objProgressDlg_OnReportCollectionCanceled() Handles objProgressDlg.onReportCollectionCanceled
        _blnReportCollectionContinue = False
    End Sub

End Class

Public Class FindProcessingDialog

    Private _strCallBackProcedureName As String
    ''' <summary>
    ''' Set by ShowDialog and cleared by CloseDialog; while it is False, the label and button
    ''' methods do nothing.
    ''' </summary>
    Private _blnProcessDialogVisible As Boolean
    Public Event onReportCollectionCanceled()

    ''' <summary>
    ''' WithEvents, so assigning the form through ProgressDialog hooks the OnCancelClicked relay.
    ''' </summary>
    Private WithEvents objProgressDlg As frmFindProgressDialog

    Private _blnCancelClicked As Boolean
    Private _blncmdCancelEnabled As Boolean
    Private _blnCancelButtonVisible As Boolean
    Private _objDataCollectorObj As FindData

    Private _strDlgCaption As String
    Private _blnCurrProgressLblVisible As Boolean
    ''' <summary>
    ''' A value of 0 keeps the form's own width; _intDlgHeight works the same way.
    ''' </summary>
    Private _intDlgWidth As Short
    Private _intDlgHeight As Short

    Public Property CurrentProgressLabelVisible() As Boolean
        Get
            Return _blnCurrProgressLblVisible
        End Get
        Set(ByVal value As Boolean)
            _blnCurrProgressLblVisible = value
        End Set
    End Property

    Public Property DialogWidth() As Short
        Get
            Return _intDlgWidth
        End Get
        Set(ByVal value As Short)
            _intDlgWidth = value
        End Set
    End Property

    Public Property DialogHeight() As Short
        Get
            Return _intDlgHeight
        End Get
        Set(ByVal value As Short)
            _intDlgHeight = value
        End Set
    End Property

    Public Property DialogCaption() As String
        Get
            Return _strDlgCaption
        End Get
        Set(ByVal value As String)
            _strDlgCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object, but the setter stores the value in a field typed frmFindProgressDialog.
    ''' </summary>
    Public Property ProgressDialog() As Object
        Get
            Return objProgressDlg
        End Get
        Set(ByVal value As Object)
            objProgressDlg = value
        End Set
    End Property

    Public Property DataCollectorObject() As FindData
        Get
            Return _objDataCollectorObj
        End Get
        Set(ByVal value As FindData)
            _objDataCollectorObj = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this only stores the value. EnableCancelButton also changes the button on the open
    ''' form.
    ''' </summary>
    Public Property CancelButtonEnabled() As Boolean
        Get
            Return _blncmdCancelEnabled
        End Get
        Set(ByVal value As Boolean)
            _blncmdCancelEnabled = value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            Return _blnCancelButtonVisible
        End Get
        Set(ByVal value As Boolean)
            _blnCancelButtonVisible = value
        End Set
    End Property

    Public Property CallBackProcedureName() As String
        Get
            Return _strCallBackProcedureName
        End Get
        Set(ByVal value As String)
            _strCallBackProcedureName = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when no form is set, and shows a message when DataCollectorObject is missing.
    ''' </summary>
    Public Sub ShowDialog()

        If Not objProgressDlg Is Nothing Then
            If Not _objDataCollectorObj Is Nothing Then
                _blnProcessDialogVisible = True
                ' Gives the form a reference back to these settings.
                objProgressDlg.gProcessingInfo = Me

                ' New sets the caption to String.Empty, not Nothing, so an empty caption keeps the
                ' form's Text.
                If Not String.IsNullOrEmpty(_strDlgCaption) Then objProgressDlg.Text = _strDlgCaption

                If _intDlgWidth > 0 Then objProgressDlg.Width = _intDlgWidth
                If _intDlgHeight > 0 Then objProgressDlg.Height = _intDlgHeight

                ' Modal; DoEvents after it runs any messages still pending once the form has
                ' closed.
                objProgressDlg.ShowDialog()
                System.Windows.Forms.Application.DoEvents()
            Else
                MsgBox("DataCollectorObject property not set.")
            End If

        End If

    End Sub

    Public Sub CloseDialog()

        If objProgressDlg Is Nothing Then Exit Sub
        If _blnProcessDialogVisible = False Then Exit Sub
        ' The flag is cleared before Close, so a second CloseDialog call, or any later label or
        ' button call, returns early.
        _blnProcessDialogVisible = False
        objProgressDlg.Close()

    End Sub

    ''' <summary>
    ''' Defaults are a Cancel button that is enabled and visible, no caption override, and a size of
    ''' 0, which keeps the form's own size.
    ''' </summary>
    Public Sub New()
        _blnProcessDialogVisible = False
        _blncmdCancelEnabled = True
        _blnCancelButtonVisible = True
        _strDlgCaption = String.Empty
        _intDlgHeight = 0
        _intDlgWidth = 0
    End Sub

    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        If Not objProgressDlg Is Nothing Then
            ' Passes the form's Cancel click on to FindData, which stops its loops.
            RaiseEvent onReportCollectionCanceled()
        End If
    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)

        If objProgressDlg Is Nothing Then Exit Sub
        If _blnProcessDialogVisible = False Then Exit Sub

        objProgressDlg.lblOverallProcessDescription.Text = strDescription
        ' Refresh repaints the label at once instead of waiting for the message loop, which
        ' SearchGrid pumps only when input is pending.
        objProgressDlg.lblOverallProcessDescription.Refresh()

    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)

        If objProgressDlg Is Nothing Then Exit Sub
        If _blnProcessDialogVisible = False Then Exit Sub

        objProgressDlg.lblCurrentProcessDescription.Text = strDescription
        objProgressDlg.lblCurrentProcessDescription.Refresh()

    End Sub

    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)

        If objProgressDlg Is Nothing Then Exit Sub
        If _blnProcessDialogVisible = False Then Exit Sub

        ' Keeps the stored setting in step with the live button.
        _blncmdCancelEnabled = blnEnable
        objProgressDlg.cmdCancel.Enabled = blnEnable

    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)

        If objProgressDlg Is Nothing Then Exit Sub
        If _blnProcessDialogVisible = False Then Exit Sub

        _blnCancelButtonVisible = blnShow
        objProgressDlg.cmdCancel.Visible = blnShow

    End Sub

End Class

End Namespace
