Namespace ReportSchedulingTests
    ' Reopening Filter on saved conditions, none selected: the toolbar is set from the first row.
    <Collection("mGlob state")>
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

        ' Filter opened with no domain lists the saved conditions of every domain; OK writes the
        ' list back in their place, so the next opening lists each condition once.
        <Fact>
        Public Sub OkWithNoDomainKeepsEachConditionOnce()
            Dim folder = Path.Combine(Path.GetTempPath(), "filter-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(folder)
            Try
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder}
                StartupHelpers.GObj_DataHandler.CheckDb("Filter")
                Dim cn As Object = CreateObject("ADODB.Connection")
                cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & StartupHelpers.GObj_DataHandler.DbName("Filter"))
                cn.Execute("Insert into tblFilter ([RLevel], [Domain Name], [Host Name], [STab], [Sno], [Conditions]) values ('Domains', 'CORP', '', 'Domains-Shares', 1, '[Share Name] Is Null')")
                cn.Close()
                For Each opening In {"save", "reopen"}
                    Using f As New FilterForm
                        For Each field In {"strTabCap=Domains", "strTab=Domains-Shares", "strDomain=", "strHost="}
                            GetType(FilterForm).GetField(field.Split("="c)(0), BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, field.Split("="c)(1))
                        Next
                        GetType(FilterForm).GetMethod("LoadConditions", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
                        Assert.Equal({"[Share Name] Is Null"}, f.lbConditions.Items.Cast(Of Object).Select(Function(item) CStr(item)).ToArray())
                        If opening = "save" Then GetType(FilterForm).GetMethod("SaveFiltCriteria", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
                    End Using
                Next
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

        ' Customize opened with no host matches the saved views of every host of the domain; OK with
        ' every field ticked removes them all, so the next opening shows every field.
        <Fact>
        Public Sub OkWithEveryFieldRemovesEachMatchingView()
            Dim folder = Path.Combine(Path.GetTempPath(), "view-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(folder)
            Try
                ADConnectionManager.BackEndDatabase = mGlob.DatabaseOption.MDB
                StartupHelpers.GObj_DataHandler = New NTFSManagerAnalyser.DataHandler With {.GStr_Path = folder, .GStr_Resource = "Domains"}
                StartupHelpers.GObj_DataHandler.CheckDb("CustomView")
                Dim cn As Object = CreateObject("ADODB.Connection")
                cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & StartupHelpers.GObj_DataHandler.DbName("CustomView"))
                cn.Execute("Insert into tblCustomView values ('Domains', 'CORP', '', 'Domains-Shares', '[Host Name], [Path]')")
                cn.Execute("Insert into tblCustomView values ('Domains', 'CORP', 'SRV1', 'Domains-Shares', '[Host Name], [Comment]')")
                cn.Close()
                Using f As New CustomViewForm
                    For Each field In {"mStr_RLevel=Domains", "mStr_Domain=CORP", "mStr_Host=", "mStr_Tab=Domains-Shares"}
                        GetType(CustomViewForm).GetField(field.Split("="c)(0), BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, field.Split("="c)(1))
                    Next
                    f.LstFields.Items.AddRange({"Path", "Comment"})
                    f.LstFields.SetItemChecked(0, True)
                    f.LstFields.SetItemChecked(1, True)
                    GetType(CustomViewForm).GetMethod("CmdOk_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
                End Using
                cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & StartupHelpers.GObj_DataHandler.DbName("CustomView"))
                Assert.Equal(0, CInt(cn.Execute("Select Count(*) from tblCustomView")(0).Value))
                cn.Close()
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

    End Class
End Namespace
