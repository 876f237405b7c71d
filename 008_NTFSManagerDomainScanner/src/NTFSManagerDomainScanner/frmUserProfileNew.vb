' Keeps a list of user or group account names that the user types into a text box and adds to a
' ListView, and lets the user remove them again. Each typed name is trimmed and checked by
' IsValidAccountName, which in turn uses HasInvalidAccountNameChars. ListItemPresent checks the
' ListView's item keys to catch duplicates. Hints and rejections appear through ShowToolKit, a
' single shared tooltip anchored to the text box. After each add or remove, the handlers keep the
' remove button's enabled state and the selected item in step with the list, and exceptions are
' written to the log instead of being shown.
Option Explicit On

Imports NTFSManagerCommon
Imports ShareSelection

Namespace NTFSManagerDomainScanner
Public Class frmUserProfileNew

    Private Sub cmdAddAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddAccountButton.Click
        Dim blnValidAcctName As Boolean
        Dim strAcctName As String
        Dim strError As String = String.Empty

        Try

            strAcctName = Trim(Me.AccountNameTextBox.Text)

            ' A blank entry skips validation, which leaves blnValidAcctName False, so the user
            ' sees the format hint.
            If Not String.IsNullOrEmpty(strAcctName) Then
                blnValidAcctName = IsValidAccountName(strAcctName)
            End If

            If blnValidAcctName Then
                If Not ListItemPresent(Me.lvwSelectedAccounts, strAcctName) Then
                    'Add the item first
                    Me.lvwSelectedAccounts.Items.Add(LCase(strAcctName), strAcctName, "")
                    ' The text box is cleared only after a successful add, so a rejected name
                    ' stays in the box for editing.
                    Me.AccountNameTextBox.Text = String.Empty
                Else
                    Call ShowToolKit(NTFSManagerCommon.mGlob.Quotes(strAcctName) & " already exists in the list.", Me.AccountNameTextBox, "NTFS Security Manager", ToolTipIcon.Info)
                End If
            Else
                Call ShowToolKit("Enter a valid account name in Domain Name\Account Name format.", Me.AccountNameTextBox, "NTFS Security Manager", ToolTipIcon.Info)
            End If

            ' Whatever happened above, a non-empty list gets its first item selected and the
            ' remove button enabled.
            If (Me.lvwSelectedAccounts.Items.Count > 0) Then
                Me.RemoveAccountButton.Enabled = True
                Me.lvwSelectedAccounts.Items(0).Selected = True
            Else
                Me.RemoveAccountButton.Enabled = False
            End If

            If Me.AccountNameTextBox.Enabled Then
                Me.AccountNameTextBox.Focus()
            End If

            Exit Sub

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mfunctions-DomainScanner", "cmdAddAccount_Click")
        End Try

    End Sub

    Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean
        Try

            IsValidAccountName = False

            Dim strSvrName As String
            Dim strAcctName As String

            Dim strFinalAcctName As String = Trim(strAccountName)
            ' IndexOf returns -1 when there is no backslash. Requiring a position above zero and
            ' below the last index rejects names with no backslash, a leading backslash or a
            ' trailing backslash.
            Dim slashCountPosFirst As Short = strFinalAcctName.IndexOf("\")

            If (Not String.IsNullOrEmpty(strFinalAcctName)) AndAlso slashCountPosFirst > 0 AndAlso slashCountPosFirst <> strFinalAcctName.Length - 1 Then
                ' For "SRV01\admin" the backslash is at 5, which gives the server part "SRV01" and
                ' the account part "admin".
                strSvrName = strFinalAcctName.Substring(0, slashCountPosFirst)
                strAcctName = strFinalAcctName.Substring(slashCountPosFirst + 1)
                ' A space right next to the backslash, as in "SRV01 \admin", rejects the name.
                ' Spaces at the outer ends were already trimmed.
                If Not strSvrName.EndsWith(Space(1)) AndAlso Not strAcctName.StartsWith(Space(1)) Then
                    strAcctName = Trim(strSvrName) + "\" + Trim(strAcctName)
                    ' The name must have exactly one backslash (first and last positions equal),
                    ' the account part must not be ".", and none of the disallowed characters may
                    ' appear.
                    If (strAcctName.IndexOf("\") = strAcctName.LastIndexOf("\")) AndAlso strAcctName.Substring(strAcctName.IndexOf("\") + 1) <> "." AndAlso Not HasInvalidAccountNameChars(strAcctName) Then
                        ' The parts on each side of the backslash must differ, compared
                        ' case-sensitively: "admin\admin" is rejected but "Admin\admin" passes.
                        If Mid$(strAcctName, 1, InStr(1, strAcctName, "\", vbBinaryCompare) - 1) <> Mid$(strAcctName, InStrRev(strAcctName, "\", , vbBinaryCompare) + 1) Then
                            IsValidAccountName = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mfunctions-DomainScanner", "IsValidAccountNamer")
            ' Any exception counts as an invalid name.
            IsValidAccountName = False
        End Try
    End Function

    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        Try
            HasInvalidAccountNameChars = False
            ' The array holds 15 characters (upper bound 14). Backslash and space are not among
            ' them, so the separator and embedded spaces pass this check.
            If strAccountName.IndexOfAny(New Char(14) {"/"c, ControlChars.Quote, "["c, "]"c, ":"c, "|"c, "<"c, ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c}) = -1 Then
                'does not contain invalid chars
                HasInvalidAccountNameChars = False
            Else
                'has invalid chars
                HasInvalidAccountNameChars = True
            End If
            Exit Function
        Catch ex As Exception
            ' After an exception the function returns its default, False, so the name is treated
            ' as having no invalid characters.
            WriteToLog(Err.Number, Err.Description, "mfunctions-DomainScanner", "HasInvalidAccountNameChars")
        End Try
    End Function

    Public Function ListItemPresent(ByVal objListView As System.Windows.Forms.ListView, ByVal strAccountName As String) As Boolean
        ' With Resume Next, any error falls through, and the result stays False unless ContainsKey
        ' finds the key.
        On Error Resume Next

        Dim objListViewItem As New System.Windows.Forms.ListViewItem

        ' A name that mGlob.ISEmpty considers empty is never reported as present.
        If Not NTFSManagerCommon.mGlob.ISEmpty(strAccountName) Then
            Call Err.Clear()

            If objListView.Items.ContainsKey(strAccountName) Then
                ListItemPresent = True
            End If
        End If

    End Function

    Private Sub RemoveItemFromListview(ByRef objListView As System.Windows.Forms.ListView, ByRef Index As Integer)
        objListView.Items.RemoveAt(Index)
    End Sub

    Private Sub cmdRemoveAccntFromList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveAccountButton.Click
        Dim objListViewItem As System.Windows.Forms.ListViewItem
        Dim intLastSelectedItemIndx As Integer = 0

        Try
            If Me.lvwSelectedAccounts.Items.Count > 0 Then
                If Me.lvwSelectedAccounts.SelectedItems.Count > 0 Then
                    ' Each selected item is removed, and then the item that moved into its index
                    ' is selected. For example, with 3 items, removing index 2 leaves a count of
                    ' 2, which is not greater than 2, so index 1 (the new last item) is selected.
                    For Each objListViewItem In lvwSelectedAccounts.SelectedItems
                        'Save to select next item later
                        intLastSelectedItemIndx = objListViewItem.Index

                        Call Me.RemoveItemFromListview(Me.lvwSelectedAccounts, objListViewItem.Index)

                        If Me.lvwSelectedAccounts.Items.Count > 0 Then
                            If Me.lvwSelectedAccounts.Items.Count > intLastSelectedItemIndx Then
                                Me.lvwSelectedAccounts.Items(intLastSelectedItemIndx).Selected = True
                            Else
                                Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                            End If
                        End If
                    Next
                Else
                    ' If nothing is selected, the last item is selected, so the next click has
                    ' something to remove.
                    If Me.lvwSelectedAccounts.Items.Count > 0 Then
                        Me.lvwSelectedAccounts.Items(Me.lvwSelectedAccounts.Items.Count - 1).Selected = True
                    End If
                End If
            End If

            Exit Sub

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mfunctions-DomainScanner", "cmdRemove_Click")
        End Try

    End Sub

    Private Sub ShowToolKit(ByVal ToolTipText As String, ByVal objControl As System.Windows.Forms.IWin32Window, Optional ByVal ToolTipTitle As String = "", Optional ByRef ToolTipIcon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.None)
        ' The tooltip is shared, so the title and icon are reset on every call and the previous
        ' message is replaced. Each message shows for 10000 ms next to the given control.
        With (Me.InfoToolTip)
            .ToolTipTitle = ToolTipTitle
            .ToolTipIcon = ToolTipIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(ToolTipText, objControl, 10000)
        End With
    End Sub

    Private Sub cmdInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoButton.Click
        ' Chr(13) followed by Chr(10) gives the line breaks in the multi-line help text.
        Call ShowToolKit("Enter user or group account names for which you" & Chr(13) & Chr(10) & "would like to view permissions on files/folders. " + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Example. " + Chr(13) + Chr(10) + "For Builtin account, BUILTIN\Administrators" + Chr(13) + Chr(10) + "For domain account, <Domain Name>\<account Name>" + Chr(13) + Chr(10) + "For Local account, <Server Name>\<Account name>", Me.AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    Public Function ValidateResult() As Boolean

    End Function

    ''' <summary>
    ''' This handler only turns the remove button on; turning it off is left to the add handler when
    ''' the list is empty.
    ''' </summary>
    Private Sub lvwSelectedAccounts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwSelectedAccounts.SelectedIndexChanged
        If (Me.lvwSelectedAccounts.Items.Count > 0) Then
            Me.RemoveAccountButton.Enabled = True
        End If
    End Sub
End Class
End Namespace
