' The scan profile preview: a domain's computers, once loaded, replace its "Searching for
' computers..." placeholder.

Public Class ScanProfilePreviewTests

    <Fact>
    Public Sub LoadedComputersReplaceThePlaceholder()
        Dim form As Form = Activator.CreateInstance(GetType(ScanProfile).Assembly.GetType("ShareSelection.ScanProfilePreviewForm"), True)
        Dim fill As MethodInfo = form.GetType().GetMethod("FillTreeViewWithNodes", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim root As TreeNode = CType(form.Controls.Find("tvwEnterprise", True)(0), TreeView).Nodes.Add("Enterprise")
        fill.Invoke(form, {New String() {"LAB"}, root, True, "computers"})
        fill.Invoke(form, {New String() {"LAB\PC01", "LAB\PC02"}, root.FirstNode, False, "greencomputer"})
        Assert.Equal({"PC01", "PC02"}, root.FirstNode.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        form.Dispose()
    End Sub

End Class
