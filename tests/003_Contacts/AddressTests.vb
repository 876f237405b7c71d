' Tests of 003 Contacts: the mail address check and the directory filter the address book searches with.

Public Class AddressTests

    Private Shared Function Helper(ByVal name As String) As Reflection.MethodInfo
        Return GetType(Pelvera.DirectoryServices.Mailer).Assembly.GetType("Contacts.DirectoryServiceHelper").GetMethod(name, Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
    End Function

    Private Shared Function IsValid(ByVal address As String) As Boolean
        Return CBool(Helper("IsValidMailAddress").Invoke(Nothing, {address}))
    End Function

    <Fact>
    Public Sub MailAddressCheckAcceptsPlainAddressesAndRejectsMalformedOnes()
        Assert.True(IsValid("john.smith@example.com"))
        Assert.True(IsValid("admin@[192.168.1.10]"))
        Assert.False(IsValid("john..smith@example.com"))
        Assert.False(IsValid("john.smith.example.com"))
        Assert.False(IsValid("john@example"))
    End Sub

    <Fact>
    Public Sub ContactFilterSearchesContactObjects()
        Assert.Equal("(&(objectCategory=person)(objectClass=contact))", CStr(Helper("GetLDAPFilterString").Invoke(Nothing, {"contact"})))
    End Sub

    ' The recipient picker's search of a directory that cannot be reached ends, with no result.
    <Fact>
    Public Sub SearchOfUnreachableDirectoryEnds()
        Dim query As Object = Activator.CreateInstance(GetType(Pelvera.DirectoryServices.Mailer).Assembly.GetType("Contacts.DirectoryQuery"), True)
        query.RootPath = "LDAP://127.0.0.1:1/DC=example,DC=com"
        query.FilterString = "(cn=*)"
        query.PropertiesToLoad = New String() {"cn"}
        Dim search As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub() query.StartSearch())
        Dim ended As Boolean = search.Wait(30000)
        query.ISThreadStoped = True
        Assert.True(ended)
    End Sub

End Class
