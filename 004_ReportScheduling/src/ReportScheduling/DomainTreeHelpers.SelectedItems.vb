' Persists, for each main item, the list of sub-items chosen under it in XML files beside the
' executable, and later restores those choices as check marks in a ListView; it also collects
' report names from an export settings file and CSV file names from a folder. Each save builds a
' one-row DataTable laid out as main item, item count and then one column per sub-item. It merges
' that row into the DataSet read from the file and writes the whole DataSet back. Readers filter
' the table by main item and use the stored count to decide how many item columns to read. Every
' routine catches all exceptions and returns quietly, reporting nothing to the caller.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Data
Imports System.Collections.Generic
Imports Microsoft.Reporting.WinForms
Imports Microsoft.VisualBasic.FileIO
Imports Pelvera.Windows.Application
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Pelvera.NTFSManager.Common

Namespace ReportScheduling
Partial Module DomainTreeHelpers
#Region "This Module is for Saving selected items by main item"
    ''' <summary>
    ''' With IsPresentAlready False and a non-empty list, a new row is appended to "Selecteddetails"
    ''' with no check for an existing row for the same main item. With True, every row for the main
    ''' item is removed first, then either the new row is added or, for an empty list, the shortened
    ''' table is written back. An empty list with IsPresentAlready False writes nothing at all.
    ''' </summary>
    Public Sub SaveSelectedItems(ByVal mainitem As String, ByVal subitems As List(Of String), Optional ByVal IsPresentAlready As Boolean = False)
        Dim ReferenceDataset As New DataSet("ReferenceSelection")
        Dim Selecteddetails As New DataTable("Selecteddetails")
        Dim newselecteditem As DataRow
        Try
            If Not IsPresentAlready Then
                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()
                    ' A file that holds only an empty root element reads back as a DataSet with no
                    ' tables, which is why the table is added rather than merged below.
                    ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                    If Not Selecteddetails.Columns.Contains("mainitem") Then
                        Selecteddetails.Columns.Add("mainitem")
                    End If
                    If Not Selecteddetails.Columns.Contains("itemcount") Then
                        Selecteddetails.Columns.Add("itemcount")
                    End If
                    ' Because & binds more loosely than +, the names run from selecteditem2
                    ' upward. Three sub-items give selecteditem2, selecteditem3 and selecteditem4,
                    ' matching row indexes 2 to 4 filled below.
                    For item As Integer = 1 To subitems.Count
                        If Not Selecteddetails.Columns.Contains("selecteditem" & item + 1) Then
                            Selecteddetails.Columns.Add("selecteditem" & item + 1)
                        End If
                    Next
                    newselecteditem = Selecteddetails.NewRow()
                    newselecteditem(0) = mainitem
                    ' Columns added by name alone are String columns, so the count is stored as
                    ' text and readers turn it back into a number with CInt.
                    newselecteditem(1) = subitems.Count
                    For sub_item As Integer = 0 To subitems.Count - 1
                        ' Sub-item k goes to index k + 2, after mainitem at index 0 and itemcount
                        ' at index 1.
                        newselecteditem(sub_item + 2) = subitems.Item(sub_item).ToString()
                    Next
                    Selecteddetails.Rows.Add(newselecteditem)

                    newselecteditem = Nothing
                    ' When the file already has the table, Merge appends the row and, under the
                    ' default schema action, adds any item columns the stored table lacks. If
                    ' stored rows have two items and four are saved, selecteditem4 and
                    ' selecteditem5 are added, and the older rows hold DBNull there.
                    If Not ReferenceDataset.Tables.Contains(Selecteddetails.TableName) Then
                        ReferenceDataset.Tables.Add(Selecteddetails)
                    Else
                        ReferenceDataset.Merge(Selecteddetails)
                    End If
                    ' WriteXml rewrites the whole DataSet, so any other tables read from the file
                    ' are written back unchanged.
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If
            Else
                Dim searchtext As String = String.Empty
                ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                ' Doubling single quotes escapes them for the Select filter: a main item Q3's
                ' files becomes [mainitem] ='Q3''s files'.
                searchtext = "[mainitem] ='" + Replace(mainitem, "'", "''") + "'"

                Dim selectedrows() As DataRow
                ' Select returns an array copy of the matching rows, so removing them inside the
                ' loop does not disturb the iteration. Rows.Remove drops them outright, so the
                ' next WriteXml leaves them out.
                selectedrows = ReferenceDataset.Tables("Selecteddetails").Select(searchtext)
                For Each rw As DataRow In selectedrows
                    ReferenceDataset.Tables("Selecteddetails").Rows.Remove(rw)
                Next

                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()
                    If Not Selecteddetails.Columns.Contains("mainitem") Then
                        Selecteddetails.Columns.Add("mainitem")
                    End If
                    If Not Selecteddetails.Columns.Contains("itemcount") Then
                        Selecteddetails.Columns.Add("itemcount")
                    End If
                    For item As Integer = 1 To subitems.Count
                        If Not Selecteddetails.Columns.Contains("selecteditem" & item + 1) Then
                            Selecteddetails.Columns.Add("selecteditem" & item + 1)
                        End If
                    Next
                    newselecteditem = Selecteddetails.NewRow()
                    newselecteditem(0) = mainitem
                    newselecteditem(1) = subitems.Count
                    For sub_item As Integer = 0 To subitems.Count - 1
                        newselecteditem(sub_item + 2) = subitems.Item(sub_item).ToString()
                    Next
                    Selecteddetails.Rows.Add(newselecteditem)
                    newselecteditem = Nothing
                    If Not ReferenceDataset.Tables.Contains(Selecteddetails.TableName) Then
                        ReferenceDataset.Tables.Add(Selecteddetails)
                    Else
                        ReferenceDataset.Merge(Selecteddetails)
                    End If
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                Else
                    ' With an empty list this write only persists the removal, clearing the saved
                    ' selection for this main item.
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saved items are appended to the caller's list without clearing it. When several rows share
    ''' the main item, the items of each row are added in row order, so duplicates can appear. If
    ''' the file or table cannot be read, the list is left as it was.
    ''' </summary>
    Public Sub GetPreviousSelectedItems(ByVal mainitem As String, ByRef selecteditems As List(Of String))
        Dim ReferenceDataset As New DataSet("ReferenceSelection")
        Dim searchtext As String = String.Empty
        Try
            ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            searchtext = "[mainitem]='" + Replace(mainitem, "'", "''") + "'"

            Dim SelectedRows() As DataRow
            SelectedRows = ReferenceDataset.Tables("Selecteddetails").Select(searchtext)
            Dim item_count As Integer
            For Each rw As DataRow In SelectedRows
                ' Only itemcount columns are read from each row, so the DBNull columns a wider row
                ' added are skipped. A row with itemcount "2" yields indexes 2 and 3.
                item_count = CInt(rw(1).ToString())
                For itm As Integer = 0 To item_count - 1
                    selecteditems.Add(rw(itm + 2).ToString())
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the "SelectedReportdetails" table from the same ReferenceSelecteddetails.xml file that
    ''' SaveSelectedItemsbyreports writes to.
    ''' </summary>
    Public Sub GetPreviousSelectedReportItems(ByVal mainitem As String, ByRef selecteditems As List(Of String))
        Dim ReferenceDataset As New DataSet("ReferenceReportSelection")
        Dim searchtext As String = String.Empty
        Try
            ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            searchtext = "[mainitem]='" + Replace(mainitem, "'", "''") + "'"

            Dim SelectedRows() As DataRow
            SelectedRows = ReferenceDataset.Tables("SelectedReportdetails").Select(searchtext)
            Dim item_count As Integer
            For Each rw As DataRow In SelectedRows
                item_count = CInt(rw(1).ToString())
                For itm As Integer = 0 To item_count - 1
                    selecteditems.Add(rw(itm + 2).ToString())
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks every ListView item whose Text exactly matches a saved string, using String.Equals,
    ''' which is ordinal and case-sensitive. It never unchecks anything, so earlier check marks stay
    ''' in place.
    ''' </summary>
    Public Sub SelectPreviousItems(ByVal items As List(Of String), ByVal displayarea As ListView)
        Try

            For Each itm As String In items
                For Each subitem As ListViewItem In displayarea.Items
                    If String.Equals(itm, subitem.Text) Then
                        subitem.Checked = True
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Works like SelectPreviousItems, but an item is checked only when its Group is the very same
    ''' ListViewGroup instance passed in. The same text in another group stays unchecked.
    ''' </summary>
    Public Sub SelectPreviousItemsbygroup(ByVal items As List(Of String), ByVal displayarea As ListView, ByVal groupname As ListViewGroup)
        Try

            For Each itm As String In items
                For Each subitem As ListViewItem In displayarea.Items
                    If String.Equals(itm, subitem.Text) AndAlso subitem.Group Is groupname Then
                        subitem.Checked = True
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "This module is for window reports"
    ''' <summary>
    ''' The list is cleared first, then filled from column 1 of each row in the first table of the
    ''' export settings file. Each value is mapped to a root through
    ''' GetRootCategoryForStandardReports, which fills Root by reference, and only the first
    ''' occurrence of each root is kept.
    ''' </summary>
    Public Sub GetArchiveRootCategory(ByRef grp As List(Of String))
        Dim ArchivedataSet As New DataSet("Test")
        Dim searchtext As String = String.Empty
        Try
            grp.Clear()
            ArchivedataSet.ReadXml(mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))

            Dim selectedrows() As DataRow
            selectedrows = ArchivedataSet.Tables(0).Select()

            For Each row As DataRow In selectedrows
                ' Root is reset for each row, so a value the helper leaves unmapped contributes an
                ' empty string, added at most once.
                Dim Root As String = String.Empty
                GetRootCategoryForStandardReports(row(1).ToString(), Root)
                If Not grp.Contains(Root) Then
                    grp.Add(Root)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Clears the list, then gathers the distinct column-1 values of the first table in row order,
    ''' with no mapping to root categories.
    ''' </summary>
    Public Sub GetArchiveReports(ByRef grp As List(Of String))
        Dim ArchivedataSet As New DataSet("Test")
        Dim searchtext As String = String.Empty
        Try
            grp.Clear()
            ArchivedataSet.ReadXml(mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            Dim selectedrows() As DataRow
            selectedrows = ArchivedataSet.Tables(0).Select()
            For Each row As DataRow In selectedrows
                Dim Root As String = String.Empty
                If Not grp.Contains(row(1).ToString()) Then
                    grp.Add(row(1).ToString())
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "This Module is for Saving selected items by main item"
    ''' <summary>
    ''' Follows the same branches as SaveSelectedItems, but uses the "SelectedReportdetails" table
    ''' inside the shared ReferenceSelecteddetails.xml. Both tables therefore sit in one file and
    ''' survive each other's saves.
    ''' </summary>
    Public Sub SaveSelectedItemsbyreports(ByVal mainitem As String, ByVal subitems As List(Of String), Optional ByVal IsPresentAlready As Boolean = False)
        Dim ReferenceDataset As New DataSet("ReferenceReportSelection")
        Dim Selecteddetails As New DataTable("SelectedReportdetails")
        Dim newselecteditem As DataRow
        Try
            If Not IsPresentAlready Then
                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()
                    ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                    If Not Selecteddetails.Columns.Contains("mainitem") Then
                        Selecteddetails.Columns.Add("mainitem")
                    End If
                    If Not Selecteddetails.Columns.Contains("itemcount") Then
                        Selecteddetails.Columns.Add("itemcount")
                    End If
                    For item As Integer = 1 To subitems.Count
                        If Not Selecteddetails.Columns.Contains("selecteditem" & item + 1) Then
                            Selecteddetails.Columns.Add("selecteditem" & item + 1)
                        End If
                    Next
                    newselecteditem = Selecteddetails.NewRow()
                    newselecteditem(0) = mainitem
                    newselecteditem(1) = subitems.Count
                    For sub_item As Integer = 0 To subitems.Count - 1
                        newselecteditem(sub_item + 2) = subitems.Item(sub_item).ToString()
                    Next
                    Selecteddetails.Rows.Add(newselecteditem)

                    newselecteditem = Nothing
                    If Not ReferenceDataset.Tables.Contains(Selecteddetails.TableName) Then
                        ReferenceDataset.Tables.Add(Selecteddetails)
                    Else
                        ReferenceDataset.Merge(Selecteddetails)
                    End If
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If
            Else
                Dim searchtext As String = String.Empty
                ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                searchtext = "[mainitem] ='" + Replace(mainitem, "'", "''") + "'"

                Dim selectedrows() As DataRow
                selectedrows = ReferenceDataset.Tables("SelectedReportdetails").Select(searchtext)
                For Each rw As DataRow In selectedrows
                    ReferenceDataset.Tables("SelectedReportdetails").Rows.Remove(rw)
                Next
                ' When IsPresentAlready is True and the list is empty, this write persists only
                ' the removal of the main item's rows.
                If subitems.Count = 0 Then
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If

                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()
                    If Not Selecteddetails.Columns.Contains("mainitem") Then
                        Selecteddetails.Columns.Add("mainitem")
                    End If
                    If Not Selecteddetails.Columns.Contains("itemcount") Then
                        Selecteddetails.Columns.Add("itemcount")
                    End If
                    For item As Integer = 1 To subitems.Count
                        If Not Selecteddetails.Columns.Contains("selecteditem" & item + 1) Then
                            Selecteddetails.Columns.Add("selecteditem" & item + 1)
                        End If
                    Next
                    newselecteditem = Selecteddetails.NewRow()
                    newselecteditem(0) = mainitem
                    newselecteditem(1) = subitems.Count
                    For sub_item As Integer = 0 To subitems.Count - 1
                        newselecteditem(sub_item + 2) = subitems.Item(sub_item).ToString()
                    Next
                    Selecteddetails.Rows.Add(newselecteditem)
                    newselecteditem = Nothing
                    If Not ReferenceDataset.Tables.Contains(Selecteddetails.TableName) Then
                        ReferenceDataset.Tables.Add(Selecteddetails)
                    Else
                        ReferenceDataset.Merge(Selecteddetails)
                    End If
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region
#Region "This is for compared results"
    ''' <summary>
    ''' Writes an empty DataSet only when the file is absent, so existing saved data is never
    ''' overwritten. The resulting file holds just the root element, and reading it back gives no
    ''' tables.
    ''' </summary>
    Public Sub CheckCreateTempFileForCompared()
        Dim ReferenceDataset As New DataSet("ComparedSelection")
        Try
            If Not File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml")) Then
                ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Applies the SaveSelectedItems layout and branches to ComparedSelecteddetails.xml, whose
    ''' "Selecteddetails" table is kept apart from the reference file.
    ''' </summary>
    Public Sub SaveSelectedItems_Compared(ByVal mainitem As String, ByVal subitems As List(Of String), Optional ByVal IsPresentAlready As Boolean = False)
        Dim ReferenceDataset As New DataSet("ComparedSelection")
        Dim Selecteddetails As New DataTable("Selecteddetails")
        Dim newselecteditem As DataRow
        Try
            If Not IsPresentAlready Then
                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForCompared()
                    ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                    If Not Selecteddetails.Columns.Contains("mainitem") Then
                        Selecteddetails.Columns.Add("mainitem")
                    End If
                    If Not Selecteddetails.Columns.Contains("itemcount") Then
                        Selecteddetails.Columns.Add("itemcount")
                    End If
                    For item As Integer = 1 To subitems.Count
                        If Not Selecteddetails.Columns.Contains("selecteditem" & item + 1) Then
                            Selecteddetails.Columns.Add("selecteditem" & item + 1)
                        End If
                    Next
                    newselecteditem = Selecteddetails.NewRow()
                    newselecteditem(0) = mainitem
                    newselecteditem(1) = subitems.Count
                    For sub_item As Integer = 0 To subitems.Count - 1
                        newselecteditem(sub_item + 2) = subitems.Item(sub_item).ToString()
                    Next
                    Selecteddetails.Rows.Add(newselecteditem)

                    newselecteditem = Nothing
                    If Not ReferenceDataset.Tables.Contains(Selecteddetails.TableName) Then
                        ReferenceDataset.Tables.Add(Selecteddetails)
                    Else
                        ReferenceDataset.Merge(Selecteddetails)
                    End If
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                End If
            Else
                Dim searchtext As String = String.Empty
                ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                ' The escaping rule is the same as in SaveSelectedItems, so main items containing
                ' apostrophes still match their stored rows.
                searchtext = "[mainitem] ='" + Replace(mainitem, "'", "''") + "'"

                Dim selectedrows() As DataRow
                selectedrows = ReferenceDataset.Tables("Selecteddetails").Select(searchtext)
                For Each rw As DataRow In selectedrows
                    ReferenceDataset.Tables("Selecteddetails").Rows.Remove(rw)
                Next
                ' An empty list with IsPresentAlready True saves the file with this main item's
                ' rows removed and adds nothing.
                If subitems.Count = 0 Then
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                End If

                If Not subitems.Count = 0 Then
                    CheckCreateTempFileForReference()
                    If Not Selecteddetails.Columns.Contains("mainitem") Then
                        Selecteddetails.Columns.Add("mainitem")
                    End If
                    If Not Selecteddetails.Columns.Contains("itemcount") Then
                        Selecteddetails.Columns.Add("itemcount")
                    End If
                    For item As Integer = 1 To subitems.Count
                        If Not Selecteddetails.Columns.Contains("selecteditem" & item + 1) Then
                            Selecteddetails.Columns.Add("selecteditem" & item + 1)
                        End If
                    Next
                    newselecteditem = Selecteddetails.NewRow()
                    newselecteditem(0) = mainitem
                    newselecteditem(1) = subitems.Count
                    For sub_item As Integer = 0 To subitems.Count - 1
                        newselecteditem(sub_item + 2) = subitems.Item(sub_item).ToString()
                    Next
                    Selecteddetails.Rows.Add(newselecteditem)
                    newselecteditem = Nothing
                    If Not ReferenceDataset.Tables.Contains(Selecteddetails.TableName) Then
                        ReferenceDataset.Tables.Add(Selecteddetails)
                    Else
                        ReferenceDataset.Merge(Selecteddetails)
                    End If
                    ReferenceDataset.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns True when at least one row matches the main item. A missing or unreadable file, or a
    ''' missing table, raises an exception that is caught, so the result stays False.
    ''' </summary>
    Public Function IsAlreadySelected_Compared(ByVal mainitem As String) As Boolean
        Dim ReferenceDataset As New DataSet("ComparedSelection")
        Dim searchtext As String = String.Empty
        Dim present As Boolean = False
        Try
            ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            searchtext = "[mainitem]='" + Replace(mainitem, "'", "''") + "'"
            ' A file created by CheckCreateTempFileForCompared has no tables yet, and this test
            ' returns False for it without a lookup.
            If ReferenceDataset.Tables.Count > 0 Then


                Dim SelectedRows() As DataRow
                SelectedRows = ReferenceDataset.Tables("Selecteddetails").Select(searchtext)
                For Each rw As DataRow In SelectedRows
                    present = True
                Next
                If Not present Then
                    present = False
                End If
            End If
        Catch ex As Exception

        End Try
        Return present
    End Function

    ''' <summary>
    ''' Reads the compared file the same way GetPreviousSelectedItems reads the reference file,
    ''' appending each matching row's first itemcount item columns to the caller's list.
    ''' </summary>
    Public Sub GetPreviousSelectedItems_Compared(ByVal mainitem As String, ByRef selecteditems As List(Of String))
        Dim ReferenceDataset As New DataSet("ComparedSelection")
        Dim searchtext As String = String.Empty
        Try
            ReferenceDataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            searchtext = "[mainitem]='" + Replace(mainitem, "'", "''") + "'"

            Dim SelectedRows() As DataRow
            SelectedRows = ReferenceDataset.Tables("Selecteddetails").Select(searchtext)
            Dim item_count As Integer
            For Each rw As DataRow In SelectedRows
                item_count = CInt(rw(1).ToString())
                For itm As Integer = 0 To item_count - 1
                    selecteditems.Add(rw(itm + 2).ToString())
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region
#Region "Comman module"
    ''' <summary>
    ''' Appends the names, without extension, of the .csv files directly inside the folder
    ''' (subfolders are not searched). Names already in the list are skipped, and the list is not
    ''' cleared first. A missing folder adds nothing.
    ''' </summary>
    Public Sub LoadFiles(ByVal path As String, ByRef grp As List(Of String))
        Try
            Dim filespath As String
            If Directory.Exists(path) Then
                ' The parameter named path hides System.IO.Path, which is why IO.Path is written
                ' out in full. A three-letter extension pattern like *.csv also matches longer
                ' extensions that begin with csv.
                For Each filespath In Directory.GetFiles(path, "*.csv")
                    If Not grp.Contains(IO.Path.GetFileNameWithoutExtension(filespath)) Then
                        grp.Add(IO.Path.GetFileNameWithoutExtension(filespath))
                    End If
                Next filespath
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Module
End Namespace
