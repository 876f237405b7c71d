' Drives a modal progress dialog for report-collecting code. The caller assigns a ProgressDialog
' form, then ShowDialog hands this controller to the form through gProcessingInfo and blocks until
' the form closes. While the dialog is up, the setters update the title, labels, progress bar and
' cancel button, and the getters expose its controls and window handles. Every such call first
' checks that a dialog is assigned and that blnDialogExists is set. Calls made before ShowDialog
' or after CloseDialog therefore do nothing, and the getters return Nothing or 0. A click on the
' form's cancel button is passed on as onReportCollectionCanceled.
Imports NTFSManagerDataCom
Namespace Global.AppConstants
Friend Class ReportProgressController

    Const ModuleConst As String = "PrepareReport"

    '
    ' Variables
    '
    Private blnDialogExists As Boolean

    '
    '   Events
    '

    Public Event onReportCollectionCanceled As ReportCancelledHandler

    '
    '   Objects
    '

    Private WithEvents objProgressDlg As AppConstants.ProgressDialog
    Private blnCancelledReport As Boolean

    '
    '   Properties
    '
    Private blnCancelButtonEnabled As Boolean
    Private blnCancelButtonVisible As Boolean
    Private objDataCollector As Object
    Private lngColumn As Int32
    Private blnShowProgressBar As Boolean
    ''' <summary>
    ''' Last whole percent written to the title; it starts at 0, so the title is first rewritten
    ''' when the computed percent differs from 0.
    ''' </summary>
    Private lnCurrentPercent As Integer

    ''' <summary>
    ''' Records the choice in blnShowProgressBar and applies it to the bar, but only while the
    ''' dialog is showing.
    ''' </summary>
    Public Sub ShowProgressBar(ByVal blnShow As Boolean)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                blnShowProgressBar = blnShow
                objProgressDlg.ProgressBar.Visible = blnShow

            End If

        End If

    End Sub

    Public Sub SetMaxProgressBarValue(ByVal lngValue As Int32)

        ' Any runtime error jumps to MyErrorHandler at the end, so the call simply returns.
        On Error GoTo MyErrorHandler

        ' Zero or negative maxima are ignored, leaving the previous range in place.
        If lngValue <= 0 Then
            'bad value - do nothing
        Else

            If Not objProgressDlg Is Nothing Then
                If blnDialogExists Then

                    ' Value is reset to 0 so the bar restarts empty for the new range. SetProgress
                    ' writes raw completed counts into the bar, so the maximum set here should be
                    ' the total passed there.
                    objProgressDlg.ProgressBar.Minimum = 0
                    objProgressDlg.ProgressBar.Maximum = lngValue
                    objProgressDlg.ProgressBar.Value = 0

                End If
            End If

        End If

MyErrorHandler:
    End Sub

    Public Sub SetTitle(ByVal strTitle As String)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                ' Refresh repaints the caption at once instead of waiting for the message loop.
                objProgressDlg.Text = strTitle
                objProgressDlg.Refresh()

            End If

        End If

    End Sub

    Public Sub SetProgress(ByVal lngCompleted As Int32, ByVal lngTotal As Int32)
        Dim lngPercent As Int32
        Dim strMsg As String

        ' A Value outside Minimum..Maximum, or an Int32 overflow in lngCompleted * 100 for counts
        ' above 21,474,836, jumps to MyErrorHandler and leaves the title and label as they were.
        On Error GoTo MyErrorHandler

        ' A negative count or a total below 1 is ignored, which also keeps the division below from
        ' dividing by zero.
        If lngCompleted < 0 Or lngTotal < 1 Then
            'bad value - do nothing
        Else
            If Not objProgressDlg Is Nothing Then
                If blnDialogExists Then

                    ' The / operator divides as Double, and assignment to Int32 rounds with
                    ' banker's rounding: 1 of 3 gives 33.33 and then 33, 2 of 3 gives 66.67 and
                    ' then 67, and 1 of 8 gives 12.5 and then 12.
                    lngPercent = (lngCompleted * 100) / lngTotal
                    ' The bar takes the raw completed count, not the percent, so its Maximum must
                    ' already equal lngTotal through SetMaxProgressBarValue.
                    objProgressDlg.ProgressBar.Value = lngCompleted

                    ' The title is rewritten only when the whole percent changes, at most once per
                    ' percent, while the label below changes on every call.
                    If lnCurrentPercent <> lngPercent Then
                        lnCurrentPercent = lngPercent
                        strMsg = Space(1) & CStr(lngPercent) & "% Completed"

                        CType(objProgressDlg, Form).Text = strMsg
                    End If

                    ' For example, 5 of 20 gives "Finished 5 of 20"; this overwrites whatever
                    ' SetReportItemDescription last put in the same label.
                    strMsg = "Finished " & lngCompleted & " of " & lngTotal

                    objProgressDlg.CurrentDescriptionLabel.Text = strMsg
                    objProgressDlg.CurrentDescriptionLabel.Refresh()
                End If
            End If
        End If

