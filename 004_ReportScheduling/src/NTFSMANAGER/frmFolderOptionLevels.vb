' Shows a dialog where the user picks how far down a folder tree a setting reaches: after, up to,
' or only on a numbered sub-folder level, or only on leaf folders. The OK handler checks the
' choice and copies it into the public flag properties and Subfolderlevel, then closes the form. A
' caller reads those properties after the dialog closes. Each option button's change handler turns
' on only the number box that belongs to it.
Namespace NTFSMANAGER
Public Class frmFolderOptionLevels

    Private mIncludeLevels As Boolean = False
    Public Property ApplyLeafNodes As Boolean = False
    ''' <summary>
    ''' Level entered for the after, up-to and only-on options, kept at 1 or more; it is 0 when leaf
    ''' folders are chosen.
    ''' </summary>
    Public Property Subfolderlevel As Integer = 0
    Private mApplyonNlevel As Boolean = False
    Private mApplyUptoNlevel As Boolean = False
    Private mApplyafterNlevel As Boolean = False

    Public Property IncludeLevels() As Boolean
        Get
            Return mIncludeLevels
        End Get
        Set(ByVal value As Boolean)
            mIncludeLevels = value
        End Set
    End Property

    Public Property ApplyonNlevel() As Boolean
        Get
            Return mApplyonNlevel
        End Get
        Set(ByVal value As Boolean)
            mApplyonNlevel = value
        End Set
    End Property

    Public Property ApplyUptoNlevel() As Boolean
        Get
            Return mApplyUptoNlevel
        End Get
        Set(ByVal value As Boolean)
            mApplyUptoNlevel = value
        End Set
    End Property

    Public Property ApplyafterNlevel() As Boolean
        Get
            Return mApplyafterNlevel
        End Get
        Set(ByVal value As Boolean)
            mApplyafterNlevel = value
        End Set
    End Property


    ''' <summary>
    ''' The options are tested in a fixed order: after, then up to, then only on, then leaf nodes.
    ''' Only the first checked one is applied, and its flag is the only one left True.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' With nothing checked, the user is warned and the form stays open, so no property
        ' changes.
        If ApplyAllLeafNodesOption.Checked = False And ApplyAfterOption.Checked = False And ApplyOnlyOnOption.Checked = False And ApplyUptoOption.Checked = False Then
            MsgBox("Select at least one option.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
            Exit Sub

        Else
            If ApplyAfterOption.Checked = True Then
                ' A level of 0 or less is reset to 1 and shown in a warning. The handler then
                ' returns without closing, so the user must press OK again to accept the corrected
                ' value.
                If UDApplyafter.Value <= 0 Then
                    UDApplyafter.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                Else
                    ApplyafterNlevel = True
                    ' The up-down Value is a Decimal, and Convert.ToInt32 rounds it to the nearest
                    ' whole number; a value of 3 gives level 3.
                    Subfolderlevel = Convert.ToInt32(UDApplyafter.Value)
                    ' The other flags are cleared so a caller never sees two level modes at once.
                    ApplyonNlevel = False
                    ApplyUptoNlevel = False
                    ApplyLeafNodes = False
                End If

            ElseIf ApplyUptoOption.Checked = True Then
                If UDApplyUpto.Value <= 0 Then
                    UDApplyUpto.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                Else
                    ApplyUptoNlevel = True
                    Subfolderlevel = Convert.ToInt32(UDApplyUpto.Value)
                    ApplyafterNlevel = False
                    ApplyonNlevel = False
                    ApplyLeafNodes = False
                End If

            ElseIf ApplyOnlyOnOption.Checked = True Then
                If UDApplyOnlyon.Value <= 0 Then
                    UDApplyOnlyon.Value = 1
                    MsgBox("The sub-folder level value must be at least 1.", MsgBoxStyle.Exclamation, "NTFS Security Manager")
                    Exit Sub
                Else
                    ApplyonNlevel = True
                    Subfolderlevel = Convert.ToInt32(UDApplyOnlyon.Value)
                    ApplyUptoNlevel = False
                    ApplyafterNlevel = False
                    ApplyLeafNodes = False
                End If

            ElseIf ApplyAllLeafNodesOption.Checked = True Then
                ApplyLeafNodes = True
                ApplyonNlevel = False
                ' Leaf-only mode does not use a level, so it is reset to 0.
                Subfolderlevel = 0
                ApplyUptoNlevel = False
                ApplyafterNlevel = False
            Else
                Subfolderlevel = 0
                ApplyonNlevel = False
                ApplyUptoNlevel = False
                ApplyafterNlevel = False
                ApplyLeafNodes = False
            End If
            ' The form closes only after a branch has accepted the input, so the properties hold
            ' the final choice when ShowDialog returns.
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ApplyLeafNodes = False
        ApplyUptoNlevel = False
        ApplyafterNlevel = False
        ApplyonNlevel = False
        Subfolderlevel = 0
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs both when the option is checked and when it is unchecked. The box is therefore enabled
    ''' only while its own option is selected.
    ''' </summary>
    Private Sub rdoApplyUpto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyUptoOption.CheckedChanged
        If ApplyUptoOption.Checked = True Then
            UDApplyUpto.Enabled = True
        Else
            UDApplyUpto.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same enable rule, applied to the only-on level box.
    ''' </summary>
    Private Sub rdoApplyonlyon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyOnlyOnOption.CheckedChanged
        If ApplyOnlyOnOption.Checked = True Then
            UDApplyOnlyon.Enabled = True
        Else
            UDApplyOnlyon.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same enable rule, applied to the after level box.
    ''' </summary>
    Private Sub rdoApplyafter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyAfterOption.CheckedChanged
        If ApplyAfterOption.Checked = True Then
            UDApplyafter.Enabled = True
        Else
            UDApplyafter.Enabled = False
        End If
    End Sub
End Class
End Namespace
