' Writes report exports of the grid on ParentForm as CSV, HTML, MDB or XML files named from
' Gstr_ExportPath, GStr_FileName and the format string, which doubles as the file extension.
' OpenExport runs first and creates the file with a format-specific header, or for MDB a database
' holding one table built from the grid's column headers. Export then sets IsSuspended when the
' grid holds data rows and hands off to a writer for the chosen format. CloseExport appends the
' closing part of the text formats, choosing a normal ending or an error line from IsSuspended,
' and then clears that flag.
Option Strict Off
Option Explicit On

Imports Data

Partial Public Class DataHandler

    Public Function OpenExport() As Boolean
        Dim lstrFileName As String
        Dim llngStatus As Boolean
        ' Example: path "C:\Out", file name "acl" and format "CSV" give "C:\Out\acl.CSV"; the same
        ' expression is rebuilt in each method here, so all of them address one file.
        lstrFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        StatusText = ""
        ' A format outside these four leaves llngStatus at its default False, so OpenExport
        ' reports failure without touching any file.
        Select Case Gstr_ExportFormat
            Case "CSV"
                llngStatus = ExportCsv()
            Case "HTML"
                llngStatus = ExportHtml()
            Case "MDB"
                llngStatus = ExportMdb()
            Case "XML"
                llngStatus = ExportXml()
        End Select
        OpenExport = llngStatus
    End Function
    Public Function CloseExport() As Boolean
        On Error GoTo ErrHand:
        Dim llngStatus As Boolean
        Dim lshtFile As Short
        Dim lstrFileName As String
        lstrFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        Dim lstrSQL As String
        ' MDB has no case here because the database needs no closing markup; for it only
        ' IsSuspended is reset.
        Select Case Gstr_ExportFormat
            Case "HTML"
                lshtFile = FreeFile()
                FileOpen(lshtFile, lstrFileName, OpenMode.Append)
                ' IsSuspended is True only if Export saw more than the header row in the grid;
                ' otherwise the error line replaces the end-of-report banner.
                If IsSuspended Then
                    PrintLine(lshtFile, "   <br><br><font style='width:98%;background-color:#ffeee0;text-align:center'>End of report</font>")
                Else
                    PrintLine(lshtFile, "   <br/><br/><Font Color='Red'>Error in collecting data for all selected items.</Font>")
                End If
                PrintLine(lshtFile, "   </BODY>")
                PrintLine(lshtFile, "</HTML>")
                FileClose(lshtFile)
            Case "XML"
                lshtFile = FreeFile()
                FileOpen(lshtFile, lstrFileName, OpenMode.Append)
                If Not IsSuspended Then
                    PrintLine(lshtFile, "Error in collecting data for all selected items.")
                End If
                PrintLine(lshtFile, "</ARKWE>")
                FileClose(lshtFile)
            Case "CSV"
                lshtFile = FreeFile()
                FileOpen(lshtFile, lstrFileName, OpenMode.Append)
                If Not IsSuspended Then
                    PrintLine(lshtFile, "Error in collecting data for all selected items.")
                End If
                FileClose(lshtFile)
        End Select
        CloseExport = True
        ' Clearing the flag makes the next export start from "no data" until Export sets it again.
        IsSuspended = False
        Exit Function
