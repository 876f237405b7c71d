' Collects an account name, a domain-or-server choice and an account type, then adds the account
' as a checked node to the tree view held in gAcctNamesTree. cmdOK_Click runs ValidateEntries
' first and adds the node only when it returns True. The two CheckedChanged handlers keep the
' account-type options in step with the location option, using optDom0.Tag to remember the last
' type chosen.
Namespace ReportScheduling
Friend Class AddGroupForm

    ''' <summary>
    ''' This is late-bound, so it must be assigned before cmdOK_Click or ValidateEntries read its
    ''' Nodes.
    ''' </summary>
    Public gAcctNamesTree As Object 'TreeView

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim nNode As System.Windows.Forms.TreeNode
        Dim sAcctName As String
        ' This becomes a two-letter code: the first letter of the chosen location option's text
        ' followed by the first letter of the chosen type option's text. It is stored in the new
        ' node's Tag.
        Dim sTarget As String = ""

        If ValidateEntries() Then
            sAcctName = Trim(txtAcctName.Text)

            If optDom0.Checked Then
                sTarget = Microsoft.VisualBasic.Left(optDom0.Text, 1)
            End If

            If optDom1.Checked Then
                sTarget = Microsoft.VisualBasic.Left(optDom1.Text, 1)
            End If

            If optDom0.Checked Then
                sTarget = Microsoft.VisualBasic.Left(optDom0.Text, 1)
            ElseIf optDom1.Checked Then
                sTarget = Microsoft.VisualBasic.Left(optDom1.Text, 1)
            End If

            If optAcctType0.Checked Then
                sTarget = sTarget & Microsoft.VisualBasic.Left(optAcctType0.Text, 1)
            End If

            If optAcctType1.Checked Then
                sTarget = sTarget & Microsoft.VisualBasic.Left(optAcctType1.Text, 1)
            End If

            ' The key is the lowercased name, so the duplicate lookups in ValidateEntries match
            ' regardless of case, while the shown text keeps the typed casing.
            nNode = gAcctNamesTree.Nodes.Add(LCase(sAcctName), sAcctName)
            nNode.Tag = sTarget
            gAcctNamesTree.selectedNode = nNode
            nNode.Checked = True
            nNode.EnsureVisible()
            txtAcctName.Text = ""
            optAcctType0.Enabled = True
            ' Clearing the saved type means the next check of the location option with TabIndex 10
            ' unchecks both type options.
            optDom0.Tag = ""
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: location, name rules, type, then duplicates. The first failure
    ''' shows a message and leaves the result False.
    ''' </summary>
    Private Function ValidateEntries() As Boolean

        Dim iCount As Short
        ValidateEntries = False

        ' An iCount of 2 means neither location option is checked. An iCount of 0 means one is.
        If optDom0.Checked Then
            iCount = 0
        Else
            iCount = 1

            If optDom1.Checked Then
                iCount = 0
            Else
                iCount = 2
            End If
        End If


        If iCount > 1 Then
            MsgBox("Please select either Domain or Server option", MsgBoxStyle.Information, "NTFS Security Manager")
            Exit Function
        End If

        If Len(Trim(txtAcctName.Text)) = 0 Then
            MsgBox("Account name cannot be empty", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            txtAcctName.Focus()
            Exit Function
        End If

        ' This check and the Occurs check together demand exactly one backslash. "CORP\alice"
        ' passes, while "alice" and "a\b\c" fail.
        If InStr(Trim(txtAcctName.Text), "\") = 0 Then
            MsgBox("The account name is invalid", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            txtAcctName.Focus()
            Exit Function
        End If

        If DomainTreeHelpers.Occurs(Trim(txtAcctName.Text), "\") > 1 Then
            MsgBox("The account name is invalid", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            txtAcctName.Focus()
            Exit Function
        End If

        If InStr(Trim(txtAcctName.Text), "/") Then
            MsgBox("The account name is invalid", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            txtAcctName.Focus()
            Exit Function
        End If
        If optAcctType0.Checked Then
            iCount = 0
        Else
            iCount = 1

            If optAcctType1.Checked Then
                iCount = 0
            Else
                iCount = 2
            End If
        End If

        If iCount > 1 Then
            MsgBox("Please select an account type", MsgBoxStyle.Information, "NTFS Security Manager")
            Exit Function
        End If

        Dim k As String

        ' This takes the text after the backslash, so "CORP\alice" gives "alice".
        k = Mid(Trim(txtAcctName.Text), InStr(Trim(txtAcctName.Text), "\") + 1)

        ' A missing key makes the .Text read fail and sets Err instead of stopping the method.
        ' Err.Number being zero after either lookup means a matching node exists.
        On Error Resume Next
        Err.Clear()

        k = gAcctNamesTree.Nodes(Trim(LCase(k))).Text
        ' An added account is keyed by its lowercased full name, which is looked up next.
        If Err.Number <> 0 Then Err.Clear() : k = gAcctNamesTree.Nodes(LCase(Trim(txtAcctName.Text))).Text
        If Err.Number = 0 Then
            MsgBox("The specified account name already exists in the list", MsgBoxStyle.Information, "NTFS Security Manager")
            Exit Function
        End If

        ValidateEntries = True
    End Function

    Private Sub optAcctType0_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAcctType0.CheckedChanged, optAcctType1.CheckedChanged
        ' This acts only when an option becomes checked. While optDom0 is selected, it saves 0 or
        ' 1 in optDom0.Tag so the choice can be restored later.
        If eventSender.Checked Then
            Dim Index As Short = eventSender.TabIndex
            If optDom0.Checked Then
                optDom0.Tag = IIf(optAcctType0.Checked, 0, IIf(optAcctType1.Checked, 1, -1))
            End If
        End If
    End Sub

    Private Sub optDom0_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDom0.CheckedChanged, optDom1.CheckedChanged
        If eventSender.Checked Then
            Dim Index As Short = eventSender.TabIndex
            ' Only the option whose TabIndex is 10 allows optAcctType0. The other location forces
            ' optAcctType1 on.
            optAcctType0.Enabled = (Index = 10)
            optAcctType1.Enabled = True
            If Index = 10 Then
                If Trim(optDom0.Tag) = "" Or Trim(optDom1.Tag) = "-1" Then
                    optAcctType0.Checked = False
                    optAcctType1.Checked = False
                Else
                    ' For example, a saved Tag of 1 checks optAcctType1 again when that location
                    ' is reselected.
                    If optDom0.Tag = 0 Then
                        optAcctType0.Checked = True
                    End If
                    If optDom0.Tag = 1 Then
                        optAcctType1.Checked = True
                    End If
                End If
            Else
                optAcctType1.Checked = True
            End If
        End If
    End Sub
End Class
End Namespace
