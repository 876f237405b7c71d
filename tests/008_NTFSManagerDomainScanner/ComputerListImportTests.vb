' A scan profile's computer list (DOMAIN\HOST lines) imported from a text file: a host whose domain
' cannot be found (10.255.255.1 does not reply) is listed with its error and the import goes on.

Public Class ComputerListImportTests

    <Fact>
    Public Sub EachImportedHostIsListedWithItsError()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "LAB\10.255.255.1" & vbCrLf & "LAB\" & Environment.MachineName & vbCrLf)
        Dim store As Object = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("ShareSelection.HostInfoStore"), True)
        Dim import As MethodInfo = GetType(ScanProfile).GetMethod("ImportData", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.True(CBool(import.Invoke(New ScanProfile, {"p", ScanProfile.ScanProfileTypeEnum.spTypeImportedComputerList, store, [Enum].ToObject(import.GetParameters()(3).ParameterType, 1), file})))
        Dim h As Short
        store.OpenHostInfoEnum(h)
        Assert.NotEqual(0, CInt(store.GetNextHostInfoItem(h).ErrorNumber))
        Assert.Equal(UCase(Environment.MachineName), CStr(store.GetNextHostInfoItem(h).HostName))
        IO.File.Delete(file)
    End Sub

End Class
