Option Strict Off
Option Explicit On

Imports Data

Partial Public Class DataHandler

    Private Function WriteXmlReport(ByVal pBln_AllRows As Boolean) As Boolean
        ' Errors after the file opens do not stop the writing, but an error still held in Err once
        ' the file is closed returns False, as a failed open does.
        On Error Resume Next
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Function : WriteXmlReport
        'Purpose  : This Internal Function generates XML String
        'Input    : ParentForm - Grid
        'Output   : True/False
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim gh_Cols() As Short
        ReDim gh_Cols(CInt(ParentForm.grd1.Cols - 1))
        Dim lI_i As Short, lI_j As Short, lI_SNo As Integer
        WriteXmlReport = False

        'Get Free file.
        lI_i = FreeFile()

        ' Clearing here means the check after FileOpen sees only an error raised by the open
        ' itself.
        Err.Clear()

        'file open.
        FileOpen(lI_i, Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat, OpenMode.Append)
        If Err.Number <> 0 Then
            Exit Function
        End If
        ' The root element is named after the domain, or after the host when the domain is empty.
        ' It is left out for the Reports resource.
        If GStr_Resource <> "Reports" Then
            PrintLine(lI_i, "<" & IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host) & ">")
        End If
        'file write
        If ParentForm.grd1.Rows = 1 Then
            ' A grid with only a header row gets this plain text line instead of Properties
            ' elements.
            PrintLine(lI_i, "Report collection was either canceled/no data is available.")
        Else
            ' Row 0 holds the headers, so data runs from row 1. Unless all rows are requested, at
            ' most 10 rows are written: a grid of 25 rows writes rows 1 to 10, and a grid of 4
            ' rows writes rows 1 to 3.
            For lI_SNo = 1 To CInt(IIf(pBln_AllRows, ParentForm.grd1.Rows - 1, IIf(ParentForm.grd1.Rows - 1 < 10, ParentForm.grd1.Rows - 1, 10)))
                PrintLine(lI_i, "   <Properties>")
                'For Header
                For lI_j = 1 To ParentForm.grd1.Cols - 1
                    ' The property name comes from the header text of the same column in row 0.
                    Print(lI_i, "       <Property Name=" & DatabaseModule.Quotes(ParentForm.grd1.Get_TextMatrix(0, lI_j)) & ">")
                    ' The ampersand is replaced first so that the ampersands in the later &lt; and
                    ' &gt; are not escaped a second time.
                    PrintLine(lI_i, Replace(Replace(Replace(CStr(ParentForm.grd1.Get_TextMatrix(lI_SNo, lI_j)), "&", "&amp;"), "<", "&lt;"), ">", "&gt;") & "</Property>")
                Next lI_j
                PrintLine(lI_i, "   </Properties>")
            Next
        End If
        If GStr_Resource <> "Reports" Then
            PrintLine(lI_i, "</" & IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host) & ">")
        End If
        'Close File.
        FileClose(lI_i)
        If Err.Number <> 0 Then Exit Function
        WriteXmlReport = True

    End Function

    Private Function WriteCsvReport(ByVal pBln_AllRows As Boolean) As Boolean
        On Error Resume Next
        Dim lI_i As Short, lI_j As Short

        Dim lStr_FilePath As String, lStr_Field As String
        Dim lI_lCount As Integer
        Dim lStr_HostNameDomain As String = ""

        WriteCsvReport = False
        ' Both writers open in Append mode, so an existing file keeps its content and the new
        ' report is added at its end.
        lStr_FilePath = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat
        'Get Free file.
        lI_i = CType(FreeFile(), Short)
        Err.Clear()
        'file open.
        FileOpen(lI_i, lStr_FilePath, OpenMode.Append)
        If Err.Number <> 0 Then Exit Function

        ' With only a header row the file is opened, but nothing is written to it.
        If ParentForm.grd1.Rows = 1 Then
            'No data collected.
        Else
            If (GStr_Resource <> "Reports") And (GStr_Resource <> "Registrys") Then
                lStr_HostNameDomain = IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host)
            End If
            For lI_lCount = 1 To CInt(IIf(pBln_AllRows, ParentForm.grd1.Rows - 1, IIf(ParentForm.grd1.Rows - 1 < 10, ParentForm.grd1.Rows - 1, 10)))
                ' Grid column 0 is never written. Its slot carries the host or domain, except for
                ' Reports and Registrys, where it is skipped.
                For lI_j = 0 To CShort(ParentForm.grd1.Cols - 1)
                    If lI_j = 0 Then
                        If (GStr_Resource <> "Reports") And (GStr_Resource <> "Registrys") Then
                            lStr_Field = lStr_HostNameDomain
                            Print(lI_i, DatabaseModule.DoubleQuotes(Replace(lStr_Field, ",", ";")) & ",")
                        End If
                    Else
                        ' Line breaks become spaces and commas become semicolons, so each grid row
                        ' stays one CSV line. Every field, including the last, is followed by a
                        ' comma.
                        lStr_Field = Replace(CStr(ParentForm.grd1.Get_TextMatrix(lI_lCount, lI_j)), vbCrLf, " ")
                        Print(lI_i, DatabaseModule.DoubleQuotes(Replace(lStr_Field, ",", ";")) & ",")
                    End If
                Next
                PrintLine(lI_i, "")
            Next
        End If
        'Close File.
        FileClose(lI_i)
        If Err.Number <> 0 Then Exit Function

        WriteCsvReport = True
    End Function

    Private Function FindRowIndex(ByVal pobj_GetThis As Object, ByVal pint_GetCol As Short, ByRef pint_GetRow As Integer) As Integer
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Function : FindRowIndex
        'Purpose  : All purpose search function
        'Input    : pobj_GetThis - Grid
        '           pint_GetCol , pint_GetRow - For a value to search
        'Output   : a - Number of consecutive rows holding the value
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim lI_i As Integer
        Dim l_SearchKey As String, lI_Count As Integer

        l_SearchKey = CStr(pobj_GetThis.Get_TextMatrix(pint_GetRow, pint_GetCol))

        ' Counts consecutive rows from pint_GetRow whose cell in pint_GetCol matches the starting
        ' cell, and stops at the first mismatch. A valid starting row counts itself, so the result
        ' is at least 1.
        For lI_i = pint_GetRow To (pobj_GetThis.Rows - 1)
            If pobj_GetThis.Get_TextMatrix(lI_i, pint_GetCol) <> l_SearchKey Then
                Exit For
            End If
            lI_Count = lI_Count + 1
        Next
        FindRowIndex = lI_Count
    End Function

    Private Sub InitializeDefaults()
        GStr_Interactive = "Y"
    End Sub
    Public Sub New()
        MyBase.New()
        InitializeDefaults()
    End Sub
    Public Function CollectionKey() As String
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Function : CollectionKey
        'Purpose  : Collection is obtained from Tab and Resource
        '		    This collection is then used in all collection functions
        'Input    : GStr_Resource,GStr_Tab
        'Output   : a - Collection
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim lStr_Key As String
        If GStr_Resource = "Services" Then
            lStr_Key = "Services"
        ElseIf GStr_Resource = "Applications" Then
            ' This overwrites GStr_Tab as a side effect.
            GStr_Tab = "Applications-Installed"
            lStr_Key = "Applications"
        Else
            Select Case GStr_Tab
                Case "Users-General", "Users-Status", "Users-Logon"
                    lStr_Key = "General"
                Case "Users-User-Groups", "Users-Group-Members"
                    lStr_Key = "Groups"
                Case "Resources-Shares", "Resources-Disks", "Resources-Others"
                    lStr_Key = "Resources"
                Case "SystemInfos-Components-Audio Codecs", "SystemInfos-Components-Video Codecs"
                    lStr_Key = "Components-Codecs"
                Case Else
                    ' Takes the text after the first hyphen, so "SystemInfos-Components-Drivers"
                    ' gives "Components-Drivers". A tab with no hyphen is returned whole.
                    lStr_Key = Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
            End Select
        End If
        CollectionKey = lStr_Key
    End Function

    Public Sub MakeDefaultTables(ByRef AObj_Cn As Object)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Function : MakeDefaultTables
        'Purpose  : This function creates the default tables
        '            'tblError', 'tblStatus' and 'tblComparison'
        'Input    : AObj_Cn   ' Connection Object
        'Output   : None
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        AObj_Cn.execute("Create Table [tblError]  (Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        AObj_Cn.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2),[ReportDate] Text(100))", , NTFSManagerCommon.mGlob.adExecuteNoRecords)
        AObj_Cn.execute("Create Table [tblComparison] (Category Text(255), Property Text(255), Value1 Memo, Value2 Memo, Value3 Memo, Value4 Memo, Value5 Memo, Value6 Memo, Sno Integer)", , NTFSManagerCommon.mGlob.adExecuteNoRecords)

    End Sub

    Public Function GetOs(ByVal Astr_ServerName As String) As String
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Function : GetOs
        'Purpose  : Gets OS Name for ServerName
        'Input    : serverName - name of the machine
        'Output   : version of OS Name
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim objArk As Object

        objArk = CreateObject("NTFSManagerSupport.ARKInfo")
        ' GStr_Path must end with a path separator, because the file name is appended directly.
        objArk.ErrorLogFileName = GStr_Path & "NTFSSecurityManagerErrorLog.Log"

        GetOs = objArk.GetOs(Astr_ServerName)

        objArk = Nothing

    End Function

    ''' <summary>
    ''' ParentForm and GGrid are shared references, not duplicates. The export settings are not
    ''' copied.
    ''' </summary>
    Public Sub Copy(ByRef SrcObj As DataHandler)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Function : Copy
        'Purpose  : Function used to copy data from one DataHandler class
        '           object to another. Primarily used in passing
        '           the data between main and child forms of the calling
        '           application
        'Input    : SrcObj - instance of the Source class object
        'Output   : None
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ParentForm = SrcObj.ParentForm
        GGrid = SrcObj.GGrid
        GStr_Domain = SrcObj.GStr_Domain
        GStr_Host = SrcObj.GStr_Host
        GStr_Interactive = SrcObj.GStr_Interactive
        GStr_Resource = SrcObj.GStr_Resource
        GStr_Tab = SrcObj.GStr_Tab
        GStr_Path = SrcObj.GStr_Path

    End Sub
    Private Function TableExists(ByVal pstr_TableDBPath As String, ByRef pstr_TableName As String) As Boolean
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Function : TableExists
        'Purpose  : to find whether the table 'pstr_TableName' exists in DB 'pstr_TableDBPath'
        'Input    : pstr_TableDBPath - database that is to be checked for
        'table name 'pstr_TableName'
        'Output   : True - if table exists in db
        '           fasle - otherwise
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim locCat_TableDB, locTbl_Table As Object, lobj_Connection As Object
        Const l_Table = "TABLE"

        TableExists = False

        ' An empty path returns False without opening a connection.
        If Len(pstr_TableDBPath) = 0 Then
            Exit Function
        End If


        locCat_TableDB = CreateObject("ADOX.Catalog")
        locTbl_Table = CreateObject("ADOX.Table")
        lobj_Connection = CreateObject("ADODB.Connection")

        lobj_Connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pstr_TableDBPath)

        locCat_TableDB.ActiveConnection = lobj_Connection

        For Each locTbl_Table In locCat_TableDB.Tables
            ' Only entries of type TABLE count, so views and system tables are never matched.
            If (locTbl_Table.Type = l_Table) AndAlso (locTbl_Table.Name = pstr_TableName) Then
                TableExists = True
            End If
        Next

        locCat_TableDB = Nothing
        locTbl_Table = Nothing
        lobj_Connection.Close()
        lobj_Connection = Nothing

    End Function

End Class
