Namespace Dialogs
''' <summary>
''' This dialog is Used  to copy/move the application settings and data from the old folder location to the new folder location.
''' </summary>
''' <remarks></remarks>
Public Class SettingsCopierConfirmationDialog
    ''' <summary>
    ''' Starts as LeaveAsIs, so closing with the title-bar button, which runs no click handler here,
    ''' reports no copy or move.
    ''' </summary>
    Private mSettingsCopierConfirmationDialogResult As SettingsCopierConfirmationType = SettingsCopierConfirmationType.LeaveAsIs
    ''' <summary>
    ''' Use to verify whether the user selected to cancel or Move or copy
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SettingsCopierConfirmationDialogResult() As SettingsCopierConfirmationType
        Get
            Return mSettingsCopierConfirmationDialogResult
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The 16x16 question icon is drawn in a 38x37 picture box and is not scaled to fill it.
        Me.QueryTypePictureBox.Image = New System.Drawing.Icon(System.Drawing.SystemIcons.Question, 16, 16).ToBitmap()
    End Sub

#Region "Event Handlers"
    ''' <summary>
    ''' When this button is clicked sets the dialog result as copy.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Private Sub CopyButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CopyButton.Click
        mSettingsCopierConfirmationDialogResult = SettingsCopierConfirmationType.CopySettings
        ' Copy and Move both return DialogResult.OK, so callers must read
        ' SettingsCopierConfirmationDialogResult to tell them apart.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub
    ''' <summary>
    '''  When this button is clicked sets the dialog result as move.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MoveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MoveButton.Click
        mSettingsCopierConfirmationDialogResult = SettingsCopierConfirmationType.MoveSettings
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    '''  When this button is clicked closes the form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        ' Esc also lands here because CloseButton is the form's CancelButton. Resetting the value
        ' means a reused instance cannot report an earlier Copy or Move.
        mSettingsCopierConfirmationDialogResult = SettingsCopierConfirmationType.LeaveAsIs
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

#End Region


End Class

End Namespace
