' Wraps the frmFindProgressDialog form. Callers set the form, the data collector and display
' options through properties, then call ShowDialog, which applies caption and size, gives the form
' a reference back to this object and shows it modally. enIsDialogShown is set before the form
' appears and cleared by CloseDialog, and the label and Cancel button helpers act only while it is
' set. The form's OnCancelClicked event is passed on as onReportCollectionCanceled, which FindData
' uses to stop its scan.
Namespace NTFSManagerDomainScanner
Public Class FindProcessingDialog
    Private strCallBackProcedureName As String
    Private enIsDialogShown As Boolean
    ''' <summary>
    ''' Raised when the form's Cancel button is clicked, so handlers can stop the running work.
    ''' </summary>
    Public Event onReportCollectionCanceled()
    Private WithEvents objProgressDlg As frmFindProgressDialog
    Private enCancelButtonEnable As Boolean
    Private enMetricSign As Boolean
    Private enCancelVisible As Boolean
    Private objDataCollectorObject As FindData
    Private strCaption As String
    Private enCurrentProLabel As Boolean
    ''' <summary>
    ''' Zero leaves the form's own size, because ShowDialog applies only values above zero.
    ''' </summary>
    Private wdth_dialog As Short
    Private hght_dialog As Short

    Public Property CurrentProgressLabelVisible() As Boolean
        Get
            CurrentProgressLabelVisible = enCurrentProLabel
        End Get
        Set(ByVal Value As Boolean)
            enCurrentProLabel = Value
        End Set
    End Property

    Public Property DialogWidth() As Short
        Get
            DialogWidth = wdth_dialog
        End Get
        Set(ByVal Value As Short)
            wdth_dialog = Value
        End Set
    End Property

    Public Property DialogHeight() As Short
        Get
            DialogHeight = hght_dialog
        End Get
        Set(ByVal Value As Short)
            hght_dialog = Value
        End Set
    End Property

    Public Property DialogCaption() As String
        Get
            DialogCaption = strCaption
        End Get
        Set(ByVal strValue As String)
            strCaption = strValue
        End Set
    End Property

    ''' <summary>
    ''' Takes an Object but stores it in the WithEvents form field, which also attaches the Cancel
    ''' handler. A value that is not a frmFindProgressDialog fails that conversion at run time.
    ''' </summary>
    Public Property ProgressDialog() As Object
        Get
            ProgressDialog = objProgressDlg
        End Get

        Set(ByVal objProgressDialog As Object)
            objProgressDlg = objProgressDialog
        End Set
    End Property

    ''' <summary>
    ''' Must be set before ShowDialog, or ShowDialog shows a message box instead of the form.
    ''' </summary>
    Public Property DataCollectorObject() As FindData
        Get
            DataCollectorObject = objDataCollectorObject
        End Get

        Set(ByVal objDataCollectObject As FindData)
            objDataCollectorObject = objDataCollectObject
        End Set
    End Property

    ''' <summary>
    ''' Kept only as a setting, because ShowDialog does not push it to the button.
    ''' EnableCancelButton changes the button itself while the form is shown.
    ''' </summary>
    Public Property CancelButtonEnabled() As Boolean

        Get
            CancelButtonEnabled = enCancelButtonEnable
        End Get

        Set(ByVal blnCancelButtonEnabled As Boolean)
            enCancelButtonEnable = blnCancelButtonEnabled
        End Set

    End Property

    Public Property CancelButtonVisible() As Boolean

        Get
            CancelButtonVisible = enCancelVisible
        End Get

        Set(ByVal blnCancelButtonVisible As Boolean)
            enCancelVisible = blnCancelButtonVisible
        End Set

    End Property

    Public Property CallBackProcedureName() As String
        Get
            CallBackProcedureName = strCallBackProcedureName
        End Get

        Set(ByVal strProcedureName As String)
            strCallBackProcedureName = strProcedureName
        End Set
    End Property

    Public Sub ShowDialog()
        ' Without a form nothing happens, because both the form and the collector are needed.
        If objProgressDlg Is Nothing = False Then

            If objDataCollectorObject Is Nothing = False Then
                enIsDialogShown = True
                ' Gives the form access to this wrapper and its settings before it is displayed.
                objProgressDlg.gProcessingInfo = Me

                If String.IsNullOrEmpty(strCaption) = False Then
                    objProgressDlg.Text = strCaption
                End If

                If wdth_dialog > 0 Then
                    objProgressDlg.Width = CInt(wdth_dialog)
                End If

                If hght_dialog > 0 Then
                    objProgressDlg.Height = CInt(hght_dialog)
                End If

                ' Modal, so it returns only once the form closes, for example through CloseDialog.
                objProgressDlg.ShowDialog()
                System.Windows.Forms.Application.DoEvents()

            Else
                MsgBox("DataCollectorObject property not set.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The flag is cleared before Close, so a second call does nothing.
    ''' </summary>
    Public Sub CloseDialog()
        If objProgressDlg Is Nothing = False Then
            If enIsDialogShown = True Then
                enIsDialogShown = False
                objProgressDlg.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Defaults: Cancel enabled and visible, no caption, and the size left to the form.
    ''' </summary>
    Public Sub New()
        enIsDialogShown = False
        enCancelButtonEnable = True
        enCancelVisible = True
        strCaption = String.Empty
        hght_dialog = 0
        wdth_dialog = 0
    End Sub

    Private Sub OnCancelClicked() Handles objProgressDlg.OnCancelClicked
        If objProgressDlg Is Nothing = False Then
            RaiseEvent onReportCollectionCanceled()
        End If
    End Sub

    Public Sub SetReportDescription(ByVal strDescription As String)
        If objProgressDlg Is Nothing = False Then
            If enIsDialogShown = True Then
                objProgressDlg.lblOverallProcessDescription.Text = strDescription
                ' Repaints at once, because the caller may be busy in a loop and not returning to
                ' the message loop.
                objProgressDlg.lblOverallProcessDescription.Refresh()
            End If
        End If
    End Sub

    Public Sub SetReportItemDescription(ByVal strDescription As String)

        If objProgressDlg Is Nothing = False Then
            If enIsDialogShown = True Then
                objProgressDlg.lblCurrentProcessDescription.Text = strDescription
                objProgressDlg.lblCurrentProcessDescription.Refresh()
            End If
        End If
    End Sub

    Public Sub EnableCancelButton(ByVal blnEnable As Boolean)

        If objProgressDlg Is Nothing = False Then
            If enIsDialogShown = True Then
                ' Records the new state as well as applying it to the form's button.
                enCancelButtonEnable = blnEnable
                objProgressDlg.cmdCancel.Enabled = blnEnable
            End If
        End If

    End Sub

    Public Sub ShowCancelButton(ByVal blnShow As Boolean)

        If objProgressDlg Is Nothing = False Then
            If enIsDialogShown = True Then
                enCancelVisible = blnShow
                objProgressDlg.cmdCancel.Visible = blnShow
            End If
        End If

    End Sub
End Class
End Namespace
