' The RDL 2005 report definition schema (.../reporting/2005/01/reportdefinition) as XmlSerializer
' classes, in the shape xsd.exe gives them: only the types, elements and choice members the report
' generators use. Items/ItemsElementName pairs are xsd choices; each entry of ItemsElementName names
' the element written for the entry of Items at the same index.

Namespace Pelvera.ReportViewer.Manager.Rdl

    Friend Module RdlNamespace
        Public Const NS As String = "http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition"
    End Module

    <XmlType(Namespace:=NS), XmlRoot("Report", Namespace:=NS, IsNullable:=False)>
    Public Class Report
        <XmlElement("Body", GetType(BodyType)), XmlElement("BottomMargin", GetType(String)), XmlElement("DataSets", GetType(DataSetsType)),
         XmlElement("DataSources", GetType(DataSourcesType)), XmlElement("InteractiveHeight", GetType(String)), XmlElement("InteractiveWidth", GetType(String)),
         XmlElement("LeftMargin", GetType(String)), XmlElement("PageFooter", GetType(PageHeaderFooterType)), XmlElement("PageHeader", GetType(PageHeaderFooterType)),
         XmlElement("PageHeight", GetType(String)), XmlElement("PageWidth", GetType(String)), XmlElement("RightMargin", GetType(String)),
         XmlElement("TopMargin", GetType(String)), XmlElement("Width", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType37()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType37
        Body
        BottomMargin
        DataSets
        DataSources
        InteractiveHeight
        InteractiveWidth
        LeftMargin
        PageFooter
        PageHeader
        PageHeight
        PageWidth
        RightMargin
        TopMargin
        Width
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class DataSourcesType
        <XmlElement("DataSource")> Public DataSource As DataSourceType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class DataSourceType
        <XmlElement("ConnectionProperties", GetType(ConnectionPropertiesType))> Public Items As Object()
        <XmlAttribute(DataType:="normalizedString")> Public Name As String
    End Class

    <XmlType(Namespace:=NS)>
    Public Class ConnectionPropertiesType
        <XmlElement("ConnectString", GetType(String)), XmlElement("DataProvider", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType
        ConnectString
        DataProvider
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class DataSetsType
        <XmlElement("DataSet")> Public DataSet As DataSetType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class DataSetType
        <XmlElement("Fields", GetType(FieldsType)), XmlElement("Query", GetType(QueryType))> Public Items As Object()
        <XmlAttribute(DataType:="normalizedString")> Public Name As String
    End Class

    <XmlType(Namespace:=NS)>
    Public Class QueryType
        <XmlElement("CommandText", GetType(String)), XmlElement("DataSourceName", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType2()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType2
        CommandText
        DataSourceName
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class FieldsType
        <XmlElement("Field")> Public Field As FieldType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class FieldType
        <XmlElement("DataField", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType1()
        <XmlAttribute(DataType:="normalizedString")> Public Name As String
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType1
        DataField
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class BodyType
        <XmlElement("ColumnSpacing", GetType(String)), XmlElement("Height", GetType(String)), XmlElement("ReportItems", GetType(ReportItemsType)),
         XmlElement("Style", GetType(StyleType)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType30()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType30
        ColumnSpacing
        Height
        ReportItems
        Style
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class PageHeaderFooterType
        <XmlElement("Height", GetType(String)), XmlElement("PrintOnFirstPage", GetType(Boolean)), XmlElement("PrintOnLastPage", GetType(Boolean)),
         XmlElement("ReportItems", GetType(ReportItemsType)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType34()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType34
        Height
        PrintOnFirstPage
        PrintOnLastPage
        ReportItems
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class ReportItemsType
        <XmlElement("Chart", GetType(ChartType)), XmlElement("Line", GetType(LineType)), XmlElement("Table", GetType(TableType)),
         XmlElement("Textbox", GetType(TextboxType))>
        Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class StyleType
        <XmlElement("BackgroundColor", GetType(String)), XmlElement("BorderColor", GetType(BorderColorStyleWidthType)),
         XmlElement("BorderStyle", GetType(BorderColorStyleWidthType)), XmlElement("BorderWidth", GetType(BorderColorStyleWidthType)),
         XmlElement("Color", GetType(String)), XmlElement("FontFamily", GetType(String)), XmlElement("FontSize", GetType(String)),
         XmlElement("FontWeight", GetType(String)), XmlElement("Format", GetType(String)), XmlElement("PaddingBottom", GetType(String)),
         XmlElement("PaddingLeft", GetType(String)), XmlElement("PaddingRight", GetType(String)), XmlElement("PaddingTop", GetType(String)),
         XmlElement("TextAlign", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType5()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType5
        BackgroundColor
        BorderColor
        BorderStyle
        BorderWidth
        Color
        FontFamily
        FontSize
        FontWeight
        Format
        PaddingBottom
        PaddingLeft
        PaddingRight
        PaddingTop
        TextAlign
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class BorderColorStyleWidthType
        <XmlElement("Bottom", GetType(String)), XmlElement("Default", GetType(String)), XmlElement("Left", GetType(String)),
         XmlElement("Right", GetType(String)), XmlElement("Top", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType3()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType3
        Bottom
        [Default]
        Left
        Right
        Top
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class TextboxType
        <XmlElement("CanGrow", GetType(Boolean)), XmlElement("Height", GetType(String)), XmlElement("Left", GetType(String)),
         XmlElement("Style", GetType(StyleType)), XmlElement("Top", GetType(String)), XmlElement("UserSort", GetType(UserSortType)),
         XmlElement("Value", GetType(String)), XmlElement("Width", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType14()
        <XmlAttribute(DataType:="normalizedString")> Public Name As String
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType14
        CanGrow
        Height
        Left
        Style
        Top
        UserSort
        Value
        Width
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class UserSortType
        <XmlElement("SortExpression", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType13()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType13
        SortExpression
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class LineType
        <XmlElement("Height", GetType(String)), XmlElement("Left", GetType(String)), XmlElement("Style", GetType(StyleType)),
         XmlElement("Top", GetType(String)), XmlElement("Width", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType11()
        <XmlAttribute(DataType:="normalizedString")> Public Name As String
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType11
        Height
        Left
        Style
        Top
        Width
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class VisibilityType
        <XmlElement("Hidden", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType9()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType9
        Hidden
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class TableType
        <XmlElement("DataSetName", GetType(String)), XmlElement("Details", GetType(DetailsType)), XmlElement("Footer", GetType(FooterType)),
         XmlElement("Header", GetType(HeaderType)), XmlElement("Height", GetType(String)), XmlElement("Left", GetType(String)),
         XmlElement("Style", GetType(StyleType)), XmlElement("TableColumns", GetType(TableColumnsType)), XmlElement("Top", GetType(String)),
         XmlElement("Width", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType21()
        <XmlAttribute(DataType:="normalizedString")> Public Name As String
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType21
        DataSetName
        Details
        Footer
        Header
        Height
        Left
        Style
        TableColumns
        Top
        Width
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class HeaderType
        <XmlElement("FixedHeader", GetType(Boolean)), XmlElement("RepeatOnNewPage", GetType(Boolean)), XmlElement("TableRows", GetType(TableRowsType)),
         XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType20()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class FooterType
        <XmlElement("RepeatOnNewPage", GetType(Boolean)), XmlElement("TableRows", GetType(TableRowsType)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType20()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType20
        FixedHeader
        RepeatOnNewPage
        TableRows
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class TableRowsType
        <XmlElement("TableRow")> Public TableRow As TableRowType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class TableRowType
        <XmlElement("Height", GetType(String)), XmlElement("TableCells", GetType(TableCellsType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class TableCellsType
        <XmlElement("TableCell")> Public TableCell As TableCellType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class TableCellType
        <XmlElement("ReportItems", GetType(ReportItemsType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class DetailsType
        <XmlElement("Sorting", GetType(SortingType)), XmlElement("TableRows", GetType(TableRowsType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class SortingType
        <XmlElement("SortBy")> Public SortBy As SortByType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class SortByType
        <XmlElement("Direction", GetType(SortByTypeDirection)), XmlElement("SortExpression", GetType(String))> Public Items As Object()
    End Class

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum SortByTypeDirection
        Ascending
        Descending
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class TableColumnsType
        <XmlElement("TableColumn")> Public TableColumn As TableColumnType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class TableColumnType
        <XmlElement("Width", GetType(String))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class TableGroupsType
        <XmlElement("TableGroup")> Public TableGroup As TableGroupType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class TableGroupType
        <XmlElement("Grouping", GetType(GroupingType)), XmlElement("Header", GetType(HeaderType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class GroupingType
        <XmlElement("GroupExpressions", GetType(GroupExpressionsType)), XmlElement("Label", GetType(String)), XmlElement("Parent", GetType(String)),
         XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType17()
        <XmlAttribute(DataType:="normalizedString")> Public Name As String
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType17
        GroupExpressions
        Label
        Parent
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class GroupExpressionsType
        <XmlElement("GroupExpression")> Public GroupExpression As String()
    End Class

    ' ---- Chart ----

    <XmlType(Namespace:=NS)>
    Public Class ChartType
        <XmlElement("CategoryAxis", GetType(CategoryAxisType)), XmlElement("CategoryGroupings", GetType(CategoryGroupingsType)),
         XmlElement("ChartData", GetType(ChartDataType)), XmlElement("DataSetName", GetType(String)), XmlElement("Height", GetType(String)),
         XmlElement("Left", GetType(String)), XmlElement("Legend", GetType(LegendType)), XmlElement("Palette", GetType(ChartTypePalette)),
         XmlElement("PlotArea", GetType(PlotAreaType)), XmlElement("PointWidth", GetType(UInteger)), XmlElement("SeriesGroupings", GetType(SeriesGroupingsType)),
         XmlElement("Style", GetType(StyleType)), XmlElement("Subtype", GetType(ChartTypeSubtype)), XmlElement("ThreeDProperties", GetType(ThreeDPropertiesType)),
         XmlElement("Title", GetType(TitleType)), XmlElement("Top", GetType(String)), XmlElement("Type", GetType(ChartTypeType)),
         XmlElement("ValueAxis", GetType(ValueAxisType)), XmlElement("Width", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType27()
        <XmlAttribute(DataType:="normalizedString")> Public Name As String
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType27
        CategoryAxis
        CategoryGroupings
        ChartData
        DataSetName
        Height
        Left
        Legend
        Palette
        PlotArea
        PointWidth
        SeriesGroupings
        Style
        Subtype
        ThreeDProperties
        Title
        Top
        Type
        ValueAxis
        Width
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum ChartTypeType
        Column
        Bar
        Line
        Pie
        Scatter
        Bubble
        Area
        Doughnut
        Stock
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum ChartTypeSubtype
        Stacked
        PercentStacked
        Plain
        Smooth
        Exploded
        Line
        SmoothLine
        HighLowClose
        OpenHighLowClose
        Candlestick
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum ChartTypePalette
        [Default]
        EarthTones
        Excel
        GrayScale
        Light
        Pastel
        SemiTransparent
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class TitleType
        <XmlElement("Caption", GetType(String))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class ThreeDPropertiesType
        <XmlElement("Clustered", GetType(Boolean)), XmlElement("DrawingStyle", GetType(ThreeDPropertiesTypeDrawingStyle)),
         XmlElement("Enabled", GetType(Boolean)), XmlElement("Inclination", GetType(String), DataType:="integer"),
         XmlElement("Perspective", GetType(UInteger)), XmlElement("ProjectionMode", GetType(ThreeDPropertiesTypeProjectionMode)),
         XmlElement("Rotation", GetType(String), DataType:="integer"), XmlElement("Shading", GetType(ThreeDPropertiesTypeShading)),
         XmlElement("WallThickness", GetType(UInteger)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType26()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType26
        Clustered
        DrawingStyle
        Enabled
        Inclination
        Perspective
        ProjectionMode
        Rotation
        Shading
        WallThickness
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum ThreeDPropertiesTypeProjectionMode
        Perspective
        Orthographic
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum ThreeDPropertiesTypeShading
        None
        Simple
        Real
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum ThreeDPropertiesTypeDrawingStyle
        Cube
        Cylinder
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class LegendType
        <XmlElement("Layout", GetType(LegendTypeLayout)), XmlElement("Position", GetType(LegendTypePosition)), XmlElement("Style", GetType(StyleType)),
         XmlElement("Visible", GetType(Boolean)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType24()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType24
        Layout
        Position
        Style
        Visible
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum LegendTypePosition
        TopLeft
        TopCenter
        TopRight
        LeftTop
        LeftCenter
        LeftBottom
        RightTop
        RightCenter
        RightBottom
        BottomLeft
        BottomCenter
        BottomRight
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum LegendTypeLayout
        Column
        Row
        Table
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class PlotAreaType
        <XmlElement("Style", GetType(StyleType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class SeriesGroupingsType
        <XmlElement("SeriesGrouping")> Public SeriesGrouping As SeriesGroupingType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class SeriesGroupingType
        <XmlElement("StaticSeries", GetType(StaticSeriesType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class StaticSeriesType
        <XmlElement("StaticMember")> Public StaticMember As StaticMemberType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class StaticMemberType
        <XmlElement("Label", GetType(String))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class CategoryGroupingsType
        <XmlElement("CategoryGrouping")> Public CategoryGrouping As CategoryGroupingType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class CategoryGroupingType
        <XmlElement("DynamicCategories", GetType(DynamicCategoriesType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class DynamicCategoriesType
        <XmlElement("Grouping", GetType(GroupingType)), XmlElement("Label", GetType(String))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class CategoryAxisType
        <XmlElement("Axis", GetType(AxisType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class ValueAxisType
        <XmlElement("Axis", GetType(AxisType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class AxisType
        <XmlElement("MajorGridLines", GetType(MajorGridLinesType)), XmlElement("MajorTickMarks", GetType(AxisTypeMajorTickMarks)),
         XmlElement("Margin", GetType(Boolean)), XmlElement("Min", GetType(String)), XmlElement("MinorGridLines", GetType(MinorGridLinesType)),
         XmlElement("Scalar", GetType(Boolean)), XmlElement("Title", GetType(TitleType)), XmlElement("Visible", GetType(Boolean)),
         XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType25()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType25
        MajorGridLines
        MajorTickMarks
        Margin
        Min
        MinorGridLines
        Scalar
        Title
        Visible
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum AxisTypeMajorTickMarks
        None
        Inside
        Outside
        Cross
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class MajorGridLinesType
        <XmlElement("Style", GetType(StyleType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class MinorGridLinesType
        <XmlElement("Style", GetType(StyleType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class ChartDataType
        <XmlElement("ChartSeries")> Public ChartSeries As ChartSeriesType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class ChartSeriesType
        <XmlElement("DataPoints", GetType(DataPointsType))> Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class DataPointsType
        <XmlElement("DataPoint")> Public DataPoint As DataPointType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class DataPointType
        <XmlElement("DataLabel", GetType(DataLabelType)), XmlElement("DataValues", GetType(DataValuesType)), XmlElement("Marker", GetType(MarkerType))>
        Public Items As Object()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class DataValuesType
        <XmlElement("DataValue")> Public DataValue As DataValueType()
    End Class

    <XmlType(Namespace:=NS)>
    Public Class DataValueType
        <XmlElement("Value", GetType(String)), XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType22()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType22
        Value
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class DataLabelType
        <XmlAnyElement, XmlElement("Position", GetType(DataLabelTypePosition)), XmlElement("Rotation", GetType(String), DataType:="integer"),
         XmlElement("Style", GetType(StyleType)), XmlElement("Value", GetType(String)), XmlElement("Visible", GetType(Boolean)),
         XmlChoiceIdentifier("ItemsElementName")>
        Public Items As Object()
        <XmlIgnore> Public ItemsElementName As ItemsChoiceType23()
    End Class

    <XmlType(Namespace:=NS, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType23
        <XmlEnum("##any:")> Item
        Position
        Rotation
        Style
        Value
        Visible
    End Enum

    <XmlType(AnonymousType:=True, Namespace:=NS)>
    Public Enum DataLabelTypePosition
        Auto
        Top
        TopLeft
        TopRight
        Left
        Center
        Right
        BottomLeft
        Bottom
        BottomRight
    End Enum

    <XmlType(Namespace:=NS)>
    Public Class MarkerType
        <XmlElement("Size", GetType(String))> Public Items As Object()
    End Class

End Namespace
