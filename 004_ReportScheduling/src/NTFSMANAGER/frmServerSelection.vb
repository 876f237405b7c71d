' A dialog that lists server names in a checked list box so the user can choose servers for a
' report. The owner fills the list with AddNodes or AddNodesFromdictionary, both of which clear it
' first. Select All and Clear All set every item through Selectall. OK closes with DialogResult.OK
' only when something is checked. When IsReference is True, the ItemCheck handler lets only one
' item stay checked, and the Apply button raises OnApplytoreportsClicked for the owner to handle.
Namespace NTFSMANAGER
Public Class frmServerSelection

#Region "Declaration"
    Public Const MODULE_NAME As String = "NTFSMANAGER-Main-frmServerSelection"
    ''' <summary>
    ''' When True, chklstServer_ItemCheck makes the list single-choice: checking one item unchecks
    ''' all the others.
    ''' </summary>
    Private m_IsReference As Boolean = False
    Public Event OnApplytoreportsClicked()
    Private m_IsUserInput_Checkbox As Boolean = False
#End Region

#Region "Properties"
    Public Property IsReference() As Boolean
        Get
            Return m_IsReference
        End Get
        Set(ByVal value As Boolean)
            m_IsReference = value
        End Set
    End Property
    Public Property IsUserInput_Checkbox() As Boolean
        Get
            Return m_IsUserInput_Checkbox
        End Get
        Set(ByVal value As Boolean)
            m_IsUserInput_Checkbox = value
        End Set
    End Property
#End Region

#Region "Events"
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdCancel.Click")
        End Try
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            ' With nothing checked, the dialog stays open and only shows a message, so a caller
            ' that gets OK always has at least one checked item.
            If ServerListBox.CheckedItems.Count > 0 Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("Please select a server for the report", "Server selection", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OKButton_Click")
        End Try
    End Sub
    Private Sub OwnersListForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub
#End Region

#Region "Functions & Methods"
    Public Sub AddNodes(ByVal items As List(Of String))
        Dim sItem As String
        ServerListBox.Items.Clear()
        Try
            For Each sItem In items
                ServerListBox.Items.Add(sItem)
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Only the dictionary values are listed and the keys are dropped, so two keys with the same
    ''' value show up as two identical rows.
    ''' </summary>
    Public Sub AddNodesFromdictionary(ByVal items As Dictionary(Of String, String))
        Dim sItem As String
        Try
            ServerListBox.Items.Clear()
            For Each sItem In items.Values
                ServerListBox.Items.Add(sItem)
            Next
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNodesFromdictionary")
        End Try
    End Sub
    ''' <summary>
    ''' In reference mode, each SetItemChecked call goes through the ItemCheck handler. Selecting
    ''' all therefore ends with only the last item checked, because each newly checked item unchecks
    ''' the earlier ones.
    ''' </summary>
    Public Sub Selectall(ByVal state As Boolean)
        Dim i As Integer
        Try
            If ServerListBox.Items.Count > 0 Then
                For i = 0 To ServerListBox.Items.Count - 1
                    ServerListBox.SetItemChecked(i, state)
                Next
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Selectall")
        End Try
    End Sub
    Private Sub cmdApplyAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyAllButton.Click
        Try
            RaiseEvent OnApplytoreportsClicked()
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdApplyAll")
        End Try
    End Sub
    Private Sub chklstServer_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ServerListBox.ItemCheck
        Try

            ServerListBox.Update()
            ' Outside reference mode, the default toggle applies unchanged.
            If m_IsReference Then
                ' The new state is chosen from the current one, which also covers programmatic
                ' changes from Selectall and UnCheckotherItems. Unchecking an item that is checked
                ' goes through the ElseIf branch and raises no recursion.
                If e.CurrentValue = CheckState.Unchecked Then
                    e.NewValue = CheckState.Checked
                    ' At this point the clicked item is not yet checked, because e.NewValue is
                    ' applied only after the handler returns, so it is excluded by its text.
                    UnCheckotherItems(CStr(ServerListBox.Items(e.Index)))
                ElseIf e.CurrentValue = CheckState.Checked Then
                    e.NewValue = CheckState.Unchecked
                End If
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chklstServer.ItemCheck")
        End Try
    End Sub
    Private Sub UnCheckotherItems(ByVal strCurrent As String)
        Dim iCount As Integer
        Dim sTempString As String
        Try
            For iCount = 0 To ServerListBox.Items.Count - 1
                sTempString = String.Empty
                sTempString = CStr(ServerListBox.Items(iCount))
                ' Items are matched by text. Any other item with exactly the same text as the
                ' clicked one keeps its check state.
                If Not String.Equals(sTempString, strCurrent) Then
                    ServerListBox.SetItemChecked(iCount, False)
                End If
            Next iCount
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UnCheckotherItems")
        End Try
    End Sub
    Public Function IsAllListitemSelected_Test() As Boolean
        Try
            ServerListBox.Refresh()
            Dim checkedcollection As CheckedListBox.CheckedItemCollection = ServerListBox.CheckedItems
            ' Clears the user-input flag before checking whether every item is checked. The result
            ' of CheckAllItems does not change anything here.
            IsUserInput_Checkbox = False
            If Me.CheckAllItems Then
            Else
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAllListitemSelected_Test")
        End Try
    End Function
    Public Function CheckAllItems() As Boolean
        CheckAllItems = False
        Dim iCount As Integer = 0
        Dim iListCount As Integer
        Dim bCheck As Boolean
        Try
            For iListCount = 0 To ServerListBox.Items.Count - 1
                ' CBool maps Unchecked (0) to False, while Checked (1) and Indeterminate (2) both
                ' give True, so an indeterminate item counts as checked.
                bCheck = CBool(ServerListBox.GetItemCheckState(iListCount))
                If bCheck = False Then
                    CheckAllItems = False
                    Exit Function
                Else
                    iCount = iCount + 1
                End If
            Next iListCount
            ' Example: with 3 items all checked, iCount reaches 3 and the result is True, while
            ' the first unchecked item exits early with False. An empty list skips the loop, so 0
            ' = 0 and the result is True.
            If iCount = ServerListBox.Items.Count Then
                CheckAllItems = True
            End If
        Catch ex As Exception
            NTFSManagerCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckAllItems")
        End Try
    End Function
    ''' <summary>
    ''' In reference mode, this leaves only the last item checked, as described at Selectall.
    ''' </summary>
    Private Sub CmdSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllButton.Click
        Selectall(True)
    End Sub
    ''' <summary>
    ''' Unchecking goes through ItemCheck as a plain uncheck, so this clears the list in either
    ''' mode.
    ''' </summary>
    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearAllButton.Click
        Selectall(False)
    End Sub
#End Region
End Class
End Namespace
