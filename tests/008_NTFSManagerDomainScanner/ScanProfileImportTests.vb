' A scan profile's host list imported from a text file (ScanProfile.ImportData), one list type a test.

Public Class ScanProfileImportTests

    ' The host items ImportData stores for the lines of a file, in their order.
    Private Shared Function Imported(ByVal type As ScanProfile.ScanProfileTypeEnum, ByVal ParamArray lines As String()) As List(Of Object)
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, String.Join(vbCrLf, lines) & vbCrLf)
        Dim store As Object = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("ShareSelection.HostInfoStore"), True)
        Dim import As MethodInfo = GetType(ScanProfile).GetMethod("ImportData", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.True(CBool(import.Invoke(New ScanProfile, {"p", type, store, [Enum].ToObject(import.GetParameters()(3).ParameterType, 1), file})))
        IO.File.Delete(file)
        Dim h As Short, items As New List(Of Object)
        store.OpenHostInfoEnum(h)
        For Each line As String In lines
            items.Add(store.GetNextHostInfoItem(h))
        Next
        Return items
    End Function

    ' Each address keeps the names its own lookup gives (127.0.0.1 resolves here; 127.0.0.2 has no name).
    <Fact>
    Public Sub EachImportedAddressIsStoredAsItself()
        Dim items As List(Of Object) = Imported(ScanProfile.ScanProfileTypeEnum.spTypeImportedIPAddressList, "127.0.0.1", "127.0.0.2")
        Assert.NotEqual("", CStr(items(0).HostName))
        Assert.Equal("", CStr(items(1).HostName) & "")
    End Sub

    ' DOMAIN\HOST lines: a host whose domain cannot be found (10.255.255.1 does not reply) is listed
    ' with its error and the import goes on.
    <Fact>
    Public Sub EachImportedHostIsListedWithItsError()
        Dim items As List(Of Object) = Imported(ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList, "LAB\10.255.255.1", "LAB\" & Environment.MachineName)
        Assert.NotEqual(0, CInt(items(0).ErrorNumber))
        Assert.Equal(UCase(Environment.MachineName), CStr(items(1).HostName))
    End Sub

End Class
