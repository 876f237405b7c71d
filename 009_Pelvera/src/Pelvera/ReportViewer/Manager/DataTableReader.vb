' Builds the report data for a viewer object from a DataTable. PrepareDtSettings first runs the
' object's evaluation limit on the input table. It then wraps the viewer's resulting table in a
' fresh DataSet and builds one default column descriptor per column. Last, it swaps the viewer's
' report definition stream for a newly generated one. It returns True only when every step
' completes, and logs and returns False otherwise.
Imports Microsoft.Reporting.WinForms
Imports Pelvera.ReportViewer.Manager

Namespace Pelvera.ReportViewer.Manager
''' <summary>
''' datatable to report viewer integration
''' </summary>
''' <remarks></remarks>
Friend Class DataTableReader
    ''' <summary>
    ''' Width given to every column descriptor built below. It is Public Shared and writable, so
    ''' changing it affects all later calls.
    ''' </summary>
    Public Shared _dblDefaultColumnWidth As Double = 2
    ''' <summary>
    ''' Module name stamped on every log entry this class writes.
    ''' </summary>
    Private Shared strModuleName As String = "Pelvera RVM - DataTableReader"

    ''' <summary>
    ''' prepares data set for report view
    ''' </summary>
    ''' <param name="pDt">datatable to be prepared</param>
    ''' <param name="objRvm">RVM object</param>
    ''' <remarks></remarks>
    Friend Shared Function PrepareDtSettings(ByVal pDt As DataTable, objRvm As Main) As Boolean
        Dim lstTableInitialProperties As New List(Of ReportStructures.TableProperties)

        Try
            PrepareDtSettings = False
            ' pDt is used only here; all later steps read objRvm.dataTable_, which this call is
            ' expected to have set.
            objRvm.ApplyEvaluationLimit(pDt)
            If Not objRvm.dataTable_ Is Nothing Then
                objRvm.dataSet_ = New DataSet
                ' Every call builds a new DataSet. Add throws if the table already belongs to
                ' another DataSet, and the Catch then returns False.
                objRvm.dataSet_.Tables.Add(objRvm.dataTable_)

                ' The table must be named "Properties". Otherwise Tables("Properties") yields
                ' Nothing, the loop throws, and the Catch returns False.
                For intI = 0 To objRvm.dataSet_.Tables("Properties").Columns.Count - 1
                    ' One descriptor per column, in column order, each with the same width. For
                    ' example, three columns give indices 0, 1 and 2, each with width 2.
                    lstTableInitialProperties.Add(New ReportStructures.TableProperties(intI, objRvm.dataSet_.Tables("Properties").Columns(intI).ToString, _dblDefaultColumnWidth, True, True, False, True))
                Next

                ' Only the first run stores this list on the generator. Later runs still build a
                ' list and pass it on, but leave the stored one untouched.
                If objRvm.InstRdlGenerator.IsFirstRun Then
                    objRvm.InstRdlGenerator.lstTableInitialProperties = lstTableInitialProperties
                End If

                ' Dispose the previous definition stream before it is replaced, so the old stream
                ' is not left open.
                If Not objRvm.reportStream_ Is Nothing Then
                    objRvm.reportStream_.Dispose()
                End If

                ' True is set only after the new stream is assigned. Any exception before this
                ' point leaves the result False.
                objRvm.reportStream_ = objRvm.CreateReportDefinition(lstTableInitialProperties)
                PrepareDtSettings = True

            Else
                PrepareDtSettings = False
                objRvm.WriteToLog(strModuleName, _
                                  System.Reflection.MethodBase.GetCurrentMethod().Name & " - After eval data table creation.", _
                                  Err.Number.ToString, _
                                  "Datatable creation was not successfull")
            End If

        Catch pExcp As Exception
            PrepareDtSettings = False
            objRvm.WriteToLog(strModuleName, _
                     System.Reflection.MethodBase.GetCurrentMethod().Name, _
                     Err.Number.ToString, _
                     pExcp.Message)
        Finally
            ' This only drops the local reference. A list stored on the generator on the first run
            ' stays reachable there.
            If Not lstTableInitialProperties Is Nothing Then
                lstTableInitialProperties = Nothing
            End If
        End Try
    End Function

End Class

End Namespace
