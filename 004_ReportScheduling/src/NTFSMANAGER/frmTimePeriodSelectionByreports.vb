' Presents a checked list of time periods and returns the user's choice, either as an OK dialog
' result or by raising ApplyToserver. Both routes require at least one checked item. When
' IsReferenceTimePeriod is set, the ItemCheck handler and DeSelectotherItem together keep the list
' to a single checked period.
Option Explicit On

Namespace NTFSMANAGER
Public Class frmTimePeriodSelectionByreports

    Public Event ApplyToserver()
    Public _IsReferenceTimePeriod As Boolean = False
    Public Property IsReferenceTimePeriod() As Boolean
        Get
            Return _IsReferenceTimePeriod
        End Get
        Set(ByVal value As Boolean)
            _IsReferenceTimePeriod = value
        End Set
    End Property

    ''' <summary>
    ''' OK closes only with a non-empty selection, so a caller seeing DialogResult.OK can rely on
    ''' CheckedItems having at least one entry.
    ''' </summary>
    Private Sub Button_OK_Timeperiod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If TimeSelectionList.CheckedItems.Count > 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select a time period for comparison", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub Button_Cancel_Timeperiod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button_applyserver_Timeperiod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyServerButton.Click
        If TimeSelectionList.CheckedItems.Count > 0 Then
            ' The event is raised before Close, so handlers can still read the checked items while
            ' the form is open.
            RaiseEvent ApplyToserver()
            Me.Close()
        Else
            MessageBox.Show("Select at least one item for applying", "Archive comparison", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    'Select / De Select all
    Public Sub Selectall(ByVal state As Boolean)
        ' In reference mode each SetItemChecked(True) unchecks the other items, so with items A,
        ' B, C only C ends up checked.
        Try
            For cnt As Integer = 0 To TimeSelectionList.Items.Count - 1
                TimeSelectionList.SetItemChecked(cnt, state)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button_Selectall_Timeperiod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllButton.Click
        Selectall(True)
    End Sub

    Private Sub Button_clearall_Timeperiod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearAllButton.Click
        Selectall(False)
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the state changes, so CurrentValue is the old state and NewValue
    ''' decides the result.
    ''' </summary>
    Private Sub chlTimeSelection_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles TimeSelectionList.ItemCheck
        If Me.IsReferenceTimePeriod Then
            If e.CurrentValue = CheckState.Unchecked Then
                e.NewValue = CheckState.Checked
                DeSelectotherItem(TimeSelectionList.Items(e.Index))
            ElseIf e.CurrentValue = CheckState.Checked Then
                e.NewValue = CheckState.Unchecked
            End If
        End If
    End Sub

    Private Sub DeSelectotherItem(ByVal searchText As String)
        Try
            Dim liststring As String = String.Empty
            For cnt As Integer = 0 To TimeSelectionList.Items.Count - 1
                liststring = String.Empty
                liststring = TimeSelectionList.Items(cnt)
                ' Items are matched by text, so an item whose text equals searchText keeps its
                ' check.
                If Not String.Equals(liststring, searchText) Then
                    TimeSelectionList.SetItemChecked(cnt, False)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
