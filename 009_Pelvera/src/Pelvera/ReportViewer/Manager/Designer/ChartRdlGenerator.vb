' Builds the object graph for one RDL chart report item from the chart settings held by a
' ReportDefinition.RdlGenerator. GetChart is the entry point. It first runs GetChartProperties,
' which copies the first general-properties entry into fields and maps its names onto Rdl enum
' values through SetValueRdlTypes. It then calls one builder per chart element and assembles their
' results. Each builder fills an Items array and, where the schema needs it, an ItemsElementName
' array paired with it by position. Every builder catches its own exceptions, logs them through
' the generator's ReportManager and returns whatever it had built so far.
Namespace Pelvera.ReportViewer.Manager.Designer
    ''' <summary>
    ''' Keeps only the cached chart names and enum values from GetChartProperties. Every list, every
    ''' 3D setting and the dataset name are read from the generator each time a builder runs, so the
    ''' output reflects the generator's state when GetChart is called, not when this object was
    ''' constructed.
    ''' </summary>
    Friend Class ChartRdlGenerator
#Region "Variable Declarations"
#Region "Report Generator Object"

        ''' <summary>
        ''' The generator passed to the constructor. Every builder reads its settings from it, and
        ''' every Catch block logs through its ReportManager. It therefore has to be non-Nothing
        ''' before any builder runs, or the error handler itself would fail.
        ''' </summary>
        Private obj_RvmReportGen As ReportDefinition.RdlGenerator

#End Region

#Region "Pelvera_General"
        ''' <summary>
        ''' Passed as the first argument of every WriteToLog call in this class, so log entries from
        ''' all builders carry the same source name next to the method name taken from reflection.
        ''' </summary>
        Private m_strClassName As String = "Pelvera RVM - ChartRdlGenerator"
        Private m_strErrorDescription As String = ""
#End Region
#Region "Chart Properties"
        ''' <summary>
        ''' These five strings are copied from the first entry of lstChartGeneralProperties by
        ''' GetChartProperties, and they keep their previous values when that list is empty. The
        ''' name becomes the chart's Name, the title feeds GetChartTitle, and the last three are
        ''' mapped onto the Rdl enum fields below.
        ''' </summary>
        Private m_strChartName As String = ""
        Private m_strChartTitle As String = ""
        Private m_strChartType As String = ""
        Private m_strChartPaletteType As String = ""
        Private m_strChartSubType As String = ""

        ''' <summary>
        ''' Set by SetValueRdlTypes and placed directly into the Items array in GetChart. They start
        ''' as Nothing. Type and subtype stay unchanged when the chart type name is empty or not
        ''' recognised. The palette is assigned on every SetValueRdlTypes call, whatever name it
        ''' receives.
        ''' </summary>
        Private m_objRdlChartType As Pelvera.ReportViewer.Manager.Rdl.ChartTypeType = Nothing
        Private m_objRdlChartSubType As Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype = Nothing
        Private m_objRdlChartPalette As Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette = Nothing

#End Region
#End Region

        ''' <summary>
        ''' Declares all the variables and properites that will be used in this class module
        ''' as well as defining the instance of this class module
        ''' </summary>
        ''' <remarks></remarks>
#Region "private Data declaration"
        ''' <summary>
        ''' Backing list for lstXYData. The field is declared Friend as well, so code in the same
        ''' assembly can read or replace it directly and bypass the property.
        ''' </summary>
        Friend m_lstXYData As System.Collections.Generic.List(Of ReportStructures.ChartDataParameters)

        ''' <summary>
        ''' Plain pass-through accessor: the getter returns the stored reference and the setter
        ''' replaces it, with no copying or validation.
        ''' </summary>
        Friend Property lstXYData() As System.Collections.Generic.List(Of ReportStructures.ChartDataParameters)
            Get
                Return m_lstXYData
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of ReportStructures.ChartDataParameters))
                m_lstXYData = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Only stores the generator; nothing is read from it here. Its lists and 3D settings can
        ''' still be filled after construction, as long as that happens before GetChart is called.
        ''' </summary>
        Public Sub New(ByVal reportGenerator As ReportDefinition.RdlGenerator)
            Try
                obj_RvmReportGen = reportGenerator
            Catch ex As Exception
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

        End Sub

