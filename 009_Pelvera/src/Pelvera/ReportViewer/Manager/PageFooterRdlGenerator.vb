' Builds the RDL pieces for the page footer: a "Page N of M" textbox and a silver horizontal rule.
' Each Create method fills an RDL object's Items array and a parallel ItemsElementName array. The
' XML serializer pairs these two arrays by index, so each value is written under the element name
' at the same position, and the two arrays must keep the same length and order.
' CreateFooterLineObject builds its style through CreateStyle, which calls CreateBorderColor.
' Errors are logged through the RdlGenerator's ReportManager, and the partly filled object is
' still returned.
Imports Pelvera.ReportViewer.Manager.Rdl

Namespace Pelvera.ReportViewer.Manager
Class PageFooterRdlGenerator

#Region " Private Variables "

    Private g_reportGenerator As ReportDefinition.RdlGenerator
    Private m_errorString As String
#End Region

#Region " Constants "

    Public Const TEXTBOX_NAME As String = "Field"
    ''' <summary>
    ''' Line names carry this prefix plus the counter number added in CreateFooterLineObject, so
    ''' they come out as Field7, Field8 and so on.
    ''' </summary>
    Public Const LINE_NAME As String = "Field"
    Private Const RDL_STRING_SILVER = "Silver"
#End Region

#Region " Constructors "

    ''' <summary>
    '''  Constructor for PageFooterRdlGenerator.
    ''' </summary>
    ''' <param name="reportGenerator">Reference to the current ReportGenerator object.</param>
    ''' <remarks>
    ''' This constructor initializes the current ReportGenerator object reference.
    ''' </remarks>
    Public Sub New(ByVal reportGenerator As ReportDefinition.RdlGenerator)
        g_reportGenerator = Nothing
        m_errorString = "Pelvera RVM - PageFooterRdlGenerator"

        Try
            '
            ' Initializing the ReportGenerator object
            g_reportGenerator = reportGenerator
        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, "New", Err.Number.ToString, ex.Message)
        End Try
    End Sub
 
#End Region


    ''' <summary>
    ''' Returns a textbox whose value is an RDL expression evaluated at render time. With PageNumber
    ''' 2 and TotalPages 5 it shows "Page  2 of  5", keeping the double spaces from the literals.
    ''' </summary>
    Friend Function CreateHeaderPanelObject() As TextboxType

        Dim objToReturn As New TextboxType
        Dim canGrow As Boolean = True


        Try
            ' The name is fixed and does not use the miCellTextboxIndex counter.
            objToReturn.Name = "testBox"
            'Setting texboxt items
            objToReturn.Items = New Object() {"4in", "0.525in", "2.125in", "0.25in", _
                                      canGrow, "= ""Page  "" & Globals!PageNumber & "" of  "" & Globals!TotalPages"}

            ' Setting it ItemsElementName
            objToReturn.ItemsElementName = New ItemsChoiceType14() {ItemsChoiceType14.Left, _
                                                        ItemsChoiceType14.Top, _
                                                        ItemsChoiceType14.Width, _
                                                        ItemsChoiceType14.Height, _
                                                        ItemsChoiceType14.CanGrow, _
                                                        ItemsChoiceType14.Value}

        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try

        Return objToReturn

    End Function


    Friend Function CreateFooterLineObject() As LineType


        Dim line As New LineType
        Dim top As Double = 0.0
        Dim widht As Double = 0.4 'height
        Dim height As Double = 5.595
        Dim left As Double = 0.0
        Try
            ' Advances the counter that the header generator also increments, so if it stood at 3
            ' this line is named Field4.
            miCellTextboxIndex = miCellTextboxIndex + 1
            line.Name = LINE_NAME & CStr(miCellTextboxIndex)
            ' These values pair by position with the names below: "0in" is written as Left,
            ' "0.4in" as Top, "5.595in" as Width, the style as Style and "0in" as Height.
            ' Reordering either array changes the output.
            line.Items = New Object() {CStr(top) & "in", _
                       CStr(widht) & "in", _
                       CStr(height) & "in", _
                       CreateStyle(), _
                       CStr(left) & "in"}

            ' Setting it ItemsElementName
            line.ItemsElementName = New ItemsChoiceType11() {ItemsChoiceType11.Left, ItemsChoiceType11.Top, _
                                         ItemsChoiceType11.Width, ItemsChoiceType11.Style, ItemsChoiceType11.Height}
        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try

        Return line


    End Function

    ''' <summary>
    ''' Holds a single BorderColor entry, built by CreateBorderColor.
    ''' </summary>
    Friend Function CreateStyle() As StyleType
        Dim style As New StyleType()
        style.Items = New Object() {CreateBorderColor()}
        style.ItemsElementName = New ItemsChoiceType5() {ItemsChoiceType5.BorderColor}
        Return style
    End Function

    Friend Function CreateBorderColor() As BorderColorStyleWidthType
        Dim borderColor As New BorderColorStyleWidthType()
        borderColor.Items = New Object() {RDL_STRING_SILVER}
        ' Under the Default element, Silver applies to every side of the border that has no
        ' side-specific color.
        borderColor.ItemsElementName = New ItemsChoiceType3() {ItemsChoiceType3.Default}

        Return borderColor
    End Function
End Class
End Namespace
