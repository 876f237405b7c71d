Namespace NTFSMANAGER
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimePeriodSelectionByreports
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.TimeSelectionList = New System.Windows.Forms.CheckedListBox()
        Me.PeriodToolStrip = New System.Windows.Forms.ToolStrip()
        Me.PeriodLabel = New System.Windows.Forms.ToolStripLabel()
        Me.ApplyServerButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.ClearAllButton = New System.Windows.Forms.Button()
        Me.SelectAllButton = New System.Windows.Forms.Button()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.PeriodToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitContainer.Name = "SplitContainer_TimePeriodSelection"
        Me.MainSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.TimeSelectionList)
        Me.MainSplitContainer.Panel1.Controls.Add(Me.PeriodToolStrip)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ApplyServerButton)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.CancelButton)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.OkButton)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.ClearAllButton)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.SelectAllButton)
        Me.MainSplitContainer.Size = New System.Drawing.Size(386, 237)
        Me.MainSplitContainer.SplitterDistance = 206
        Me.MainSplitContainer.TabIndex = 0
        '
        'TimeSelectionList
        '
        Me.TimeSelectionList.CheckOnClick = True
        Me.TimeSelectionList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeSelectionList.FormattingEnabled = True
        Me.TimeSelectionList.Location = New System.Drawing.Point(0, 25)
        Me.TimeSelectionList.Name = "chlTimeSelection"
        Me.TimeSelectionList.Size = New System.Drawing.Size(386, 169)
        Me.TimeSelectionList.TabIndex = 2
        '
        'PeriodToolStrip
        '
        Me.PeriodToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.PeriodToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PeriodLabel})
        Me.PeriodToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.PeriodToolStrip.Name = "ToolStrip1"
        Me.PeriodToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.PeriodToolStrip.Size = New System.Drawing.Size(386, 25)
        Me.PeriodToolStrip.TabIndex = 1
        Me.PeriodToolStrip.Text = "ToolStrip1"
        '
        'PeriodLabel
        '
        Me.PeriodLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PeriodLabel.Name = "ToolStripLabel1"
        Me.PeriodLabel.Size = New System.Drawing.Size(117, 22)
        Me.PeriodLabel.Text = "Select time periods for "
        '
        'ApplyServerButton
        '
        Me.ApplyServerButton.Location = New System.Drawing.Point(159, 3)
        Me.ApplyServerButton.Name = "Button_applyserver_Timeperiod"
        Me.ApplyServerButton.Size = New System.Drawing.Size(60, 23)
        Me.ApplyServerButton.TabIndex = 4
        Me.ApplyServerButton.Text = "Apply to servers"
        Me.ApplyServerButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(315, 3)
        Me.CancelButton.Name = "Button_Cancel_Timeperiod"
        Me.CancelButton.Size = New System.Drawing.Size(60, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(237, 3)
        Me.OkButton.Name = "Button_OK_Timeperiod"
        Me.OkButton.Size = New System.Drawing.Size(60, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'ClearAllButton
        '
        Me.ClearAllButton.Location = New System.Drawing.Point(81, 3)
        Me.ClearAllButton.Name = "Button_clearall_Timeperiod"
        Me.ClearAllButton.Size = New System.Drawing.Size(60, 23)
        Me.ClearAllButton.TabIndex = 1
        Me.ClearAllButton.Text = "&Clear all"
        Me.ClearAllButton.UseVisualStyleBackColor = True
        '
        'SelectAllButton
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(3, 3)
        Me.SelectAllButton.Name = "Button_Selectall_Timeperiod"
        Me.SelectAllButton.Size = New System.Drawing.Size(60, 23)
        Me.SelectAllButton.TabIndex = 0
        Me.SelectAllButton.Text = "&Select all"
        Me.SelectAllButton.UseVisualStyleBackColor = True
        '
        'frmTimePeriodSelectionByreports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(386, 237)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainSplitContainer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmTimePeriodSelectionByreports"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select time periods"
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.PerformLayout()
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.PeriodToolStrip.ResumeLayout(False)
        Me.PeriodToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ApplyServerButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ClearAllButton As System.Windows.Forms.Button
    Friend WithEvents SelectAllButton As System.Windows.Forms.Button
    Friend WithEvents TimeSelectionList As System.Windows.Forms.CheckedListBox
    Friend WithEvents PeriodToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents PeriodLabel As System.Windows.Forms.ToolStripLabel
End Class
End Namespace
