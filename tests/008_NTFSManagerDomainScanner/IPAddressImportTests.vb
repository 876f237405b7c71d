' A scan profile's IP-address list imported from a text file: each address keeps the names its own
' lookup gives (127.0.0.1 resolves here; 127.0.0.2 has no name).

Public Class IPAddressImportTests

    <Fact>
    Public Sub EachImportedAddressIsStoredAsItself()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "127.0.0.1" & vbCrLf & "127.0.0.2" & vbCrLf)
        Dim store As Object = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("ShareSelection.HostInfoStore"), True)
        Dim import As MethodInfo = GetType(ScanProfile).GetMethod("ImportData", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.True(CBool(import.Invoke(New ScanProfile, {"p", ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList, store, [Enum].ToObject(import.GetParameters()(3).ParameterType, 1), file})))
        Dim h As Short
        store.OpenHostInfoEnum(h)
        Assert.NotEqual("", CStr(store.GetNextHostInfoItem(h).HostName))
        Assert.Equal("", CStr(store.GetNextHostInfoItem(h).HostName) & "")
        IO.File.Delete(file)
    End Sub

End Class
