' Wraps a modal progress form so a long scan can report progress, descriptions and cancellation
' through one object. A caller assigns the form through ProgressDialog, then calls ShowDialog,
' which hands the form a back-reference to this object before showing it. Every update and getter
' checks both that a form is assigned and that dialogShown is set. When that check fails, updates
' are silently ignored and getters return 0, an empty string or Nothing. A Cancel click raises
' onReportCollectionCanceled, sets the ScanUtilities cancel flag and writes "C" into the hidden
' text box, which callers can read back with GetHiddenTextBoxText.
Option Strict On
Imports System.Windows.Forms


Namespace NTFSManagerDomainScanner
Public Class ProcessingDialog

#Region "Module variables"

    Private Const CALLBACK_PROCEDURE_NAME As String = "Prepare"

    Public Event onReportCollectionCanceled()

    ''' <summary>
    ''' True only between ShowDialog and CloseDialog; it gates every update so controls are not
    ''' touched on a form that is not open.
    ''' </summary>
    Private dialogShown As Boolean
    ''' <summary>
    ''' Declared WithEvents so that assigning a form through ProgressDialog also hooks its
    ''' OnCancelClicked event to the handler below.
    ''' </summary>
    Private WithEvents objProgressDlg As frmProgressDialog
    Private cancelButtonShown As Boolean
    Private enabledCancelButton As Boolean
    Private visibleCancelButton As Boolean
    Private dataCollectionObject As Object
    Private sDialogCaption As String
    Public isReportCancelled As Boolean
    Private lProgressMaxValue As Integer
    Private progressBarShown As Boolean
    Private lastPercentageDone As Integer

