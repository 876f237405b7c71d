' Builds a report definition as an object graph of RDL schema classes and writes it to a stream as
' XML. CreateReportDefination is the entry point: it serializes the result of CreateReport, which
' calls one builder per top-level element, and those builders call further builders down to single
' textboxes and fields. The body holds one of three things: a table with up to ten name/value
' header rows, a chart, or a red message textbox when the chart settings are incomplete. All
' layout and data settings are public members of this class, and the caller must fill them before
' serializing. The table, chart, page-header and page-footer builders receive this instance in
' their constructors, and header textboxes take their names from the shared counter
' Common.miCellTextboxIndex. Almost every builder catches its own exception, logs it through
' ReportManager and returns whatever it had built so far, so one failed piece does not stop
' serialization.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms

#Region " Report Definition "
Namespace ReportDefinition

    ''' <summary>
    ''' Holds every report setting and the methods that turn them into RDL objects. The child
    ''' generators it creates read these public members through the reference they receive, so
    ''' renaming or retyping a member here affects them too.
    ''' </summary>
    Friend Class RdlGenerator

#Region " Code - Private "

#Region " Constants "

        ''' <summary>
        ''' This name is set on the single data source and is also written into the query's
        ''' DataSourceName, which is what ties the query to that data source. Changing the constant
        ''' keeps both sides in step.
        ''' </summary>
        Public Const REPORT_DATASOURCE_NAME As String = "DataSource1"
        Public Const REPORT_DATASOURCE_CONNECTION_STRING As String = ""
        ''' <summary>
        ''' Written as the DataProvider element of the connection properties, paired by position
        ''' with the connection string before it.
        ''' </summary>
        Public Const REPORT_DATASOURCE_DATAPROVIDER As String = "SQL"
        ''' <summary>
        ''' Becomes the query's CommandText. The query text is a constant and is not taken from any
        ''' setting.
        ''' </summary>
        Public Const COMMAND_TEXT As String = ""
        ''' <summary>
        ''' Prefix for dataset field names. The field index is appended, so the first three columns
        ''' become Field0, Field1 and Field2.
        ''' </summary>
        Public Const FIELD_NAME As String = "Field"

#End Region

#Region " Variables "

        ''' <summary>
        ''' Passed as the first argument of every WriteToLog call in this class, so each log entry
        ''' carries this module label together with the failing method's name.
        ''' </summary>
        Private MODULE_NAME As String = "Pelvera RVM - RdlGenerator"

