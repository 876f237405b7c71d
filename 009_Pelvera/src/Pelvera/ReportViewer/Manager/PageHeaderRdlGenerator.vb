' Builds the RDL pieces for the page header: a bold textbox showing the application name, version
' and current date-time, and a thin silver inset rule. As in the footer generator, each object
' gets parallel Items and ItemsElementName arrays that are paired by index. The miCellTextboxIndex
' counter supplies the numeric suffix of each item name. The two Friend Create methods call
' private style builders, and CreateBottomStyle combines three single-value border objects.
' Failures are logged through the RdlGenerator's ReportManager, and the partly built object is
' returned.
Imports Pelvera.ReportViewer.Manager.Rdl

Namespace Pelvera.ReportViewer.Manager
Class PageHeaderRdlGenerator

#Region " Private Variables "

    Private g_reportGenerator As ReportDefinition.RdlGenerator
    Private m_errorString As String
#End Region

#Region " Constants "

    Public Const TEXTBOX_NAME As String = "Field"
    Public Const LINE_NAME As String = "Field"

#End Region

#Region " Constructors "

    ''' <summary>
    '''  Constructor for PageHeaderRdlGenerator.
    ''' </summary>
    ''' <param name="reportGenerator">Reference to the current ReportGenerator object.</param>
    ''' <remarks>
    ''' This constructor initializes the current ReportGenerator object reference.
    ''' </remarks>
    Public Sub New(ByVal reportGenerator As ReportDefinition.RdlGenerator)
        m_errorString = "Pelvera RVM - PageHeaderRdlGenerator"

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
    ''' The value is a plain literal, not an expression, so it is fixed when the RDL is generated.
    ''' For example, name "App" and version "1.0" give "App 1.0,  " followed by CurrentDateTime's
    ''' ToString text.
    ''' </summary>
    Friend Function CreatePageHeaderTextboxObject() As TextboxType

        Dim textbox As New TextboxType
        Dim left As Double = 0.0
        Dim top As Double = 0.25    'Height
        Dim width As Double = 6.875
        Dim padding As Double = 0.01
        Dim canGrow As Boolean = True
        Try
            ' Advances the counter shared with the footer generator, so a value of 3 names this
            ' textbox Field4.
            miCellTextboxIndex = miCellTextboxIndex + 1
            textbox.Name = TEXTBOX_NAME & CStr(miCellTextboxIndex)

            ' These seven values pair by position with the seven names below: "0in" is Left, the
            ' text is Value, "6.875in" is Width, the style is Style, True is CanGrow, "0.01in" is
            ' Top and "0.25in" is Height. So padding's value is written as Top and top's value as
            ' Height.
            textbox.Items = New Object() {CStr(left) & "in", _
                                      g_reportGenerator.ApplicationName.ToString & " " & g_reportGenerator.ApplicationVersion.ToString & _
                                                    "," & "  " & g_reportGenerator.CurrentDateTime.ToString, _
                                      CStr(width) & "in", _
                                                    CreateStyle(), _
                                                    canGrow, _
                                      CStr(padding) & "in", _
                                      CStr(top) & "in"}
            textbox.ItemsElementName = New ItemsChoiceType14() {ItemsChoiceType14.Left, ItemsChoiceType14.Value, _
                                                        ItemsChoiceType14.Width, ItemsChoiceType14.Style, ItemsChoiceType14.CanGrow, _
                                                        ItemsChoiceType14.Top, ItemsChoiceType14.Height}
        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try

        Return textbox
    End Function

    ''' <summary>
    ''' Sets bold weight 700, Tahoma 10pt and 2pt padding on each side. The seven values and seven
    ''' names are matched by index, so both lists must change together.
    ''' </summary>
    Private Function CreateStyle() As StyleType
        Dim style As New StyleType()
        Dim fontWeight As String = "700"
        Dim fontSize As String = "10pt"
        Dim fontFamily As String = "Tahoma"
        Dim paddingLeft As String = "2pt"
        Dim paddingBottom As String = "2pt"
        Dim paddingRight As String = "2pt"
        Dim paddingTop As String = "2pt"
        Try
            style.Items = New Object() {fontWeight, fontSize, fontFamily, paddingLeft, paddingBottom, paddingRight, paddingTop}
            style.ItemsElementName = New ItemsChoiceType5() {ItemsChoiceType5.FontWeight, _
                                                             ItemsChoiceType5.FontSize, _
                                                             ItemsChoiceType5.FontFamily, _
                                                             ItemsChoiceType5.PaddingLeft, _
                                                             ItemsChoiceType5.PaddingBottom, _
                                                             ItemsChoiceType5.PaddingRight, _
                                                             ItemsChoiceType5.PaddingTop _
                                                            }
        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try

        Return style
    End Function

    Friend Function CreateHeaderLineObject() As LineType

        Dim line As New LineType
        Dim top As Double = 0.0
        Dim widht As Double = 0.26 'height
        Dim height As Double = 5.595
        Dim left As Double = 0.0
        Try
            ' This uses the same counter as the textbox, so a line built right after a textbox
            ' named Field4 gets Field5.
            miCellTextboxIndex = miCellTextboxIndex + 1
            line.Name = LINE_NAME & CStr(miCellTextboxIndex)
            ' These values pair by index with the names below: "0in" is Left, "0.26in" is Top,
            ' "5.595in" is Width, "0in" is Height and the bottom style is Style.
            line.Items = New Object() {CStr(top) & "in", _
                                               CStr(widht) & "in", _
                                               CStr(height) & "in", _
                                               CStr(left) & "in", _
                                               CreateBottomStyle}
            ' Setting it ItemsElementName
            line.ItemsElementName = New ItemsChoiceType11() {ItemsChoiceType11.Left, ItemsChoiceType11.Top, _
                                         ItemsChoiceType11.Width, ItemsChoiceType11.Height, ItemsChoiceType11.Style}
        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
        Return line
    End Function

    ''' <summary>
    ''' The three results line up by index with BorderStyle, BorderWidth and BorderColor.
    ''' CreateBorderColorInset supplies the style, CreateBorderColorSilver the width and
    ''' CreateBorderColorStyle the color, giving an Inset, 0.25pt, Silver border.
    ''' </summary>
    Private Function CreateBottomStyle() As StyleType
        Dim style As New StyleType()
        Try
            style.Items = New Object() {CreateBorderColorInset(), CreateBorderColorSilver(), CreateBorderColorStyle()}
            style.ItemsElementName = New ItemsChoiceType5() {ItemsChoiceType5.BorderStyle, ItemsChoiceType5.BorderWidth, ItemsChoiceType5.BorderColor}
        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try

        Return style
    End Function

    ''' <summary>
    ''' Wraps one value under Default so it applies to all sides. The two builders below follow the
    ''' same pattern with a different value.
    ''' </summary>
    Private Function CreateBorderColorInset() As BorderColorStyleWidthType
        Dim borderColor As New BorderColorStyleWidthType()
        Try
            borderColor.Items = New Object() {"Inset"}
            borderColor.ItemsElementName = New ItemsChoiceType3() {ItemsChoiceType3.Default}
        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
        Return borderColor
    End Function

    Private Function CreateBorderColorSilver() As BorderColorStyleWidthType
        Dim borderColor As New BorderColorStyleWidthType()
        Try
            borderColor.Items = New Object() {"0.25pt"}
            borderColor.ItemsElementName = New ItemsChoiceType3() {ItemsChoiceType3.Default}
        Catch ex As Exception
            g_reportGenerator.ReportManager.WriteToLog(m_errorString, System.Reflection.MethodBase.GetCurrentMethod().Name, Err.Number.ToString, ex.Message)
        End Try
        Return borderColor
    End Function

    Private Function CreateBorderColorStyle() As BorderColorStyleWidthType
        Dim borderColor As New BorderColorStyleWidthType()
        borderColor.Items = New Object() {"Silver"}
        borderColor.ItemsElementName = New ItemsChoiceType3() {ItemsChoiceType3.Default}
        Return borderColor
    End Function
End Class
End Namespace