#End Region


    Public Property DialogCaption() As String
        Get
            DialogCaption = sDialogCaption
        End Get
        Set(ByVal Value As String)
            ' Trim also turns Nothing into an empty string, so the stored caption is never Nothing
            ' after a set.
            sDialogCaption = Trim(Value)
        End Set
    End Property

    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get
        Set(ByVal Value As Object)
            ' Accepts Nothing; any object that is not a frmProgressDialog makes CType throw
            ' InvalidCastException.
            objProgressDlg = CType(Value, frmProgressDialog)
        End Set
    End Property

    Public Property DataCollectorObject() As Object
        Get
            DataCollectorObject = dataCollectionObject
        End Get
        Set(ByVal Value As Object)
            dataCollectionObject = Value
        End Set
    End Property


    ''' <summary>
    ''' Only stores the flag; EnableCancelButton is what changes the actual button while the dialog
    ''' is open.
    ''' </summary>
    Public Property CancelButtonEnabled() As Boolean
        Get
            CancelButtonEnabled = enabledCancelButton
        End Get
        Set(ByVal Value As Boolean)
            enabledCancelButton = Value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            CancelButtonVisible = visibleCancelButton
        End Get
        Set(ByVal Value As Boolean)
            visibleCancelButton = Value
        End Set
    End Property

    Public ReadOnly Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = CALLBACK_PROCEDURE_NAME
        End Get
    End Property

    Public Sub ShowDialog()
        If Not objProgressDlg Is Nothing Then
            ' This is set before the modal call because ShowDialog blocks; calls that arrive while
            ' the form is open must already pass the dialogShown guard.
            dialogShown = True
            ' Gives the form a back-reference to this wrapper so its own code can drive the
            ' updates below while it is modal.
            objProgressDlg.gProcessingInfo = Me
            objProgressDlg.ShowDialog()
            ' This runs only after the modal form has closed and flushes any pending window
            ' messages.
            Application.DoEvents()
        End If
    End Sub

    Public Sub CloseDialog()
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                ' Clearing the flag before Close makes a second CloseDialog call a no-op and stops
                ' later updates from reaching the closed form.
                dialogShown = False
                objProgressDlg.Close()
            End If
        End If
    End Sub

    Private Sub InitializeData()
        dialogShown = False
        ' The Cancel button defaults to enabled and visible until a caller changes it.
        enabledCancelButton = True
        visibleCancelButton = True
    End Sub

    Sub New()
        InitializeData()
    End Sub

    Private Sub objProgressDlg_OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        If Not objProgressDlg Is Nothing Then
            ' The event is raised before the shared flag is set, so subscribers run first.
            ' SetCancel then marks the hidden text box only if the dialog is still shown.
            RaiseEvent onReportCollectionCanceled()
            ShareSelection.ScanUtilities.isReportCancelled = True
            SetCancel()
        End If
    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                objProgressDlg.OverallDescriptionLabel.Text = strDescription
                objProgressDlg.OverallDescriptionLabel.Refresh()
            End If
        End If
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                objProgressDlg.CurrentDescriptionLabel.Text = strDescription
                objProgressDlg.CurrentDescriptionLabel.Refresh()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Records the new state as well as applying it, but only while the dialog is shown; otherwise
    ''' both the flag and the button stay unchanged.
    ''' </summary>
    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                enabledCancelButton = blnEnable
                objProgressDlg.CancelButton.Enabled = blnEnable
            End If
        End If
    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                visibleCancelButton = blnShow
                objProgressDlg.CancelButton.Visible = blnShow
            End If
        End If
    End Sub


    ''' <summary>
    ''' Window handles are returned as Integer and are 0 whenever no form is assigned or the dialog
    ''' is not shown.
    ''' </summary>
    Public Function GetHiddenTextBoxHWND() As Integer
        GetHiddenTextBoxHWND = 0
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetHiddenTextBoxHWND = objProgressDlg.HiddenTextBox.Handle.ToInt32()
            End If
        End If
    End Function

    Public Function GetReportNameIndicatorTextControl() As RichTextBox
        GetReportNameIndicatorTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetReportNameIndicatorTextControl = objProgressDlg.OverallDescriptionBox
            End If
        End If
    End Function
    Public Function GetReportItemIndicatorTextControl() As RichTextBox
        GetReportItemIndicatorTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetReportItemIndicatorTextControl = objProgressDlg.txtCurrentProcessDescription
            End If
        End If
    End Function

    Public Function GetCancelDialogHWND() As Integer
        GetCancelDialogHWND = 0
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetCancelDialogHWND = objProgressDlg.Handle.ToInt32()
            End If
        End If
    End Function

    Public Function GetCancelButtonHWND() As Integer
        GetCancelButtonHWND = 0
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetCancelButtonHWND = objProgressDlg.CancelButton.Handle.ToInt32()
            End If
        End If
    End Function


    Public Function GetReportNameIndicatorHWND() As Integer
        GetReportNameIndicatorHWND = 0
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetReportNameIndicatorHWND = objProgressDlg.OverallDescriptionBox.Handle.ToInt32()
            End If
        End If
    End Function

    Public Function GetReportItemIndicatorHWND() As Integer
        GetReportItemIndicatorHWND = 0
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetReportItemIndicatorHWND = objProgressDlg.txtCurrentProcessDescription.Handle.ToInt32()
            End If
        End If
    End Function

    Public Sub ShowProgressBar(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                progressBarShown = blnShow
                objProgressDlg.OverallProgressBar.Visible = blnShow
            End If
        End If
    End Sub

    Public Sub ShowMarquee(ByVal blnShow As Boolean)
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                ' Marquee shows indeterminate activity; false restores the normal Blocks style.
                objProgressDlg.OverallProgressBar.Style = If(blnShow, System.Windows.Forms.ProgressBarStyle.Marquee, System.Windows.Forms.ProgressBarStyle.Blocks)
            End If
        End If
    End Sub

    Public Function GetHiddenTextBoxText() As String
        GetHiddenTextBoxText = ""
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetHiddenTextBoxText = objProgressDlg.HiddenTextBox.Text
            End If
        End If
        GetHiddenTextBoxText = GetHiddenTextBoxText
    End Function

    Public Sub SetTitle(ByVal strTitle As String)
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                objProgressDlg.Text = strTitle
                objProgressDlg.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes "C" as the cancellation marker into the hidden text box, replacing any earlier
    ''' content, so code polling GetHiddenTextBoxText can see the cancel.
    ''' </summary>
    Public Sub SetCancel()
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                objProgressDlg.HiddenTextBox.Clear()
                objProgressDlg.HiddenTextBox.Text = "C"
                objProgressDlg.HiddenTextBox.Refresh()
            End If
        End If
    End Sub

    Public Function GetHiddenItemrTextControl() As TextBox
        GetHiddenItemrTextControl = Nothing
        If Not objProgressDlg Is Nothing Then
            If dialogShown Then
                GetHiddenItemrTextControl = objProgressDlg.HiddenTextBox
            End If
        End If
    End Function


    Public Sub SetProgress(ByVal lngCompleted As Integer, ByVal lngTotal As Integer)
        ' Any exception jumps to the empty label at the end, so a failed update is dropped instead
        ' of reaching the scan loop.
        On Error GoTo LocalErrorHandler
        Dim percentageCompleted As Integer
        ' A negative count or a total of 0 is ignored, which also rules out division by zero
        ' below.
        If lngCompleted >= 0 And lngTotal > 0 Then
            If Not objProgressDlg Is Nothing Then
                If dialogShown Then

                    ' Integer division here yields a Double, and CInt rounds half to even. For
                    ' example, 3 of 8 gives 37.5, which rounds to 38.
                    percentageCompleted = CInt(lngCompleted * 100 / lngTotal)
                    ' The bar's Maximum must already match lngTotal via SetMaxProgressBarValue. A
                    ' value above Maximum throws, and the handler then skips the title and label
                    ' updates.
                    objProgressDlg.OverallProgressBar.Value = lngCompleted
                    ' The title is rewritten only when the whole percentage changes, so most calls
                    ' just update the bar and the label.
                    If lastPercentageDone <> percentageCompleted Then
                        lastPercentageDone = percentageCompleted
                        objProgressDlg.Text = Space(1) + CStr(percentageCompleted) + "% Completed"
                    End If
                    objProgressDlg.CurrentDescriptionLabel.Text = "Finished " & lngCompleted & " of " & lngTotal
                    objProgressDlg.CurrentDescriptionLabel.Refresh()

                End If
            End If
        End If
LocalErrorHandler:
    End Sub


    Public Sub SetMaxProgressBarValue(ByVal lngValue As Integer)
        On Error GoTo LocalErrorHandler
        ' Zero or negative maximums are ignored, leaving the bar's previous range in place.
        If lngValue > 0 Then
            If Not objProgressDlg Is Nothing Then
                If dialogShown Then
                    ' Minimum and Maximum are set before Value is reset to 0, so the reset always
                    ' lands inside the new range.
                    objProgressDlg.OverallProgressBar.Minimum = 0
                    objProgressDlg.OverallProgressBar.Maximum = lngValue
                    objProgressDlg.OverallProgressBar.Value = 0
                End If
            End If
        End If
LocalErrorHandler:
    End Sub

End Class

End Namespace
