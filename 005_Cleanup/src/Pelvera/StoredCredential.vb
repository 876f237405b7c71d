' Pelvera.Windows.Management.StoredCredential: the stored user profiles' credentials, in the same
' store 007's ProfileManagment keeps (StoredProfiles.xml in the product's Settings folder,
' <Profiles><Profile Name=".." Password=".." /></Profiles>, names matched without regard to case).
' That store keeps no credential type, so each type finds the same profile.
Namespace Pelvera.Windows.Management

    Public Enum StoredCredentialType
        Generic = 1
        [Domain] = 2
    End Enum

    Public NotInheritable Class StoredCredential

        Public Shared Function Exists(ByVal name As String, ByVal type As StoredCredentialType) As Boolean
            Return NTFSManagerCommon.ProfileManagment.IsProfileExists(name)
        End Function

        Public Shared Sub Delete(ByVal name As String, ByVal type As StoredCredentialType)
            NTFSManagerCommon.ProfileManagment.DeleteProfile(name)
        End Sub

    End Class

End Namespace
