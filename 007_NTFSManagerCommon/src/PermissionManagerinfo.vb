' The selections a permission-manager job (grant, revoke, copy, CAP, search) carries between its
' wizard, the report/log writers and 002's PermissionManager; written from the members those parts
' set and read. ShareCollection is the list of access rules found on a path (mGlob.shareEnum).

Public Class PermissionManagerinfo

    Public Property ReportKey As String
    Public Property ReportCategory As String
    Public Property SearchReportName As String
    Public Property IsSearchReport As Boolean
    Public Property IspermissionReport As Boolean
    Public Property IsAuditReport As Boolean
    Public Property IsDialogCancelled As Boolean
    Public Property IsErrorFreeStatus As Boolean
    Public Property ErrorDescription As New List(Of String)
    Public Property SharedFolder As String
    Public Property SharedFolderCounter As String
    Public Property SharedFolderList As New List(Of String)
    Public Property SourceFolderList As New List(Of String)
    Public Property TargetFolderList As New List(Of String)
    Public Property SourceFolderName As String
    Public Property SourceIndex As New List(Of String)
    Public Property SelectedAccounts As New List(Of String)
    Public Property SelectedAccountname As String
    Public Property SelectedAccountsid As SecurityIdentifier
    Public Property SelectedAccountIndex As Dictionary(Of Integer, String)
    Public Property lstSelectedIndex As List(Of Integer)
    Public Property SelectedAceTypes As String
    Public Property SelectedAceTypeList As New List(Of String)
    Public Property SelectedApplyonto As String
    Public Property SelectedOptions As New List(Of String)
    Public Property ApplyPermissions As New List(Of String)
    Public Property AdvancedPermissions As New List(Of String)
    Public Property BasicPermissions As New List(Of String)
    Public Property CommonPermissions As New List(Of String)
    Public Property Basicpermission As Boolean
    Public Property IsBasic As Boolean
    Public Property Allowpermissions As FileSystemRights
    Public Property Denypermissions As FileSystemRights
    Public Property SpecialAllowper As Boolean
    Public Property SpecialDenyper As Boolean
    Public Property Inheritenceflag As Short
    Public Property Propagationflag As Short
    Public Property inheritanceoptions As Integer
    Public Property InheritanceMode As Integer
    Public Property AllowInheritance As Boolean
    Public Property CopyInheritance As Boolean
    Public Property RemoveInheritance As Boolean
    Public Property RemoveChildExplicity As Boolean
    Public Property ApplyImmediate As Boolean
    Public Property ApplySubDirs As Boolean
    Public Property ApplySubFiles As Boolean
    Public Property IncludeDescendants As Boolean
    Public Property IncludeFiles As Boolean
    Public Property IslocalDrive As Boolean
    Public Property ExactMatch As Boolean
    Public Property ExactPermissions As Boolean
    Public Property GroupsRequired As Boolean
    Public Property AddwithExistAccPermissions As Boolean
    Public Property ResetAllPermissions As Boolean
    Public Property ResetExistAccPermissions As Boolean
    Public Property RemoveAllAccount As Boolean
    Public Property RemoveSelectedAccount As Boolean
    Public Property RemoveoptionAllAccount As Boolean
    Public Property RemoveoptionselectedAccount As Boolean
    Public Property RemoveallPermissionsEntry As Boolean
    Public Property RemoveselectedPermissionsEntry As Boolean
    Public Property RevokeCAP As Boolean
    Public Property RevokeSpecifiedCAP As Boolean
    Public Property PolicyName As String
    Public Property PolicySid As String
    Public Property CopyPermission As ListView
    Public Property Rights As ListView
    Public Property SID As ListView
    Public Property Flaglist As ListView
    Public Property ReferenceListView As ListView
    Public Property ApplyLeafNodes As Boolean
    Public Property SearchStartString As String
    Public Property SearchEndString As String
    Public Property Subfolderlevel As Integer
    Public Property IncludeLevels As Boolean
    Public Property ApplyonNlevel As Boolean
    Public Property ApplyUptoNlevel As Boolean
    Public Property ApplyafterNlevel As Boolean
    Public Property Count As New List(Of String)
    Public Property SelectedACE As ListView
    Public Property ApplyOnTo As ListView

    ''' <summary>One access rule found on a path.</summary>
    Public Structure ShareEnumType
        Dim Index As Integer
        Dim sharepath As String
        Dim AccountName As String
        Dim Permissions As FileSystemRights
        Dim AccessType As Int16
        Dim inheritanceflag As Int16
        Dim Propagationflag As Int16
        Dim Isinherited As Boolean
        Dim Sidvalue As SecurityIdentifier
    End Structure

    ''' <summary>
    ''' The rules in the order added; Index is each rule's position, ShareCount the number added.
    ''' </summary>
    Public Class ShareCollection
        Public Shares() As ShareEnumType
        Public ShareCount As Integer

        Public Sub Clear()
            Erase Shares
            ShareCount = 0
        End Sub

        Public Sub Add(ByVal sharepath As String, ByVal AccountName As String, ByVal Permissions As FileSystemRights, ByVal AccessType As Int16, ByVal inheritanceflag As Int16, ByVal Propagationflag As Int16, ByVal Isinherited As Boolean, ByVal Sidvalue As IdentityReference)
            If Shares Is Nothing Then
                ReDim Shares(0)
            Else
                ReDim Preserve Shares(Shares.Length)
            End If
            With Shares(Shares.Length - 1)
                .Index = Shares.Length - 1
                .sharepath = sharepath
                .AccountName = AccountName
                .Permissions = Permissions
                .AccessType = AccessType
                .inheritanceflag = inheritanceflag
                .Propagationflag = Propagationflag
                .Isinherited = Isinherited
                .Sidvalue = TryCast(Sidvalue, SecurityIdentifier)
            End With
            ShareCount = Shares.Length
        End Sub
    End Class

End Class
