''' <summary>
''' Drives the status dialog shown while folders are enumerated, like the report progress
''' controller, but with a cancel path that leaves marks other code can poll. The caller assigns the
''' form through ProgressDialog and calls ShowDialog, which passes this manager to the form through
''' gProcessingInfo and blocks until the form closes. While blnDialogExists is set, the setters
''' update labels, text boxes and the progress bar, and the getters hand out controls and window
''' handles. A cancel click raises onReportCollectionCanceled, sets isReportCancelled and
''' CancelButtonclicked, and writes "C" into the hidden text box. After that, SetProgress stops
''' moving the bar.
''' </summary>
Public Class StatusDialogManager

    Const ModuleConst As String = "EnumerateFolders"

    '
    ' Variables
    '
    Private blnDialogExists As Boolean

    ''' <summary>
    ''' Set on a cancel click and never cleared by this class, so an instance reports cancellation
    ''' for the rest of its life.
    ''' </summary>
    Public isReportCancelled As Boolean

    '
    '   Events
    '

    Public Event onReportCollectionCanceled()


    '
    '   Objects
    '

    Private WithEvents objProgressDlg As frmStatusDialogManager
    Private blnCancelledReport As Boolean

    '
    '   Properties
    '
    Private blnCancelButtonEnabled As Boolean
    Private blnCancelButtonVisible As Boolean
    ''' <summary>
    ''' Backing field of CancelButtonclicked. It is set on cancel both directly and through
    ''' StopProcessing, and SetProgress checks it.
    ''' </summary>
    Private blnCancels As Boolean
    Private strCallBackProcedureName As String
    Private objDataCollector As Object

    Private strFormCaption As String
    Private lngColumn As Int32
    Private blnShowProgressBar As Boolean
    ''' <summary>
    ''' Last whole percent written to the title by SetProgress; it starts at 0.
    ''' </summary>
    Private lnCurrentPercent As Integer



    ''' <summary>
    ''' Stored trimmed; nothing in this class applies the caption to the form.
    ''' </summary>
    Public Property DialogCaption() As String
        Get
            DialogCaption = strFormCaption
        End Get
        Set(ByVal vStr As String)
            'get rid of spaces en route
            strFormCaption = Trim(vStr)
        End Set
    End Property
    Public Property ProgressDialog As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal vData As Object)
            ' Converted to frmStatusDialogManager on assignment; an object of any other type
            ' throws InvalidCastException.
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
    ''' A caller can reset this to False, which lets SetProgress move the bar again;
    ''' isReportCancelled is not reset with it.
    ''' </summary>
    Public Property CancelButtonclicked As Boolean
        Get
            CancelButtonclicked = blnCancels
        End Get
        Set(ByVal vData As Boolean)
            blnCancels = vData
        End Set
    End Property

    ''' <summary>
    ''' Unlike ModuleConst, this holds whatever the caller last set; it starts as Nothing.
    ''' </summary>
    Public Property CallBackProcedureName As String
        Get
            CallBackProcedureName = strCallBackProcedureName
        End Get
        Set(ByVal vData As String)
            strCallBackProcedureName = vData
        End Set
    End Property

    Public Sub ShowDialog()

        If Not objProgressDlg Is Nothing Then

            ' Set before the blocking ShowDialog call, so the setters work while the modal dialog
            ' is up.
            blnDialogExists = True

            objProgressDlg.gProcessingInfo = Me

            objProgressDlg.ShowDialog()

            ' Runs only after the dialog has closed.
            Application.DoEvents()

        End If

    End Sub

    Public Sub CloseDialog()

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                ' Cleared before Close, so later setters do nothing and getters return Nothing, 0
                ' or an empty string.
                blnDialogExists = False

                objProgressDlg.Close()

            End If

        End If

    End Sub

    Private Sub DefaultSettings()

        blnDialogExists = False
        blnCancelButtonEnabled = True
        blnCancelButtonVisible = True

    End Sub

    Public Sub New()

        DefaultSettings()

    End Sub

    ''' <summary>
    ''' Subscribers, StopProcessing among them, hear the event first; only then is isReportCancelled
    ''' set and the hidden box marked. A subscriber that reads isReportCancelled during the event
    ''' therefore still sees its earlier value.
    ''' </summary>
    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked

        If Not objProgressDlg Is Nothing Then

            RaiseEvent onReportCollectionCanceled()

            isReportCancelled = True

            CancelButtonclicked = True
            SetCancel()
        End If

    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objProgressDlg.OverallProcessLabel.Text = strDescription
                objProgressDlg.OverallProcessLabel.Refresh()
            End If

        End If

    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                ' This is the same text box that GetReportItemIndicatorTextControl and
                ' GetReportItemIndicatorHWND hand out.
                objProgressDlg.txtCurrentProcessDescription.Text = strDescription
                objProgressDlg.txtCurrentProcessDescription.Refresh()

            End If

        End If

    End Sub

    Public Sub SetReportItemCurrentprocess(ByVal strCurrentProcess As String)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                ' SetProgress also overwrites this label with its "Finished n of m" text.
                objProgressDlg.CurrentProcessLabel.Text = strCurrentProcess
                objProgressDlg.CurrentProcessLabel.Refresh()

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
    ''' Returns 0 when no dialog is showing; otherwise the hidden box's handle, through which a
    ''' caller holding only the handle can read the "C" that SetCancel writes.
    ''' </summary>
    Public Function GetHiddenTextBoxHWND() As Integer

        Dim lngControlHWND As Integer

        lngControlHWND = 0

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                lngControlHWND = objProgressDlg.HiddenTextBox.Handle.ToInt32

            End If

        End If

        GetHiddenTextBoxHWND = lngControlHWND

    End Function

    Public Function GetReportNameIndicatorTextControl() As RichTextBox

        Dim objControl As RichTextBox

        objControl = Nothing

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objControl = objProgressDlg.OverallProcessBox

            End If

        End If

        GetReportNameIndicatorTextControl = objControl

    End Function

    ''' <summary>
    ''' Declared as a Function with no return type, so it returns Nothing; it only repaints
    ''' Picture1.
    ''' </summary>
    Public Function RefreshForm()

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objProgressDlg.Picture1.Refresh()

            End If

        End If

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

    Public Function GetReportTasknameTextControl() As RichTextBox

        Dim objControl As RichTextBox

        objControl = Nothing

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objControl = objProgressDlg.txtCurrentTaskname

            End If

        End If

        GetReportTasknameTextControl = objControl

    End Function

    ''' <summary>
    ''' As with the other HWND getters, 0 means no dialog is showing.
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

                lngControlHWND = objProgressDlg.OverallProcessBox.Handle.ToInt32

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

    Public Sub ShowProgressBar(ByVal blnShow As Boolean)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                blnShowProgressBar = blnShow
                objProgressDlg.ProcessProgressBar.Visible = blnShow

            End If

        End If

    End Sub

    ''' <summary>
    ''' A Marquee bar animates without using Value, so SetProgress values have no visible effect
    ''' until Blocks is restored.
    ''' </summary>
    Public Sub ShowMarquee(ByVal blnShow As Boolean)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                If blnShow Then
                    objProgressDlg.ProcessProgressBar.Style = ProgressBarStyle.Marquee
                Else
                    objProgressDlg.ProcessProgressBar.Style = ProgressBarStyle.Blocks
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns an empty string when no dialog is showing, and "C" after SetCancel unless the box
    ''' has been changed since.
    ''' </summary>
    Public Function GetHiddenTextBoxText() As String

        Dim strText As String

        strText = ""

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                strText = objProgressDlg.HiddenTextBox.Text

            End If

        End If

        GetHiddenTextBoxText = strText

    End Function

    Public Sub SetTitle(ByVal strTitle As String)

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objProgressDlg.Text = strTitle
                objProgressDlg.Refresh()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Clears the hidden box and writes the single letter "C" as the cancel marker. It does nothing
    ''' once the dialog is closed, so a cancel after CloseDialog leaves no marker.
    ''' </summary>
    Public Sub SetCancel()

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objProgressDlg.HiddenTextBox.Clear()
                objProgressDlg.HiddenTextBox.Text = "C"
                objProgressDlg.HiddenTextBox.Refresh()

            End If

        End If

    End Sub

    Public Function GetHiddenItemrTextControl() As TextBox

        Dim objControl As TextBox

        objControl = Nothing

        If Not objProgressDlg Is Nothing Then

            If blnDialogExists Then

                objControl = objProgressDlg.HiddenTextBox

            End If

        End If

        GetHiddenItemrTextControl = objControl

    End Function

    Public Sub SetProgress(ByVal lngCompleted As Int32, ByVal lngTotal As Int32)
        Dim lngPercent As Int32
        Dim strMsg As String

        On Error GoTo MyErrorHandler

        If lngCompleted < 0 Or lngTotal < 1 Then
            'bad value - do nothing
        Else
            If Not objProgressDlg Is Nothing Then
                If blnDialogExists Then

                    ' Once cancel is clicked, the bar, title and label stay as they were; this
                    ' check comes before any arithmetic.
                    If CancelButtonclicked = True Then
                        Exit Sub
                    End If

                    ' The percent uses Double division, rounded on assignment with banker's
                    ' rounding: 30 of 120 gives 25, and 1 of 8 gives 12.5 and then 12. A count
                    ' above 21,474,836 overflows Int32 here and lands in MyErrorHandler. The bar
                    ' is scaled separately: with Maximum 100, 30 of 120 gives 100 * 30 / 120 = 25,
                    ' multiplied in Long.
                    lngPercent = (lngCompleted * 100) / lngTotal
                    ' This bar receives the completed share scaled to its Maximum. A value outside
                    ' Minimum..Maximum raises an error, and the handler then skips the title and
                    ' label.
                    objProgressDlg.ProcessProgressBar.Value = CInt((CLng(objProgressDlg.ProcessProgressBar.Maximum) * lngCompleted) / lngTotal)

                    ' The title changes only when the whole percent changes.
                    If lnCurrentPercent <> lngPercent Then
                        lnCurrentPercent = lngPercent
                        strMsg = Space(1) & CStr(lngPercent) & "% Completed"

                        CType(objProgressDlg, Form).Text = strMsg
                    End If

                    ' This text replaces whatever SetReportItemCurrentprocess last wrote to
                    ' CurrentProcessLabel.
                    strMsg = "Finished " & lngCompleted & " of " & lngTotal

                    objProgressDlg.CurrentProcessLabel.Text = strMsg
                    objProgressDlg.CurrentProcessLabel.Refresh()
                End If
            End If
        End If

MyErrorHandler:
    End Sub

    Public Sub SetMaxProgressBarValue(ByVal lngValue As Int32)

        On Error GoTo MyErrorHandler

        ' Zero or negative values are ignored.
        If lngValue <= 0 Then
            'bad value - do nothing
        Else

            If Not objProgressDlg Is Nothing Then
                If blnDialogExists Then

                    ' Only the range changes and Value is not reset here; SetProgress scales its
                    ' values to whatever Maximum is current.
                    objProgressDlg.ProcessProgressBar.Minimum = 0
                    objProgressDlg.ProcessProgressBar.Maximum = lngValue

                End If
            End If

        End If

MyErrorHandler:
    End Sub

    ''' <summary>
    ''' Handles this class's own event, so every raise of onReportCollectionCanceled sets blnCancels
    ''' and stops further SetProgress updates.
    ''' </summary>
    Private Sub StopProcessing() Handles Me.onReportCollectionCanceled

        blnCancels = True

    End Sub

End Class