ErrHand:
        ' FreeFile never returns 0, so a zero handle means the error came before any file was
        ' opened.
        If lshtFile <> 0 Then FileClose(lshtFile)
        CloseExport = False
    End Function

    Private Function ExportMdb() As Boolean
        On Error GoTo ErrHand:

        Dim llngStatus As Boolean
        Dim lstrSQL As String
        Dim lshtCol As Short
        Dim lobjConn As Object = Nothing
        Dim lstrFileName As String
        Dim llngFlag As Boolean = True
        Dim lstrTableName As String
        lstrFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        ' Dir with the hidden, system and read-only attributes finds any existing file; an
        ' existing database is left alone and the method returns False.
        If Len(Dir(lstrFileName, vbHidden Or vbSystem Or vbReadOnly)) Then
            llngFlag = False
            Return llngFlag
        End If
        llngStatus = DatabaseModule.CreateMDB(lstrFileName)
        If Not llngStatus Then
            llngFlag = False
            Return llngFlag
        End If
        ' Checks again that CreateMDB actually produced the file before connecting to it.
        If Len(Dir(lstrFileName, vbHidden Or vbSystem Or vbReadOnly)) Then
            If GStr_Resource = "Registrys" Then
                lstrTableName = "Registry-"
                If Len(GStr_Domain) Then
                    lstrTableName = lstrTableName & GStr_Domain
                Else
                    lstrTableName = lstrTableName & GStr_Host
                End If
            ElseIf GStr_Resource = "SystemInfos" Then
                ' Keeps the text after the first "-": tab "Scan-Server1" gives "System
                ' Info-Server1"; with no "-", InStr is 0 and Mid returns the whole tab.
                lstrTableName = "System Info-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
            ElseIf GStr_Resource = "NetworkConfigurations" Then
                lstrTableName = "Network Configuration-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
            Else
                lstrTableName = GStr_Tab
            End If
            ' Reports reach this point with the tab as the name; "Audit (3)" has "(" at position
            ' 7, so Mid keeps 5 characters, "Audit", dropping the space too.
            If GStr_Resource = "Reports" Then
                If InStr(GStr_Tab, "(") Then
                    lstrTableName = Mid(GStr_Tab, 1, InStr(GStr_Tab, "(") - 2)
                End If
            End If

            ' Removing "]" keeps the name from closing the bracketed identifier early.
            lstrSQL = "Create Table [tbl" & Replace(lstrTableName, "]", "") & "] ("
            ' This runs before any column is appended, so only the table-name part loses its
            ' periods, which Jet does not accept in object names.
            lstrSQL = Replace(lstrSQL, ".", "")

            ' Every resource except Reports and Registrys gets a leading column naming the host or
            ' domain, matching the first CSV header cell.
            If (GStr_Resource <> "Reports") And (GStr_Resource <> "Registrys") Then
                lstrSQL = lstrSQL & "[" & IIf(Len(GStr_Domain) = 0, "Host Name", "Domain Name") & "]"
                lstrSQL = lstrSQL & " TEXT(255), "
            End If
            ' Column 0 is skipped and row 0 supplies the headers; blank headers get no column, and
            ' every column is TEXT(255).
            For lshtCol = 1 To ParentForm.grd1.Cols - 1
                If Not DatabaseModule.ISEmpty(Trim(ParentForm.grd1.get_TextMatrix(0, lshtCol))) Then
                    lstrSQL = lstrSQL & "[" & Replace(ParentForm.grd1.get_TextMatrix(0, lshtCol), "]", "") & "]"
                    lstrSQL = lstrSQL & " TEXT(255), "
                End If
            Next
            ' Drops the trailing ", " left by the last column before closing the list.
            lstrSQL = Left(lstrSQL, Len(lstrSQL) - 2) & ")"
            lobjConn = CreateObject("ADODB.Connection")
            lobjConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lstrFileName)
            ' State is nonzero once the ADO connection is open; adExecuteNoRecords tells ADO not
            ' to build a recordset for the DDL statement.
            If lobjConn.State Then
                Call lobjConn.execute(lstrSQL, , NTFSManagerCommon.mGlob.adExecuteNoRecords)
            End If
        End If
' Reached both normally and through Resume from ErrHand, so the connection is closed on every
' path; on error the result is False.
CloseConn:
        If lobjConn IsNot Nothing AndAlso lobjConn.State Then
            lobjConn.Close()
        End If
        lobjConn = Nothing
        Return llngFlag
ErrHand:
        llngFlag = False
        Resume CloseConn
    End Function

    Private Function ExportCsv() As Boolean
        On Error GoTo ErrHand:
        Dim llngStatus As Boolean
        Dim lshtCntr As Short
        Dim lshtFile As Short
        Dim lstrFileName As String
        Dim llngFlag As Boolean = True
        lshtFile = FreeFile()
        lstrFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        ' The header is written only to a new file; if one already exists the method returns True
        ' without writing.
        If Len(Dir(lstrFileName, vbHidden Or vbSystem Or vbReadOnly)) = 0 Then
            FileOpen(lshtFile, lstrFileName, OpenMode.Output)
        Else
            Return llngFlag
        End If

        ' The first line holds the quoted tab name, a title and the timestamp, each followed by a
        ' comma, then a blank line.
        Print(lshtFile, DatabaseModule.DoubleQuotes(DisplayTab) & ",")
        Print(lshtFile, "NTFS Security Manager" & Space(1) & "v2.2" & ",")
        PrintLine(lshtFile, Now & ",")
        PrintLine(lshtFile, "")
        If (GStr_Resource <> "Reports") And (GStr_Resource <> "Registrys") Then
            Print(lshtFile, IIf(Len(GStr_Domain) = 0, "Host Name", "Domain Name") & ",")
        End If
        ' Header cells come from grid row 0, starting at column 1, each with a trailing comma.
        For lshtCntr = 1 To ParentForm.grd1.Cols - 1
            Print(lshtFile, ParentForm.grd1.Get_TextMatrix(0, lshtCntr) & ",")
        Next
        PrintLine(lshtFile, "")
        FileClose(lshtFile)
        Return llngFlag