MyErrorHandler:
    End Sub

    Public Sub ShowDialog()

        If Not objProgressDlg Is Nothing Then

            ' Set before the modal ShowDialog call because that call blocks until the form closes;
            ' without it, the setters used while the dialog is up would do nothing.
            blnDialogExists = True

            ' Gives the form a reference back to this controller before it is shown.
            objProgressDlg.gProcessingInfo = Me

            objProgressDlg.ShowDialog()

            ' Runs only after the dialog has closed, letting pending messages be processed before
            ' control returns to the caller.
            Application.DoEvents()

        End If

    End Sub

    Public Sub ShowDialog_WithParent(ByVal parent As Form)

        If Not objProgressDlg Is Nothing Then

            blnDialogExists = True

            objProgressDlg.gProcessingInfo = Me

            ' Same sequence as ShowDialog, with parent as the owner of the modal dialog.
            objProgressDlg.ShowDialog(parent)

            Application.DoEvents()

        End If

    End Sub

    Public Sub CloseDialog()

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                ' Cleared before Close, so setters called from this point on do nothing and
                ' getters return Nothing or 0.
                blnDialogExists = False

                objProgressDlg.Close()

            End If

        End If

    End Sub

    Public Property ProgressDialog As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal vData As Object)
            ' Takes Object and converts it to ProgressDialog on assignment; a form of any other
            ' type throws InvalidCastException here.
            objProgressDlg = vData
        End Set
    End Property
    Public Property DataCollectorObject As Object
        Get
            DataCollectorObject = objDataCollector
        End Get
        Set(ByVal vData As Object)
            objDataCollector = vData
        End Set
    End Property

    Public Property CancelButtonEnabled As Boolean
        Get
            CancelButtonEnabled = blnCancelButtonEnabled
        End Get
        Set(ByVal vData As Boolean)
            blnCancelButtonEnabled = vData
        End Set
    End Property
    Public Property CancelButtonVisible As Boolean
        Get
            CancelButtonVisible = blnCancelButtonVisible
        End Get
        Set(ByVal vData As Boolean)
            blnCancelButtonVisible = vData
        End Set
    End Property

    ''' <summary>
    ''' Always returns the fixed name held in ModuleConst, "PrepareReport".
    ''' </summary>
    Public ReadOnly Property CallBackProcedureName As String
        Get
            CallBackProcedureName = ModuleConst
        End Get
    End Property

    ''' <summary>
    ''' The cancel-button flags start True and blnDialogExists starts False. The two flags only
    ''' reach the real button through EnableCancelButton and ShowCancelButton; the
    ''' CancelButtonEnabled and CancelButtonVisible properties just store them.
    ''' </summary>
    Private Sub DefaultSettings()

        blnDialogExists = False
        blnCancelButtonEnabled = True
        blnCancelButtonVisible = True

    End Sub

    Public Sub New()

        DefaultSettings()

    End Sub

    ''' <summary>
    ''' Forwards the form's cancel click to subscribers; it neither closes the dialog nor stops any
    ''' work itself.
    ''' </summary>
    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked

        If Not objProgressDlg Is Nothing Then

            RaiseEvent onReportCollectionCanceled()

        End If

    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objProgressDlg.OverallDescriptionLabel.Text = strDescription
                objProgressDlg.OverallDescriptionLabel.Refresh()

            End If

        End If

    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objProgressDlg.CurrentDescriptionLabel.Text = strDescription
                objProgressDlg.CurrentDescriptionLabel.Refresh()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Updates the stored flag and the real button together, but only while the dialog is showing.
    ''' Before that, the flag can only be changed through CancelButtonEnabled.
    ''' </summary>
    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                blnCancelButtonEnabled = blnEnable

                objProgressDlg.CancelButton.Enabled = blnEnable

            End If

        End If

    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                blnCancelButtonVisible = blnShow

                objProgressDlg.CancelButton.Visible = blnShow

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing whenever no dialog is showing, so callers must check the result before using
    ''' the control.
    ''' </summary>
    Public Function GetReportNameIndicatorTextControl() As RichTextBox

        Dim objControl As RichTextBox

        objControl = Nothing

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objControl = objProgressDlg.OverallDescriptionBox

            End If

        End If

        GetReportNameIndicatorTextControl = objControl

    End Function

    Public Function GetReportItemIndicatorTextControl() As RichTextBox

        Dim objControl As RichTextBox

        objControl = Nothing

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objControl = objProgressDlg.txtCurrentProcessDescription

            End If

        End If

        GetReportItemIndicatorTextControl = objControl

    End Function

    ''' <summary>
    ''' Each of the four HWND getters returns 0 when no dialog is showing; otherwise it returns the
    ''' window handle as an Int32.
    ''' </summary>
    Public Function GetCancelDialogHWND() As Integer

        Dim lngControlHWND As Integer

        lngControlHWND = 0

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                lngControlHWND = objProgressDlg.Handle.ToInt32

            End If

        End If

        GetCancelDialogHWND = lngControlHWND

    End Function

    Public Function GetCancelButtonHWND() As Integer

        Dim lngControlHWND As Integer

        lngControlHWND = 0

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                lngControlHWND = objProgressDlg.CancelButton.Handle.ToInt32

            End If

        End If

        GetCancelButtonHWND = lngControlHWND

    End Function

    Public Function GetReportNameIndicatorHWND() As Integer

        Dim lngControlHWND As Integer

        lngControlHWND = 0

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                lngControlHWND = objProgressDlg.OverallDescriptionBox.Handle.ToInt32

            End If

        End If

        GetReportNameIndicatorHWND = lngControlHWND

    End Function

    Public Function GetReportItemIndicatorHWND() As Integer

        Dim lngControlHWND As Integer

        lngControlHWND = 0

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                lngControlHWND = objProgressDlg.txtCurrentProcessDescription.Handle.ToInt32

            End If

        End If

        GetReportItemIndicatorHWND = lngControlHWND

    End Function

    ''' <summary>
    ''' Signature of onReportCollectionCanceled: with no arguments, subscribers learn only that
    ''' cancel was clicked.
    ''' </summary>
    Public Delegate Sub ReportCancelledHandler()

End Class
End Namespace
