' Shows a progress dialog for a find operation and starts the search itself the first time the
' form is activated. The caller must assign gProcessingInfo before showing the form, because
' Activated reads it without a check. On that first activation the form sets the cancel button and
' the label visibility from it, pumps messages so it can paint, then runs SearchGrid synchronously
' inside the handler. Cancel only raises OnCancelClicked, so stopping the work is left to whoever
' handles that event.
Imports System.Windows
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.Windows.Application

Namespace NTFSManagerDomainScanner
Public Class frmFindProgressDialog

    Public gProcessingInfo As FindProcessingDialog

    ''' <summary>
    ''' Guards Activated so the setup and the search call run only on the first activation; every
    ''' later activation exits at once.
    ''' </summary>
    Private _formActivated As Boolean
    Private mCurrentProgressLabelVisible As Boolean

	Public Event OnCancelClicked()

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Nothing is stopped here; the form only tells its listeners.
        RaiseEvent OnCancelClicked()
    End Sub

    Private Sub frmFindProgressDialog_Activated(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Activated
        If _formActivated Then Exit Sub
        _formActivated = True

        cmdCancel.Enabled = True
        If Not gProcessingInfo.CancelButtonEnabled Then cmdCancel.Enabled = False
        mCurrentProgressLabelVisible = gProcessingInfo.CurrentProgressLabelVisible
        lblCurrentProcessDescription.Visible = mCurrentProgressLabelVisible
        Me.Refresh()
        Me.Cursor = System.Windows.Forms.Cursors.Default
        ' SearchGrid runs on the UI thread inside this handler, so messages are pumped first to
        ' let the dialog paint before the search blocks it.
        System.Windows.Forms.Application.DoEvents()
        ' Any other callback name starts nothing, and the dialog then just sits open.
        Select Case gProcessingInfo.CallBackProcedureName
            Case "SearchGrid"
                gProcessingInfo.DataCollectorObject.SearchGrid()
        End Select
    End Sub

    Private Sub frmFindProgressDialog_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Me._formActivated = False
        Me.mCurrentProgressLabelVisible = False
        Me.lblCurrentProcessDescription.Visible = False
    End Sub

    Private Sub frmFindProgressDialog_Resize(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Me.Resize
        ' A failing line, such as reading gProcessingInfo while it is still Nothing, is skipped
        ' and the remaining lines still run.
        On Error Resume Next
        ' Centres the button in twips, e.g. at 15 twips per pixel a 300 px client and a 75 px
        ' button give (4500 - 1125) / 2 = 1687.5 twips, about 112 px.
        Me.cmdCancel.Left = VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - VB6.PixelsToTwipsX(Me.cmdCancel.Width)) / 2)
        Me.cmdCancel.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(Me.cmdCancel.Height) - 100)
        Me.lblOverallProcessDescription.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - 60)
        Me.lblCurrentProcessDescription.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - 60)

        mCurrentProgressLabelVisible = gProcessingInfo.CurrentProgressLabelVisible
        ' When the current-progress label is hidden, both labels keep their designer positions and
        ' heights.
        If mCurrentProgressLabelVisible = True Then
            Me.lblOverallProcessDescription.Top = VB6.TwipsToPixelsY(120)
            Me.lblCurrentProcessDescription.Top = VB6.TwipsToPixelsY(780)
            Me.lblOverallProcessDescription.Height = VB6.TwipsToPixelsY(585)
            Me.lblCurrentProcessDescription.Height = VB6.TwipsToPixelsY(555)
        End If
    End Sub

    Private Sub lblCurrentProcessDescription_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles lblCurrentProcessDescription.Click
        System.Windows.Forms.Application.DoEvents()
    End Sub


    Private Sub lblOverallProcessDescription_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles lblOverallProcessDescription.Click
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
End Namespace
