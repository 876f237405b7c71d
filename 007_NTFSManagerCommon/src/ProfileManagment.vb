' Stored user profiles (a user name and its password for domain or SQL Server logons). The
' product kept them in Windows' credential store, a host not here; they stand in the product's
' settings folder beside ConnectionDetails.xml, in StoredProfiles.xml:
'   <Profiles><Profile Name="user" Password="secret" /></Profiles>
' Names match without regard to case.

Public Class ProfileManagment
    Public Const PROFILE_FILE As String = "StoredProfiles.xml"

    Private Shared ReadOnly Property ProfileFilePath() As String
        Get
            Return Path.Combine(mGlob.CurrentPath("Settings", True), PROFILE_FILE)
        End Get
    End Property

    Private Shared Function Load() As XDocument
        If File.Exists(ProfileFilePath) Then Return XDocument.Load(ProfileFilePath)
        Return New XDocument(New XElement("Profiles"))
    End Function

    Private Shared Function Find(ByVal doc As XDocument, ByVal profileName As String) As XElement
        Return doc.Root.Elements("Profile").FirstOrDefault(Function(p) String.Equals(CStr(p.Attribute("Name")), profileName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Shared Function GetProfiles() As List(Of String)
        Return Load().Root.Elements("Profile").Select(Function(p) CStr(p.Attribute("Name"))).ToList()
    End Function

    Public Shared Function IsProfileExists(ByVal profileName As String) As Boolean
        Return Find(Load(), profileName) IsNot Nothing
    End Function

    Public Shared Function GetPasswordForProfile(ByVal profileName As String) As String
        Dim profile As XElement = Find(Load(), profileName)
        If profile Is Nothing Then Return String.Empty
        Return CStr(profile.Attribute("Password"))
    End Function

    ''' <summary>Adds the profile, or replaces the password of one stored under that name.</summary>
    Public Shared Sub AddProfile(ByVal profileName As String, ByVal password As String)
        Dim doc As XDocument = Load()
        Dim profile As XElement = Find(doc, profileName)
        If profile Is Nothing Then
            doc.Root.Add(New XElement("Profile", New XAttribute("Name", profileName), New XAttribute("Password", password)))
        Else
            profile.SetAttributeValue("Password", password)
        End If
        Directory.CreateDirectory(Path.GetDirectoryName(ProfileFilePath))
        doc.Save(ProfileFilePath)
    End Sub

    ''' <summary>Removes the profile stored under that name, if there is one.</summary>
    Public Shared Sub DeleteProfile(ByVal profileName As String)
        If Not File.Exists(ProfileFilePath) Then Return
        Dim doc As XDocument = Load()
        Dim profile As XElement = Find(doc, profileName)
        If profile Is Nothing Then Return
        profile.Remove()
        doc.Save(ProfileFilePath)
    End Sub
End Class
