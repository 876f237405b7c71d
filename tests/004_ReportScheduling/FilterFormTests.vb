Namespace ReportSchedulingTests
    ' Reopening Filter on saved conditions, none selected: the toolbar is set from the first row.
    Public Class FilterFormTests

        <Fact>
        Public Sub ToolbarFollowsTheFirstConditionWhenNoneIsSelected()
            Using f As New FilterForm
                f.lbConditions.Items.AddRange({"([Host Name] Is Null", "AND [Share Name] Is Null)"})
                f.lbConditions.SelectedIndex = -1
                GetType(FilterForm).GetMethod("ToolStatus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
                Assert.True(f.Toolbar1.Items("delopen").Enabled)
                Assert.False(f.Toolbar1.Items("delclose").Enabled)
            End Using
        End Sub

    End Class
End Namespace
