' Runs the cleanup uninstall wizard form. On load it builds a CleanupNavigator over its container
' panel, then relays Next and Back clicks to it as "next" and "back" navigation. Each activated
' view's supported actions are mirrored onto the buttons. The Finish click starts cleanup through
' the navigator and locks the form against closing. The navigator later calls back into Finish
' through IFinishable, which navigates to "finish", records the uninstall choice and closes with
' OK. The canClose flag, shared by these handlers and FormClosing, decides whether any close goes
' through.
Imports Pelvera.Windows.Application.Logging
Imports Pelvera.Windows.Application.UI
Imports UninstallWizard
Imports WizardNavigation
Imports Wizard

Namespace NTFSManagerTaskCleaner.Wizards
Public Class CleanupUninstallWizard
    Implements IFinishable

    ''' <summary>
    ''' Declared WithEvents so Navigator_ViewActivated receives ViewActivated; it is assigned only
    ''' in OnLoad.
    ''' </summary>
    Friend WithEvents Navigator As Pelvera.Windows.Application.UI.NavigatorBase
    ''' <summary>
    ''' The same instance goes to the navigator and its views, so Finish reads UninstallProduct as
    ''' those views left it.
    ''' </summary>
    Private settings As New CleanupSettings
    ''' <summary>
    ''' Starts True so Cancel and the window's close box work before cleanup begins.
    ''' </summary>
    Private canClose As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub NextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
        Me.Navigator.Navigate("next")
    End Sub

    Private Sub BackButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackButton.Click
        Me.Navigator.Navigate("back")
    End Sub

    Private Sub TaskCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TaskCancelButton.Click
        ' When the navigator refuses cancellation, the click does nothing.
        If Me.Navigator.CanCancel() Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub FinishButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishButton.Click
        ' A True result shows the warning and leaves cleanup unstarted.
        If AppServices.Application.EnsureApplicationInstanceRunning() Then
            MessageBox.Show( _
                "Uninstall Wizard is unable to proceed as NTFS Security Manager application is running currently. Close all NTFS Security Manager application instances and try again.", _
                "NTFS Security Auditor Uninstall Wizard", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Exclamation)
        Else
            Try
                ' Blocks every close, including the one the Finish button's OK result would
                ' trigger, until Finish or a failed start sets this back.
                canClose = False
                ' The cast holds because OnLoad assigns a CleanupNavigator.
                CType(Me.Navigator, CleanupNavigator).DoCleanup()
            Catch ex As Exception
                ' Restores closability when starting the cleanup throws, so the user can still
                ' leave the wizard.
                canClose = True
                ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupUninstallWizard", "FinishButton_Click", ex.Message)
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            ' Passing Me as IFinishable lets the cleanup view call Finish later. Setup errors are
            ' only logged, and the base OnLoad still runs in Finally.
            Me.Navigator = New CleanupNavigator(Me.ContainerPanel, Me.settings, Me)
            Me.Navigator.StartNavigation()
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupUninstallWizard", "OnLoad", ex.Message)
        Finally
            MyBase.OnLoad(e)
        End Try
    End Sub

    Private Sub Navigator_ViewActivated(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ViewActivatedEventArgs) Handles Navigator.ViewActivated
        Me.BannerTitleLabel.Text = e.BannerTitle
        Me.BannerDescriptionLabel.Text = e.BannerDescription

        ' With no view, only Cancel stays enabled so the user is never stuck.
        If Not e.View Is Nothing Then
            Dim view As IWizardViewTransition = e.View
            Me.FinishButton.Enabled = view.SupportsFinish
            Me.TaskCancelButton.Enabled = view.SupportsCancel
            Me.BackButton.Enabled = view.SupportsBack
            Me.NextButton.Enabled = view.SupportsNext
        Else
            Me.BackButton.Enabled = False
            Me.NextButton.Enabled = False
            Me.FinishButton.Enabled = False
            Me.TaskCancelButton.Enabled = True
        End If
    End Sub

    Private Sub UninstallWizard_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' While canClose is False every close is refused. Otherwise a non-OK close is explicitly
        ' allowed, and an OK close keeps the Cancel value it arrived with.
        If Not Me.canClose Then
            e.Cancel = True
        Else
            If Me.DialogResult <> Windows.Forms.DialogResult.OK Then
                e.Cancel = False
            End If
        End If
    End Sub

    Public Sub Finish() Implements IFinishable.Finish
        Try
            ' Only a successful "finish" navigation ends the wizard. When it returns False the
            ' form stays open, though Finally still re-enables closing.
            If Me.Navigator.Navigate("finish") Then
                Me.canClose = True
                ' Invoke runs the setter on the form's own thread, so Finish can be called from
                ' another thread.
                Me.Invoke(New SetUninstallInvokeCallBack(AddressOf SetUninstallInvoke), Me.settings.UninstallProduct)
                ' Set before Close so FormClosing sees OK.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupUninstallWizard.IWizardClose", "Finish", ex.Message)
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Re-enables closing after every outcome, including a thrown error, and clears any
            ' wait cursor.
            Me.canClose = True
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub

    'Invoking this method by multithreading     
    Delegate Sub SetUninstallInvokeCallBack(ByVal uninstallInvoke As Boolean)
    ''' <summary>
    ''' Hands the user's uninstall choice to the application object.
    ''' </summary>
    Public Sub SetUninstallInvoke(ByVal uninstallInvoke As Boolean)
        AppServices.Application.UninstallRequested = uninstallInvoke
    End Sub

End Class
End Namespace