#End Region

        ' --------------------------------------------------------------------------------------
        ' Checks whether the chart has a data value and a category group set
        ' --------------------------------------------------------------------------------------
        Private Function CheckIfChartHasAllDataRequired()
            ' Returns True only when both the first data value and the first category group have a
            ' non-empty internal expression name. Only element 0 of each list is checked, and an
            ' empty list counts as missing data.
            Dim blnHasAllData As Boolean

            Try
                blnHasAllData = False

                ' An empty data-value list goes straight to False. It never indexes element 0, so
                ' this check cannot throw on an empty list.
                If lstChartDataValueProperties.Count > 0 Then
                    If lstChartDataValueProperties(0).DataValueInternalExpressionName <> "" Then
                        blnHasAllData = True
                    Else
                        blnHasAllData = False
                    End If
                Else
                    blnHasAllData = False
                End If

                ' The category is checked only when the data value passed, so a chart without a
                ' data value stays invalid whatever its category.
                If blnHasAllData AndAlso lstChartCategoryProperties.Count > 0 Then
                    If lstChartCategoryProperties(0).CategoryGroupInternalExpressionName <> "" Then
                        blnHasAllData = True
                    Else
                        blnHasAllData = False
                    End If
                Else
                    blnHasAllData = False
                End If
            Catch ex As Exception
                ' Any exception, such as a list that was never created, is shown to the user in a
                ' message box and logged. The chart is then treated as invalid, so the body falls
                ' back to the message textbox.
                blnHasAllData = False
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            ' CreateReportBody stores this result in DoesChartHaveAllData before it picks what to
            ' draw.
            Return blnHasAllData
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates Report object, which contains all the properties explicitly required.
        '
        ' Similarly we can also add other properties, 
        ' which are appropriate for reporting scenario.
        '
        ' Refer: RDL Schema and .NET classes produces from that
        ' --------------------------------------------------------------------------------------
        Private Function CreateReport() As Pelvera.ReportViewer.Manager.Rdl.Report
            ' Created before the Try, so a failing builder still returns a Report object, but one
            ' whose Items may be unset.
            Dim objReport As New Pelvera.ReportViewer.Manager.Rdl.Report

            Try
                ' Adding the Required Properties to Report Element
                With objReport
                    ' VB evaluates this initializer left to right. The data sources are built
                    ' first, then the body, page header, datasets and page footer, so state that
                    ' CreateReportBody sets, such as DoesChartHaveAllData and the header textbox
                    ' counter, is already in place when the header and footer builders run.
                    ' Numeric settings become strings with an inch suffix: a PageWidth of 8.5
                    ' gives "8.5in".
                    .Items = New Object() {Me.CreateReportDataSources(), PageMarginBottom & "in", PageMarginRight & "in", PageWidth & "in", Me.ReportInteractiveWidth & "in", Me.CreateReportBody(), Me.CreateReportPageHeader(), PageMarginLeft & "in", Me.CreateReportDataSets(), Me.ReportWidth & "in", Me.ReportInteractiveHeight & "in", Me.CreateReportPageFooter(), PageMarginTop & "in", PageHeight & "in"}
                    ' The element names are matched to Items by position and tell the serializer
                    ' which XML element to write for each entry. Both arrays must keep the same
                    ' length and order, and any value added to Items needs a name in the same slot
                    ' here.
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.DataSources, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.BottomMargin, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.RightMargin, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.PageWidth, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.InteractiveWidth, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.Body, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.PageHeader, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.LeftMargin, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.DataSets, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.InteractiveHeight, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.PageFooter, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.TopMargin, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType37.PageHeight}
                End With
            Catch ex As Exception
                ' Only logged. The caller still serializes the Report object, whatever was
                ' assigned before the exception.
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReport
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates DataSources element, to add Multiple datasources in the report
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportDataSources() As Pelvera.ReportViewer.Manager.Rdl.DataSourcesType
            ' The RDL DataSources wrapper. It is filled with exactly one data source.
            Dim objReportDatasources As New Pelvera.ReportViewer.Manager.Rdl.DataSourcesType
            Try
                With objReportDatasources
                    ' A one-element array. Adding more data sources means adding entries here and
                    ' giving each its own name.
                    .DataSource = New Pelvera.ReportViewer.Manager.Rdl.DataSourceType() {Me.CreateReportDatasource()}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportDatasources
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates Datasource object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportDatasource() As Pelvera.ReportViewer.Manager.Rdl.DataSourceType
            Dim objReportDatasource As New Pelvera.ReportViewer.Manager.Rdl.DataSourceType
            Try
                'Desinging the Datasource Element of the Report Definition
                objReportDatasource.Name = REPORT_DATASOURCE_NAME
                With objReportDatasource
                    ' The data source holds only its connection properties. It has no reference or
                    ' credentials element.
                    .Items = New Object() {Me.CreateReportDatasourceConnectionProperties()}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportDatasource
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates Datasource ConnectionProperties Element object.
        '
        ' As we are creating report at run time, we set the ConnectionProperties 
        ' to blank so this can be set by the rdlc report.
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportDatasourceConnectionProperties() As Pelvera.ReportViewer.Manager.Rdl.ConnectionPropertiesType
            Dim objReportDatasourceConnectionProperties As New Pelvera.ReportViewer.Manager.Rdl.ConnectionPropertiesType

            Try
                'Designing the Datasource ConnectionProperties Element of the Report Definition
                With objReportDatasourceConnectionProperties
                    ' The empty connection string and the provider are placed in this order. The
                    ' element names on the next line must follow the same order.
                    .Items = New Object() {REPORT_DATASOURCE_CONNECTION_STRING, REPORT_DATASOURCE_DATAPROVIDER}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType.ConnectString, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType.DataProvider}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportDatasourceConnectionProperties
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates Report Body object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportBody() As Pelvera.ReportViewer.Manager.Rdl.BodyType
            'Instantiating the Body Object
            Dim objReportBody As New Pelvera.ReportViewer.Manager.Rdl.BodyType

            ' The table is the default body. It is replaced only when charts are enabled.
            Dim reportBodyReportItem As String = "table"

            Dim bodyHeight As Double

            Try
                ' The chart path is taken only when IsChartEnabled is set. Even then it can fall
                ' back to a textbox if the first data value or category is missing.
                If Me.IsChartEnabled Then
                    reportBodyReportItem = "chart"
                    ' The result is also kept in the public field, so other code can read it after
                    ' the body has been built.
                    Me.DoesChartHaveAllData = Me.CheckIfChartHasAllDataRequired()
                    If Me.DoesChartHaveAllData = False Then
                        ' The message text is set here, before CreateReportBodyReportItemsTextbox
                        ' reads it from TextToDisplayToTheUser.
                        reportBodyReportItem = "textbox"
                        Me.TextToDisplayToTheUser = "Unable to show the chart, invalid chart settings!"
                    End If
                End If

                ' Exactly one branch runs. The chosen string decides which items the body gets and
                ' how many.
                Select Case reportBodyReportItem
                    Case "table"
                        With objReportBody
                            ' Column spacing and body height come from the public settings. With
                            ' the defaults they become "0.5in" and "1.28in".
                            .Items = New Object() {Me.ReportBodyColumnSpacing & "in", Me.CreateReportBodyReportItems(), Me.ReportBodyHeight & "in", Me.CreateBodyStyle()}
                            .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.ColumnSpacing, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.ReportItems, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.Height, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.Style}
                        End With
                    Case "chart"
                        ' The chart body ignores ReportBodyHeight and always uses 4.375 inches. It
                        ' gets no column spacing and no style element.
                        bodyHeight = 4.375
                        With objReportBody
                            ' The chart items come first, then the height, and the element names
                            ' on the next line follow that order.
                            .Items = New Object() {Me.CreateReportBodyReportItemsChart(), bodyHeight & "in"}
                            .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.ReportItems, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.Height}
                        End With
                    Case "textbox"
                        With objReportBody
                            ' The message body uses the same height and empty style as the table
                            ' body but has no column spacing.
                            .Items = New Object() {Me.CreateReportBodyReportItemsTextbox(), Me.ReportBodyHeight & "in", Me.CreateBodyStyle()}
                            .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.ReportItems, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.Height, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType30.Style}
                        End With
                End Select
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            ' If an exception was thrown before a branch assigned Items, the body is returned
            ' empty and is still serialized.
            Return objReportBody
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates Default Style Object for Report Body
        '
        ' Creating Empty Style Objects so that this can be set by the rdlc report.
        '
        ' Note: Currently we are creating a Default Style object 
        '      to avoid the dirty XML creeping in our RDL XML. 
        '      
        '       Future enhancement are welcome.
        ' --------------------------------------------------------------------------------------
        Friend Function CreateBodyStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType

            ' Used by both the table body and the message body.
            Dim objReportBodyStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType

            Try
                ' Empty arrays instead of Nothing, so the style is written as an empty Style
                ' element with no child settings.
                objReportBodyStyle.Items = New Object() {}
                objReportBodyStyle.ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {}
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportBodyStyle
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates Report Body Report Items - Table / Textbox
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportBodyReportItems() As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            ' Receives the header textboxes and the table. The table is always the last item.
            Dim objReportBodyReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType

            ' The table generator gets this instance and can read all of its public settings.
            Dim objReportBodyReportItemsTable As Pelvera.ReportViewer.Manager.TableRdlGenerator = New Pelvera.ReportViewer.Manager.TableRdlGenerator(Me)
            Dim intIsColumnHeaderStringEmpty As Integer
            Dim flagHeaderFields As Integer

            Try
                ' Gives the table generator the column definitions. If lstTableProperties was
                ' never assigned, the generator receives Nothing.
                objReportBodyReportItemsTable.SetTablePropertiesStructureSt = lstTableProperties

                ' Reset before the header textboxes are placed. Each case below then sets it to
                ' the row just below the last header row.
                Common.dblCurrentTextboxTop = 0

                ' The number of report headers picks which case runs below.
                intIsColumnHeaderStringEmpty = lstReportHeaders.Count

                '*****DESIGNING the Body.ReportItems Element of the Report Definition*****
                For flagHeaderFields = 0 To intIsColumnHeaderStringEmpty

                    ' Each case builds one name textbox and one value textbox per header, in
                    ' header order, then appends the table. With more than ten headers no case
                    ' matches, and Items is left as it was.
                    Select Case (intIsColumnHeaderStringEmpty)
                        ' With no headers the body holds only the table, and the next top is
                        ' TextboxTop plus one row step: 0 + 0.25 = 0.25 inches.
                        Case 0
                            'Body.ReportItems.Textbox Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {objReportBodyReportItemsTable.TableRdl()}
                            Common.dblCurrentTextboxTop = TextboxTop + TextboxTopDifference

                        ' One header: its name gets a trailing colon, so a header named "Region"
                        ' is shown as "Region:", and its value goes into the textbox beside it.
                        Case 1
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), objReportBodyReportItemsTable.TableRdl()}
                            ' With the default settings this is 0.01 + 0.25 = 0.26 inches, just
                            ' below the single header row.
                            Common.dblCurrentTextboxTop = TextboxTopH1 + TextboxTopDifference

                        Case 2
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}
                            ' Defaults give 0.26 + 0.25 = 0.51 inches for two header rows.
                            Common.dblCurrentTextboxTop = TextboxTopH2 + TextboxTopDifference

                        Case 3
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    Me.CreateReportTextBox_Header3(lstReportHeaders(2).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue3(lstReportHeaders(2).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}
                            ' Defaults give 0.51 + 0.25 = 0.76 inches for three header rows.
                            Common.dblCurrentTextboxTop = TextboxTopH3 + TextboxTopDifference

                        Case 4
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    Me.CreateReportTextBox_Header3(lstReportHeaders(2).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue3(lstReportHeaders(2).HeaderValue), _
                                    Me.CreateReportTextBox_Header4(lstReportHeaders(3).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue4(lstReportHeaders(3).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}
                            ' Defaults give 0.76 + 0.25 = 1.01 inches for four header rows.
                            Common.dblCurrentTextboxTop = TextboxTopH4 + TextboxTopDifference

                        Case 5
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    Me.CreateReportTextBox_Header3(lstReportHeaders(2).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue3(lstReportHeaders(2).HeaderValue), _
                                    Me.CreateReportTextBox_Header4(lstReportHeaders(3).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue4(lstReportHeaders(3).HeaderValue), _
                                    Me.CreateReportTextBox_Header5(lstReportHeaders(4).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue5(lstReportHeaders(4).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}
                            ' Defaults give 1.01 + 0.25 = 1.26 inches for five header rows.
                            Common.dblCurrentTextboxTop = TextboxTopH5 + TextboxTopDifference

                        Case 6
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    Me.CreateReportTextBox_Header3(lstReportHeaders(2).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue3(lstReportHeaders(2).HeaderValue), _
                                    Me.CreateReportTextBox_Header4(lstReportHeaders(3).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue4(lstReportHeaders(3).HeaderValue), _
                                    Me.CreateReportTextBox_Header5(lstReportHeaders(4).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue5(lstReportHeaders(4).HeaderValue), _
                                    Me.CreateReportTextBox_Header6(lstReportHeaders(5).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue6(lstReportHeaders(5).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}
                            ' Defaults give 1.26 + 0.25 = 1.51 inches for six header rows.
                            Common.dblCurrentTextboxTop = TextboxTopH6 + TextboxTopDifference

                        Case 7
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    Me.CreateReportTextBox_Header3(lstReportHeaders(2).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue3(lstReportHeaders(2).HeaderValue), _
                                    Me.CreateReportTextBox_Header4(lstReportHeaders(3).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue4(lstReportHeaders(3).HeaderValue), _
                                    Me.CreateReportTextBox_Header5(lstReportHeaders(4).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue5(lstReportHeaders(4).HeaderValue), _
                                    Me.CreateReportTextBox_Header6(lstReportHeaders(5).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue6(lstReportHeaders(5).HeaderValue), _
                                    Me.CreateReportTextBox_Header7(lstReportHeaders(6).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue7(lstReportHeaders(6).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}
                            ' Defaults give 1.51 + 0.25 = 1.76 inches for seven header rows.
                            Common.dblCurrentTextboxTop = TextboxTopH7 + TextboxTopDifference

                        Case 8
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    Me.CreateReportTextBox_Header3(lstReportHeaders(2).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue3(lstReportHeaders(2).HeaderValue), _
                                    Me.CreateReportTextBox_Header4(lstReportHeaders(3).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue4(lstReportHeaders(3).HeaderValue), _
                                    Me.CreateReportTextBox_Header5(lstReportHeaders(4).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue5(lstReportHeaders(4).HeaderValue), _
                                    Me.CreateReportTextBox_Header6(lstReportHeaders(5).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue6(lstReportHeaders(5).HeaderValue), _
                                    Me.CreateReportTextBox_Header7(lstReportHeaders(6).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue7(lstReportHeaders(6).HeaderValue), _
                                    Me.CreateReportTextBox_Header8(lstReportHeaders(7).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue8(lstReportHeaders(7).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}
                            ' Defaults give 1.76 + 0.25 = 2.01 inches for eight header rows.
                            Common.dblCurrentTextboxTop = TextboxTopH8 + TextboxTopDifference

                        Case 9
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    Me.CreateReportTextBox_Header3(lstReportHeaders(2).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue3(lstReportHeaders(2).HeaderValue), _
                                    Me.CreateReportTextBox_Header4(lstReportHeaders(3).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue4(lstReportHeaders(3).HeaderValue), _
                                    Me.CreateReportTextBox_Header5(lstReportHeaders(4).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue5(lstReportHeaders(4).HeaderValue), _
                                    Me.CreateReportTextBox_Header6(lstReportHeaders(5).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue6(lstReportHeaders(5).HeaderValue), _
                                    Me.CreateReportTextBox_Header7(lstReportHeaders(6).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue7(lstReportHeaders(6).HeaderValue), _
                                    Me.CreateReportTextBox_Header8(lstReportHeaders(7).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue8(lstReportHeaders(7).HeaderValue), _
                                    Me.CreateReportTextBox_Header9(lstReportHeaders(8).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue9(lstReportHeaders(8).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}
                            ' Defaults give 2.01 + 0.25 = 2.26 inches for nine header rows.
                            Common.dblCurrentTextboxTop = TextboxTopH9 + TextboxTopDifference

                        Case 10
                            'Body.ReportItems.Textbox(1) Element of Report Definition
                            objReportBodyReportItems.Items = New Object() {Me.CreateReportTextBox_Header(lstReportHeaders(0).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue(lstReportHeaders(0).HeaderValue), _
                                    Me.CreateReportTextBox_Header2(lstReportHeaders(1).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue2(lstReportHeaders(1).HeaderValue), _
                                    Me.CreateReportTextBox_Header3(lstReportHeaders(2).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue3(lstReportHeaders(2).HeaderValue), _
                                    Me.CreateReportTextBox_Header4(lstReportHeaders(3).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue4(lstReportHeaders(3).HeaderValue), _
                                    Me.CreateReportTextBox_Header5(lstReportHeaders(4).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue5(lstReportHeaders(4).HeaderValue), _
                                    Me.CreateReportTextBox_Header6(lstReportHeaders(5).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue6(lstReportHeaders(5).HeaderValue), _
                                    Me.CreateReportTextBox_Header7(lstReportHeaders(6).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue7(lstReportHeaders(6).HeaderValue), _
                                    Me.CreateReportTextBox_Header8(lstReportHeaders(7).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue8(lstReportHeaders(7).HeaderValue), _
                                    Me.CreateReportTextBox_Header9(lstReportHeaders(8).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue9(lstReportHeaders(8).HeaderValue), _
                                    Me.CreateReportTextBox_Header10(lstReportHeaders(9).HeaderName & ":"), _
                                    Me.CreateReportTextBox_HeaderValue10(lstReportHeaders(9).HeaderValue), _
                                    objReportBodyReportItemsTable.TableRdl()}

                            ' With ten headers and the defaults the top ends at 2.26 + 0.25 = 2.51
                            ' inches. Ten is the largest header count with a case here.
                            Common.dblCurrentTextboxTop = TextboxTopH10 + TextboxTopDifference
                    End Select

                Next
            Catch ex As Exception
                ' A failure here, for example indexing lstReportHeaders or reading a Nothing
                ' lstTableProperties, is only logged. The items built so far are returned.
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try
            Return objReportBodyReportItems
        End Function

        ''' <summary>
        ''' Wraps the single chart element that ChartRdlGenerator produces into the body's
        ''' ReportItems.
        ''' </summary>
        Public Function CreateReportBodyReportItemsChart() As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType

            Dim objReportBodyReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType

            ' The chart generator is created outside the Try, so an exception from its constructor
            ' reaches CreateReportBody's handler instead of this one.
            Dim objReportBodyReportItemsChart As Pelvera.ReportViewer.Manager.Designer.ChartRdlGenerator = New Pelvera.ReportViewer.Manager.Designer.ChartRdlGenerator(Me)
            Try
                ' The chart builder gets this generator through its constructor and reads the
                ' general chart properties from its lstChartGeneralProperties.

                objReportBodyReportItems.Items = New Object() {objReportBodyReportItemsChart.GetChart()}

            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportBodyReportItems

        End Function

        ''' <summary>
        ''' Has no Try block of its own. An exception here propagates to CreateReportBody, which
        ''' logs it and returns the body without items.
        ''' </summary>
        Public Function CreateReportBodyReportItemsTextbox() As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType

            Dim objReportBodyReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType

            objReportBodyReportItems.Items = New Object() {Me.CreateTextboxForDisplayingMessage()}

            Return objReportBodyReportItems

        End Function

        ''' <summary>
        ''' Builds the one textbox that shows TextToDisplayToTheUser in place of an invalid chart.
        ''' </summary>
        Public Function CreateTextboxForDisplayingMessage() As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            ' CanGrow lets the textbox get taller when the message does not fit its width.
            Dim canGrowTextbox As Boolean = True

            ' A fixed name. Only one such textbox is ever placed in a report, so the name cannot
            ' clash with other message textboxes.
            objReportTextbox.Name = "TextboxForUserMessage"
            'Designing the Textbox Element
            With objReportTextbox
                ' The message box is 4.625 inches wide and is placed 0.375 inches from the left
                ' and 0.5 inches from the top. These sizes are fixed and do not follow the page
                ' settings.
                .Items = New Object() {Me.TextToDisplayToTheUser, Me.CreateTextBoxForDisplayingMessageStyle(), canGrowTextbox, "4.625in", "0.375in", "0.5in"}
                ' The names list the values in the same order as Items: value, style, can-grow
                ' flag, width, left and top.
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Style, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top}
            End With

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' The style for the message textbox: centered red text.
        ''' </summary>
        Public Function CreateTextBoxForDisplayingMessageStyle() As Pelvera.ReportViewer.Manager.Rdl.StyleType

            Dim objReportTextboxStyle As New Pelvera.ReportViewer.Manager.Rdl.StyleType

            With objReportTextboxStyle
                ' Both values are plain strings. The serializer writes them as they stand into
                ' TextAlign and Color.
                .Items = New Object() {"Center", "Red"}
                .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.TextAlign, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType5.Color}
            End With

            Return objReportTextboxStyle
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates Header Textbox Element
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportTextBox_Header(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            ' Builds the name textbox of the first header row. Each of the ten Header functions
            ' differs only in the top value it uses, TextboxTopH1 to TextboxTopH10.
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType

            Try
                ' The counter is shared through Common and is incremented before the name is
                ' built, so each textbox gets the next number. If it starts at 0, the first header
                ' name becomes Header1 and its value Header2.
                Common.miCellTextboxIndex += 1

                ' TextboxName defaults to "Header". Changing it renames every header name and
                ' value textbox, because both kinds use the same prefix.
                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    ' The name column starts at TextboxHeaderNameLeft (0) and is
                    ' TextboxHeaderNameWidth (2.0) wide. It ends exactly where the value column
                    ' begins at TextboxHeaderValueLeft (2.0).
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH1 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Second-row name textbox, placed at TextboxTopH2, which is 0.26 inches with the defaults.
        ''' </summary>
        Private Function CreateReportTextBox_Header2(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    ' Only the top differs from the first row. Left, width, height and can-grow
                    ' come from the same shared settings.
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH2 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Third-row name textbox at TextboxTopH3, 0.51 inches by default.
        ''' </summary>
        Private Function CreateReportTextBox_Header3(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH3 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Fourth-row name textbox at TextboxTopH4, 0.76 inches by default.
        ''' </summary>
        Private Function CreateReportTextBox_Header4(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH4 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Fifth-row name textbox at TextboxTopH5, 1.01 inches by default.
        ''' </summary>
        Private Function CreateReportTextBox_Header5(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH5 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Sixth-row name textbox at TextboxTopH6, 1.26 inches by default.
        ''' </summary>
        Private Function CreateReportTextBox_Header6(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH6 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Seventh-row name textbox at TextboxTopH7, 1.51 inches by default.
        ''' </summary>
        Private Function CreateReportTextBox_Header7(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH7 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Eighth-row name textbox at TextboxTopH8, 1.76 inches by default.
        ''' </summary>
        Private Function CreateReportTextBox_Header8(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH8 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Ninth-row name textbox at TextboxTopH9, 2.01 inches by default.
        ''' </summary>
        Private Function CreateReportTextBox_Header9(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH9 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Tenth-row name textbox at TextboxTopH10, 2.26 inches by default. This is the lowest
        ''' header row the layout supports.
        ''' </summary>
        Private Function CreateReportTextBox_Header10(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderNameLeft & "in", TextboxTopH10 & "in", ReportTextHeaderIndex11, TextboxHeaderNameWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function


        ''' <summary>
        ''' Builds the value textbox of the first header row. It shares the row's top with the name
        ''' textbox but sits at TextboxHeaderValueLeft and is TextboxHeaderValueWidth wide.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                ' Uses the same shared counter as the name textboxes, so a name and its value
                ' never get the same number.
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    ' By default the value spans 2.0 to 5.5 inches from the left edge, next to the
                    ' 2.0-inch name column.
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH1 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox

        End Function

        ''' <summary>
        ''' Second-row value textbox, aligned with CreateReportTextBox_Header2 through TextboxTopH2.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue2(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH2 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox

        End Function

        ''' <summary>
        ''' Third-row value textbox, aligned with its name textbox at TextboxTopH3.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue3(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH3 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox

        End Function

        ''' <summary>
        ''' Fourth-row value textbox, aligned at TextboxTopH4.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue4(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH4 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox

        End Function

        ''' <summary>
        ''' Fifth-row value textbox, aligned at TextboxTopH5.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue5(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH5 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox

        End Function

        ''' <summary>
        ''' Sixth-row value textbox, aligned at TextboxTopH6.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue6(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH6 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox

        End Function

        ''' <summary>
        ''' Seventh-row value textbox, aligned at TextboxTopH7.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue7(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH7 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox

        End Function

        ''' <summary>
        ''' Eighth-row value textbox, aligned at TextboxTopH8.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue8(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH8 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox

        End Function

        ''' <summary>
        ''' Ninth-row value textbox, aligned at TextboxTopH9.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue9(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH9 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ''' <summary>
        ''' Tenth-row value textbox, aligned at TextboxTopH10.
        ''' </summary>
        Private Function CreateReportTextBox_HeaderValue10(ByVal ReportTextHeaderIndex11 As String) As Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Dim objReportTextbox As New Pelvera.ReportViewer.Manager.Rdl.TextboxType
            Try
                Common.miCellTextboxIndex += 1

                objReportTextbox.Name = TextboxName & Common.miCellTextboxIndex

                With objReportTextbox
                    .Items = New Object() {TextboxHeaderValueLeft & "in", TextboxTopH10 & "in", ReportTextHeaderIndex11, TextboxHeaderValueWidth & "in", IsTextboxCanGrow, TextboxHeight & "in"}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Left, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Top, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Value, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Width, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.CanGrow, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType14.Height}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportTextbox
        End Function

        ' --------------------------------------------------------------------------------------
        ' Creates PageHeader element's object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportPageHeader() As Pelvera.ReportViewer.Manager.Rdl.PageHeaderFooterType
            ' Page header of PageHeaderHeight inches, 0.35 by default, printed on the first and
            ' last pages according to the two IsPageHeader flags.
            Dim objReportPageHeader As New Pelvera.ReportViewer.Manager.Rdl.PageHeaderFooterType
            Try
                With objReportPageHeader
                    ' The header's report items are built by PageHeaderRdlGenerator. The height
                    ' and flags are added after them, in the order given by the names on the next
                    ' line.
                    .Items = New Object() {Me.CreateReportPageHeaderReportItems(), PageHeaderHeight & "in", IsPageHeaderPrintOnLastPage, IsPageHeaderPrintOnFirstPage}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34.ReportItems, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34.Height, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34.PrintOnLastPage, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34.PrintOnFirstPage}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportPageHeader
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates PageHeader `ReportItems` element's object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportPageHeaderReportItems() As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            Dim objReportPageHeaderReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            ' The header generator receives this instance and takes its settings from the public
            ' members.
            Dim objReportPageHeaderReportItemsTextBox As Pelvera.ReportViewer.Manager.PageHeaderRdlGenerator = New Pelvera.ReportViewer.Manager.PageHeaderRdlGenerator(Me)

            Try
                '*****DESIGNING the PageHeader.ReportItems Element of the Report Definition*****
                objReportPageHeaderReportItems.Items = New Object() {objReportPageHeaderReportItemsTextBox.CreatePageHeaderTextboxObject(), objReportPageHeaderReportItemsTextBox.CreateHeaderLineObject()}

            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportPageHeaderReportItems
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates PageFooter element's object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportPageFooter() As Pelvera.ReportViewer.Manager.Rdl.PageHeaderFooterType
            ' Page footer built in the same shape as the page header, but with PageFooterHeight,
            ' 0.75 inches by default.
            Dim objReportPageFooter As New Pelvera.ReportViewer.Manager.Rdl.PageHeaderFooterType
            Try
                With objReportPageFooter
                    ' The footer reads the same IsPageHeaderPrintOnLastPage and
                    ' IsPageHeaderPrintOnFirstPage flags as the header, so changing either flag
                    ' affects both.
                    .Items = New Object() {Me.CreateReportPageFooterReportItems(), PageFooterHeight & "in", IsPageHeaderPrintOnLastPage, IsPageHeaderPrintOnFirstPage}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34.ReportItems, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34.Height, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34.PrintOnLastPage, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType34.PrintOnFirstPage}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportPageFooter
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates PageFooter `ReportItems` element's object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportPageFooterReportItems() As Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            Dim objReportPageFooterReportItems As New Pelvera.ReportViewer.Manager.Rdl.ReportItemsType
            ' The footer generator also receives this instance. The footer holds its panel object
            ' and its line object, in that order.
            Dim objReportPageFooterReportItemTextBox As Pelvera.ReportViewer.Manager.PageFooterRdlGenerator = New Pelvera.ReportViewer.Manager.PageFooterRdlGenerator(Me)

            Try
                '*****DESIGNING the PageFooter.ReportItems Element of the Report Definition*****
                objReportPageFooterReportItems.Items = New Object() {objReportPageFooterReportItemTextBox.CreateHeaderPanelObject(), objReportPageFooterReportItemTextBox.CreateFooterLineObject()}

            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportPageFooterReportItems
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates DataSets element's object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportDataSets() As Pelvera.ReportViewer.Manager.Rdl.DataSetsType
            ' The RDL DataSets wrapper. It holds a single dataset named by DatasetName.
            Dim objReportdatasets As New Pelvera.ReportViewer.Manager.Rdl.DataSetsType
            Try
                With objReportdatasets
                    ' A one-element array. The table and chart definitions must refer to the
                    ' dataset by this same name.
                    .DataSet = New Pelvera.ReportViewer.Manager.Rdl.DataSetType() {Me.CreateReportDataSet()}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportdatasets
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates ReportDataSet object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportDataSet() As Pelvera.ReportViewer.Manager.Rdl.DataSetType
            ' The dataset gets the fixed name "MyDataSet" from DatasetName, then a query and a
            ' field list.
            Dim objReportDataSet As New Pelvera.ReportViewer.Manager.Rdl.DataSetType
            Try
                'Designing the DataSet Element of the Report Definition
                objReportDataSet.Name = DatasetName
                With objReportDataSet
                    ' Query first, then fields. These Items have no element-name array, so the
                    ' serializer works out the element from each object's type.
                    .Items = New Object() {Me.CreateReportDataSetQuery(), Me.CreateReportDataSetFields()}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportDataSet
        End Function


        ' --------------------------------------------------------------------------------------
        ' Creates Query object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportDataSetQuery() As Pelvera.ReportViewer.Manager.Rdl.QueryType
            ' The query points at the one data source by name and uses the constant, empty
            ' CommandText.
            Dim objReportDataSetQuery As New Pelvera.ReportViewer.Manager.Rdl.QueryType
            Try
                'Designing the Query Element of the Report Definition
                With objReportDataSetQuery
                    ' Because REPORT_DATASOURCE_NAME is also used for the data source itself, the
                    ' two names always match.
                    .Items = New Object() {REPORT_DATASOURCE_NAME, COMMAND_TEXT}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType2() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType2.DataSourceName, Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType2.CommandText}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportDataSetQuery
        End Function

        ' --------------------------------------------------------------------------------------
        ' Creates Field object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportDataSetFields() As Pelvera.ReportViewer.Manager.Rdl.FieldsType
            ' Builds one dataset field per entry in lstTableProperties, in list order.
            Dim objReportdatasetfields As New Pelvera.ReportViewer.Manager.Rdl.FieldsType
            Dim intIndex As Integer

            Try
                ' Throws when lstTableProperties was never assigned. The exception is caught below
                ' and logged, and the FieldsType is returned without fields.
                objReportdatasetfields.Field = New Pelvera.ReportViewer.Manager.Rdl.FieldType(lstTableProperties.Count) {}

                ' The field index is the column's position in lstTableProperties. Reordering that
                ' list renumbers the fields.
                For intIndex = 0 To (lstTableProperties.Count - 1)
                    ' The column's ColumnName becomes the field's DataField, so it must match the
                    ' column name in the data supplied at run time.
                    objReportdatasetfields.Field(intIndex) = Me.CreateReportDataSetField(lstTableProperties(intIndex).ColumnName, intIndex)
                Next
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportdatasetfields
        End Function
        ' --------------------------------------------------------------------------------------
        ' Creates ReportDataSet Field object
        ' --------------------------------------------------------------------------------------
        Private Function CreateReportDataSetField(ByVal fieldname As String, ByVal fieldindex As Integer) As Pelvera.ReportViewer.Manager.Rdl.FieldType
            ' Maps one data column to an RDL field name.
            Dim objReportDataSetField As Pelvera.ReportViewer.Manager.Rdl.FieldType = New Pelvera.ReportViewer.Manager.Rdl.FieldType

            Try
                ' fieldindex 2 gives the name Field2. Names depend only on position, never on the
                ' column name.
                objReportDataSetField.Name = FIELD_NAME & fieldindex
                With objReportDataSetField
                    ' DataField holds the source column name. The names array on the next line has
                    ' a single matching entry.
                    .Items = New Object() {fieldname}
                    .ItemsElementName = New Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType1() {Pelvera.ReportViewer.Manager.Rdl.ItemsChoiceType1.DataField}
                End With
            Catch ex As Exception
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            Return objReportDataSetField
        End Function

        ''' <summary>
        ''' Serializes the Report built by CreateReport into the stream the caller passes in.
        ''' Returns True only when Serialize finishes without throwing; the stream is not closed
        ''' here.
        ''' </summary>
        Friend Function CreateReportDefination(ByVal ReportDefinationStream As Stream) As Boolean

            Dim errMsg As String, errSrc As String
            Dim innerEx As Exception
            Dim flag As Boolean

            ' The serializer is built for the Report type. Its constructor runs outside the Try,
            ' so a failure there reaches the caller as an exception.
            Dim objXmlSerilaizer As New System.Xml.Serialization.XmlSerializer(GetType(Pelvera.ReportViewer.Manager.Rdl.Report))

            errMsg = ""
            errSrc = ""

            Try
                flag = False
                ' CreateReport runs first and builds the whole object graph. Serialize then writes
                ' it to the stream.
                objXmlSerilaizer.Serialize(ReportDefinationStream, CreateReport())
                ' Reached only when serialization succeeds. Builder errors that were logged and
                ' swallowed still leave this as True.
                flag = True
            Catch ex As Exception
                ' On failure the flag stays False. The messages of the exception and all its inner
                ' exceptions are then gathered for the user.
                flag = False
                errMsg = ""
                errSrc = ""
                errMsg = ex.Message
                errSrc = ex.Source

                ' Walks the inner-exception chain until it ends. For an exception "A" wrapping "B"
                ' wrapping "C", errMsg becomes "A B C".
                innerEx = ex.InnerException
                Do While innerEx IsNot Nothing

                    errMsg = errMsg & " " & innerEx.Message
                    ' Each step overwrites the source, so the dialog title shows the source of the
                    ' innermost exception.
                    errSrc = innerEx.Source

                    innerEx = innerEx.InnerException
                Loop

                ' The dialog shows every message in the chain. Its title is the innermost source
                ' followed by this method's name.
                MessageBox.Show(errMsg, errSrc & " - " & System.Reflection.MethodBase.GetCurrentMethod().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)

                ' Only the outer exception's message is written to the log. The inner messages
                ' appear only in the dialog.
                ReportManager.WriteToLog(MODULE_NAME, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString(), ex.Message)
            End Try

            ' False means serialization threw. The stream may then hold partial XML.
            Return flag
        End Function

        ''' <summary>
        ''' Every builder reports its errors through the manager stored here.
        ''' </summary>
        Public Sub New(ByVal objReportManager As Pelvera.ReportViewer.Manager.Main)
            Me.ReportManager = objReportManager
        End Sub

#End Region

#Region " Code - Friend "

#Region " Code - Declarations - Variables "

        ''' <summary>
        ''' Used in every Catch block. If it is Nothing, logging inside a Catch would itself throw.
        ''' </summary>
        Public ReportManager As Pelvera.ReportViewer.Manager.Main = Nothing

        ''' <summary>
        ''' Written as the report's Width element, 0.2 inches by default.
        ''' </summary>
        Public ReportWidth As Double = 0.2 'Inches

        ''' <summary>
        ''' Height used for the table and message bodies. The chart body uses its own fixed 4.375
        ''' inches instead.
        ''' </summary>
        Public ReportBodyHeight As Double = 1.28 'Inches

        ''' <summary>
        ''' Written as InteractiveWidth. The default 8.5 inches matches the portrait page width.
        ''' </summary>
        Public ReportInteractiveWidth As Double = 8.5 'Inches

        ''' <summary>
        ''' Written as InteractiveHeight, 11 inches by default.
        ''' </summary>
        Public ReportInteractiveHeight As Double = 11 'Inches

        ''' <summary>
        ''' Column spacing in inches. Only the table body writes it.
        ''' </summary>
        Public ReportBodyColumnSpacing As Double = 0.5

        ''' <summary>
        ''' Written as the report's PageWidth. Setting or reading IsLandscapeMode overwrites it with
        ''' 8.5 or 11.
        ''' </summary>
        Public PageWidth As Double = 8.5 'Inches size of the sheet on which you print reports

        ''' <summary>
        ''' Written as PageHeight. IsLandscapeMode overwrites it the same way as PageWidth.
        ''' </summary>
        Public PageHeight As Double = 11 'Inches

#Region " Properties "

        ''' <summary>
        ''' Height of the page header element, written with an "in" suffix.
        ''' </summary>
        Public PageHeaderHeight As Double = 0.35 'Inches

        ''' <summary>
        ''' Height of the page footer element.
        ''' </summary>
        Public PageFooterHeight As Double = 0.75 'Inches

        ''' <summary>
        ''' Controls PrintOnLastPage for both the page header and the page footer.
        ''' </summary>
        Public IsPageHeaderPrintOnLastPage As Boolean = True

        ''' <summary>
        ''' Controls PrintOnFirstPage for both the page header and the page footer.
        ''' </summary>
        Public IsPageHeaderPrintOnFirstPage As Boolean = True

#End Region

#End Region

#Region " Textbox Settings "

        ''' <summary>
        ''' Prefix of every header name and value textbox. The shared counter appends the number.
        ''' </summary>
        Public TextboxName As String = "Header"

        ''' <summary>
        ''' CanGrow value for all header textboxes, so long header values can make their row taller.
        ''' </summary>
        Public IsTextboxCanGrow As Boolean = True

        ''' <summary>
        ''' Width of the name column. With TextboxHeaderNameLeft at 0, the column ends at 2.0
        ''' inches, where the value column starts.
        ''' </summary>
        Public TextboxHeaderNameWidth As Double = 2.0

        ''' <summary>
        ''' Width of the value column. It ends at 2.0 + 3.5 = 5.5 inches.
        ''' </summary>
        Public TextboxHeaderValueWidth As Double = 3.5

        ''' <summary>
        ''' Height of each header textbox. It equals the row step, so rows touch without a gap.
        ''' </summary>
        Public TextboxHeight As Double = 0.25 'Inches

        ''' <summary>
        ''' Left edge of the name column.
        ''' </summary>
        Public TextboxHeaderNameLeft As Double = 0.0

        ''' <summary>
        ''' Left edge of the value column. It should stay at least TextboxHeaderNameLeft +
        ''' TextboxHeaderNameWidth, or names and values overlap.
        ''' </summary>
        Public TextboxHeaderValueLeft As Double = 2.0

        ''' <summary>
        ''' Vertical step between header rows. Field initializers run in declaration order, so it
        ''' must be declared above the TextboxTopH fields that use it.
        ''' </summary>
        Public TextboxTopDifference As Double = 0.25 'Inches

        ''' <summary>
        ''' Base for the table's top when there are no headers: 0 + 0.25 = 0.25 inches.
        ''' </summary>
        Public TextboxTop As Double = 0.0

        ''' <summary>
        ''' Top of the first header row. All later rows add TextboxTopDifference to it.
        ''' </summary>
        Public TextboxTopH1 As Double = 0.01 'Inches

        ''' <summary>
        ''' Computed once when the object is created: 0.01 + 0.25 = 0.26. Changing TextboxTopH1 or
        ''' TextboxTopDifference later does not update it.
        ''' </summary>
        Public TextboxTopH2 As Double = TextboxTopH1 + TextboxTopDifference

        ''' <summary>
        ''' 0.26 + 0.25 = 0.51 inches with the defaults.
        ''' </summary>
        Public TextboxTopH3 As Double = TextboxTopH2 + TextboxTopDifference

        ''' <summary>
        ''' 0.76 inches with the defaults.
        ''' </summary>
        Public TextboxTopH4 As Double = TextboxTopH3 + TextboxTopDifference

        ''' <summary>
        ''' 1.01 inches with the defaults.
        ''' </summary>
        Public TextboxTopH5 As Double = TextboxTopH4 + TextboxTopDifference

        ''' <summary>
        ''' 1.26 inches with the defaults.
        ''' </summary>
        Public TextboxTopH6 As Double = TextboxTopH5 + TextboxTopDifference

        ''' <summary>
        ''' 1.51 inches with the defaults.
        ''' </summary>
        Public TextboxTopH7 As Double = TextboxTopH6 + TextboxTopDifference

        ''' <summary>
        ''' 1.76 inches with the defaults.
        ''' </summary>
        Public TextboxTopH8 As Double = TextboxTopH7 + TextboxTopDifference

        ''' <summary>
        ''' 2.01 inches with the defaults.
        ''' </summary>
        Public TextboxTopH9 As Double = TextboxTopH8 + TextboxTopDifference

        ''' <summary>
        ''' 2.26 inches with the defaults. This is the top of the tenth and last header row.
        ''' </summary>
        Public TextboxTopH10 As Double = TextboxTopH9 + TextboxTopDifference

#End Region

#Region " Application Settings "

        Public Property ApplicationName As String = ""

        Public Property ApplicationShortName As String = ""

        Public Property ComponentName As String = ""

        Public Property CurrentDateTime As DateTime

        Public Property ApplicationVersion As String = ""

        Public Property ApplicationDirectoryPath As String = ""

        Public Property ErrorLogFilePath As String = ""

        Public Property IsEval As Boolean

        Public Property EvalMessage As String

        Public Property IsFirstRun As Boolean = False

        Public Property IsSingleInstanceMultipleReports As Boolean = False

        ''' <summary>
        ''' Read by CreateReportBody to choose between the chart body and the table body.
        ''' </summary>
        Public Property IsChartEnabled As Boolean

        Public Property IsShowGUI As Boolean

        Public Property IsShowReportSettings As Boolean

        Public Property IsExportViaExportDialog As Boolean = False

        Public Property MaxEvalRecordCounts As Integer

        ''' <summary>
        ''' Always "MyDataSet". It names the one dataset written by CreateReportDataSet and cannot
        ''' be set.
        ''' </summary>
        Public ReadOnly Property DatasetName() As String
            Get
                Return "MyDataSet"
            End Get
        End Property

        Friend Property TotalRecordCount As Integer

        Friend Property ProcessedRecordCount As Integer

        Friend Property DisplayedRecordCount As Integer

        ''' <summary>
        ''' Number of data columns of the report's table; the exporters compare their column counter with it.
        ''' </summary>
        Friend Property TotalCount As Integer

#End Region

#Region " Table Settings "

        ''' <summary>
        ''' Column definitions, in order. They become the dataset fields and are handed to the table
        ''' generator. It has no initializer, so it is Nothing until a caller assigns it.
        ''' </summary>
        Public Property lstTableProperties As List(Of ReportStructures.TableProperties)

        Public lstTableInitialProperties As New List(Of ReportStructures.TableProperties)

        Public lstTableFinalProperties As New List(Of ReportStructures.TableProperties)

        Public lstAllColumnNames As New List(Of String)

        Public lstSelectedColumnNames As New List(Of String)

        Public lstColumnName As New List(Of String)

        Public lstColumnWidth As New List(Of Double)

        Public lstMergeCells As New List(Of Boolean)

        Public lstHideRepeatedCells As New List(Of Boolean)

        Public lstSortOnThisColumn As New List(Of Boolean)

        Public lstSortByAscendingOrder As New List(Of Boolean)

        ''' <summary>
        ''' Header name/value pairs shown above the table. Only counts from 0 to 10 produce header
        ''' textboxes.
        ''' </summary>
        Public lstReportHeaders As New List(Of ReportStructures.ReportHeaders)

        Public Property IsRepeatTableHeaderRowsOnEachPage As Boolean = True

        Public Property IsTableHeaderVisibleWhenScrolling As Boolean = True

#End Region

#Region " Chart Settings "

        Public ActiveChartName As String = ""

        Public IsChartThreeDEffectEnabled As Boolean = False

        Public Chart3DProjectionModeName As String = ""

        Public Chart3DRotationAngle As String = "30"

        Public Chart3DInclinationAngle As String = "30"

        Public Chart3DPerspectivePercentage As UInteger = 0

        Public Chart3DShadingName As String = ""

        Public Chart3DWallThicknessPercentage As UInteger = 0

        Public Chart3DDrawingStyleName As String = ""

        Public IsChart3DClustered As Boolean = False

        ''' <summary>
        ''' Set by CreateReportBody from CheckIfChartHasAllDataRequired each time a chart body is
        ''' built.
        ''' </summary>
        Public DoesChartHaveAllData As Boolean = False

        ''' <summary>
        ''' Message shown in the fallback textbox. CreateReportBody sets it when the chart data is
        ''' incomplete.
        ''' </summary>
        Public TextToDisplayToTheUser As String = ""

        Public lstChartGeneralProperties As New List(Of ReportStructures.ChartGeneralProperties)

        Public lstChartDataParameters As New List(Of ReportStructures.ChartDataParameters)

        Public lstChartCategoryDataParameters As New List(Of ReportStructures.ChartDataParameters)

        ''' <summary>
        ''' Only the first entry's DataValueInternalExpressionName is checked for the chart to count
        ''' as valid.
        ''' </summary>
        Public lstChartDataValueProperties As New List(Of ReportStructures.ChartDataValueProperties)

        Public lstChartDataLabelProperties As New List(Of ReportStructures.ChartDataLabelProperties)

        ''' <summary>
        ''' Only the first entry's CategoryGroupInternalExpressionName is checked, and only after
        ''' the data value has passed.
        ''' </summary>
        Public lstChartCategoryProperties As New List(Of ReportStructures.ChartCategoryProperties)

        Public lstUserSpecificChartDataValueProperties As New List(Of ReportStructures.UserSpecificChartDataValueProperties)

        Public lstUserSpecificChartCategoryProperties As New List(Of ReportStructures.UserSpecificChartCategoryProperties)

        Public lstChartLegendProperties As New List(Of ReportStructures.ChartLegendProperties)

#End Region

#Region " Page Settings "

        Public Property ReportBorderLineColorAsColor As System.Drawing.Color = System.Drawing.Color.Gainsboro

        Public ReportBorderLineColorName As String = "LightGrey"

        Public Property LogPath As String = ""

        Public Property ReportName As String = ""

        Public Property IsDataCollected As Boolean = False

        ''' <summary>
        ''' Written as LeftMargin, for example "0.5in". The other three margins are written the same
        ''' way.
        ''' </summary>
        Public Property PageMarginLeft As Double = 0.5

        Public Property PageMarginRight As Double = 0.5

        Public Property PageMarginTop As Double = 0.5

        Public Property PageMarginBottom As Double = 0.5

        Public Property PaperSizeHeight As Double

        Public Property PaperSizeWidth As Double

        Public Property PaperName As String = ""

        ''' <summary>
        ''' Backing value for IsLandscapeMode. False means portrait, 8.5 by 11 inches.
        ''' </summary>
        Private mblnIsLandscapeMode As Boolean = False

        ''' <summary>
        ''' Both the getter and the setter overwrite PageWidth and PageHeight. Any custom page size
        ''' set directly is lost the next time this property is read or set.
        ''' </summary>
        Public Property IsLandscapeMode() As Boolean
            Get
                ' Reading the property applies the stored orientation: portrait gives 8.5 by 11
                ' inches, landscape 11 by 8.5.
                If Not mblnIsLandscapeMode Then
                    PageWidth = 8.5
                    PageHeight = 11
                Else
                    PageWidth = 11
                    PageHeight = 8.5
                End If
                Return mblnIsLandscapeMode
            End Get
            Set(ByVal value As Boolean)
                ' The value is stored first, and then the page size is swapped to match it: True
                ' gives a width of 11 and a height of 8.5.
                mblnIsLandscapeMode = value
                If mblnIsLandscapeMode Then
                    PageWidth = 11
                    PageHeight = 8.5
                Else
                    PageWidth = 8.5
                    PageHeight = 11
                End If
            End Set
        End Property

#End Region

#End Region

    End Class

End Namespace
#End Region
