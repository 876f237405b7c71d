' The report settings records: the table column properties, report headers and chart settings that
' Main, ReportSettingsDialog and the RDL generators hand to each other (RdlGenerator keeps them in
' its lst* lists). Written from their callers.
Namespace ReportStructures

    Public Structure TableProperties
        Public ColumnIndex As Integer
        Public ColumnName As String
        Public ColumnWidth As Double
        Public IsHideRepeatedValues As Boolean
        Public IsMergeCells As Boolean
        Public IsSortOnThisColumn As Boolean
        Public IsSortByAscendingOrder As Boolean

        Public Sub New(ByVal columnIndex As Integer, ByVal columnName As String, ByVal columnWidth As Double, ByVal isHideRepeatedValues As Boolean,
                       ByVal isMergeCells As Boolean, ByVal isSortOnThisColumn As Boolean, ByVal isSortByAscendingOrder As Boolean)
            Me.ColumnIndex = columnIndex
            Me.ColumnName = columnName
            Me.ColumnWidth = columnWidth
            Me.IsHideRepeatedValues = isHideRepeatedValues
            Me.IsMergeCells = isMergeCells
            Me.IsSortOnThisColumn = isSortOnThisColumn
            Me.IsSortByAscendingOrder = isSortByAscendingOrder
        End Sub
    End Structure

    Public Structure ReportHeaders
        Public HeaderName As String
        Public HeaderValue As String

        Public Sub New(ByVal headerName As String, ByVal headerValue As String)
            Me.HeaderName = headerName
            Me.HeaderValue = headerValue
        End Sub
    End Structure

    Public Structure ChartGeneralProperties
        Public ChartName As String
        Public ChartTitle As String
        Public ChartTypeName As String
        Public ChartSubTypeName As String
        Public ChartPaletteTypeName As String

        Public Sub New(ByVal chartName As String, ByVal chartTitle As String, ByVal chartTypeName As String, ByVal chartSubTypeName As String, ByVal chartPaletteTypeName As String)
            Me.ChartName = chartName
            Me.ChartTitle = chartTitle
            Me.ChartTypeName = chartTypeName
            Me.ChartSubTypeName = chartSubTypeName
            Me.ChartPaletteTypeName = chartPaletteTypeName
        End Sub
    End Structure

    Public Structure ChartLegendProperties
        Public ChartName As String
        Public IsLegendVisible As Boolean
        Public LegendLayoutName As String
        Public LegendPositionName As String

        Public Sub New(ByVal chartName As String, ByVal isLegendVisible As Boolean, ByVal legendLayoutName As String, ByVal legendPositionName As String)
            Me.ChartName = chartName
            Me.IsLegendVisible = isLegendVisible
            Me.LegendLayoutName = legendLayoutName
            Me.LegendPositionName = legendPositionName
        End Sub
    End Structure

    ''' <summary>One data column offered to the chart: its position, name, .NET type name and expressions.</summary>
    Public Structure ChartDataParameters
        Public ColumnIndex As Integer
        Public ColumnName As String
        Public DataTypeName As String
        Public ExternalExpression As String
        Public InternalExpression As String

        Public Sub New(ByVal columnIndex As Integer, ByVal columnName As String, ByVal dataTypeName As String, ByVal externalExpression As String, ByVal internalExpression As String)
            Me.ColumnIndex = columnIndex
            Me.ColumnName = columnName
            Me.DataTypeName = dataTypeName
            Me.ExternalExpression = externalExpression
            Me.InternalExpression = internalExpression
        End Sub
    End Structure

    Public Structure UserSpecificChartDataValueProperties
        Public ChartName As String
        Public FieldName As String
        Public LabelName As String
        Public ExplicitFunctionName As String

        Public Sub New(ByVal chartName As String, ByVal fieldName As String, ByVal labelName As String, ByVal explicitFunctionName As String)
            Me.ChartName = chartName
            Me.FieldName = fieldName
            Me.LabelName = labelName
            Me.ExplicitFunctionName = explicitFunctionName
        End Sub
    End Structure

    Public Structure UserSpecificChartCategoryProperties
        Public ChartName As String
        Public GroupName As String
        Public GroupOnFieldName As String
        Public GroupLabelName As String
        Public FieldExplicitFunctionName As String
        Public LabelExplicitFunctionName As String

        Public Sub New(ByVal chartName As String, ByVal groupName As String, ByVal groupOnFieldName As String, ByVal groupLabelName As String,
                       ByVal fieldExplicitFunctionName As String, ByVal labelExplicitFunctionName As String)
            Me.ChartName = chartName
            Me.GroupName = groupName
            Me.GroupOnFieldName = groupOnFieldName
            Me.GroupLabelName = groupLabelName
            Me.FieldExplicitFunctionName = fieldExplicitFunctionName
            Me.LabelExplicitFunctionName = labelExplicitFunctionName
        End Sub
    End Structure

    ''' <summary>A chart data value: the static series label and the value expression shown to the user and used in the RDL.</summary>
    Public Structure ChartDataValueProperties
        Public ChartName As String
        Public StaticSeriesLabelName As String
        Public DataValueExternalExpressionName As String
        Public DataValueInternalExpressionName As String

        Public Sub New(ByVal chartName As String, ByVal staticSeriesLabelName As String, ByVal dataValueExternalExpressionName As String, ByVal dataValueInternalExpressionName As String)
            Me.ChartName = chartName
            Me.StaticSeriesLabelName = staticSeriesLabelName
            Me.DataValueExternalExpressionName = dataValueExternalExpressionName
            Me.DataValueInternalExpressionName = dataValueInternalExpressionName
        End Sub
    End Structure

    Public Structure ChartCategoryProperties
        Public ChartName As String
        Public CategoryGroupName As String
        Public CategoryGroupExternalExpressionName As String
        Public CategoryLabelExternalExpressionName As String
        Public CategoryGroupInternalExpressionName As String
        Public CategoryLabelInternalExpressionName As String

        Public Sub New(ByVal chartName As String, ByVal categoryGroupName As String, ByVal categoryGroupExternalExpressionName As String, ByVal categoryLabelExternalExpressionName As String,
                       ByVal categoryGroupInternalExpressionName As String, ByVal categoryLabelInternalExpressionName As String)
            Me.ChartName = chartName
            Me.CategoryGroupName = categoryGroupName
            Me.CategoryGroupExternalExpressionName = categoryGroupExternalExpressionName
            Me.CategoryLabelExternalExpressionName = categoryLabelExternalExpressionName
            Me.CategoryGroupInternalExpressionName = categoryGroupInternalExpressionName
            Me.CategoryLabelInternalExpressionName = categoryLabelInternalExpressionName
        End Sub
    End Structure

    Public Structure ChartDataLabelProperties
        Public IsDataLabelVisible As Boolean
        Public DataLabelValueInternalExpressionName As String
        Public DataLabelPosition As String
        Public DataLabelRotation As Integer
        Public DataLabelFormatCode As String
        Public IsDataLabelAutoPositionable As Boolean
    End Structure

End Namespace

''' <summary>
''' State the RDL builders share while one definition is written: the running textbox/cell counter
''' that keeps item names unique and the top of the next free row in the body.
''' </summary>
Friend Module Common
    Public miCellTextboxIndex As Integer
    Public dblCurrentTextboxTop As Double
End Module
