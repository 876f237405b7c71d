Namespace ReportScheduling
''' <summary>
''' Drives the progress dialog (ProgressDialogForm) shown while report data is collected. Every member that touches the
''' dialog first returns quietly when no dialog is set or it is not shown. In that case handle
''' getters return 0 and control getters return Nothing.
''' </summary>
Friend Class ProgressDialogController
    Private Const dicerCALLBACK_PROCEDURE_NAME As String = "EnumerateFolders"
    Private mblnProgrDlgShown As Boolean
    ''' <summary>
    ''' Set to True together with CancelButtonclicked when the dialog's cancel is clicked.
    ''' </summary>
    Public isReportCancelled As Boolean

    Public Delegate Sub ReportCanceledHandler()
    Public Event onReportCollectionCanceled As ReportCanceledHandler
    Private WithEvents objProgressDlg As ProgressDialogForm
    Private mblnIsCancelButtonEnabled As Boolean
    Private mblnIsCancelButtonVisible As Boolean
    Private mblnCancelButtonClicked As Boolean

    Private mDataCollectorObject As Object
    Private mstrTitleCaption As String

    Private mintNewPercentValue As Integer
    Private bytMaxProgressBarValue As Integer

    Private mblnIsProgressBarVisible As Boolean

    Public Property DialogCaption() As String
        Get
            Return mstrTitleCaption
        End Get
        Set(ByVal Value As String)
            ' The caption is stored trimmed, so leading and trailing spaces never reach it.
            mstrTitleCaption = Trim(Value)
        End Set
    End Property

    Public Property ProgressDialog() As Object
        Get
            Return objProgressDlg
        End Get
        Set(ByVal value As Object)
            ' CType throws if the value is not a ProgressDialogForm. Nothing is accepted, and every
            ' dialog call then returns early.
            objProgressDlg = CType(value, ProgressDialogForm)
        End Set
    End Property
    Public Property DataCollectorObject() As Object
        Get
            Return mDataCollectorObject
        End Get
        Set(ByVal Value As Object)
            mDataCollectorObject = Value
        End Set
    End Property
    Public Property CancelButtonEnabled() As Boolean
        Get
            Return mblnIsCancelButtonEnabled
        End Get
        Set(ByVal Value As Boolean)
            mblnIsCancelButtonEnabled = Value
        End Set
    End Property
    Public Property CancelButtonVisible() As Boolean
        Get
            Return mblnIsCancelButtonVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnIsCancelButtonVisible = Value
        End Set
    End Property
    Public Property CancelButtonclicked() As Boolean
        Get
            Return mblnCancelButtonClicked
        End Get
        Set(ByVal Value As Boolean)
            mblnCancelButtonClicked = Value
        End Set
    End Property
    Public ReadOnly Property CallBackProcedureName() As String
        Get
            ' The report windows and wizards joined here from ReportProgress/ProcessingDialog are called back at Prepare.
            If Not DataCollectorObject Is Nothing AndAlso DataCollectorObject.GetType().GetMethod(dicerCALLBACK_PROCEDURE_NAME) Is Nothing Then Return "Prepare"
            Return dicerCALLBACK_PROCEDURE_NAME
        End Get
    End Property
    ''' <summary>
    ''' ShowDialog is modal, so this call blocks until the dialog closes. The shown flag is set
    ''' first so that updates made while the dialog is open are applied. DoEvents runs only after
    ''' the dialog has closed.
    ''' </summary>
    Public Sub ShowDialog()
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        mblnProgrDlgShown = True
        objProgressDlg.gProcessingInfo = Me
        objProgressDlg.ShowDialog()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' The shown flag is cleared before Close, so a second call returns early and later updates are
    ''' ignored.
    ''' </summary>
    Public Sub CloseDialog()
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'the dialog is already closed and hence nothing to do
            Exit Sub
        End If
        mblnProgrDlgShown = False
        objProgressDlg.Close()
    End Sub

    Private Sub Class_Initialize_Renamed()
        mblnProgrDlgShown = False
        mblnIsCancelButtonEnabled = True
        mblnIsCancelButtonVisible = True
    End Sub

    Public Sub New()

        Class_Initialize_Renamed()

    End Sub

    ''' <summary>
    ''' This class handles onReportCollectionCanceled itself and sets the same flag that
    ''' CancelButtonclicked sets next. SetCancel then marks the hidden text box.
    ''' </summary>
    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked

        If objProgressDlg Is Nothing = False Then
            '//Raise the event.
            RaiseEvent onReportCollectionCanceled()

            isReportCancelled = True

            CancelButtonclicked = True
            SetCancel()
        End If

    End Sub
    Public Sub SetReportDescription(ByVal strDescription As String)
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If
        objProgressDlg.OverallProcessLabel.Text = strDescription
        objProgressDlg.OverallProcessLabel.Refresh()
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If
        objProgressDlg.CurrentProcessLabel.Text = strDescription
        objProgressDlg.CurrentProcessLabel.Refresh()
    End Sub

    ''' <summary>
    ''' Keeps mblnIsCancelButtonVisible in step with the button. Setting the CancelButtonVisible
    ''' property alone changes only the field.
    ''' </summary>
    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If
        mblnIsCancelButtonVisible = blnShow
        objProgressDlg.CancelButton.Visible = blnShow
    End Sub

    Public Function GetHiddenTextBoxHWND() As Integer
        Dim lHWND As Integer

        lHWND = 0

        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If

        lHWND = objProgressDlg.HiddenTextBox.Handle.ToInt32

        Return lHWND
    End Function

    Public Function GetReportNameIndicatorTextControl() As System.Windows.Forms.RichTextBox
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If
        Return objProgressDlg.OverallDescriptionBox
    End Function
    Public Function GetReportItemIndicatorTextControl() As System.Windows.Forms.RichTextBox
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If
        Return objProgressDlg.txtCurrentProcessDescription
    End Function

    Public Function GetCancelDialogHWND() As Integer
        Dim lHWND As Integer

        lHWND = 0

        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If

        lHWND = objProgressDlg.Handle.ToInt32

        Return lHWND
    End Function

    Public Function GetCancelButtonHWND() As Integer
        Dim lHWND As Integer

        lHWND = 0

        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If

        lHWND = objProgressDlg.CancelButton.Handle.ToInt32

        Return lHWND
    End Function

    Public Function GetReportNameIndicatorHWND() As Integer
        Dim lHWND As Integer

        lHWND = 0

        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If

        lHWND = objProgressDlg.OverallDescriptionBox.Handle.ToInt32

        Return lHWND
    End Function

    Public Function GetReportItemIndicatorHWND() As Integer
        Dim lHWND As Integer

        lHWND = 0

        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If

        lHWND = objProgressDlg.txtCurrentProcessDescription.Handle.ToInt32

        Return lHWND
    End Function

    ''' <summary>
    ''' Keeps mblnIsProgressBarVisible in step with the bar.
    ''' </summary>
    Public Sub ShowProgressBar(ByVal blnShow As Boolean)
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If
        mblnIsProgressBarVisible = blnShow
        objProgressDlg.ProgressControl.Visible = blnShow
    End Sub

    Public Sub ShowMarquee(ByVal blnShow As Boolean)
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If
        objProgressDlg.ProgressControl.Style = If(blnShow, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
    End Sub

    ''' <summary>
    ''' Returns an empty string, not Nothing, when no dialog is shown, because the result is set
    ''' before the checks.
    ''' </summary>
    Public Function GetHiddenTextBoxText() As String
        Dim strText As String

        strText = ""
        GetHiddenTextBoxText = strText

        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If

        strText = objProgressDlg.HiddenTextBox.Text

        GetHiddenTextBoxText = strText
    End Function

    Public Sub SetTitle(ByVal strTitle As String)
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If
        objProgressDlg.Refresh()
    End Sub
    ''' <summary>
    ''' Writes the single letter C into the hidden text box. The same box is read by
    ''' GetHiddenTextBoxText and reached through GetHiddenTextBoxHWND and GetHiddenItemrTextControl.
    ''' </summary>
    Public Sub SetCancel()
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If
        objProgressDlg.HiddenTextBox.Clear()
        objProgressDlg.HiddenTextBox.Text = "C"
        objProgressDlg.HiddenTextBox.Refresh()
    End Sub
    Public Function GetHiddenItemrTextControl() As System.Windows.Forms.TextBox
        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Function
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Function
        End If
        Return objProgressDlg.HiddenTextBox
    End Function
    ''' <summary>
    ''' Any error ends the call silently through ErrorHandler, leaving the dialog as it was.
    ''' </summary>
    Public Sub SetProgress(ByVal lngCompleted As Integer, ByVal lngTotal As Integer)
        Dim lPercent As Integer
        Dim TitleCaption As String
        Dim ProgressMessage As String

        On Error GoTo ErrorHandler

        ' Completed values above the total are not rejected, so the percent can exceed 100.
        If lngCompleted < 0 Or lngTotal <= 0 Then
            'just ignore
            Exit Sub
        End If

        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If
        'Cancel dialog takes too much time to show up otherwise
        If CancelButtonclicked = True Then
            Exit Sub
        End If

        ' The division gives a Double, which is rounded to Integer. For example, 1 of 3 gives 33
        ' and 2 of 3 gives 67. Completed values above 21,474,836 overflow the multiply, and the
        ' update is skipped.
        lPercent = lngCompleted * 100 / lngTotal

        ' The bar gets the completed share scaled to its Maximum: the percent on the default 100, the
        ' count on a bar that SetMaxProgressBarValue set to the total. A completed value above the
        ' total is outside the bar's range, so the call ends here and the caption and text do not
        ' change.
        objProgressDlg.ProgressControl.Value = CInt((CLng(objProgressDlg.ProgressControl.Maximum) * lngCompleted) / lngTotal)

        ' The caption changes only when the percent changes. mintNewPercentValue starts at 0, so
        ' the caption is first written at 1 percent.
        If mintNewPercentValue <> lPercent Then
            mintNewPercentValue = lPercent
            TitleCaption = Space(1) & lPercent & "% Completed"
            DirectCast(objProgressDlg, System.Windows.Forms.Form).Text = TitleCaption
        End If

        ProgressMessage = "Finished " & lngCompleted & " of " & lngTotal
        objProgressDlg.txtCurrentProcessDescription.Text = ProgressMessage
        objProgressDlg.txtCurrentProcessDescription.Refresh()

ErrorHandler:
    End Sub
    ''' <summary>
    ''' Sets only the range and leaves the current Value as it is. Values of 0 or below are ignored.
    ''' </summary>
    Public Sub SetMaxProgressBarValue(ByVal lngValue As Integer)
        On Error GoTo ErrorHandler

        If lngValue <= 0 Then
            'just ignore
            Exit Sub
        End If

        If objProgressDlg Is Nothing Then
            'nothing to do
            Exit Sub
        End If
        If mblnProgrDlgShown = False Then
            'dialog is no longer shown
            Exit Sub
        End If

        'Initialize the values
        objProgressDlg.ProgressControl.Minimum = 0
        objProgressDlg.ProgressControl.Maximum = lngValue

ErrorHandler:
    End Sub

    ''' <summary>
    ''' Sets the flag even when the event is raised with no dialog action.
    ''' </summary>
    Private Sub ProgressDialogController_onReportCollectionCanceled() Handles Me.onReportCollectionCanceled
        mblnCancelButtonClicked = True
    End Sub

    ' The change-history windows' steps (written from their callers in frmCAPHistory and
    ' frmPermissionsChangeHistory): the overall line while collecting and binding, the item line per
    ' record.
    Public Sub StatusForPermissionChangeReport()
        SetReportDescription("Collecting change history. Please wait...")
    End Sub

    Public Sub CurrentlyProcessingForChangeReport(ByVal strItem As String)
        SetReportItemDescription(strItem)
    End Sub

    Public Sub LoadChangeHistory()
        SetReportDescription("Loading change history...")
    End Sub
End Class
End Namespace