ErrHand:
        FileClose(lshtFile)
        Return False
    End Function

    Private Function ExportHtml() As Boolean
        On Error GoTo ErrHand:
        Dim llngStatus As Boolean
        Dim lshtFile As Short
        Dim lstrFileName As String
        Dim llngFlag As Boolean = True
        lshtFile = FreeFile()
        lstrFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        ' Output mode truncates any existing file, unlike the CSV and MDB paths.
        FileOpen(lshtFile, lstrFileName, OpenMode.Output)
        PrintLine(lshtFile, "<HTML>")
        PrintLine(lshtFile, "   <HEAD>")
        PrintLine(lshtFile, "       <TITLE>NTFS Security Manager" & Space(1) & "v2.2</TITLE>")
        PrintLine(lshtFile, "   </HEAD>")
        PrintLine(lshtFile, "   <BODY>")
        PrintLine(lshtFile, "           <Table Width=100%>")
        PrintLine(lshtFile, "               <Tr>")
        PrintLine(lshtFile, "                   <Td>NTFS Security Manager" & Space(1) & "v2.2</Td>")
        PrintLine(lshtFile, "                   <Td align=right>" & Now & "</Td>")
        PrintLine(lshtFile, "               </Tr>")
        PrintLine(lshtFile, "               <Tr>")
        PrintLine(lshtFile, "                   <Td colspan=2><Hr Size=1></Td>")
        PrintLine(lshtFile, "               </Tr>")
        PrintLine(lshtFile, "               <Tr>")
        ' Print adds no line break, so the cell and the tab name end up on one line.
        Print(lshtFile, "                   <Td colspan=2 align=center><B>")
        Print(lshtFile, DisplayTab & " </B></Td>")
        PrintLine(lshtFile, "               </Tr>")
        PrintLine(lshtFile, "           </Table>")
        PrintLine(lshtFile, "           <HR size=1 width=100% color=red>")

        ' BODY and HTML are left open; CloseExport appends the footer and closing tags.
        FileClose(lshtFile)
        Return llngFlag
ErrHand:
        FileClose(lshtFile)
        Return False
    End Function

    Private Function ExportXml() As Boolean
        On Error GoTo ErrHand:
        Dim llngStatus As Boolean
        Dim lshtFile As Short
        Dim lstrFileName As String
        Dim llngFlag As Boolean = True
        lshtFile = FreeFile()
        Dim lstrDisplayTab As String
        lstrFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        FileOpen(lshtFile, lstrFileName, OpenMode.Output)
        lstrDisplayTab = DisplayTab
        ' Spaces and backslashes become underscores, and "&" is escaped so the attribute value
        ' stays well-formed XML.
        lstrDisplayTab = Replace(lstrDisplayTab, " ", "_")
        lstrDisplayTab = Replace(lstrDisplayTab, "\", "_")

        lstrDisplayTab = Replace(lstrDisplayTab, "&", "&amp;")
        PrintLine(lshtFile, "<?xml version='1.0'?>")
        ' The root element is left open here and closed by CloseExport.
        PrintLine(lshtFile, "<" & "ARKWE" & " Version=" & DatabaseModule.Quotes("2.2") & " ReportDate=" & DatabaseModule.Quotes(Now) & " ReportName=" & DatabaseModule.Quotes(lstrDisplayTab) & ">")
        FileClose(lshtFile)
        Return llngFlag
ErrHand:
        FileClose(lshtFile)
        Return False
    End Function

    Public Function Export(ByVal ABlnFullVersion As Boolean) As Boolean
        ' Row 0 is the header row, so more than one row means there is data to report.
        If ParentForm.grd1.Rows > 1 Then
            IsSuspended = True
        End If
        Select Case Gstr_ExportFormat
            Case "CSV"
                Export = WriteCsvReport(ABlnFullVersion)
            Case "MDB"
                Export = ExportAsMDB(ABlnFullVersion)
            Case "XML"
                Export = WriteXmlReport(ABlnFullVersion)
            ' Any format other than CSV, MDB or XML is written as HTML.
            Case Else
                Export = ExportAsHtml(ABlnFullVersion)
        End Select

    End Function

End Class