#Region "GetChartProperties"

        ''' <summary>
        ''' Loads the chart's general settings from the first entry of lstChartGeneralProperties and
        ''' converts the type, subtype and palette names through SetValueRdlTypes. Returns True only
        ''' when that entry exists and no exception occurs. With an empty list it returns False and
        ''' leaves every chart field as it was. On an exception it shows a modal error MessageBox
        ''' and then logs, so this path needs a UI thread.
        ''' </summary>
        Private Function GetChartProperties() As Boolean
            Dim bRetVal As Boolean
            ' Declared here and reused by Catch ex below, which assigns the caught exception to
            ' this local instead of declaring a new variable. The other builders in this class
            ' follow the same pattern.
            Dim ex As Exception
            Try
                bRetVal = False
                ' Only index 0 is read, so any further entries in the list have no effect on the
                ' chart.
                If obj_RvmReportGen.lstChartGeneralProperties.Count > 0 Then
                    m_strChartName = obj_RvmReportGen.lstChartGeneralProperties(0).ChartName
                    m_strChartTitle = obj_RvmReportGen.lstChartGeneralProperties(0).ChartTitle
                    m_strChartType = obj_RvmReportGen.lstChartGeneralProperties(0).ChartTypeName
                    m_strChartSubType = obj_RvmReportGen.lstChartGeneralProperties(0).ChartSubTypeName
                    m_strChartPaletteType = obj_RvmReportGen.lstChartGeneralProperties(0).ChartPaletteTypeName

                    ' Runs after the five strings are assigned because it receives the type,
                    ' subtype and palette names just copied. Its own Boolean result is not used
                    ' here, and bRetVal becomes True even if the mapping logged an error.
                    SetValueRdlTypes(m_strChartType, m_strChartSubType, m_strChartPaletteType)

                    bRetVal = True
                End If
            Catch ex
                bRetVal = False
                ' MessageBox.Show blocks until the user dismisses the dialog, so the WriteToLog
                ' call on the next line runs only after that.
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return bRetVal
        End Function

        ''' <summary>
        ''' Maps the chart type, subtype and palette names onto Rdl enum values. Every comparison
        ''' passes True as the third argument of String.Compare, so case is ignored. A recognised
        ''' type always fixes a subtype as well: an unknown or empty subtype falls back to Plain, or
        ''' to HighLowClose for Stock. For example, ("BAR", "percentstacked", "") yields Bar,
        ''' PercentStacked and the Default palette. Returns True unless an exception occurs.
        ''' </summary>
        Private Function SetValueRdlTypes(ByVal strChartType As String, ByVal strChartSubType As String, ByVal strChartPalette As String) As Boolean
            Dim bRetVal As Boolean
            Try
                bRetVal = False
                ' The type chain has no final Else. An empty or unrecognised type such as "Radar"
                ' therefore skips it entirely, and m_objRdlChartType and m_objRdlChartSubType keep
                ' whatever the previous call or initialisation left in them.
                If strChartType <> "" Then
                    ' Column, Bar and Area accept the same three subtypes: Plain, Stacked and
                    ' PercentStacked. Each branch repeats that mapping on its own, so a new
                    ' subtype has to be added to all three branches.
                    If String.Compare(strChartType, "Column", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Column
                        If String.Compare(strChartSubType, "Plain", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        ElseIf String.Compare(strChartSubType, "Stacked", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Stacked
                        ElseIf String.Compare(strChartSubType, "PercentStacked", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.PercentStacked
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        End If
                    ElseIf String.Compare(strChartType, "Bar", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Bar
                        If String.Compare(strChartSubType, "Plain", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        ElseIf String.Compare(strChartSubType, "Stacked", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Stacked
                        ElseIf String.Compare(strChartSubType, "PercentStacked", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.PercentStacked
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        End If
                    ElseIf String.Compare(strChartType, "line", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Line
                        If String.Compare(strChartSubType, "Plain", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        ElseIf String.Compare(strChartSubType, "Smooth", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Smooth
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        End If
                    ElseIf String.Compare(strChartType, "Pie", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Pie
                        If String.Compare(strChartSubType, "Plain", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        ElseIf String.Compare(strChartSubType, "Exploded", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Exploded
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        End If
                    ElseIf String.Compare(strChartType, "Scatter", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Scatter
                        If String.Compare(strChartSubType, "Plain", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        ElseIf String.Compare(strChartSubType, "Line", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Line
                        ElseIf String.Compare(strChartSubType, "SmoothLine", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.SmoothLine
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        End If
                    ElseIf String.Compare(strChartType, "Bubble", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Bubble
                        If String.Compare(strChartSubType, "Plain", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        End If
                    ElseIf String.Compare(strChartType, "Area", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Area
                        If String.Compare(strChartSubType, "Plain", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        ElseIf String.Compare(strChartSubType, "Stacked", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Stacked
                        ElseIf String.Compare(strChartSubType, "PercentStacked", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.PercentStacked
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        End If
                    ElseIf String.Compare(strChartType, "Doughnut", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Doughnut
                        If String.Compare(strChartSubType, "Plain", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        ElseIf String.Compare(strChartSubType, "Exploded", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Exploded
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Plain
                        End If
                    ElseIf String.Compare(strChartType, "Stock", True) = 0 Then
                        m_objRdlChartType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeType.Stock
                        If String.Compare(strChartSubType, "HighLowClose", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.HighLowClose
                        ElseIf String.Compare(strChartSubType, "OpenHighLowClose", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.OpenHighLowClose
                        ElseIf String.Compare(strChartSubType, "Candlestick", True) = 0 Then
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.Candlestick
                        Else
                            m_objRdlChartSubType = Pelvera.ReportViewer.Manager.Rdl.ChartTypeSubtype.HighLowClose
                        End If
                    End If
                End If

                ' Palette names are matched against spellings with spaces or a hyphen, such as
                ' "Earth Tones", "Gray Scale" and "Semi-Transparent". "EarthTones" without the
                ' space does not match and gives Default. Empty and unknown names both give
                ' Default, so this block always assigns a palette.
                If strChartPalette <> "" Then
                    If String.Compare(strChartPalette, "Default", True) = 0 Then
                        m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.Default
                    ElseIf String.Compare(strChartPalette, "Earth Tones", True) = 0 Then
                        m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.EarthTones
                    ElseIf String.Compare(strChartPalette, "Excel", True) = 0 Then
                        m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.Excel
                    ElseIf String.Compare(strChartPalette, "Gray Scale", True) = 0 Then
                        m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.GrayScale
                    ElseIf String.Compare(strChartPalette, "Light", True) = 0 Then
                        m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.Light
                    ElseIf String.Compare(strChartPalette, "Pastel", True) = 0 Then
                        m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.Pastel
                    ElseIf String.Compare(strChartPalette, "Semi-Transparent", True) = 0 Then
                        m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.SemiTransparent
                    Else
                        m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.Default
                    End If
                Else
                    m_objRdlChartPalette = Pelvera.ReportViewer.Manager.Rdl.ChartTypePalette.Default
                End If

                bRetVal = True
            Catch ex As Exception
                bRetVal = False

                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return bRetVal
        End Function

#End Region

#Region "Chart"

        ''' <summary>
        ''' Entry point that assembles the complete chart. The geometry is fixed: 7in high, 6.875in
        ''' wide, 0.15in from the left and 0.25in from the top, with a PointWidth of 0. The dataset
        ''' name is taken from the generator unchanged. If an exception reaches the Catch, the
        ''' returned chart may have its Name set but no Items, because Items is assigned in a single
        ''' statement.
        ''' </summary>
        Friend Function GetChart() As Pelvera.ReportViewer.Manager.Rdl.ChartType
            Dim objChart As New Pelvera.ReportViewer.Manager.Rdl.ChartType
            ' The numbers become strings only when Items is built, where "in" is appended to each
            ' one. With a period as decimal separator, 7 becomes "7in", 6.875 becomes "6.875in",
            ' 0.15 becomes "0.15in" and 0.25 becomes "0.25in".
            Dim dblHeight As Double = 7
            Dim dblLeft As Double
            Dim uiPointWidth As UInteger
            Dim dblTop As Double
            Dim dblWidth As Double = 6.875
            dblLeft = 0.15
            uiPointWidth = 0
            dblTop = 0.25
            Dim ex As Exception
            Try
                ' Has to run first. The subtype, type and palette entries in the array below come
                ' from fields this call fills, and so does the title that GetChartTitle reads.
                ' With no general-properties entry it returns False, and the chart is built from
                ' whatever those fields already held.
                GetChartProperties()
                objChart.Name = m_strChartName
                ' An array initialiser evaluates its elements left to right, so the builders run
                ' in this order and GetLegend runs before GetChartTitle. Each value's position has
                ' to match its element name in ItemsElementName below. There are 19 of each, and
                ' moving, adding or removing an item in one array without the other would label
                ' values with the wrong element.
                objChart.Items = New Object() {GetLegend(),
                                               m_objRdlChartSubType,
                                               GetChartTitle(),
                                               CStr(dblHeight) & "in",
                                               GetCategoryAxis(),
                                               uiPointWidth,
                                               CStr(dblLeft) & "in",
                                               GetThreeDProperties(),
                                               obj_RvmReportGen.DatasetName,
                                               GetSeriesGroupings(),
                                               CStr(dblTop) & "in",
                                               GetPlotArea(),
                                               GetValueAxis(),
                                               m_objRdlChartType,
                                               CStr(dblWidth) & "in",
                                               GetCategoryGroupings(),
                                               m_objRdlChartPalette,
                                               GetChartData(),
                                               GetChartStyle()}
                ' Paired with Items by index. Legend labels GetLegend's result at position 0,
                ' Subtype labels the subtype enum at position 1, and so on up to Style, which
                ' labels GetChartStyle's result at position 18.
                objChart.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Legend,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Subtype,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Title,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Height,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.CategoryAxis,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.PointWidth,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Left,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.ThreeDProperties,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.DataSetName,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.SeriesGroupings,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Top,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.PlotArea,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.ValueAxis,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Type,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Width,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.CategoryGroupings,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Palette,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.ChartData,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType27.Style}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objChart
        End Function

        ''' <summary>
        ''' Wraps m_strChartTitle as the title's only item. That field starts empty and is refreshed
        ''' only by GetChartProperties, so calling this method on its own, without GetChart, gives a
        ''' stale or empty title. No ItemsElementName is set for the title.
        ''' </summary>
        Friend Function GetChartTitle() As Pelvera.ReportViewer.Manager.Rdl.TitleType
            Dim objTitle As New Pelvera.ReportViewer.Manager.Rdl.TitleType
            Dim ex As Exception
            Try
                objTitle.Items = New Object() {m_strChartTitle}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objTitle
        End Function

        ''' <summary>
        ''' Builds the 3D settings from the generator's Chart3D values. Numeric and Boolean values
        ''' are passed through unchanged, and the three name-based settings are mapped to enums,
        ''' ignoring case. Shading is always included. Projection mode and drawing style are
        ''' included only when their names are non-empty.
        ''' </summary>
        Friend Function GetThreeDProperties() As Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesType
            Dim objThreeD As New Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesType
            Dim objDrawingStyle As Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeDrawingStyle
            Dim objProjectionMode As Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeProjectionMode
            Dim objShading As Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeShading
            Dim ex As Exception
            Try
                ' Only "Orthographic" is mapped. Any other non-empty name, such as "Perspective",
                ' leaves objProjectionMode at the default value of an unassigned local. That
                ' default is still written below, because the include condition checks only for a
                ' non-empty name.
                If obj_RvmReportGen.Chart3DProjectionModeName <> "" AndAlso String.Compare(obj_RvmReportGen.Chart3DProjectionModeName, "Orthographic", True) = 0 Then
                    objProjectionMode = Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeProjectionMode.Orthographic
                End If

                ' An empty shading name gives None, and "Simple" and "Real" map directly. Any
                ' other non-empty name, such as "Smooth", leaves objShading at its default value,
                ' which is still placed in the Shading slot.
                If obj_RvmReportGen.Chart3DShadingName <> "" Then
                    If String.Compare(obj_RvmReportGen.Chart3DShadingName, "Simple", True) = 0 Then
                        objShading = Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeShading.Simple
                    ElseIf String.Compare(obj_RvmReportGen.Chart3DShadingName, "Real", True) = 0 Then
                        objShading = Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeShading.Real
                    End If
                Else
                    objShading = Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeShading.None
                End If

                ' Unlike shading, an empty drawing-style name assigns nothing here. In that case
                ' the array below puts Nothing in the drawing-style slot instead of
                ' objDrawingStyle.
                If obj_RvmReportGen.Chart3DDrawingStyleName <> "" Then
                    If String.Compare(obj_RvmReportGen.Chart3DDrawingStyleName, "Cylinder", True) = 0 Then
                        objDrawingStyle = Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeDrawingStyle.Cylinder
                    ElseIf String.Compare(obj_RvmReportGen.Chart3DDrawingStyleName, "Cube", True) = 0 Then
                        objDrawingStyle = Pelvera.ReportViewer.Manager.Rdl.ThreeDPropertiesTypeDrawingStyle.Cube
                    End If
                End If

                ' Nine items, paired with the nine element names below. IIf is an ordinary
                ' function: both of its branches are evaluated before it chooses, and it returns
                ' Object. For an empty projection-mode or drawing-style name, that slot therefore
                ' holds Nothing rather than an enum value.
                objThreeD.Items = New Object() {obj_RvmReportGen.IsChartThreeDEffectEnabled,
                                                obj_RvmReportGen.Chart3DRotationAngle,
                                                obj_RvmReportGen.Chart3DPerspectivePercentage,
                                                obj_RvmReportGen.Chart3DInclinationAngle,
                                                objShading,
                                                obj_RvmReportGen.Chart3DWallThicknessPercentage,
                                                obj_RvmReportGen.IsChart3DClustered,
                                                IIf(obj_RvmReportGen.Chart3DProjectionModeName <> "", objProjectionMode, Nothing),
                                                IIf(obj_RvmReportGen.Chart3DDrawingStyleName <> "", objDrawingStyle, Nothing)}
                ' The last two entries repeat the conditions used for the last two items, so each
                ' Nothing item sits next to a matching placeholder name. When a condition is
                ' false, CType(Nothing, ItemsChoiceType26) produces that type's default value
                ' rather than ProjectionMode or DrawingStyle.
                objThreeD.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.Enabled,
                                                                                                      Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.Rotation,
                                                                                                      Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.Perspective,
                                                                                                      Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.Inclination,
                                                                                                      Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.Shading,
                                                                                                      Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.WallThickness,
                                                                                                      Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.Clustered,
                                                                                                      CType(IIf(obj_RvmReportGen.Chart3DProjectionModeName <> "", Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.ProjectionMode, Nothing), Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26),
                                                                                                      CType(IIf(obj_RvmReportGen.Chart3DDrawingStyleName <> "", Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26.DrawingStyle, Nothing), Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType26)}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objThreeD
        End Function

        ''' <summary>
        ''' The chart's style has a single entry: a fixed "White" background labelled
        ''' BackgroundColor. A different background has to be changed here; it is not read from the
        ''' generator.
        ''' </summary>
        Friend Function GetChartStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim objStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim ex As Exception
            Try
                objStyle.Items = New Object() {"White"}
                objStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BackgroundColor}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStyle
        End Function

#End Region

#Region "Legend"

        ''' <summary>
        ''' Builds the legend from the first entry of lstChartLegendProperties. With no entry, the
        ''' legend is hidden, positioned BottomCenter and laid out as Row. Position and layout names
        ''' are compared ignoring case, and an unknown name gets the same defaults: "Middle" gives
        ''' BottomCenter and "Grid" gives Row.
        ''' </summary>
        Friend Function GetLegend() As Pelvera.ReportViewer.Manager.Rdl.LegendType
            Dim objLegend As New Pelvera.ReportViewer.Manager.Rdl.LegendType
            ' These are the defaults used when the legend list is empty. strPosition and strLayout
            ' then stay empty strings, which match none of the names below and reach the Else
            ' branches.
            Dim bVisible As Boolean = False
            Dim objLayout As Pelvera.ReportViewer.Manager.Rdl.LegendTypeLayout
            Dim strLayout As String
            Dim objPosition As Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition
            Dim strPosition As String = ""
            strLayout = ""
            Dim ex As Exception
            Try
                ' Only index 0 is read, so a second legend entry in the list has no effect.
                If obj_RvmReportGen.lstChartLegendProperties.Count > 0 Then
                    bVisible = obj_RvmReportGen.lstChartLegendProperties(0).IsLegendVisible
                    strPosition = obj_RvmReportGen.lstChartLegendProperties(0).LegendPositionName
                    strLayout = obj_RvmReportGen.lstChartLegendProperties(0).LegendLayoutName
                End If

                ' Twelve positions are recognised, three along each of the top, left, right and
                ' bottom edges. The name lists the edge first, so "TopLeft" and "LeftTop" are
                ' distinct positions.
                If String.Compare(strPosition, "TopLeft", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.TopLeft
                ElseIf String.Compare(strPosition, "TopCenter", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.TopCenter
                ElseIf String.Compare(strPosition, "TopRight", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.TopRight
                ElseIf String.Compare(strPosition, "LeftTop", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.LeftTop
                ElseIf String.Compare(strPosition, "LeftCenter", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.LeftCenter
                ElseIf String.Compare(strPosition, "LeftBottom", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.LeftBottom
                ElseIf String.Compare(strPosition, "RightTop", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.RightTop
                ElseIf String.Compare(strPosition, "RightCenter", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.RightCenter
                ElseIf String.Compare(strPosition, "RightBottom", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.RightBottom
                ElseIf String.Compare(strPosition, "BottomLeft", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.BottomLeft
                ElseIf String.Compare(strPosition, "BottomCenter", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.BottomCenter
                ElseIf String.Compare(strPosition, "BottomRight", True) = 0 Then
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.BottomRight
                Else
                    objPosition = Pelvera.ReportViewer.Manager.Rdl.LegendTypePosition.BottomCenter
                End If

                ' "Table", "Row" and "Column" are recognised, and any other layout name, including
                ' an empty one, gives Row. A layout of "Column" here is unrelated to the Column
                ' chart type.
                If String.Compare(strLayout, "Table", True) = 0 Then
                    objLayout = Pelvera.ReportViewer.Manager.Rdl.LegendTypeLayout.Table
                ElseIf String.Compare(strLayout, "Row", True) = 0 Then
                    objLayout = Pelvera.ReportViewer.Manager.Rdl.LegendTypeLayout.Row
                ElseIf String.Compare(strLayout, "Column", True) = 0 Then
                    objLayout = Pelvera.ReportViewer.Manager.Rdl.LegendTypeLayout.Column
                Else
                    objLayout = Pelvera.ReportViewer.Manager.Rdl.LegendTypeLayout.Row
                End If

                ' Four values, paired by position with the four element names on the next line.
                ' Visibility comes first, then the style from GetLegendStyle, then position and
                ' layout.
                objLegend.Items = New Object() {bVisible, GetLegendStyle(), objPosition, objLayout}
                objLegend.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType24() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType24.Visible,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType24.Style,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType24.Position,
                                                                                                     Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType24.Layout}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objLegend
        End Function

        ''' <summary>
        ''' The legend's style has only a border-style entry. It sets no background or font, unlike
        ''' the plot area's style, which also sets a background colour.
        ''' </summary>
        Friend Function GetLegendStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim objStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim ex As Exception
            Try
                objStyle.Items = New Object() {GetLegendBorderStyle()}
                objStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStyle
        End Function

        ''' <summary>
        ''' The single value "Solid" is labelled with the Default choice of ItemsChoiceType3. The
        ''' plot area and all four gridline builders create an identical object, each as its own new
        ''' instance.
        ''' </summary>
        Friend Function GetLegendBorderStyle() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim objBorderStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim ex As Exception
            Try
                objBorderStyle.Items = New Object() {"Solid"}
                objBorderStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objBorderStyle
        End Function

#End Region

#Region "Plot Area"

        ''' <summary>
        ''' The plot area's only item is the style from GetPlotAreaStyle. Items is set without
        ''' ItemsElementName here, so the item carries no separate element label.
        ''' </summary>
        Friend Function GetPlotArea() As Pelvera.ReportViewer.Manager.Rdl.PlotAreaType
            Dim objPlotArea As New Pelvera.ReportViewer.Manager.Rdl.PlotAreaType
            Dim ex As Exception
            Try
                objPlotArea.Items = New Object() {GetPlotAreaStyle()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objPlotArea
        End Function

        ''' <summary>
        ''' A solid border and a "LightGrey" background, in that order. The order matches the
        ''' BorderStyle and BackgroundColor names in the paired array, so the two have to move
        ''' together.
        ''' </summary>
        Friend Function GetPlotAreaStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim objStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim ex As Exception
            Try
                objStyle.Items = New Object() {GetPlotAreaBorderStyle(), "LightGrey"}
                objStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle,
                                                                                                   Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BackgroundColor}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStyle
        End Function

        ''' <summary>
        ''' Builds the same solid-border object as GetLegendBorderStyle, but separately, so changing
        ''' one style does not affect the other.
        ''' </summary>
        Friend Function GetPlotAreaBorderStyle() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim objBorderStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim ex As Exception
            Try
                objBorderStyle.Items = New Object() {"Solid"}
                objBorderStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objBorderStyle
        End Function

#End Region

#Region "Series Groupings"

        ''' <summary>
        ''' Always holds exactly one series grouping, and that grouping holds one static series. The
        ''' number of series therefore depends only on the data-value list used by GetStaticSeries.
        ''' </summary>
        Friend Function GetSeriesGroupings() As Pelvera.ReportViewer.Manager.Rdl.SeriesGroupingsType
            Dim objSeriesGroupings As New Pelvera.ReportViewer.Manager.Rdl.SeriesGroupingsType
            Dim ex As Exception
            Try
                objSeriesGroupings.SeriesGrouping = New Pelvera.ReportViewer.Manager.Rdl.SeriesGroupingType() {GetSeriesGrouping()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objSeriesGroupings
        End Function

        ''' <summary>
        ''' Wraps the single static series from GetStaticSeries. No dynamic series grouping is built
        ''' anywhere in this class, so the series do not come from a dataset field.
        ''' </summary>
        Friend Function GetSeriesGrouping() As Pelvera.ReportViewer.Manager.Rdl.SeriesGroupingType
            Dim objSeriesGrouping As New Pelvera.ReportViewer.Manager.Rdl.SeriesGroupingType
            Dim ex As Exception
            Try
                objSeriesGrouping.Items = New Pelvera.ReportViewer.Manager.Rdl.StaticSeriesType() {GetStaticSeries()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objSeriesGrouping
        End Function

        ''' <summary>
        ''' Creates one static member per entry of lstChartDataValueProperties, in list order, each
        ''' labelled with that entry's StaticSeriesLabelName. GetChartData walks the same list, so
        ''' static member i and chart series i describe the same data value, and reordering the list
        ''' reorders both together.
        ''' </summary>
        Friend Function GetStaticSeries() As Pelvera.ReportViewer.Manager.Rdl.StaticSeriesType
            Dim objStaticSeries As New Pelvera.ReportViewer.Manager.Rdl.StaticSeriesType
            Dim intIndex As Integer
            Dim ex As Exception
            Try
                objStaticSeries.StaticMember = New Pelvera.ReportViewer.Manager.Rdl.StaticMemberType(obj_RvmReportGen.lstChartDataValueProperties.Count) {}
                For intIndex = 0 To obj_RvmReportGen.lstChartDataValueProperties.Count - 1
                    ' GetStaticMember catches its own exceptions, so a failure there still fills
                    ' this slot with an empty member and the loop continues. An exception while
                    ' reading the list entry itself ends the loop, and the Catch below handles it.
                    objStaticSeries.StaticMember(intIndex) = GetStaticMember(obj_RvmReportGen.lstChartDataValueProperties(intIndex).StaticSeriesLabelName)
                Next
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStaticSeries
        End Function

        ''' <summary>
        ''' The label string is the member's only item and is stored exactly as it is in
        ''' StaticSeriesLabelName.
        ''' </summary>
        Friend Function GetStaticMember(ByVal strLabel As String) As Pelvera.ReportViewer.Manager.Rdl.StaticMemberType
            Dim objStaticMember As New Pelvera.ReportViewer.Manager.Rdl.StaticMemberType
            Dim ex As Exception
            Try
                objStaticMember.Items = New String() {strLabel}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStaticMember
        End Function

#End Region

#Region "Category Groupings"

        ''' <summary>
        ''' Creates one category grouping per entry of lstChartCategoryProperties, in list order.
        ''' Each entry supplies a group name, a label expression and a group expression, which pass
        ''' unchanged down through GetCategoryGrouping, GetDynamicCategories and GetGrouping.
        ''' </summary>
        Friend Function GetCategoryGroupings() As Pelvera.ReportViewer.Manager.Rdl.CategoryGroupingsType
            Dim objCategoryGroupings As New Pelvera.ReportViewer.Manager.Rdl.CategoryGroupingsType
            Dim intIndex As Integer
            Dim ex As Exception
            Try
                objCategoryGroupings.CategoryGrouping = New Pelvera.ReportViewer.Manager.Rdl.CategoryGroupingType(obj_RvmReportGen.lstChartCategoryProperties.Count) {}
                For intIndex = 0 To obj_RvmReportGen.lstChartCategoryProperties.Count - 1
                    ' Argument order matters. GetCategoryGrouping expects the group name, then the
                    ' label expression, then the group expression. All three are strings, so
                    ' swapping the two expressions would still compile and would quietly group by
                    ' the label instead.
                    objCategoryGroupings.CategoryGrouping(intIndex) = GetCategoryGrouping(obj_RvmReportGen.lstChartCategoryProperties(intIndex).CategoryGroupName, obj_RvmReportGen.lstChartCategoryProperties(intIndex).CategoryLabelInternalExpressionName, obj_RvmReportGen.lstChartCategoryProperties(intIndex).CategoryGroupInternalExpressionName)
                Next
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objCategoryGroupings
        End Function

        ''' <summary>
        ''' Wraps a single DynamicCategories object. Each category grouping therefore has exactly
        ''' one dynamic grouping and no static categories.
        ''' </summary>
        Friend Function GetCategoryGrouping(ByVal strGroupName As String, ByVal strLabelExpression As String, ByVal strGroupExpression As String) As Pelvera.ReportViewer.Manager.Rdl.CategoryGroupingType
            Dim objCategoryGrouping As New Pelvera.ReportViewer.Manager.Rdl.CategoryGroupingType
            Dim ex As Exception
            Try
                objCategoryGrouping.Items = New Pelvera.ReportViewer.Manager.Rdl.DynamicCategoriesType() {GetDynamicCategories(strGroupName, strLabelExpression, strGroupExpression)}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objCategoryGrouping
        End Function

        ''' <summary>
        ''' The grouping goes first and the label expression second. The label expression is stored
        ''' exactly as received, without being checked or rewritten.
        ''' </summary>
        Friend Function GetDynamicCategories(ByVal strGroupName As String, ByVal strLabelExpression As String, ByVal strGroupExpression As String) As Pelvera.ReportViewer.Manager.Rdl.DynamicCategoriesType
            Dim objDynamicCategories As New Pelvera.ReportViewer.Manager.Rdl.DynamicCategoriesType
            Dim ex As Exception
            Try
                objDynamicCategories.Items = New Object() {GetGrouping(strGroupName, strGroupExpression), strLabelExpression}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objDynamicCategories
        End Function

        ''' <summary>
        ''' The grouping's Name is the category group name, and its only child is the
        ''' group-expression list, labelled GroupExpressions in the paired array. If two category
        ''' entries share a group name, both groupings get the same Name.
        ''' </summary>
        Friend Function GetGrouping(ByVal strGroupName As String, ByVal strGroupExpression As String) As Pelvera.ReportViewer.Manager.Rdl.GroupingType
            Dim objGrouping As New Pelvera.ReportViewer.Manager.Rdl.GroupingType
            Dim ex As Exception
            Try
                objGrouping.Name = strGroupName
                objGrouping.Items = New Pelvera.ReportViewer.Manager.Rdl.GroupExpressionsType() {GetGroupExpressions(strGroupName, strGroupExpression)}
                objGrouping.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType17() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType17.GroupExpressions}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objGrouping
        End Function

        ''' <summary>
        ''' Produces a one-element GroupExpression array, so each category grouping groups on
        ''' exactly one expression, stored exactly as received.
        ''' </summary>
        Friend Function GetGroupExpressions(ByVal strGroupName As String, ByVal strGroupExpression As String) As Pelvera.ReportViewer.Manager.Rdl.GroupExpressionsType
            Dim objGroupExpressions As New Pelvera.ReportViewer.Manager.Rdl.GroupExpressionsType
            Dim ex As Exception
            Try
                objGroupExpressions.GroupExpression = New String() {strGroupExpression}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objGroupExpressions
        End Function

#End Region

#Region "Category Axis"

        ''' <summary>
        ''' The category axis has one item, the AxisType built by GetCategoryAxisType. Its Catch
        ''' also handles exceptions raised directly in that method's body.
        ''' </summary>
        Friend Function GetCategoryAxis() As Pelvera.ReportViewer.Manager.Rdl.CategoryAxisType
            Dim objCategoryAxis As New Pelvera.ReportViewer.Manager.Rdl.CategoryAxisType
            Dim ex As Exception
            Try
                objCategoryAxis.Items = New Object() {GetCategoryAxisType()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objCategoryAxis
        End Function

        ''' <summary>
        ''' Has no Try block, so an exception raised in this body is logged by GetCategoryAxis under
        ''' that method's name. The axis gets an empty title, major and minor gridlines with solid
        ''' borders, outside tick marks, a minimum of "0" and Visible True. That makes six items,
        ''' paired by position with six element names.
        ''' </summary>
        Friend Function GetCategoryAxisType() As Pelvera.ReportViewer.Manager.Rdl.AxisType
            Dim objAxis As New Pelvera.ReportViewer.Manager.Rdl.AxisType
            Dim bVisible As Boolean = True
            objAxis.Items = New Object() {GetCategoryAxisTitle(), GetCategoryAxisMajorGridLines(), GetCategoryAxisMinorGridLines(), GetCategoryAxisMajorTickMarks(), "0", bVisible}
            objAxis.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.Title,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.MajorGridLines,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.MinorGridLines,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.MajorTickMarks,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.Min,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.Visible}
            Return objAxis
        End Function

        ''' <summary>
        ''' The caption is an empty string; this is the place to set a category-axis label, because
        ''' nothing in the generator is read here.
        ''' </summary>
        Friend Function GetCategoryAxisTitle() As Pelvera.ReportViewer.Manager.Rdl.TitleType
            Dim objTitle As New Pelvera.ReportViewer.Manager.Rdl.TitleType
            Dim ex As Exception
            Try
                objTitle.Items = New Object() {""}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objTitle
        End Function

        ''' <summary>
        ''' Returns a constant, so unlike the other builders it has no error handling.
        ''' </summary>
        Friend Function GetCategoryAxisMajorTickMarks() As Pelvera.ReportViewer.Manager.Rdl.AxisTypeMajorTickMarks
            Return Pelvera.ReportViewer.Manager.Rdl.AxisTypeMajorTickMarks.Outside
        End Function

        ''' <summary>
        ''' The minor gridlines hold a style whose only entry is a solid border. The major gridlines
        ''' are built the same way through a separate chain of three methods.
        ''' </summary>
        Friend Function GetCategoryAxisMinorGridLines() As Pelvera.ReportViewer.Manager.Rdl.MinorGridLinesType
            Dim objMinorGridLines As New Pelvera.ReportViewer.Manager.Rdl.MinorGridLinesType
            Dim ex As Exception
            Try
                objMinorGridLines.Items = New Object() {GetCategoryAxisMinorGridLinesStyle()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objMinorGridLines
        End Function

        Friend Function GetCategoryAxisMinorGridLinesStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim objStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim ex As Exception
            Try
                objStyle.Items = New Object() {GetCategoryAxisMinorGridLinesBorderStyle()}
                objStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStyle
        End Function

        Friend Function GetCategoryAxisMinorGridLinesBorderStyle() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim objBorderStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim ex As Exception
            Try
                objBorderStyle.Items = New Object() {"Solid"}
                objBorderStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objBorderStyle
        End Function

        Friend Function GetCategoryAxisMajorGridLinesBorderStyle() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim objBorderStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim ex As Exception
            Try
                objBorderStyle.Items = New Object() {"Solid"}
                objBorderStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objBorderStyle
        End Function

        Friend Function GetCategoryAxisMajorGridLinesStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim objStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim ex As Exception
            Try
                objStyle.Items = New Object() {GetCategoryAxisMajorGridLinesBorderStyle()}
                objStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStyle
        End Function

        ''' <summary>
        ''' Top of the chain GetCategoryAxisMajorGridLines, then GetCategoryAxisMajorGridLinesStyle,
        ''' then GetCategoryAxisMajorGridLinesBorderStyle. Each level catches and logs its own
        ''' exceptions, so a failure deep in the chain gives a sparser object instead of
        ''' propagating.
        ''' </summary>
        Friend Function GetCategoryAxisMajorGridLines() As Pelvera.ReportViewer.Manager.Rdl.MajorGridLinesType
            Dim objMajorGridLines As New Pelvera.ReportViewer.Manager.Rdl.MajorGridLinesType
            Dim ex As Exception
            Try
                objMajorGridLines.Items = New Object() {GetCategoryAxisMajorGridLinesStyle()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objMajorGridLines
        End Function

#End Region

#Region "Value Axis"

        ''' <summary>
        ''' The value axis has one item, the AxisType built by GetValueAxisType, whose body has no
        ''' Try of its own and relies on this Catch.
        ''' </summary>
        Friend Function GetValueAxis() As Pelvera.ReportViewer.Manager.Rdl.ValueAxisType
            Dim objValueAxis As New Pelvera.ReportViewer.Manager.Rdl.ValueAxisType
            Dim ex As Exception
            Try
                objValueAxis.Items = New Object() {GetValueAxisType()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objValueAxis
        End Function

        ''' <summary>
        ''' Like GetCategoryAxisType, but with eight items instead of six. Margin (True) sits at
        ''' index 5 between Min and Visible, and Scalar (True) sits at index 7 after Visible. Both
        ''' positions match ItemsElementName, so inserting another entry means shifting both arrays
        ''' in step.
        ''' </summary>
        Friend Function GetValueAxisType() As Pelvera.ReportViewer.Manager.Rdl.AxisType
            Dim objAxis As New Pelvera.ReportViewer.Manager.Rdl.AxisType
            Dim bMargin, bScalar As Boolean
            Dim bVisible As Boolean = True
            bMargin = True
            bScalar = True
            objAxis.Items = New Object() {GetValueAxisTitle(), GetValueAxisMajorGridLines(), GetValueAxisMinorGridLines(), GetValueAxisMajorTickMarks(), "0", bMargin, bVisible, bScalar}
            objAxis.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.Title,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.MajorGridLines,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.MinorGridLines,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.MajorTickMarks,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.Min,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.Margin,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.Visible,
                                                                                               Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType25.Scalar}
            Return objAxis
        End Function

        ''' <summary>
        ''' The value axis also gets an empty caption. It is set independently of the category-axis
        ''' title, so one axis can be labelled without changing the other.
        ''' </summary>
        Friend Function GetValueAxisTitle() As Pelvera.ReportViewer.Manager.Rdl.TitleType
            Dim objTitle As New Pelvera.ReportViewer.Manager.Rdl.TitleType
            Dim ex As Exception
            Try
                objTitle.Items = New Object() {""}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objTitle
        End Function

        ''' <summary>
        ''' Returns a constant, matching the category axis, so both axes use outside major tick
        ''' marks.
        ''' </summary>
        Friend Function GetValueAxisMajorTickMarks() As Pelvera.ReportViewer.Manager.Rdl.AxisTypeMajorTickMarks
            Return Pelvera.ReportViewer.Manager.Rdl.AxisTypeMajorTickMarks.Outside
        End Function

        ''' <summary>
        ''' Minor gridlines for the value axis. The chain of methods mirrors the category axis, so a
        ''' border change has to be made in both places.
        ''' </summary>
        Friend Function GetValueAxisMinorGridLines() As Pelvera.ReportViewer.Manager.Rdl.MinorGridLinesType
            Dim objMinorGridLines As New Pelvera.ReportViewer.Manager.Rdl.MinorGridLinesType
            Dim ex As Exception
            Try
                objMinorGridLines.Items = New Object() {GetValueAxisMinorGridLinesStyle()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objMinorGridLines
        End Function

        Friend Function GetValueAxisMinorGridLinesStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim objStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim ex As Exception
            Try
                objStyle.Items = New Object() {GetValueAxisMinorGridLinesBorderStyle()}
                objStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStyle
        End Function

        Friend Function GetValueAxisMinorGridLinesBorderStyle() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim objBorderStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim ex As Exception
            Try
                objBorderStyle.Items = New Object() {"Solid"}
                objBorderStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objBorderStyle
        End Function

        ''' <summary>
        ''' Builds the same "Solid" Default border as the other border builders, as a separate
        ''' instance for the value axis's major gridlines.
        ''' </summary>
        Friend Function GetValueAxisMajorGridLinesBorderStyle() As Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim objBorderStyle As New Pelvera.ReportViewer.Manager.Rdl.BorderColorStyleWidthType
            Dim ex As Exception
            Try
                objBorderStyle.Items = New Object() {"Solid"}
                objBorderStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType3.Default}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objBorderStyle
        End Function

        Friend Function GetValueAxisMajorGridLinesStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim objStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim ex As Exception
            Try
                objStyle.Items = New Object() {GetValueAxisMajorGridLinesBorderStyle()}
                objStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.BorderStyle}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStyle
        End Function

        ''' <summary>
        ''' Top of the value axis's major-gridline chain. Each level logs its own failures rather
        ''' than passing them up.
        ''' </summary>
        Friend Function GetValueAxisMajorGridLines() As Pelvera.ReportViewer.Manager.Rdl.MajorGridLinesType
            Dim objMajorGridLines As New Pelvera.ReportViewer.Manager.Rdl.MajorGridLinesType
            Dim ex As Exception
            Try
                objMajorGridLines.Items = New Object() {GetValueAxisMajorGridLinesStyle()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objMajorGridLines
        End Function

#End Region

#Region "Chart Data"

        ''' <summary>
        ''' Creates one chart series per entry of lstChartDataValueProperties, in the same order as
        ''' the static members from GetStaticSeries. The loop index is passed down so that
        ''' GetDataLabel can read the matching entry of lstChartDataLabelProperties. When that label
        ''' list is non-empty, it needs at least as many entries as the data-value list.
        ''' </summary>
        Friend Function GetChartData() As Pelvera.ReportViewer.Manager.Rdl.ChartDataType
            Dim objChartData As New Pelvera.ReportViewer.Manager.Rdl.ChartDataType
            Dim intIndex As Integer
            Dim ex As Exception
            Try
                objChartData.ChartSeries = New Pelvera.ReportViewer.Manager.Rdl.ChartSeriesType(obj_RvmReportGen.lstChartDataValueProperties.Count) {}
                For intIndex = 0 To obj_RvmReportGen.lstChartDataValueProperties.Count - 1
                    ' Each series receives the entry's DataValueInternalExpressionName as its
                    ' value expression, unchanged. The index passed alongside it ties series i to
                    ' label entry i.
                    objChartData.ChartSeries(intIndex) = GetChartSeries(intIndex, obj_RvmReportGen.lstChartDataValueProperties(intIndex).DataValueInternalExpressionName)
                Next
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objChartData
        End Function

        ''' <summary>
        ''' Each series holds a single DataPoints collection built by GetDataPoints. The series
        ''' index and the value expression pass through unchanged.
        ''' </summary>
        Friend Function GetChartSeries(ByVal intSeriesIndex As Integer, ByVal strValueExpression As String) As Pelvera.ReportViewer.Manager.Rdl.ChartSeriesType
            Dim objChartSeries As New Pelvera.ReportViewer.Manager.Rdl.ChartSeriesType
            Dim ex As Exception
            Try
                objChartSeries.Items = New Pelvera.ReportViewer.Manager.Rdl.DataPointsType() {GetDataPoints(intSeriesIndex, strValueExpression)}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objChartSeries
        End Function

        ''' <summary>
        ''' Wraps exactly one data point. Label, marker and value are therefore defined once per
        ''' series, not per category.
        ''' </summary>
        Friend Function GetDataPoints(ByVal intSeriesIndex As Integer, ByVal strValueExpression As String) As Pelvera.ReportViewer.Manager.Rdl.DataPointsType
            Dim objDataPoints As New Pelvera.ReportViewer.Manager.Rdl.DataPointsType
            Dim ex As Exception
            Try
                objDataPoints.DataPoint = New Pelvera.ReportViewer.Manager.Rdl.DataPointType() {GetDataPoint(intSeriesIndex, strValueExpression)}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objDataPoints
        End Function

        ''' <summary>
        ''' Items are the data values, then the data label, then the marker. No ItemsElementName is
        ''' set, so the item types alone distinguish these three entries.
        ''' </summary>
        Friend Function GetDataPoint(ByVal intSeriesIndex As Integer, ByVal strValueExpression As String) As Pelvera.ReportViewer.Manager.Rdl.DataPointType
            Dim objDataPoint As New Pelvera.ReportViewer.Manager.Rdl.DataPointType
            Dim ex As Exception
            Try
                objDataPoint.Items = New Object() {GetDataValues(strValueExpression), GetDataLabel(intSeriesIndex), GetMarker()}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objDataPoint
        End Function

        ''' <summary>
        ''' One DataValue per point, so each series carries a single value expression.
        ''' </summary>
        Friend Function GetDataValues(ByVal strValueExpression As String) As Pelvera.ReportViewer.Manager.Rdl.DataValuesType
            Dim objDataValues As New Pelvera.ReportViewer.Manager.Rdl.DataValuesType
            Dim ex As Exception
            Try
                objDataValues.DataValue = New Pelvera.ReportViewer.Manager.Rdl.DataValueType() {GetDataValue(strValueExpression)}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objDataValues
        End Function

        ''' <summary>
        ''' The expression string is labelled Value in the paired array and is stored exactly as
        ''' received.
        ''' </summary>
        Friend Function GetDataValue(ByVal strValueExpression As String) As Pelvera.ReportViewer.Manager.Rdl.DataValueType
            Dim objDataValue As New Pelvera.ReportViewer.Manager.Rdl.DataValueType
            Dim ex As Exception
            Try
                objDataValue.Items = New String() {strValueExpression}
                objDataValue.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType22() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType22.Value}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objDataValue
        End Function

        ''' <summary>
        ''' Builds the label for the series at intSeriesIndex from the matching entry of
        ''' lstChartDataLabelProperties. If that list is empty, the label holds a single Nothing
        ''' item. If the index is past the end of a non-empty list, the lookup throws, and the Catch
        ''' shows a MessageBox, logs the error and returns the label without Items.
        ''' </summary>
        Friend Function GetDataLabel(ByVal intSeriesIndex As Integer) As Pelvera.ReportViewer.Manager.Rdl.DataLabelType
            Dim objPosition As Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition
            Dim strFormatCode, strPosition, strRotation, strValueExpression As String
            Dim objDataLabel As New Pelvera.ReportViewer.Manager.Rdl.DataLabelType
            strValueExpression = ""
            strRotation = ""
            strPosition = ""
            strFormatCode = ""
            Dim bAutoPosition, bVisible As Boolean
            Dim ex As Exception
            Try
                ' An empty label list sends every series to the Else branch, so no series gets a
                ' label, even when other lists are populated.
                If obj_RvmReportGen.lstChartDataLabelProperties.Count > 0 Then
                    bVisible = obj_RvmReportGen.lstChartDataLabelProperties(intSeriesIndex).IsDataLabelVisible
                    strValueExpression = obj_RvmReportGen.lstChartDataLabelProperties(intSeriesIndex).DataLabelValueInternalExpressionName
                    ' Rotation is converted to text with ToString, so a rotation of 45 becomes
                    ' "45".
                    strRotation = obj_RvmReportGen.lstChartDataLabelProperties(intSeriesIndex).DataLabelRotation.ToString()
                    strPosition = obj_RvmReportGen.lstChartDataLabelProperties(intSeriesIndex).DataLabelPosition
                    strFormatCode = obj_RvmReportGen.lstChartDataLabelProperties(intSeriesIndex).DataLabelFormatCode
                    bAutoPosition = obj_RvmReportGen.lstChartDataLabelProperties(intSeriesIndex).IsDataLabelAutoPositionable

                    ' Nine positions are recognised. An unmatched name such as "Middle" leaves
                    ' objPosition at its default value. That value reaches the output only when
                    ' automatic positioning is off.
                    If String.Compare(strPosition, "TopLeft", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.TopLeft
                    ElseIf String.Compare(strPosition, "Top", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.Top
                    ElseIf String.Compare(strPosition, "TopRight", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.TopRight
                    ElseIf String.Compare(strPosition, "BottomLeft", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.BottomLeft
                    ElseIf String.Compare(strPosition, "Bottom", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.Bottom
                    ElseIf String.Compare(strPosition, "BottomRight", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.BottomRight
                    ElseIf String.Compare(strPosition, "Left", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.Left
                    ElseIf String.Compare(strPosition, "Center", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.Center
                    ElseIf String.Compare(strPosition, "Right", True) = 0 Then
                        objPosition = Pelvera.ReportViewer.Manager.Rdl.DataLabelTypePosition.Right
                    End If

                    ' When bAutoPosition is True, the position slot becomes Nothing, and when the
                    ' format code is empty, the style slot does. IIf evaluates both branches, so
                    ' GetDataLabelStyle runs even for an empty format code and its result is
                    ' discarded. For example, Visible True, AutoPosition False, position "top",
                    ' rotation 45 and format "N2" give {True, value expression, Top, "45", style
                    ' with Format "N2"}.
                    objDataLabel.Items = New Object() {bVisible,
                                                       strValueExpression,
                                                       IIf(Not bAutoPosition, objPosition, Nothing),
                                                       strRotation,
                                                       IIf(strFormatCode <> "", GetDataLabelStyle(strFormatCode), Nothing)}
                    ' Uses the same two conditions as the items above. Each Nothing slot is
                    ' therefore paired with the default value of ItemsChoiceType23 instead of
                    ' Position or Style, and the array keeps five entries either way.
                    objDataLabel.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23.Visible,
                                                                                                            Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23.Value,
                                                                                                            CType(IIf(Not bAutoPosition, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23.Position, Nothing), Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23),
                                                                                                            Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23.Rotation,
                                                                                                            CType(IIf(strFormatCode <> "", Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23.Style, Nothing), Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23)}
                Else
                    ' With no label settings at all, the label holds one Nothing item labelled
                    ' Item, rather than an empty array.
                    objDataLabel.Items = New Object() {Nothing}
                    objDataLabel.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType23.Item}
                End If
            Catch ex
                ' Like GetChartProperties, this shows the error in a modal MessageBox before
                ' logging it. A bad series index can therefore interrupt GetChart once for each
                ' series affected.
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objDataLabel
        End Function

        ''' <summary>
        ''' The format code is the label style's only entry and is labelled Format. It is stored as
        ''' received, for example "N2" or "P0".
        ''' </summary>
        Friend Function GetDataLabelStyle(ByVal strFormatCode As String) As Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim objStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType
            Dim ex As Exception
            Try
                objStyle.Items = New Object() {strFormatCode}
                objStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.Format}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objStyle
        End Function

        ''' <summary>
        ''' Every data point gets the same marker item, the string "6pt". Nothing in the generator
        ''' changes it, so different series cannot have different markers.
        ''' </summary>
        Friend Function GetMarker() As Pelvera.ReportViewer.Manager.Rdl.MarkerType
            Dim objMarker As New Pelvera.ReportViewer.Manager.Rdl.MarkerType
            Dim ex As Exception
            Try
                objMarker.Items = New String() {"6pt"}
            Catch ex
                obj_RvmReportGen.ReportManager.WriteToLog(m_strClassName, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objMarker
        End Function

#End Region
    End Class
End Namespace
