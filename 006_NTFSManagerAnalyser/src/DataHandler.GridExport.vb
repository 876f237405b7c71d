' Exports the rows of the parent form's grid to the file built from the global export path, file
' name and format, either into a table of an Access database through ADO or as HTML table markup
' appended to a file. Both exporters take a flag that chooses all data rows or at most the first
' ten, and both skip header row 0 and column 0. The current resource, tab, domain and host globals
' choose the table name and labels. Both run under On Error Resume Next, so each checks Err.Number
' after key calls and returns False when it exits early.
Imports VB = Microsoft.VisualBasic
Imports NTFSManagerCommon.mGlob

Partial Public Class DataHandler

    Private Function ExportAsMDB(ByVal blnCurAll As Boolean) As Boolean
        On Error Resume Next
        Dim lngCntRow As Integer
        Dim sntCntCol As Short
        Dim blnErr As Boolean
        Dim objDB As Object
        Dim objTable As Object
        Dim strDBName As String = ""
        Dim strDoName As String = ""
        Dim strBkFile As String
        Dim strTab As String = ""

        ExportAsMDB = False
        strBkFile = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat

        'create a database handle and recordset.
        objDB = CreateObject("ADODB.Connection")
        objTable = CreateObject("ADODB.Recordset")

        VB.Err.Clear()
        ' The Jet provider opens an existing database file and does not create one, so a missing
        ' file shows the error and returns False.
        objDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strBkFile)
        If VB.Err.Number <> 0 Then
            MsgBox(VB.Err.Description)
            Exit Function
        End If
        'get the legend name for current tab
        If GStr_Resource = "Registrys" Then
            strTab = "Registry" & "-"
            If Len(GStr_Domain) <> 0 Then
                strTab = strTab & GStr_Domain
            Else
                strTab = strTab & GStr_Host
            End If
        ElseIf GStr_Resource = "SystemInfos" Then
            strTab = "System Info" & "-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
        ElseIf GStr_Resource = "NetworkConfigurations" Then
            strTab = "Network Configuration" & "-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
        Else
            strTab = GStr_Tab
        End If
        If GStr_Resource = "Reports" Then
            ' A report caption such as "Shares (12)" has "(" at position 8, so the first 6
            ' characters are kept, giving "Shares" without the space before the bracket.
            If InStr(GStr_Tab, "(") <> 0 Then
                strTab = Mid(GStr_Tab, 1, InStr(GStr_Tab, "(") - 2)
            End If
        End If
        '------------------------------------------
        ' Get a recordset using the open table
        objTable.Open("Select * from [tbl" & Replace(strTab, "]", "") & "]", objDB, Data.DatabaseModule.CursorKind.adOpenForwardOnly, Data.DatabaseModule.LockKind.adLockOptimistic)
        'handle any errors that occurred when the recordset was opened.
        If VB.Err.Number <> 0 Then
            MsgBox(VB.Err.Description)
            objDB.Close()
            Exit Function
        End If
        ' Tables other than reports and registry get an extra field holding the domain, or the
        ' host when no domain is set.
        If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
            If Len(GStr_Domain) <> 0 Then
                strDoName = "Domain Name"
                strDBName = GStr_Domain
            Else
                strDoName = "Host Name"
                strDBName = GStr_Host
            End If
        End If
        ' When blnCurAll is False the count is capped at 10. A grid of 25 rows exports rows 1 to
        ' 10, and a grid of 5 rows exports rows 1 to 4.
        For lngCntRow = 1 To IIf(blnCurAll, ParentForm.grd1.Rows - 1, IIf((ParentForm.grd1.Rows - 1) < 10, ParentForm.grd1.Rows - 1, 10))
            blnErr = False
            objTable.AddNew()
            For sntCntCol = 1 To ParentForm.grd1.Cols - 1
                If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
                    objTable(strDoName) = strDBName
                End If
                ' The text in header row 0 names the recordset field for each column.
                objTable(ParentForm.grd1.Get_TextMatrix(0, sntCntCol)) = ParentForm.grd1.Get_TextMatrix(lngCntRow, sntCntCol)
                If VB.Err.Number <> 0 Then
                    WriteToLog(VB.Err.Number, VB.Err.Description, "DataHandler", GStr_Tab & "- ExportAsMDB")
                    blnErr = True
                    VB.Err.Clear()
                End If
            Next
            ' A row in which any field assignment failed is cancelled whole rather than saved in
            ' part. Each failing column has already been logged.
            If Not blnErr Then
                objTable.Update()
            Else
                objTable.CancelUpdate()
            End If
        Next
        objTable.Close()
        objDB.Close()
        objDB = Nothing
        objTable = Nothing
        ' Cancelled rows do not make the result False; only a failure to open the connection or
        ' the table does.
        ExportAsMDB = True
    End Function

    Private Function ExportAsHtml(ByVal blnCurAll As Boolean) As Boolean
        On Error Resume Next
        Dim lngCntRow As Integer
        Dim sntCntCol As Short
        Dim strCell As String
        Dim arrCell() As Short
        Dim sntFileNo As Short
        Dim StrFileName As String
        ReDim arrCell(ParentForm.grd1.Cols - 1)
        ExportAsHtml = False

        sntFileNo = FreeFile()

        StrFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat

        VB.Err.Clear()

        ' Append mode adds to whatever the file already holds, and a failure to open it returns
        ' False.
        FileOpen(sntFileNo, StrFileName, OpenMode.Append)
        If VB.Err.Number <> 0 Then Exit Function


        If GStr_Resource <> "Reports" Then
            PrintLine(sntFileNo, "       <b>" & IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host) & "</b><br>")
        End If
        ' A single row is only the header, so a message is written instead of an empty table.
        If ParentForm.grd1.Rows = 1 Then
            PrintLine(sntFileNo, "     <Font Color='Red'>Report collection was either canceled/no data is available</Font><br><br>")
        Else
            PrintLine(sntFileNo, "       <Table border=1 cellspacing=1 Style='Margin-Top:5;Border-Collapse:Collapse'>")
            PrintLine(sntFileNo, "       <Tr>")
            For sntCntCol = 1 To ParentForm.grd1.Cols - 1
                PrintLine(sntFileNo, "       <Td align=center style='background-color:#d4d0c8;border-style:outset;'>" & ParentForm.grd1.Get_TextMatrix(0, sntCntCol) & "</Td>")
            Next
            PrintLine(sntFileNo, "       </Tr>")
            For lngCntRow = 1 To IIf(blnCurAll, ParentForm.grd1.Rows - 1, IIf((ParentForm.grd1.Rows - 1) < 10, ParentForm.grd1.Rows - 1, 10))
                PrintLine(sntFileNo, "       <Tr>")
                For sntCntCol = 1 To ParentForm.grd1.Cols - 1
                    ' The "<" and ">" characters are escaped so that cell text is not read as
                    ' markup, and empty cells get a non-breaking space so their borders still
                    ' render.
                    strCell = Replace(Replace(ParentForm.grd1.Get_TextMatrix(lngCntRow, sntCntCol), "<", "&lt;"), ">", "&gt;")
                    If strCell = "" Then strCell = "&nbsp;"
                    PrintLine(sntFileNo, "       <Td style='background-color:White;'>" & strCell & "</Td>")
                Next
                PrintLine(sntFileNo, "       </Tr>")
            Next
            PrintLine(sntFileNo, "       </Table>")
            PrintLine(sntFileNo, "<br>")
        End If
        FileClose(sntFileNo)
        ' An error on close still returns False.
        If VB.Err.Number <> 0 Then Exit Function
        ExportAsHtml = True
    End Function

End Class
