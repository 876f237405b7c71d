Namespace NTFSManagerWizardTests
    ' The Apply CAP wizard shows a security descriptor through its nested SddlParser (Friend, so it
    ' is reached by reflection).
    Public Class SddlParserTests

        Private Shared Function ParseSddl(sddl As String) As String
            Dim parserType As Type = GetType(NTFSMANAGER.frmApplyCAP).GetNestedType("SddlParser", BindingFlags.NonPublic)
            Dim parser As Object = Activator.CreateInstance(parserType)
            Dim parse As MethodInfo = parserType.GetMethod("Parse", New Type() {GetType(String), GetType(String), GetType(String)})
            Return CStr(parse.Invoke(parser, New Object() {sddl, "|", ">"}))
        End Function

        ' One allow entry for Local System with a generic right becomes the DACL lines the wizard shows.
        <Fact>
        Public Sub DaclEntryBecomesTypePermissionsAndTrustee()
            Dim text As String = ParseSddl("O:BAG:DUD:(A;;FA;;;SY)")
            Assert.Equal("DACL|# 1 of 1|>Type: Access Allowed|>Permissions: File All Access (Full Control)|>Trustee: Local System|", text)
        End Sub

        ' A hex mask is named by the widest right it holds; the narrower rights inside it are dropped.
        <Fact>
        Public Sub HexMaskKeepsOnlyTheCoveringRight()
            Dim text As String = ParseSddl("D:(A;OI;1200A9;;;BA)")
            Assert.Contains(">Inheritance: Object Inherit|", text)
            Assert.Contains(">Permissions: ReadAndExecute|", text)
            Assert.Contains(">Trustee: Built-in Administrators|", text)
        End Sub

        ' A rights field of several two-letter codes names each of them, in the lines the wizard shows
        ' and in the entries its ACE list is built from.
        <Fact>
        Public Sub RunOfRightCodesNamesEachCode()
            Assert.Contains(">Permissions: Generic Read (Read)|Generic Execute (Read and Execute)|", ParseSddl("D:(A;;GRGX;;;SY)"))
            Dim parserType As Type = GetType(NTFSMANAGER.frmApplyCAP).GetNestedType("SddlParser", BindingFlags.NonPublic)
            Dim entries As List(Of String) = parserType.GetMethod("DACParse").Invoke(Activator.CreateInstance(parserType), New Object() {"D:(A;;GRGX;;;SY)"})
            Assert.Equal({"Type: Access Allowed#Permissions: Generic Read (Read)|Generic Execute (Read and Execute)#Trustee:Local System#"}, entries)
        End Sub

        ' XU is the callback audit entry and ZA the callback object allow entry.
        <Fact>
        Public Sub CallbackEntriesAreNamedByTheirType()
            Assert.Contains(">Type: Audit Callback|", ParseSddl("S:(XU;SA;FA;;;SY)"))
            Assert.Contains(">Type: Access Allowed Object Callback|", ParseSddl("D:(ZA;;FA;;;SY)"))
        End Sub

    End Class
End Namespace
