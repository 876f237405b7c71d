' Pelvera.Windows.Management.StoredCredential: the stored user profiles' credentials, in the same
' store 007's ProfileManagment keeps (StoredProfiles.xml in the product's Settings folder,
' <Profiles><Profile Name=".." Password=".." /></Profiles>, names matched without regard to case).
' That store keeps no credential type, so each type finds the same profile.
Imports System.IO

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
            Dim filePath As String = NTFSManagerCommon.ProfileManagment.ProfileFilePath
            If Not File.Exists(filePath) Then Return
            Dim doc As XDocument = XDocument.Load(filePath)
            doc.Root.Elements("Profile").Where(Function(p) String.Equals(CStr(p.Attribute("Name")), name, StringComparison.OrdinalIgnoreCase)).Remove()
            doc.Save(filePath)
        End Sub

    End Class

End Namespace
