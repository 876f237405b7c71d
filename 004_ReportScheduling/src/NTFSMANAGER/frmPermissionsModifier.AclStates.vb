' frmPermissionsModifier: the members its other pieces call and none declares, written from those
' callers: the grid row delegates, the interactive connection flag, the owner line (GetACL) and the
' routines that tick the basic and advanced permission grids for one access entry.

Namespace NTFSMANAGER
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    Private Delegate Sub AddBasicAccountGridRow(ByRef ContentGrid As DataGridView, ByVal values As Object())
    Private Delegate Sub AddAdvancedAccountGridRow(ByRef ContentGrid As DataGridView, ByVal values As Object())

    ''' <summary>
    ''' The modifier runs with the user present: "Y" lets CheckSessionStatus offer the connection
    ''' dialog (the analyser's IsInteractive flag).
    ''' </summary>
    Private connectionprocessflag As String = "Y"

    ''' <summary>
    ''' Shows the owner of the selected folder or file after "Current owner:".
    ''' </summary>
    Private Sub GetACL(ByVal strPath As String)
        Try
            Dim owner As IdentityReference
            If Directory.Exists(strPath) Then
                owner = Directory.GetAccessControl(strPath, AccessControlSections.Owner).GetOwner(GetType(SecurityIdentifier))
            Else
                owner = File.GetAccessControl(strPath, AccessControlSections.Owner).GetOwner(GetType(SecurityIdentifier))
            End If
            StatusLabel2.Text = "Current owner: " & DomainTreeHelpers.TranslateAccountSid(CType(owner, SecurityIdentifier), GetServerNameFromUNCPath(strPath), _ownerSid, _ownerName)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetACL")
        End Try
    End Sub

    Private Sub SetAdvancedAllowStates(ByVal Permissions As FileSystemRights, ByVal Isinherited As Boolean)
        SetRightsStates(ThirdGrid, Permissions, 1, Isinherited)
    End Sub

    Private Sub SetAdvancedDenyStates(ByVal Permissions As FileSystemRights, ByVal Isinherited As Boolean)
        SetRightsStates(ThirdGrid, Permissions, 2, Isinherited)
    End Sub

    ''' <summary>
    ''' The basic grid's twin of ShowSecurityInfo, called once per entry of the account. Rights the
    ''' five basic rows do not cover (Synchronize aside), and any entry of a folder whose flags are not
    ''' "This folder, subfolders and files", grey the "Special permissions" row.
    ''' </summary>
    Private Sub ApplyRightsToTarget(ByVal filepath As String, ByVal Permissions As FileSystemRights, ByVal accessType As Short, ByVal Isinherited As Boolean, ByVal inheritanceFlag As Short, ByVal PropagationFlag As Short)
        Try
            Dim column As Integer = IIf(accessType = AccessControlType.Allow, 1, 2)
            Dim covered As FileSystemRights = 0
            If Not Directory.Exists(filepath) Or (inheritanceFlag = 3 And PropagationFlag = 0) Then
                covered = SetRightsStates(GrantsGrid, Permissions, column, Isinherited)
            End If
            If (Permissions And Not (covered Or FileSystemRights.Synchronize)) <> 0 Then
                GrantsGrid.Item(column, 5).Value = IconImageList.Images(1)
                GrantsGrid.Item(column + 2, 5).Value = "Disable"
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyRightsToTarget")
        End Try
    End Sub

    ''' <summary>
    ''' Ticks, in the allow (1) or deny (2) column, every row whose right the entry holds whole. An
    ''' inherited entry's ticks are greyed ("Disable", image 1) and do not replace an explicit tick.
    ''' Returns the rights the ticked rows stand for.
    ''' </summary>
    Private Function SetRightsStates(ByVal grid As DataGridView, ByVal Permissions As FileSystemRights, ByVal column As Integer, ByVal Isinherited As Boolean) As FileSystemRights
        Dim covered As FileSystemRights = 0
        AllowPermissionList.Clear()
        For row As Integer = 0 To grid.Rows.Count - 1
            Dim right As FileSystemRights = ApplySelectedPermissonstoAccessList(grid.Item(0, row).Value & "")
            If right <> 0 And (Permissions And right) = right Then
                covered = covered Or right
                If Not Isinherited Then
                    grid.Item(column, row).Value = IconImageList.Images(0)
                    grid.Item(column + 2, row).Value = "Check"
                ElseIf Not String.Equals(grid.Item(column + 2, row).Value, "Check") Then
                    grid.Item(column, row).Value = IconImageList.Images(1)
                    grid.Item(column + 2, row).Value = "Disable"
                End If
            End If
        Next
        Return covered
    End Function

End Class
End Namespace
