' Builds the object tree for one RDL table from a list of per-column properties, with each builder
' function returning one element that its caller nests into a parent. TableRdl is the entry point:
' it first merges per-column widths, flags and sort settings from the report generator into that
' list, then assembles details, style, header, columns and footer. Position i in the list binds to
' the dataset field named Field followed by i. Across calls the class shares the column list, the
' generator (settings and logging), and the cell counter and current textbox top held in Common.
Namespace Pelvera.ReportViewer.Manager
    Friend Class TableRdlGenerator

        ' Get the table properties from array list which stores the dataset rows.
        Public TablePropertiesStructure As ReportStructures.TableProperties

        ''' <summary>
        ''' Holds the generator's border line color name as text, read once in the constructor.
        ''' Header and footer cells emit it as their BorderColor value. It keeps its empty default
        ''' if the constructor's read throws.
        ''' </summary>
        Public ReportLineBorderStyle As String = ""

        ' The class which used for log purposes.
        Private clsReportGenerator As ReportDefinition.RdlGenerator
        ''' <summary>
        ''' Source name passed to WriteToLog by every catch block in the class, together with the
        ''' failing method's name taken by reflection.
        ''' </summary>
        Private strThisClassName As String = "Pelvera RVM - TableRdlGenerator"

        ''' <summary>
        ''' Column list that drives the header, detail, footer and column-header cell builders, the
        ''' table columns and the details sort. Its Count sets the cells per row and its order sets
        ''' which dataset field each cell binds to. It must be assigned before TableRdl runs. A
        ''' Nothing list makes the builders throw: most catch and log, but FooterTableCells lets the
        ''' error reach TableRdl's catch, which then returns the table without Items.
        ''' </summary>
        Friend Property SetTablePropertiesStructureSt() As List(Of ReportStructures.TableProperties)
            Get
                Return SetTablePropertiesStructureStVar
            End Get
            Set(ByVal value As List(Of ReportStructures.TableProperties))
                SetTablePropertiesStructureStVar = value
            End Set
        End Property
        ''' <summary>
        ''' Backing field of the property above. Being Friend, it can also be read or replaced
        ''' directly, with the same effect as going through the property.
        ''' </summary>
        Friend SetTablePropertiesStructureStVar As List(Of ReportStructures.TableProperties)

        ' Constants.
        Private Const strTableNameConstant As String = "Table1"
        ''' <summary>
        ''' Prefix for the column-header-group textbox names, followed by the cell index:
        ''' GroupTextbox0, GroupTextbox1 and so on.
        ''' </summary>
        Private Const strGroupTextboxConstant As String = "GroupTextbox"
        ''' <summary>
        ''' Name given to the Grouping built by TableGroupingRdl.
        ''' </summary>
        Private Const strTableGroupingNameConstant As String = "TableGroupingName1"
        ''' <summary>
        ''' Prefix for header cell textbox names, so column 0's header textbox is named Field0.
        ''' </summary>
        Private Const strFieldConstant As String = "Field"
        Private Const strGroupFieldValueConstant As String = "Field"
        Private Const strFieldExpressionConstant As String = "=Fields!Field0.Value"
        Private Const strTextBoxExpressionConstant As String = "=Fields!Field0.Value"
        Private Const strSortExpressionConstant As String = "=Fields!Field0.Value"
        ''' <summary>
        ''' Emitted as the TextAlign value of detail cells.
        ''' </summary>
        Private Const strLeftConstant As String = "Left"
        ''' <summary>
        ''' Height string used as is for the single details row.
        ''' </summary>
        Private Const strRowHeightConstant As String = "0.25in"

        ''' <summary>
        ''' reportGenerator must not be Nothing, because both the color read and the logging in the
        ''' catch go through it. The reference is kept for the settings lists, the flags and logging
        ''' used by the other methods.
        ''' </summary>
        Public Sub New(ByVal reportGenerator As ReportDefinition.RdlGenerator)

            ' Assign the current report generator object.
            Try
                clsReportGenerator = reportGenerator
                ReportLineBorderStyle = clsReportGenerator.ReportBorderLineColorName.ToString()
            Catch ex As Exception
                ' A failed color read is logged and construction still completes, leaving
                ' ReportLineBorderStyle empty so header and footer cells get an empty BorderColor.
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Generates the table.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableRdl() As Pelvera.ReportViewer.Manager.Rdl.TableType
            ' SetColumnWidth runs first so that the details sort, the column widths and the cell
            ' flags all read the merged settings. The section builders then run in the order they
            ' appear in the Items array, because VB evaluates array elements left to right. The
            ' header and footer builders each reset Common.miCellTextboxIndex along the way.
            Dim stTable As New Pelvera.ReportViewer.Manager.Rdl.TableType
            Dim dblDefaultLeft As Double = 0
            ' Despite its name, this value is paired with Height below, so the table's Height is
            ' 0.75in while its Width is the literal 2in.
            Dim dblDefaultWidth As Double = 0.75
            ' Places the table 0.02in below the current textbox top held in Common. For a top of
            ' 1.5, the Top element gets "1.52in".
            Dim dblDefaultTop As Double = Common.dblCurrentTextboxTop + 0.02

            Try
                ' Must come before the Items array is built. DetailsRdl, TableColumnsRdl and the
                ' detail cells read ColumnWidth, the sort flags and the hide/merge flags that this
                ' call copies in.
                SetColumnWidth()
                With stTable
                    .Name = strTableNameConstant
                    ' Items and ItemsElementName are parallel arrays: value k is written under
                    ' element name k, so both must keep the same length and order. Here the fourth
                    ' value, 2in, becomes Width and the tenth becomes Height.
                    .Items = New Object() {dblDefaultLeft & "in", clsReportGenerator.DatasetName, dblDefaultTop & "in", "2in", DetailsRdl(), TableStyleRdl(), TableHeaderRdl(), TableColumnsRdl(), FooterRdl(), dblDefaultWidth & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.DataSetName, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.Details, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.Style, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.Header, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.TableColumns, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.Footer, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType21.Height}
                End With
            Catch ex As Exception
                ' On any failure the table is logged and returned as built so far, with Name set
                ' and possibly no Items, instead of the exception reaching the caller.
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stTable
        End Function

        ''' <summary>
        ''' Generates the table visibility.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableVisibilityRdl() As Pelvera.ReportViewer.Manager.Rdl.VisibilityType
            ' Builds a Visibility element whose Hidden value is the literal text TRUE. It is a
            ' single-entry pair of parallel arrays.
            Dim stVisibility As New Pelvera.ReportViewer.Manager.Rdl.VisibilityType
            Try
                With stVisibility
                    .Items = New Object() {"TRUE"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType9() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType9.Hidden}
                End With
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return stVisibility
        End Function

        ''' <summary>
        ''' Generates the table style.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableStyleRdl() As Pelvera.ReportViewer.Manager.Rdl.StyleType

            ' Outer table border: style Inset, width 0.25pt and color DimGray, each taken from its
            ' own helper and each set under the Default choice so it applies to all sides. The
            ' helper names do not match their roles; array position decides. TableInsideFontBorder
            ' supplies the style and TableOutsideBorder the color.
            Dim stTableStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType

            Try
                With stTableStyle
                    .Items = New Object() {TableInsideFontBorder(), TableOutsideBorderWidth(), TableOutsideBorder()}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderWidth, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderColor}
                End With
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return stTableStyle
        End Function

        ''' <summary>
        ''' Generates the table border width.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableOutsideBorderWidth() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' The single 0.25pt value under Default gives every side of the table the same border
            ' width.
            Dim stBorderColorStyleWidth As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType

            Try
                With stBorderColorStyleWidth
                    .Items = New Object() {"0.25pt"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
                End With
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stBorderColorStyleWidth

        End Function

        ''' <summary>
        ''' Generates the table border style.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableInsideFontBorder() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' Inset under Default, used by TableStyleRdl as the table's BorderStyle.
            Dim stBorderColorStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Try
                With stBorderColorStyle
                    .Items = New Object() {"Inset"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
                End With
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stBorderColorStyle
        End Function

        ''' <summary>
        ''' Generates the table border color.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableOutsideBorder() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' DimGray under Default, used by TableStyleRdl as the table's BorderColor.
            Dim stBorderColorStyleWidth As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Try
                With stBorderColorStyleWidth
                    .Items = New Object() {"DimGray"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
                End With
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stBorderColorStyleWidth
        End Function

        ''' <summary>
        ''' Generates the table header.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableHeaderRdl() As Pelvera.ReportViewer.Manager.Rdl.HeaderType
            ' Header holding one row of column titles. The two generator flags are passed through
            ' unchanged and paired by position with RepeatOnNewPage and FixedHeader.
            Dim stTableHeader As New Pelvera.ReportViewer.Manager.Rdl.HeaderType
            Try
                With stTableHeader
                    .Items = New Object() {HeaderTableRows(), clsReportGenerator.IsRepeatTableHeaderRowsOnEachPage, clsReportGenerator.IsTableHeaderVisibleWhenScrolling}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType20() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType20.TableRows, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType20.RepeatOnNewPage, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType20.FixedHeader}
                End With

            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stTableHeader
        End Function

        ''' <summary>
        ''' Generates the header table rows.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function HeaderTableRows() As Pelvera.ReportViewer.Manager.Rdl.TableRowsType
            ' The header has exactly one row.
            Dim stTableRows As New Pelvera.ReportViewer.Manager.Rdl.TableRowsType
            Try
                With stTableRows
                    .TableRow = New Pelvera.ReportViewer.Manager.Rdl.TableRowType() {HeaderTableRow()}
                End With

            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stTableRows
        End Function

        ''' <summary>
        ''' Generates the header table row.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function HeaderTableRow() As Pelvera.ReportViewer.Manager.Rdl.TableRowType
            Dim stTableRow As New Pelvera.ReportViewer.Manager.Rdl.TableRowType
            ' The value 0.25 concatenated with "in" yields the row height 0.25in.
            Dim sglRowHeight As Double = 0.25
            With stTableRow
                .Items = New Object() {HeaderTableCells(), sglRowHeight & "in"}
            End With
            Return stTableRow
        End Function

        ''' <summary>
        ''' Generates the header table cells.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function HeaderTableCells() As Pelvera.ReportViewer.Manager.Rdl.TableCellsType
            Dim stCells As New Pelvera.ReportViewer.Manager.Rdl.TableCellsType
            Try
                ' ReDim takes an upper bound, so Count columns give Count + 1 slots. The loop
                ' fills slots 0 to Count - 1 and the last slot stays Nothing. With an empty list
                ' no cell is built.
                ReDim stCells.TableCell(SetTablePropertiesStructureSt.Count)
                ' The loop counter is Common.miCellTextboxIndex rather than a local, so after the
                ' loop it holds Count. FooterTableCells and TableColumnHeaderTableCellsRdl use the
                ' same counter.
                For Common.miCellTextboxIndex = 0 To SetTablePropertiesStructureSt.Count - 1
                    ' The column name becomes the header text, and the index selects the dataset
                    ' field that the header sorts by.
                    stCells.TableCell(Common.miCellTextboxIndex) = HeaderTableCell(SetTablePropertiesStructureSt(Common.miCellTextboxIndex).ColumnName, Common.miCellTextboxIndex)
                Next
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stCells
        End Function

        ''' <summary>
        ''' Generates the header table cell.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function HeaderTableCell(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.TableCellType
            ' Wraps the textbox in ReportItems and then in a TableCell, the nesting that RDL uses
            ' for the contents of a table cell.
            Dim stCell As New Pelvera.ReportViewer.Manager.Rdl.TableCellType
            With stCell
                .Items = New Object() {HeaderTableCellReportItems(FieldName, CellTextboxIndex)}
            End With
            Return stCell
        End Function

        ''' <summary>
        ''' Generates the header table reportitems.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function HeaderTableCellReportItems(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            Dim stReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            With stReportItems
                .Items = New Object() {HeaderTableCellTextbox(FieldName, CellTextboxIndex)}
            End With
            Return stReportItems
        End Function

        ''' <summary>
        ''' Generates the header table cell textbox.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function HeaderTableCellTextbox(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            ' The header Value is the column name as plain text, not an expression, so it prints
            ' exactly as given. UserSort lets the reader sort by that column's field. For index 2,
            ' the textbox is named Field2 and sorts by =Fields!Field2.Value.
            Dim stTextBox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim blnCanGrow As Boolean
            blnCanGrow = True
            stTextBox.Name = strFieldConstant & CellTextboxIndex
            With stTextBox
                ' Order must match the four names below: Value, CanGrow, UserSort, Style.
                .Items = New Object() {FieldName, blnCanGrow, TableCellTextBoxSortExpression(CellTextboxIndex), TableCellTextBoxStyle()}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.UserSort, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Style}
            End With
            Return stTextBox
        End Function

        Friend Function TableCellTextBoxSortExpression(ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.UserSortType
            ' Builds the sort expression from the index alone. This assumes the dataset fields are
            ' named Field0, Field1 and so on, in the same order as the column list.
            Dim stTextBox As New Pelvera.ReportViewer.Manager.Rdl.UserSortType
            With stTextBox
                .Items = New Object() {"=Fields!Field" & CellTextboxIndex & ".Value"}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType13() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType13.SortExpression}
            End With
            Return stTextBox
        End Function

        Friend Function TableCellTextBoxStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            ' Header cell style. Values are matched to element names by position only, not by
            ' variable name: objPaddingTop goes to PaddingLeft, objPaddingRight to PaddingBottom,
            ' objPaddingBottom to both PaddingRight and PaddingTop, and objPaddingLeft (Tahoma) to
            ' FontFamily. The result is 2pt padding on all sides, a Gainsboro background, Tahoma
            ' at weight 700 and 10pt, and Inset borders in the generator's line color.
            Dim stTextBoxStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType

            Dim strFontWeight As String
            Dim strFontSize As String
            strFontWeight = "700"
            strFontSize = "10pt"
            Dim objPaddingTop As String
            objPaddingTop = "2pt"

            Dim objPaddingLeft As String
            objPaddingLeft = "Tahoma"

            Dim objPaddingRight As String
            objPaddingRight = "2pt"

            Dim objPaddingBottom As String
            objPaddingBottom = "2pt"

            Dim objAddNewFontSize As String
            objAddNewFontSize = "2pt"

            With stTextBoxStyle
                ' Ten values for ten names. Inserting or removing one here without the matching
                ' name shifts every later value into the wrong element.
                .Items = New Object() {TableCellTextBoxStyleBorderWidth(), objPaddingTop, objPaddingRight, "Gainsboro", objPaddingBottom, objPaddingBottom, objPaddingLeft, strFontWeight, strFontSize, TableCellTextboxBorderStyle()}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingLeft, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingBottom, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BackgroundColor, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingRight, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingTop, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.FontFamily, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.FontWeight, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.FontSize, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderColor}
            End With
            Return stTextBoxStyle
        End Function

        Friend Function TableCellTextBoxStyleBorderWidth() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' Inset under Default, used as the header cell BorderStyle on all sides.
            Dim stBorderColorStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            With stBorderColorStyle
                .Items = New Object() {"Inset"}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            End With
            Return stBorderColorStyle
        End Function
        Friend Function TableCellTextboxBorderStyle() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' The cached color name under Default, used as the header cell BorderColor.
            Dim stBorderColorStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType

            With stBorderColorStyle
                .Items = New Object() {ReportLineBorderStyle}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            End With
            Return stBorderColorStyle
        End Function
        ''' <summary>
        ''' Generates the footer.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function FooterRdl() As Pelvera.ReportViewer.Manager.Rdl.FooterType
            ' Footer of one very thin row whose cells contain no text; its cells supply the side
            ' and bottom lines set in the footer style.
            Dim stFooter As New Pelvera.ReportViewer.Manager.Rdl.FooterType
            With stFooter
                .Items = New Object() {FooterTableRows()}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType20() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType20.TableRows}
            End With
            Return stFooter
        End Function

        ''' <summary>
        ''' Generates the footer rows.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function FooterTableRows() As Pelvera.ReportViewer.Manager.Rdl.TableRowsType
            Dim stTableRows As New Pelvera.ReportViewer.Manager.Rdl.TableRowsType
            With stTableRows
                .TableRow = New Pelvera.ReportViewer.Manager.Rdl.TableRowType() {FooterTableRow()}
            End With
            Return stTableRows
        End Function

        ''' <summary>
        ''' Generates the footer row.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function FooterTableRow() As Pelvera.ReportViewer.Manager.Rdl.TableRowType

            Dim stTableRow As New Pelvera.ReportViewer.Manager.Rdl.TableRowType
            ' 0.03125 is 1/32, so the footer row height is written as 0.03125in.
            Dim sglRowHeight As Double = 0.03125
            With stTableRow
                .Items = New Object() {FooterTableCells(), sglRowHeight & "in"}
            End With
            Return stTableRow
        End Function

        ''' <summary>
        ''' Generates the footer cells.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function FooterTableCells() As Pelvera.ReportViewer.Manager.Rdl.TableCellsType
            Dim stCells As New Pelvera.ReportViewer.Manager.Rdl.TableCellsType
            ' Same Count + 1 sizing as the header cells. There is no Try here, so a failure such
            ' as a Nothing list propagates up through FooterRdl to TableRdl's catch.
            ReDim stCells.TableCell(SetTablePropertiesStructureSt.Count)
            ' Reuses the shared counter in Common, which holds Count after the loop.
            For Common.miCellTextboxIndex = 0 To SetTablePropertiesStructureSt.Count - 1
                stCells.TableCell(Common.miCellTextboxIndex) = FooterTableCell(SetTablePropertiesStructureSt(Common.miCellTextboxIndex).ColumnName, Common.miCellTextboxIndex)
            Next

            Return stCells

        End Function


        ''' <summary>
        ''' Generates the footer cell.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function FooterTableCell(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.TableCellType
            ' Same cell, report items and textbox nesting as the header cells.
            Dim stCell As New Pelvera.ReportViewer.Manager.Rdl.TableCellType
            With stCell
                .Items = New Object() {FooterTableCellsReportItems(FieldName, CellTextboxIndex)}
            End With
            Return stCell
        End Function

        ''' <summary>
        ''' Generates the footer cell reportitems.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function FooterTableCellsReportItems(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            Dim stReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            With stReportItems
                .Items = New Object() {FooterTableCellTextbox(FieldName, CellTextboxIndex)}
            End With
            Return stReportItems
        End Function

        ''' <summary>
        ''' Generates the footer cell textbox.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function FooterTableCellTextbox(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim stTextBox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim blnCanGrow As Boolean
            blnCanGrow = True
            ' Shifts the index to one-based naming, so column 0's footer textbox is
            ' FooterTextbox1. The distinct prefixes used by the header, detail, footer and group
            ' textboxes keep report item names from colliding.
            CellTextboxIndex = CellTextboxIndex + 1
            stTextBox.Name = "FooterTextbox" & CellTextboxIndex
            With stTextBox
                ' The value is a single space, so the footer shows no text whatever FieldName
                ' holds. The order Value, CanGrow, Style matches the three names below, and footer
                ' cells get no UserSort.
                .Items = New Object() {" ", blnCanGrow, TableCellFooterTextBoxStyle()}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Style}
            End With
            Return stTextBox
        End Function

        ''' <summary>
        ''' Generates the footer cell textbox style.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellFooterTextBoxStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            ' Footer cell style, paired by position like the header style. The first helper
            ' supplies per-side border styles, then come a 0.25pt width, four 2pt paddings, Tahoma
            ' at weight 700 and 12pt, and the cached line color. Unlike the header, no background
            ' color is set.
            Dim stTextBoxStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim strFontWeight As String
            Dim strFontSize As String
            strFontWeight = "700"
            strFontSize = "12pt"
            Dim objPaddingTop As String
            objPaddingTop = "2pt"

            Dim objPaddingLeft As String
            objPaddingLeft = "Tahoma"

            Dim objPaddingRight As String
            objPaddingRight = "2pt"

            Dim objPaddingBottom As String
            objPaddingBottom = "2pt"

            Dim objAddNewFontSize As String
            objAddNewFontSize = "2pt"

            With stTextBoxStyle
                ' Ten values for ten names; keep both arrays aligned when editing.
                .Items = New Object() {TableCellFooterTextBoxStyleBorderWidth(), TableCellFooterTextboxBorderWidth(), objPaddingTop, objPaddingRight, objPaddingBottom, objPaddingBottom, objPaddingLeft, strFontWeight, strFontSize, TableCellFooterTextboxBorderColor()}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderWidth, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingLeft, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingBottom, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingRight, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingTop, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.FontFamily, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.FontWeight, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.FontSize, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderColor}
            End With
            Return stTextBoxStyle
        End Function

        Friend Function TableCellFooterTextboxBorderColor() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' Same cached color as the header's BorderColor.
            Dim stBorderColorStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            With stBorderColorStyle
                .Items = New Object() {ReportLineBorderStyle}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            End With
            Return stBorderColorStyle
        End Function

        Friend Function TableCellFooterTextBoxStyleBorderWidth() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' These values are border styles, used as the footer BorderStyle: Default None, Top
            ' None, and Left, Right and Bottom Inset. Each footer cell therefore draws its sides
            ' and a bottom line but no top line.
            Dim stBorderColorStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            With stBorderColorStyle
                ' Five values paired with Default, Top, Left, Right and Bottom. Sides named
                ' explicitly take their own value over Default.
                .Items = New Object() {"None", _
                                       "None", "Inset", "Inset", "Inset"}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Right, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Bottom}
            End With
            Return stBorderColorStyle
        End Function

        Friend Function TableCellFooterTextboxBorderWidth() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' Width 0.25pt under Default, for every side of each footer cell.
            Dim stBorderColorStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType

            With stBorderColorStyle
                .Items = New Object() {"0.25pt"}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            End With
            Return stBorderColorStyle
        End Function

        ''' <summary>
        ''' Generates the table details.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function DetailsRdl() As Pelvera.ReportViewer.Manager.Rdl.DetailsType
            ' Scans every column for the sort flag without stopping, so the last flagged column
            ' wins. If columns 1 and 3 are flagged, the details sort by Field3 in column 3's
            ' direction. CurrentSortedColumnIndex stays -1 when no column is flagged, and only
            ' then is Sorting left out.
            Dim stDetails As New Pelvera.ReportViewer.Manager.Rdl.DetailsType
            Dim CurrentSortedColumnIndex As Integer = -1
            Dim sortAscending As Boolean = True
            Dim RowIndex As Integer
            Try
                For RowIndex = 0 To SetTablePropertiesStructureSt.Count - 1
                    If SetTablePropertiesStructureSt(RowIndex).IsSortOnThisColumn Then
                        CurrentSortedColumnIndex = RowIndex
                        sortAscending = SetTablePropertiesStructureSt(RowIndex).IsSortByAscendingOrder
                    End If
                Next

                ' With no flagged column, Details holds only its rows. Otherwise a Sorting element
                ' follows the rows in Items.
                If CurrentSortedColumnIndex = -1 Then
                    stDetails.Items = New Object() {TableCellDetailsTableRows()}
                Else
                    stDetails.Items = New Object() {TableCellDetailsTableRows(), DetailsSorting(CurrentSortedColumnIndex, sortAscending)}
                End If

            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stDetails
        End Function

        Friend Function TableCellDetailsTableRows() As Pelvera.ReportViewer.Manager.Rdl.TableRowsType
            ' A single detail row, which the report repeats for each dataset row.
            Dim stTableRows As New Pelvera.ReportViewer.Manager.Rdl.TableRowsType
            With stTableRows
                .TableRow = New Pelvera.ReportViewer.Manager.Rdl.TableRowType() {TableCellDetailsTableRow()}
            End With
            Return stTableRows
        End Function

        ''' <summary>
        ''' Generates the details table row.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellDetailsTableRow() As Pelvera.ReportViewer.Manager.Rdl.TableRowType
            Dim stTableRow As New Pelvera.ReportViewer.Manager.Rdl.TableRowType
            With stTableRow
                .Items = New Object() {TableCellDetailsTableCells(), strRowHeightConstant}
            End With

            Return stTableRow
        End Function
        Friend Function TableCellDetailsTableCells() As Pelvera.ReportViewer.Manager.Rdl.TableCellsType
            ' Unlike the header and footer builders, this loop uses a local counter, so it leaves
            ' Common.miCellTextboxIndex untouched.
            Dim stCells As New Pelvera.ReportViewer.Manager.Rdl.TableCellsType
            Dim CellTextboxIndex As Integer
            Try
                ' Count + 1 slots as in the header; the last slot stays Nothing.
                ReDim stCells.TableCell(SetTablePropertiesStructureSt.Count)
                For CellTextboxIndex = 0 To SetTablePropertiesStructureSt.Count - 1

                    ' ColumnName and both flags are taken from the entry at the same position,
                    ' then passed through to the textbox and border builders.
                    stCells.TableCell(CellTextboxIndex) = TableCellDetailsTableCell(CellTextboxIndex, SetTablePropertiesStructureSt(CellTextboxIndex).ColumnName, SetTablePropertiesStructureSt(CellTextboxIndex).IsHideRepeatedValues, SetTablePropertiesStructureSt(CellTextboxIndex).IsMergeCells)
                Next CellTextboxIndex
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stCells
        End Function

        ''' <summary>
        ''' Generates the details table cell.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellDetailsTableCell(ByVal intCellIndex As Integer, ByVal FieldName As String, ByVal blnHideRepeatedValueColumn As Boolean, ByVal blnMergeCell As Boolean) As Pelvera.ReportViewer.Manager.Rdl.TableCellType
            Dim stCell As New Pelvera.ReportViewer.Manager.Rdl.TableCellType
            With stCell
                .Items = New Object() {TableCellDetailsTableCellReportItems(intCellIndex, FieldName, blnHideRepeatedValueColumn, blnMergeCell)}
            End With
            Return stCell
        End Function

        ''' <summary>
        ''' Generates the details table cell reportitems.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellDetailsTableCellReportItems(ByVal intCellIndex As Integer, ByVal FieldName As String, ByVal blnHideRepeatedValueColumn As Boolean, ByVal blnMergeCell As Boolean) As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            Dim stReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            With stReportItems
                .Items = New Object() {TableCellDetailsTableCellTextbox(intCellIndex, FieldName, blnHideRepeatedValueColumn, blnMergeCell)}
            End With
            Return stReportItems
        End Function

        ''' <summary>
        ''' Generates the details table cell textbox.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellDetailsTableCellTextbox(ByVal intTextBoxIndex As Integer, ByVal FieldName As String, ByVal blnHideRepeatedValueColumn As Boolean, ByVal blnMergeCell As Boolean) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            ' Builds the detail cell bound to Field plus the index. strParam is a condition that
            ' is true when this column and every column to its left match the previous row. For
            ' index 1 it reads (Fields!Field1.Value = previous(Fields!Field1.Value)) and
            ' (Fields!Field0.Value = previous(Fields!Field0.Value)).
            Dim stTextBox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim strParam As String
            Dim lngGroupParamIndex As Integer
            Dim blnCanGrow As Boolean
            blnCanGrow = True
            Dim strFieldValueExpression As String
            strFieldValueExpression = "=Fields!Field" & intTextBoxIndex & ".Value"
            ' Detail textboxes are named FieldValue plus the index, distinct from the header's
            ' Field names.
            stTextBox.Name = "FieldValue" & intTextBoxIndex
            ' strParam starts as Nothing. VB string comparison treats Nothing as equal to "", so
            ' the first pass takes the first branch and later passes join their terms with and.
            strParam = Nothing
            ' Counts down from this column to column 0, so the condition grows with the index:
            ' column 0 checks one field and column 3 checks four.
            For lngGroupParamIndex = intTextBoxIndex To 0 Step -1
                If strParam = "" Then
                    strParam = "(Fields!Field" & lngGroupParamIndex & ".Value = previous(Fields!Field" & lngGroupParamIndex & ".Value)) "
                Else
                    strParam = strParam & " and (Fields!Field" & lngGroupParamIndex & ".Value = previous(Fields!Field" & lngGroupParamIndex & ".Value)) "
                End If
            Next
            ' With hide-repeated set, the value becomes =iif(condition, "", Fields!FieldN.Value).
            ' The cell is blank when the row repeats the left part of the previous row. Otherwise
            ' the plain field expression is shown, and the merge flag affects only the borders.
            If blnHideRepeatedValueColumn Then
                With stTextBox
                    ' Doubled quotes inside the VB literal produce one pair of quotes, the empty
                    ' string in the emitted expression.
                    .Items = New Object() {"=iif(" & strParam & ", """", Fields!Field" & intTextBoxIndex & ".Value)", TableCellDetailsTableCellTextboxStyle(intTextBoxIndex, blnHideRepeatedValueColumn, blnMergeCell), blnCanGrow}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Style, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow}
                End With
            Else
                With stTextBox
                    .Items = New Object() {strFieldValueExpression, TableCellDetailsTableCellTextboxStyle(intTextBoxIndex, blnHideRepeatedValueColumn, blnMergeCell), blnCanGrow}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Style, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow}
                End With
            End If
            Return stTextBox
        End Function

        ''' <summary>
        ''' Generates the style for the textbox.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellDetailsTableCellTextboxStyle(ByVal intTextBoxStyle As Integer, ByVal blnHideRepeatedValueColumn As Boolean, ByVal blnMergeCell As Boolean) As Pelvera.ReportViewer.Manager.Rdl.StyleType
            ' Detail cell style, paired by position: border styles, 0.25pt width, objPaddingTop to
            ' PaddingLeft, objPaddingLeft (Tahoma) to FontFamily, objPaddingRight to
            ' PaddingBottom, Left to TextAlign, objPaddingBottom to PaddingRight,
            ' objAddNewFontSize to PaddingTop, and DimGray to BorderColor. All four paddings are
            ' therefore 2pt, and no font size or weight is set here.
            Dim stTextBoxStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType

            Dim objPaddingTop As String
            objPaddingTop = "2pt"

            Dim objPaddingLeft As String
            objPaddingLeft = "Tahoma"

            Dim objPaddingRight As String
            objPaddingRight = "2pt"

            Dim objPaddingBottom As String
            objPaddingBottom = "2pt"

            Dim objAddNewFontSize As String
            objAddNewFontSize = "2pt"

            With stTextBoxStyle
                ' Nine values for nine names; keep both arrays aligned when editing.
                .Items = New Object() {TableCellDetailsTableCellBorderColorStyleWidth(intTextBoxStyle, blnHideRepeatedValueColumn, blnMergeCell), TableCellDetailsTableCellBorderWidth(intTextBoxStyle), objPaddingTop, objPaddingLeft, objPaddingRight, strLeftConstant, objPaddingBottom, objAddNewFontSize, TableCellDetailsTableCellBorderColorStyle(intTextBoxStyle)}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderWidth, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingLeft, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.FontFamily, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingBottom, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.TextAlign, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingRight, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.PaddingTop, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderColor}
            End With

            Return stTextBoxStyle
        End Function

        ''' <summary>
        ''' Generates the width for the textbox border.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellDetailsTableCellBorderWidth(ByVal intSectionIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim stBorderColorStyleWidth As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' The value 0.25 concatenated with "pt" gives 0.25pt, applied to every side through
            ' Default.
            Dim dblRowBorderWidth As Double = 0.25
            With stBorderColorStyleWidth
                .Items = New Object() {dblRowBorderWidth & "pt"}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            End With

            Return stBorderColorStyleWidth
        End Function

        ''' <summary>
        ''' Generates the border style for the cell textbox.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellDetailsTableCellBorderColorStyleWidth(ByVal intTextBoxIndex As Integer, ByVal blnHideRepeatedValueColumn As Boolean, ByVal blnMergeCell As Boolean) As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' With merge set, the bottom border is None and the top border is an expression: None
            ' when this column and all columns to its left repeat the previous row, otherwise
            ' Inset. Consecutive repeating rows thus have no line between them, so the cells look
            ' merged. Without merge, all four sides are Inset.
            Dim stBorderColorStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim strParam As String
            Dim lngGroup As Integer
            If blnMergeCell Then
                ' The condition is built the same way as in TableCellDetailsTableCellTextbox. For
                ' a column with both flags set, the value blanks and the top line drops in the
                ' same rows.
                strParam = Nothing
                For lngGroup = intTextBoxIndex To 0 Step -1
                    If strParam = "" Then
                        strParam = "(Fields!Field" & lngGroup & ".Value = previous(Fields!Field" & lngGroup & ".Value)) "
                    Else
                        strParam = strParam & " and (Fields!Field" & lngGroup & ".Value = previous(Fields!Field" & lngGroup & ".Value)) "
                    End If
                Next

                With stBorderColorStyle
                    ' Values pair with Bottom, Top, Left and Right below. Inside the iif, doubled
                    ' quotes yield the quoted words None and Inset.
                    .Items = New Object() {"None", "=iif(" & strParam & ", ""None"" , ""Inset"")", "Inset", "Inset"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Bottom, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Right}
                End With
            Else
                With stBorderColorStyle
                    .Items = New Object() {"Inset", "Inset", "Inset", "Inset"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Bottom, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Right}
                End With
            End If

            Return stBorderColorStyle
        End Function

        ''' <summary>
        ''' Generates the border color for the cell textbox.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableCellDetailsTableCellBorderColorStyle(ByVal intSectionIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' DimGray under Default, used as the detail cell BorderColor.
            Dim stBorderColorStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            With stBorderColorStyle
                .Items = New Object() {"DimGray"}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            End With
            Return stBorderColorStyle
        End Function


#Region "Make Sorting implementation"

        Friend Function DetailsSorting(ByVal intRowGroupIndex As Integer, ByVal blnSortByAscendingOrder As Boolean) As Pelvera.ReportViewer.Manager.Rdl.SortingType
            ' Sorting with one SortBy, on the column index chosen by DetailsRdl.
            Dim objSortingType As New Pelvera.ReportViewer.Manager.Rdl.SortingType
            With objSortingType
                .SortBy = New Pelvera.ReportViewer.Manager.Rdl.SortByType() {TableGroupSortByRow(intRowGroupIndex, blnSortByAscendingOrder)}
            End With
            Return objSortingType
        End Function

        Friend Function TableGroupSortByRow(ByVal intSortByIndex As Integer, ByVal blnSortByAscendingOrder As Boolean) As Pelvera.ReportViewer.Manager.Rdl.SortByType
            ' Builds the sort key from the index. For index 3 and ascending False, the result is
            ' =Fields!Field3.Value with Descending. The two Items carry the expression and the
            ' direction, with no names array.
            Dim objSortingbyType As New Pelvera.ReportViewer.Manager.Rdl.SortByType
            Dim strSortByField As String = Nothing
            strSortByField = "=Fields!Field" & intSortByIndex & ".Value"
            If blnSortByAscendingOrder Then
                With objSortingbyType
                    .Items = New Object() {strSortByField, Pelvera.ReportViewer.Manager.Rdl.SortByTypeDirection.Ascending}
                End With
            Else
                With objSortingbyType
                    .Items = New Object() {strSortByField, Pelvera.ReportViewer.Manager.Rdl.SortByTypeDirection.Descending}
                End With
            End If
            Return objSortingbyType
        End Function

#End Region

        ''' <summary>
        ''' Generates the table colums.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnsRdl() As Pelvera.ReportViewer.Manager.Rdl.TableColumnsType
            ' One TableColumn per list entry, with widths taken from ColumnWidth as merged by
            ' SetColumnWidth. Entries that SetColumnWidth did not match keep the width they
            ' already had.
            Dim stTableColumns As New Pelvera.ReportViewer.Manager.Rdl.TableColumnsType
            Dim lngColumnIndex As Integer
            Try
                ' Count + 1 slots as in the cell builders; the last slot stays Nothing.
                ReDim stTableColumns.TableColumn(SetTablePropertiesStructureSt.Count)
                For lngColumnIndex = 0 To SetTablePropertiesStructureSt.Count - 1
                    ' Column i's width comes from entry i, so the columns line up with the header,
                    ' detail and footer cells built from the same positions.
                    stTableColumns.TableColumn(lngColumnIndex) = TableColumnRdl(SetTablePropertiesStructureSt(lngColumnIndex).ColumnWidth)
                Next lngColumnIndex
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return stTableColumns
        End Function


        ''' <summary>
        ''' Generate the table column.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnRdl(Optional ByVal width As Double = 2.0) As Pelvera.ReportViewer.Manager.Rdl.TableColumnType
            ' The width is written in inches, so 1.25 gives 1.25in. With no argument, the column
            ' is 2in.
            Dim stTableColumn As New Pelvera.ReportViewer.Manager.Rdl.TableColumnType
            ' Set the column width.
            With stTableColumn
                .Items = New Object() {width & "in"}
            End With
            Return stTableColumn
        End Function
        ''' <summary>
        ''' Generates the table groups.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableGroupsRdl() As Pelvera.ReportViewer.Manager.Rdl.TableGroupsType
            ' TableGroups holding a single group, whose only content is the header built by
            ' TableColumnHeaderGroup.
            Dim stTableGroups As New Pelvera.ReportViewer.Manager.Rdl.TableGroupsType
            ' Set the table groups.
            With stTableGroups
                .TableGroup = New Pelvera.ReportViewer.Manager.Rdl.TableGroupType() {TableColumnHeaderGroup()}
            End With
            Return stTableGroups
        End Function

        ''' <summary>
        ''' Generates the table columnheader group.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderGroup() As Pelvera.ReportViewer.Manager.Rdl.TableGroupType
            ' The group carries only a header; no Grouping element is attached here.
            Dim stTableGroupType As New Pelvera.ReportViewer.Manager.Rdl.TableGroupType
            ' Set the table group.
            With stTableGroupType
                .Items = New Object() {TableColumnHeaderRdl()}
            End With
            Return stTableGroupType
        End Function

        ''' <summary>
        ''' Generates the table columnheader.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderRdl() As Pelvera.ReportViewer.Manager.Rdl.HeaderType
            ' Header with one row and no RepeatOnNewPage or FixedHeader entries, unlike
            ' TableHeaderRdl.
            Dim stHeaderType As New Pelvera.ReportViewer.Manager.Rdl.HeaderType
            With stHeaderType
                .Items = New Object() {TableColumnHeaderTableRowsRdl()}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType20() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType20.TableRows}
            End With
            Return stHeaderType
        End Function

        ''' <summary>
        ''' Generates the table columnheader rows.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderTableRowsRdl() As Pelvera.ReportViewer.Manager.Rdl.TableRowsType
            Dim stTableRows As New Pelvera.ReportViewer.Manager.Rdl.TableRowsType
            ' Set the table rows.
            With stTableRows
                .TableRow = New Pelvera.ReportViewer.Manager.Rdl.TableRowType() {TableColumnHeaderTableRowRdl()}
            End With

            Return stTableRows
        End Function

        ''' <summary>
        ''' Generates the table columnheader row.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderTableRowRdl() As Pelvera.ReportViewer.Manager.Rdl.TableRowType
            Dim stTableRow As New Pelvera.ReportViewer.Manager.Rdl.TableRowType
            ' 0.03 gives a row height of 0.03in, a very thin row of empty cells.
            Dim dblColumnRowHeight As Double = 0.03
            ' Set the table row.
            With stTableRow
                .Items = New Object() {TableColumnHeaderTableCellsRdl(), dblColumnRowHeight & "in"}
            End With
            Return stTableRow
        End Function

        ''' <summary>
        ''' Generates the table columnheader cells.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderTableCellsRdl() As Pelvera.ReportViewer.Manager.Rdl.TableCellsType
            Dim stCells As New Pelvera.ReportViewer.Manager.Rdl.TableCellsType

            ' Count + 1 slots as elsewhere. There is no Try, so an error here reaches the caller
            ' directly.
            ReDim stCells.TableCell(SetTablePropertiesStructureSt.Count)
            For Common.miCellTextboxIndex = 0 To SetTablePropertiesStructureSt.Count - 1
                stCells.TableCell(Common.miCellTextboxIndex) = TableColumnHeaderTableCell(SetTablePropertiesStructureSt(Common.miCellTextboxIndex).ColumnName, Common.miCellTextboxIndex)
            Next

            Return stCells
        End Function


        ''' <summary>
        ''' Generates the columnheader cell.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderTableCell(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.TableCellType
            ' Same cell, report items and textbox nesting as the header and footer cells.
            Dim stCell As New Pelvera.ReportViewer.Manager.Rdl.TableCellType
            With stCell
                .Items = New Object() {TableColumnHeaderCellReportItemsRdl(FieldName, CellTextboxIndex)}
            End With
            Return stCell
        End Function

        ''' <summary>
        ''' Generates the columnheader cell reportitem.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderCellReportItemsRdl(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            Dim stReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            With stReportItems
                .Items = New Object() {TableColumnHeaderCellTextboxRdl(FieldName, CellTextboxIndex)}
            End With
            Return stReportItems
        End Function

        Friend Function TableColumnHeaderCellTextboxRdl(ByVal FieldName As String, ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            ' The value is empty text, so the cell shows only the border set in its style. The
            ' name is GroupTextbox plus the index, for example GroupTextbox0.
            Dim stTextBox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim blnCanGrow As Boolean
            Dim strTextboxValue As String
            blnCanGrow = True
            strTextboxValue = ""
            stTextBox.Name = strGroupTextboxConstant & CellTextboxIndex
            With stTextBox
                .Items = New Object() {strTextboxValue, blnCanGrow, TableColumnHeaderCellTextboxStyleRdl(CellTextboxIndex)}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Style}
            End With
            Return stTextBox
        End Function

        ''' <summary>
        ''' Generate the columnheadertextbox style.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderCellTextboxStyleRdl(ByVal CellTextboxIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.StyleType
            ' Only a border style and a border width are set. The index is passed down, but both
            ' helpers return the same values for every cell.
            Dim stTextBoxStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            With stTextBoxStyle
                .Items = New Object() {TableColumnHeaderCellTextboxBorderColorStyleWidthRdl(CellTextboxIndex), TableColumnHeaderCellTextboxBorderWidthRdl(CellTextboxIndex)}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderWidth}
            End With
            Return stTextBoxStyle
        End Function

        ''' <summary>
        ''' Generates the border style for the columnheadertextbox.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderCellTextboxBorderColorStyleWidthRdl(ByVal intSectionIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' Inset is set for the bottom side only, with no Default entry for the other sides.
            Dim stBorderColorStyleWidth As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            With stBorderColorStyleWidth
                .Items = New Object() {"Inset"}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Bottom}
            End With
            Return stBorderColorStyleWidth
        End Function

        ''' <summary>
        ''' Generates the border width for the columnheadertextbox.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableColumnHeaderCellTextboxBorderWidthRdl(ByVal intSectionIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            ' Width 0.25pt under Default, for all sides.
            Dim stBorderColorStyleWidth As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim strTextboxBorderWidth As String
            strTextboxBorderWidth = "0.25pt"
            With stBorderColorStyleWidth
                .Items = New Object() {strTextboxBorderWidth}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            End With
            Return stBorderColorStyleWidth
        End Function

        ''' <summary>
        ''' Generates the table grouping.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableGroupingRdl() As Pelvera.ReportViewer.Manager.Rdl.GroupingType
            ' Grouping named TableGroupingName1 on the first field. Parent and Label are both
            ' =Fields!Field0.Value, paired by position, and the one group expression is the same
            ' field, so rows with equal Field0 values form one group.
            Dim stGrouping As New Pelvera.ReportViewer.Manager.Rdl.GroupingType
            stGrouping.Name = strTableGroupingNameConstant
            With stGrouping
                .Items = New Object() {"=Fields!Field0.Value", "=Fields!Field0.Value", TableGroupExpressionsRdl()}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType17() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType17.Parent, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType17.Label, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType17.GroupExpressions}
            End With
            Return stGrouping
        End Function

        ''' <summary>
        ''' Generates the table group expressions.
        ''' </summary>
        ''' <returns>RDL Object</returns>
        ''' <remarks></remarks>
        Friend Function TableGroupExpressionsRdl() As Pelvera.ReportViewer.Manager.Rdl.GroupExpressionsType
            Dim objGroupExpressionsType As New Pelvera.ReportViewer.Manager.Rdl.GroupExpressionsType
            With objGroupExpressionsType
                ' A single group expression on Field0.
                .GroupExpression = New String() {"=Fields!Field0.Value"}
            End With
            Return objGroupExpressionsType
        End Function

        ''' <summary>
        ''' For each table column, searches the generator's column name list case-insensitively. On
        ''' the first match it copies width, hide-repeated, merge, sort and direction from the
        ''' parallel lists at the same index j. Example: an entry named Amount matching
        ''' lstColumnName(2) = AMOUNT, with lstColumnWidth(2) = 1.25, gets width 1.25, which is
        ''' later emitted as 1.25in. A Nothing or empty name list changes nothing.
        ''' </summary>
        Friend Sub SetColumnWidth()
            Dim j As Integer
            Dim i As Integer
            Try
                If clsReportGenerator.lstColumnName IsNot Nothing Then
                    If clsReportGenerator.lstColumnName.Count <> 0 Then
                        For i = 0 To SetTablePropertiesStructureSt.Count - 1
                            For j = 0 To clsReportGenerator.lstColumnName.Count - 1
                                ' LCase on both sides makes the match case-insensitive. The
                                ' parallel lists must be at least as long as lstColumnName.
                                ' Otherwise an index error is logged and the remaining columns are
                                ' left unmerged.
                                If LCase(clsReportGenerator.lstColumnName(j).ToString()) = LCase(SetTablePropertiesStructureSt(i).ColumnName.ToString()) Then
                                    ' Empty width text means no override for this column. Exit For
                                    ' leaves the inner search, so a later duplicate name is not
                                    ' consulted and none of its flags are copied.
                                    If clsReportGenerator.lstColumnWidth(j).ToString() = "" Then
                                        Exit For
                                    End If
                                    ' Reads the entry into the TablePropertiesStructure field,
                                    ' edits it and stores it back at index i. The write-back is
                                    ' what puts the edits into the list, and the field still holds
                                    ' the last edited entry afterwards.
                                    TablePropertiesStructure = SetTablePropertiesStructureSt(i)
                                    ' Each value is read at the same j as the matched name, so the
                                    ' generator's lists must stay aligned position by position.
                                    TablePropertiesStructure.ColumnWidth = clsReportGenerator.lstColumnWidth(j)
                                    TablePropertiesStructure.IsHideRepeatedValues = clsReportGenerator.lstHideRepeatedCells(j)
                                    TablePropertiesStructure.IsMergeCells = clsReportGenerator.lstMergeCells(j)
                                    TablePropertiesStructure.IsSortOnThisColumn = clsReportGenerator.lstSortOnThisColumn(j)
                                    TablePropertiesStructure.IsSortByAscendingOrder = clsReportGenerator.lstSortByAscendingOrder(j)
                                    SetTablePropertiesStructureSt(i) = TablePropertiesStructure
                                    ' First match wins, and the search moves on to the next table
                                    ' column.
                                    Exit For
                                End If
                            Next j
                        Next i
                    End If
                End If
            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Sets first-run defaults once per generator. The entry whose ColumnIndex is 0 gets
        ''' hide-repeated and merge turned on, and every other entry gets both turned off. If this
        ''' runs before TableRdl, SetColumnWidth then overrides these flags for the columns it
        ''' matches.
        ''' </summary>
        Friend Sub SetHideRepeatedValueProperty()
            Dim i As Integer
            Try
                If clsReportGenerator.IsFirstRun Then
                    For i = 0 To SetTablePropertiesStructureSt.Count - 1
                        ' Tests the entry's ColumnIndex property, not its position i in the list.
                        If SetTablePropertiesStructureSt(i).ColumnIndex = 0 Then
                            TablePropertiesStructure = SetTablePropertiesStructureSt(i)
                            TablePropertiesStructure.IsHideRepeatedValues = True
                            TablePropertiesStructure.IsMergeCells = True
                            SetTablePropertiesStructureSt(i) = TablePropertiesStructure
                        Else
                            TablePropertiesStructure = SetTablePropertiesStructureSt(i)
                            TablePropertiesStructure.IsHideRepeatedValues = False
                            TablePropertiesStructure.IsMergeCells = False
                            SetTablePropertiesStructureSt(i) = TablePropertiesStructure
                        End If
                    Next i

                    ' Cleared only after the whole loop succeeds. If an entry throws, the flag
                    ' stays set and the next call applies the defaults again from the start.
                    clsReportGenerator.IsFirstRun = False
                End If

            Catch ex As Exception
                clsReportGenerator.ReportManager.WriteToLog(strThisClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            Finally
            End Try
        End Sub

    End Class
End Namespace
